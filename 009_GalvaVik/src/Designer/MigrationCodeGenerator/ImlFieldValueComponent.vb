Imports BaseClasses
Imports BaseClasses.Utils
Imports System
Imports System.Linq
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.MigrationBaseForm
Imports System.Collections
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports System.Text.RegularExpressions
Imports GalvaVik.Logging
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer

Namespace Designer.MigrationCodeGenerator
Partial Friend Class ImlFieldValueComponent
    Inherits ImlComponent

#Region "Private parameters"

    ''' <summary>
    ''' Set at the start of every RenderPrimaryTag call from IsRendersWithDateSelectorLink, so it
    ''' reflects the site's CalendarControl option and the current field; it is read back through
    ''' IsDateSelectorLinkRequired.
    ''' </summary>
    Private _isDateSeletorLinkRequired As Boolean = False

    ''' <summary>
    ''' Backing store for the lazily fetched schemaMgr property; stays Nothing until the first read.
    ''' </summary>
    Private _schemaMgr As SchemaManager

    ''' <summary>
    ''' Recomputed by NeedSpecialTextBox on every RenderPrimaryTag call. The same value decides
    ''' whether BeginSpecialTextBox opens the wrapper table and whether the closing cells and
    ''' EndSpecialTextBox are written, so it must not change between those points or the table
    ''' markup is left unbalanced.
    ''' </summary>
    Private _isSpecialTextBox As Boolean = False

    ''' <summary>
    ''' Name substituted for FieldName in the localized validator error messages; it stays empty, or
    ''' keeps its previous value, when the column lookup fails and no Name attribute exists.
    ''' </summary>
    Private fieldDisplayName As String = ""

    ''' <summary>
    ''' Copy of the Field attribute, assigned only when the attribute is present; RenderTextBox
    ''' passes it as the column name when looking up the default Columns and MaxLength.
    ''' </summary>
    Private field As String = ""

    ''' <summary>
    ''' Copy of FieldDisplayStyle. The empty string means no style was given, and RenderPrimaryTag
    ''' then falls back to a text box. The validators compare it case-sensitively; for example, the
    ''' max length validator renders only for exactly "TextBox".
    ''' </summary>
    Private fieldType As String = ""

    Private table As String = ""

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of the ImlFieldValueComponent class,
    ''' which represents a database field. The class is inherited from 
    ''' ImlComponent.
    ''' </summary>
    Friend Sub New()
    End Sub

#End Region

#Region "Shared property accesors"

#Region "SchemaMgr"

    ''' <summary>
    ''' Gets the schema manager.
    ''' </summary>
    Private ReadOnly Property schemaMgr() As SchemaManager
        Get
            ' Returns the cached manager. If the shared SchemaManagement.Common.SchemaMgr yields
            ' Nothing, nothing is cached and every later read queries it again.
            If _schemaMgr IsNot Nothing Then Return _schemaMgr

            Dim mgr As SchemaManager
            mgr = SchemaManagement.Common.SchemaMgr
            _schemaMgr = mgr

            Return _schemaMgr

        End Get
    End Property

#End Region

#End Region

#Region "Rendering Controls"


    Private ReadOnly Property IsDateSelectorLinkRequired() As Boolean
        Get
            Return _isDateSeletorLinkRequired
        End Get
    End Property

    ''' <summary>
    ''' Writes the field's main control and everything attached to it. Display name, Field, Table
    ''' and FieldDisplayStyle are captured first because NeedSpecialTextBox, the render methods and
    ''' the validators all read those instance fields. The control is then chosen by
    ''' FieldDisplayStyle. After it come the optional large list selector link, the calendar
    ''' extender for date columns and the validators, and the wrapper table is closed last when a
    ''' special text box opened it.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()


        Dim primaryTagIdIfAny As String = ""

        _isDateSeletorLinkRequired = IsRendersWithDateSelectorLink()

        Dim col As BaseClasses.Data.BaseColumn
        Try

            ' The display name comes from the column unless its name is an expression. For
            ' example, a column named " =Qty*Price" trims to start with "=", so the component's
            ' Name is used instead; with no Name attribute the field keeps whatever value it
            ' already had.
            col = GetColumnObject()
            If Not (IsNothing(col)) Then
                If Not col.Name.Trim.StartsWith("=") Then
                    fieldDisplayName = col.Name
                ElseIf cdfAttributes.IsAttributePresent("Name") Then
                    fieldDisplayName = Me.ComponentName
                End If
            End If

        Catch ex As Exception
            ' Any failure while resolving the column falls back to the component name in the same
            ' way, so a broken schema lookup does not stop rendering.
            If cdfAttributes.IsAttributePresent("Name") Then
                fieldDisplayName = Me.ComponentName
            End If
        End Try

        If cdfAttributes.IsAttributePresent("Field") Then
            field = cdfAttributes.GetAttribute("Field", Nothing)
        End If

        If cdfAttributes.IsAttributePresent("Table") Then
            table = cdfAttributes.GetAttribute("Table", Nothing)
        End If

        If cdfAttributes.IsAttributePresent("FieldDisplayStyle") Then
            fieldType = cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)
        End If

        ' Must come after FieldDisplayStyle is copied into fieldType on the lines above, because
        ' NeedSpecialTextBox compares that field with "TextBox".
        IsSpecialTextBox = NeedSpecialTextBox()

        Dim _requiredRoles As String = ""


        ' The RequiredRoles value has its wrapper tags stripped so only the inner text remains;
        ' for example, "<PRoles><WUG>Admin</WUG></PRoles>" becomes "Admin". The result is only
        ' used when increment/decrement buttons are generated.
        If (cdfAttributes.IsPropertyExists("RequiredRoles".ToString(), True)) Then
            Dim passValue As GalvaVik.Designer.Cdf.PassthroughValue

            passValue = cdfAttributes.GetProperty("RequiredRoles".ToString(), True)

            _requiredRoles = passValue.Value.Replace("<PRoles>", "").Replace("</PRoles>", "")
            _requiredRoles = _requiredRoles.Replace("<WUG>", "").Replace("</WUG>", "")
            _requiredRoles = _requiredRoles.Replace("<SP>", "").Replace("</SP>", "")
            _requiredRoles = _requiredRoles.Replace("<AM>", "").Replace("</AM>", "")
        End If

        Select Case fieldType
            Case "TextBox"

                ' Instantiate RenderTextBox with onChange properties to be nil

                If IsSpecialTextBox Then
                    ' Opens the wrapper table and row. The cell for the text box follows, the
                    ' button cell is opened below, and EndSpecialTextBox closes the last cell, the
                    ' row and the table.
                    BeginSpecialTextBox(uiWriter)
                    ' The script is attached to the onkeyup attribute. RenderTextBox adds it only
                    ' when both name and script are non-empty, so leaving onBlurFunction empty
                    ' yields a text box with no key handler.
                    Dim onBlur As String = "onkeyup"
                    Dim onBlurFunction As String = ""
                    Dim incDecBtns As String = ""
                    ' With buttons disabled by the CDF settings, no handler and no button markup
                    ' are produced, but the two-cell layout is still written.
                    If Not (ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(Me.cdfAttributes, False)) Then
                        onBlurFunction = ""
                        incDecBtns = ""
                    Else
                        ' Credit card dates are tested before general dates, so a column that also
                        ' passes IsFieldDateType takes this branch. When the date format is not
                        ' one the buttons accept, incDecBtns comes back empty and the DateFormat
                        ' handler is not attached either.
                        If IsFieldCreditCardDateType() Then
                            'Get Date inc and dec buttons for creditcard type field
                            incDecBtns = GetIncDecButtonsForDateTextBox(False)
                            If (incDecBtns <> "") Then
                                Dim dateColumn As BaseClasses.Data.BaseColumn = GetColumnObject()
                                ' Builds a client-side call whose last argument is the date
                                ' pattern for the column's format, wrapped in single quotes inside
                                ' the script.
                                onBlurFunction = "DateFormat(this, this.value, event.keyCode, '" + ApplicationFunctions.GetDatePattern(dateColumn, GetDateFormat(dateColumn)) + "')"
                            End If
                        ElseIf IsFieldDateType() Then
                            'Get Date inc and dec buttons for date type
                            incDecBtns = GetIncDecButtonsForDateTextBox()
                            If (incDecBtns <> "") Then
                                Dim dateColumn As BaseClasses.Data.BaseColumn = GetColumnObject()
                                onBlurFunction = "DateFormat(this, this.value, event.keyCode, '" + ApplicationFunctions.GetDatePattern(dateColumn, GetDateFormat(dateColumn)) + "')"
                            End If
                        ElseIf IsFieldCurrencyType() Then
                            'Get Curreny inc and dec buttons 
                            onBlurFunction = "adjustCurrency(this, event.keyCode,'" + ApplicationFunctions.GetCurrencySymbol(Me.cdfAttributes, Me.GetColumnObject()) + "', " + _
                            "'" + ApplicationFunctions.GetCurrencyDecimalSeparator(Me.cdfAttributes, Me.GetColumnObject()) + "', " + _
                            "'" + ApplicationFunctions.IsCurrencySymbolAtEnd(Me.cdfAttributes, Me.GetColumnObject()).ToString + "');"
                            ' The currency handler gets the symbol, the decimal separator and
                            ' whether the symbol trails ("True" or "False" from Boolean.ToString).
                            ' These are the same three values GetIncDecButtonsForCurrencyTextBox
                            ' embeds in the button expression.
                            incDecBtns = GetIncDecButtonsForCurrencyTextBox()
                        Else
                            'Integer and Number Type
                            onBlurFunction = "adjustInteger(this, event.keyCode)"
                            ' Reached for number columns, the remaining case for which
                            ' NeedSpecialTextBox returns True.
                            incDecBtns = GetIncDecButtonsForNumericTextBox()
                        End If
                        ' Roles are appended as an extra quoted argument by rewriting the
                        ' expression's closing ") %>". For example, a tail of ,"","","") %> with
                        ' role Admin becomes ,"","","", "Admin") %>. An empty button string stays
                        ' empty.
                        If (_requiredRoles <> "") Then
                            _requiredRoles = """" + _requiredRoles + """"
                            incDecBtns = incDecBtns.Replace(") %>", ", " + _requiredRoles + ") %>")
                        End If

                    End If

                    ' The text box cell is closed right after the control. The nowrap cell opened
                    ' next holds the buttons and stays open until RenderPrimaryTag closes it after
                    ' any large list selector link.
                    uiWriter.WriteLine("<td style=""padding-right: 5px; vertical-align:top"">")

                    RenderTextBox(onBlur, onBlurFunction)

                    uiWriter.WriteLine("</td>")
                    uiWriter.WriteLine("<td style=""padding-right: 5px; white-space:nowrap;"">")

                    ' Written verbatim; the data-binding expression is evaluated when the
                    ' generated page binds, not by the designer.
                    uiWriter.WriteLine(incDecBtns)

                Else 'Does not Need inc and dec buttons. Just a general date/number textbox
                    RenderTextBox()
                End If


            ' Each display style maps to one renderer. ListBox, DropDownList and RadioButtonList
            ' all go through RenderDropDown with different tag names, and FileDownload reuses the
            ' link button markup.
            Case "Label"
                RenderLabel()

            Case "ListBox"
                RenderListBox()

            Case "Literal"
                RenderLiteral()

            Case "DropDownList"
                RenderDropDown()

            Case "RadioButtonList"
                RenderRadioButtonList()

            Case "FileUpload"
                RenderFileUpload()

            Case "LinkButton"
                RenderLinkButton()

            Case "ImageButton"
                RenderImageButton()

            Case "PushButton"
                RenderPushButton()
            Case "Image"
                RenderImage()

            Case "CheckBox"
                RenderCheckBox()

            Case "FileDownload"
                RenderLinkButton()

            ' An absent FieldDisplayStyle leaves fieldType empty, which renders a text box.
            Case "" 'no field specified to render tag
                RenderTextBox()

            Case Else
                ' Matching is case-sensitive, so any other spelling, such as "textbox", ends here
                ' and aborts the whole render with an exception.
                Throw New ArgumentException("ImlFieldValueComponent.RenderControlTag does not yet support " + fieldType)
        End Select

        If Me.IsRendersWithLargeListSelectorLink Then
            uiWriter.WriteLine()
            RenderStandardLargeListSelectorLink()
        End If

        ' In the special layout this closes the button cell and opens a third cell for the
        ' calendar, which EndSpecialTextBox later closes. Outside that layout the calendar follows
        ' the control directly.
        If IsSpecialTextBox Then
            uiWriter.WriteLine("</td>")
            uiWriter.WriteLine("<td style=""padding-right: 5px"">")
            If IsFieldDateType() Then
                RenderAjaxDateSelectorLink()
            End If
        Else
            If IsFieldDateType() Then
                RenderAjaxDateSelectorLink()
            End If
        End If

        ' The rich text editor renderers set GenerateValidator to False on the component's
        ' attributes before this check runs, so a field that became an editor gets no validators.
        If IsRendersValidatorControls() Then
            RenderStandardRequiredFieldValidator()
            RenderStandardTextBoxMaxLengthValidator()
        End If

        If IsSpecialTextBox Then
            EndSpecialTextBox(uiWriter)
        End If
    End Sub


    ''' <summary>
    ''' Returns an ASP.NET data-binding expression, not HTML; the page evaluates it at run time and
    ''' finds the text box by controlId. The first argument is true on the 2.0 and 3.5 frameworks
    ''' and false otherwise, and the three trailing empty strings fill the currency and date slots.
    ''' </summary>
    Private Function GetIncDecButtonsForNumericTextBox() As String

        If ApplicationFunctions.IsFrameWork20() Or ApplicationFunctions.IsFrameWork35() Then
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, Container.FindControl(""" + Me.controlId + """),""NumberTextBox"","""","""","""") %>"
        Else
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, Container.FindControl(""" + Me.controlId + """),""NumberTextBox"","""","""","""") %>"
        End If

    End Function
    ''' <summary>
    ''' Same expression for currency text boxes, carrying the currency symbol, decimal separator and
    ''' symbol-at-end flag as quoted strings. The column is looked up once per value, three times in
    ''' all.
    ''' </summary>
    Private Function GetIncDecButtonsForCurrencyTextBox() As String
        Dim currencySymbol, currencyDecimalSeparator, currencySymbolAtEnd As String
        currencySymbol = ApplicationFunctions.GetCurrencySymbol(Me.cdfAttributes, Me.GetColumnObject())
        currencyDecimalSeparator = ApplicationFunctions.GetCurrencyDecimalSeparator(Me.cdfAttributes, Me.GetColumnObject())
        currencySymbolAtEnd = ApplicationFunctions.IsCurrencySymbolAtEnd(Me.cdfAttributes, Me.GetColumnObject()).ToString()
        If ApplicationFunctions.IsFrameWork20() Or ApplicationFunctions.IsFrameWork35() Then
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, Container.FindControl(""" + Me.controlId + """),""CurrencyTextBox""," + """" + currencySymbol + """" + ",""" + currencyDecimalSeparator + """,""" + currencySymbolAtEnd + """" + ") %>"
        Else
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, Container.FindControl(""" + Me.controlId + """),""CurrencyTextBox""," + """" + currencySymbol + """" + ",""" + currencyDecimalSeparator + """,""" + currencySymbolAtEnd + """" + ") %>"
        End If
    End Function

    ''' <summary>
    ''' A DataFormat property on the component overrides the column's own display format. Without
    ''' DataFormat the column must not be Nothing, because its ToDisplayStringFormat is read
    ''' directly.
    ''' </summary>
    Private Function GetDateFormat(ByVal col As BaseClasses.Data.BaseColumn) As String
        Dim dateFormat As String = ""
        If cdfAttributes.IsPropertyExists("DataFormat", False) Then
            dateFormat = cdfAttributes.GetPropertyString("DataFormat", False, Nothing)
        Else
            dateFormat = col.ToDisplayStringFormat
        End If
        Return dateFormat
    End Function
    ''' <summary>
    ''' Only the exact short date specifier "d" qualifies for any date column, so "D" or
    ''' "MM/dd/yyyy" return False. For credit card dates "MM/YYYY" is also accepted, compared
    ''' without case, so "mm/yyyy" returns True.
    ''' </summary>
    Private Function IsValidDateFormatForIncDecButtons(ByVal dateFormat As String) As Boolean
        Dim retVal As Boolean = False
        If dateFormat.Equals("d") Then
            'Only the short date format is handled for date type
            retVal = True
        ElseIf IsFieldCreditCardDateType() Then
            If StringUtils.InvariantUCase(dateFormat).Equals(StringUtils.InvariantUCase("MM/YYYY")) Then
                'Only the short date is handled for credit card date type 
                retVal = True
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Accepts only single-character standard .NET date format specifiers, compared
    ''' case-sensitively. A custom pattern such as "MM/dd/yyyy" returns False, and the caller then
    ''' falls back to "d".
    ''' </summary>
    Private Function IsValidDateFormatForAjaxCalendar(ByVal dateFormat As String) As Boolean
        Dim whiteList(), item As String
        Dim retVal As Boolean = False
        whiteList = {"d", "D", "F", "m", "M", "t", "T", "s", "S", "y", "Y"}
        For Each item In whiteList
            If item.Equals(dateFormat) Then
                retVal = True
            End If
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Returns an empty string when IsValidDateFormatForIncDecButtons rejects the format, and
    ''' callers use that to skip the key handler as well. Otherwise the date pattern from
    ''' ApplicationFunctions.GetDatePattern is passed as the fourth argument and the last two slots
    ''' stay empty.
    ''' </summary>
    Private Function GetIncDecButtonsForDateTextBox(Optional ByVal isDateField As Boolean = True) As String
        Dim col As BaseClasses.Data.BaseColumn
        Dim dateFormatString As String
        Dim incDecString As String
        Dim isMMYYYY As Boolean = False
        incDecString = ""
        dateFormatString = ""
        col = GetColumnObject()
        dateFormatString = GetDateFormat(col)

        If IsValidDateFormatForIncDecButtons(dateFormatString) Then
            incDecString = ApplicationFunctions.GetDatePattern(col, dateFormatString)
        Else
            'Will not increment or decrement the value, supports only short patterns
            Return "" 'Not a valid date format, so return nothing.
        End If
        'Get datetextbox type inc and dec buttons 
        If ApplicationFunctions.IsFrameWork20() Or ApplicationFunctions.IsFrameWork35() Then
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, Container.FindControl(""" + Me.controlId + """),""DateTextBox""," + """" + incDecString + """" + ",""""," + """""" + ") %>"
        Else
            Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, Container.FindControl(""" + Me.controlId + """),""DateTextBox""," + """" + incDecString + """" + ",""""," + """""" + ") %>"
        End If
    End Function

    Private Property IsSpecialTextBox() As Boolean
        Get
            Return _isSpecialTextBox
        End Get
        Set(ByVal value As Boolean)
            _isSpecialTextBox = value
        End Set
    End Property

    ''' <summary>
    ''' True only for date, currency or number columns shown as a text box; the style comparison
    ''' ignores case. A field whose column cannot be resolved is never special, since each type
    ''' check returns False for Nothing.
    ''' </summary>
    Private Function NeedSpecialTextBox() As Boolean
        If IsFieldDateType() Or IsFieldCurrencyType() Or IsFieldNumberType() Then
            If StringUtils.InvariantUCase(fieldType).Equals(StringUtils.InvariantUCase("TextBox")) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Opens the wrapper table and row only. The caller writes each td, and EndSpecialTextBox must
    ''' be called afterwards to close the last cell, the row and the table.
    ''' </summary>
    Private Function BeginSpecialTextBox(ByRef uiWriter As BaseClasses.Web.AspxTextWriter)
        uiWriter.WriteLine("<table border=""0"" cellpadding=""0"" cellspacing=""0"">")
        uiWriter.WriteLine("<tr>")
    End Function

    Private Function EndSpecialTextBox(ByRef uiWriter As BaseClasses.Web.AspxTextWriter)
        uiWriter.WriteLine("</td>")
        uiWriter.WriteLine("</tr>")
        uiWriter.WriteLine("</table>")
    End Function

    ''' <summary>
    ''' Decides whether the field qualifies for a rich text editor and writes the matching editor
    ''' tag, falling back to a plain text box. A field qualifies when three things hold: its column
    ''' length exceeds the RTEThreshold setting, the schema manager accepts its data type, and it is
    ''' not a primary key column. The FCKEditor branch is written inline; the other editor types go
    ''' to their own renderers.
    ''' </summary>
    Private Sub RenderEditor(Optional ByVal isMobile As Boolean = False)
        Dim webconfig As WebConfigSettings = New WebConfigSettings()
        Dim isValidDatatype As Boolean
        Try
            Dim colLength As Int32 = 0
            Dim defaultLimit As Int64 = 0
            Try
                ' Val reads only the leading number, so "4000" gives 4000, "10.2" gives 10 after
                ' Fix, and non-numeric text gives 0. A length beyond the Int32 range is clamped to
                ' Int32.MaxValue instead of failing.
                colLength = CInt(Fix(Val(schemaMgr.GetColumnLengthSet(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)))))
            Catch OverEx As OverflowException
                colLength = Int32.MaxValue
            End Try
            Try
                ' CInt limits the threshold to the Int32 range even though it is stored in an
                ' Int64. On overflow it becomes Int64.MaxValue, which no column length can exceed,
                ' so the field then does not qualify.
                defaultLimit = CInt(Fix(Val(ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", isMobile))))
            Catch OverEx As OverflowException
                defaultLimit = Int64.MaxValue
            End Try
            ' The length must be strictly greater: 4000 against a threshold of 255 qualifies,
            ' while 255 against 255 does not. Any other exception in the lookups also marks the
            ' field as not qualifying.
            If colLength > defaultLimit Then
                isValidDatatype = True
                GoTo datatypeSet
            Else
                isValidDatatype = False
            End If
        Catch ex As Exception
            isValidDatatype = False
        End Try
datatypeSet:
        ' Runs on every path, so even a long column is rejected when its type is not accepted for
        ' editors or it is a primary key column. Unlike in RenderTextBox, these calls are not
        ' wrapped in Try here.
        If Not schemaMgr.IsValidDataTypeForRTE(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)) Or schemaMgr.IsPrimaryKeyColumn(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)) Then
            isValidDatatype = False
        End If

        If Me.cdfAttributes.IsPropertyExists("RichTextEditorType", False) Then

            ' And binds tighter than Or, so an explicit "FCKEditor" renders regardless of column
            ' length. "Default" needs both the global default editor to be "FCKEditor" and a
            ' qualifying column. Each ElseIf below follows the same rule for its editor name.
            If Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "FCKEditor" Or _
               Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
               ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "FCKEditor" And _
               isValidDatatype Then

                Dim tempConfig As String = " "
                Dim tempLang As String = ""
                Dim tempLangDir As String = ""
                Dim toolbarHeight As Double
                Dim showValue As Boolean
                Dim strHeight, strWidth As String
                Dim toolbarSet As String = ""

                Dim attToBeAdded As String = ""

                ' The Visible value is compared without case. Anything but "true" hides the
                ' editor, and a missing property makes it visible.
                If Me.cdfAttributes.IsPropertyExists("Visible", False) Then
                    If Me.cdfAttributes.GetPropertyString("Visible", False, Nothing).ToLowerInvariant() = "true" Then
                        attToBeAdded = "Visible=""True"" "
                    Else
                        attToBeAdded = "Visible=""False"" "
                    End If

                Else
                    attToBeAdded = "Visible=""True"" "
                End If

                tempLang = ComponentDefinitionRoutines.getDefaultRTEValue("Language", isMobile).ToString()
                ' Right-to-left languages get a custom configuration path, written into the tag
                ' just before the Visible attribute.
                If ComponentDefinitionRoutines.getDefaultRTEValue("LanguageDirection", isMobile) = "rtl" Then
                    tempLangDir = "CustomConfigurationsPath =""..\fckconfig_rtl.js"" "
                Else
                    tempLangDir = ""
                End If

                ' Making sure the property exists lets the Select below read it without a Nothing
                ' check.
                If (Not (Me.cdfAttributes.IsPropertyExists("RichTextEditorShowToolbar", False))) Then
                    cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Default")
                End If
                ' A value containing "Record" wins even if it also contains "Table". Everything
                ' else, including a missing attribute, is treated as a table, so the table default
                ' sizes apply.
                Dim inside As String
                If (Me.cdfAttributes.IsAttributePresent("InsideControl")) Then
                    If (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
                        inside = "Record"
                    ElseIf (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
                        inside = "Table"
                    Else
                        inside = "Table"
                    End If
                Else
                    inside = "Table"
                End If
                ' Normalises the toolbar setting and writes it back into the attributes. "show"
                ' and "true" become "Yes", "false" and "hide" become "No", and "yes" and "no" stay
                ' as they are. "default" and unknown values take the record or table toolbar
                ' setting, and unknown values are also rewritten to "Default". A setting that does
                ' not parse as a Boolean hides the toolbar.
                Select Case Me.cdfAttributes.GetPropertyString("RichTextEditorShowToolbar", False, Nothing).ToLowerInvariant
                    Case "show"
                        showValue = True
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Yes")

                    Case "yes"
                        showValue = True


                    Case "true"
                        showValue = True
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Yes")


                    Case "false"
                        showValue = False
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "No")


                    Case "hide"
                        showValue = False
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "No")


                    Case "no"
                        showValue = False


                    Case "default"
                        Try
                            Dim showType As String = "False"

                            If inside = "Record" Then
                                showType = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowRecordToolbar", isMobile).ToLowerInvariant
                            Else : showType = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowTableToolbar", isMobile).ToLowerInvariant
                            End If

                            showValue = Boolean.Parse(showType)
                        Catch ex As Exception

                            showValue = False
                        End Try

                    Case Else
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Default")
                        Try
                            Dim showType As String = "False"

                            If inside = "Record" Then
                                showType = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowRecordToolbar", isMobile).ToLowerInvariant
                            Else : showType = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowTableToolbar", isMobile).ToLowerInvariant
                            End If

                            showValue = Boolean.Parse(showType)
                        Catch ex As Exception

                            showValue = False
                        End Try

                End Select


                If Not (Me.cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
                    cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
                End If

                If Not (Me.cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
                    cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
                End If

                ' Keeps a height that is "Default" or parses as a Double, and resets anything else
                ' to "Default". For example, "300" is kept, while "300px", blank or a missing
                ' value become "Default". Width gets the same treatment below.
                strHeight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing)
                If strHeight IsNot Nothing Then
                    If strHeight.Trim = "" Then
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
                    ElseIf strHeight = "Default" Or _
                   Double.TryParse(strHeight, toolbarHeight) Then

                    Else
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
                    End If

                Else
                    cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")

                End If

                strWidth = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing)
                If strWidth IsNot Nothing Then
                    If strWidth.Trim = "" Then
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
                    ElseIf strWidth = "Default" Or _
                    Double.TryParse(strWidth, toolbarHeight) Then
                    Else
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
                    End If
                Else
                    cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
                End If

                ' Turns off validators for this field; RenderPrimaryTag checks this after the
                ' control has been written.
                cdfAttributes.CreateOrUpdatePassthroughAttribute("GenerateValidator", Boolean.FalseString)
                ' WorkArround
                If (inside = "Record") Then
                    Dim recwidth As String
                    recwidth = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

                    ' "Default" resolves to the record-level size settings; explicit numbers are
                    ' used as they stand.
                    If recwidth = "Default" Then
                        recwidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", isMobile)
                    End If
                    Dim recheight As String

                    recheight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

                    If recheight = "Default" Then
                        recheight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", isMobile)
                    End If
                    If (Me.cdfAttributes.IsPropertyExists("RichTextEditorConfigFile", False)) Then
                        ' Replaces the single-space placeholder, so the tag keeps a separator at
                        ' this spot either way.
                        tempConfig = "CustomConfigurationsPath = """ + Me.cdfAttributes.GetPropertyString("RichTextEditorConfigFile", False, Nothing).ToString() + """ "
                    End If
                    Dim heightValue As Integer = 0
                    Dim widthValue As Integer = 0
                    Try
                        ' Val tolerates units, so "400px" gives 400 and "auto" gives 0; values
                        ' outside the Int32 range are clamped.
                        heightValue = CInt(Fix(Val(recheight)))
                    Catch OverEx As OverflowException
                        heightValue = Int32.MaxValue
                    End Try
                    Try
                        widthValue = CInt(Fix(Val(recwidth)))
                    Catch OverEx As OverflowException
                        widthValue = Int32.MaxValue
                    End Try
                    ' Small editors get the compact toolbar. Height 200 and width 300 sum to 500,
                    ' so ToolbarSet "ISTable" is written; 300 and 400 sum to 700 and leave the
                    ' editor's own default toolbar set.
                    If heightValue + widthValue > 599 Then
                        toolbarSet = ""
                    Else
                        toolbarSet = "ToolbarSet = ""ISTable"" "
                    End If
                    ' The ID uses the same control name prefix plus controlId form that other tags
                    ' in this class use to refer to the field's control.
                    uiWriter.Write("<FCKeditorV2:FCKeditor id=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + "Height=""" + recheight + """ " + "Width=""" + recwidth + """ " + tempConfig + _
                                   "ToolbarStartExpanded=""" + showValue.ToString + """ " + toolbarSet + _
                                   "AutoDetectLanguage=""false"" DefaultLanguage =""" + tempLang + """ " + tempLangDir + attToBeAdded + " ></FCKeditorV2:FCKeditor>")

                    ' The register directive declares the tag prefix so the generated page can
                    ' resolve the editor element.
                    uiWriter.AddDirective("<%@ Register TagPrefix=""FCKeditorV2"" Namespace=""FredCK.FCKeditorV2"" Assembly=""FredCK.FCKeditorV2"" %>")
                Else
                    ' Same as the record branch, but "Default" sizes come from the table-level
                    ' settings.
                    Dim tabwidth As String
                    tabwidth = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

                    If tabwidth = "Default" Then
                        tabwidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", isMobile)
                    End If
                    Dim tabheight As String

                    tabheight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

                    If tabheight = "Default" Then
                        tabheight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", isMobile)
                    End If
                    If (Me.cdfAttributes.IsPropertyExists("RichTextEditorConfigFile", False)) Then
                        tempConfig = "CustomConfigurationsPath = """ + Me.cdfAttributes.GetPropertyString("RichTextEditorConfigFile", False, Nothing).ToString() + """ "
                    End If

                    Dim heightValue As Integer = 0
                    Dim widthValue As Integer = 0
                    Try
                        heightValue = CInt(Fix(Val(tabheight)))
                    Catch OverEx As OverflowException
                        heightValue = Int32.MaxValue
                    End Try
                    Try
                        widthValue = CInt(Fix(Val(tabwidth)))
                    Catch OverEx As OverflowException
                        widthValue = Int32.MaxValue
                    End Try
                    If heightValue + widthValue > 599 Then
                        toolbarSet = ""
                    Else
                        toolbarSet = "ToolbarSet = ""ISTable"" "
                    End If

                    uiWriter.Write("<FCKeditorV2:FCKeditor id=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + "Height=""" + tabheight + """ " + "Width=""" + tabwidth + """ " + tempConfig + _
                                   "ToolbarStartExpanded=""" + showValue.ToString + """ " + toolbarSet + _
                                   "AutoDetectLanguage=""false"" DefaultLanguage =""" + tempLang + """ " + tempLangDir + attToBeAdded + " ></FCKeditorV2:FCKeditor>")

                    uiWriter.AddDirective("<%@ Register TagPrefix=""FCKeditorV2"" Namespace=""FredCK.FCKeditorV2"" Assembly=""FredCK.FCKeditorV2"" %>")
                End If

            ElseIf Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "HTML Editor" Or _
                   Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                   ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "HTML Editor" And _
                   isValidDatatype = True Then
                ' Other editor types use the same precedence: an explicit name always wins, while
                ' "Default" needs the matching global setting and a qualifying column.
                RenderHTMLEditor(isMobile)
            ElseIf Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Cute Editor" Or _
                    Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                    ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "Cute Editor" And _
                    isValidDatatype Then
                RenderCuteEditor(isMobile)
            ElseIf Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "CKEditor" Or _
                    Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                    ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "CKEditor" And _
                    isValidDatatype Then
                RenderCKEditor(isMobile)
            Else
                ' Reached when the type names no editor that applies, for example "Default" on a
                ' column below the threshold.
                RenderTextBox()
            End If
        ElseIf Me.cdfAttributes.IsPropertyExists("TextMode", False) Then
            If Me.cdfAttributes.GetPropertyString("TextMode", True, Nothing) = "MultiLine" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorType", "Default")
                If isValidDatatype And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "FCKEditor" Then
                    RenderEditor(isMobile)
                ElseIf isValidDatatype And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "HTML Editor" Then
                    RenderHTMLEditor(isMobile)
                ElseIf isValidDatatype And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "Cute Editor" Then
                    RenderCuteEditor(isMobile)
                ElseIf isValidDatatype And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "CKEditor" Then
                    RenderCKEditor(isMobile)
                Else
                    RenderTextBox()
                End If
            Else
                RenderTextBox()
            End If
        Else
            RenderTextBox()
        End If
    End Sub

    ''' <summary>
    ''' Writes an asp:TextBox, or hands the field to a rich text editor when the license allows it,
    ''' the text box is multi-line and the editor settings match. The optional attribute pair
    ''' carries a client-side handler from the special text box path and is added only when both
    ''' parts are non-empty.
    ''' </summary>
    Private Sub RenderTextBox(Optional ByVal attributeToAdd As String = "", Optional ByVal attributeToAddValue As String = "")
        ' The mobile flag comes from the designer's current page, so this needs the main form and
        ' its block editor to exist; it selects the mobile editor defaults.
        Dim isMobile As Boolean = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.IsMobileLayout()
        Dim isValidDatatype As Boolean
        Try
            Dim colLength As Int32 = 0
            Dim defaultLimit As Int64 = 0
            Try
                ' The eligibility test mirrors RenderEditor: the column length must exceed
                ' RTEThreshold, and the data type and primary key checks below can still reject
                ' the field.
                colLength = CInt(Fix(Val(schemaMgr.GetColumnLengthSet(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)))))
            Catch OverEx As OverflowException
                colLength = Int32.MaxValue
            End Try
            Try
                defaultLimit = CInt(Fix(Val(ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", isMobile))))
            Catch OverEx As OverflowException
                defaultLimit = Int64.MaxValue
            End Try
            If colLength > defaultLimit Then
                isValidDatatype = True
                GoTo datatypeSet
            Else
                isValidDatatype = False
            End If
        Catch ex As Exception
            isValidDatatype = False
        End Try
datatypeSet:
        Try
            ' Wrapped in Try so a schema lookup failure leaves the field as a plain text box
            ' instead of aborting the render.
            If Not schemaMgr.IsValidDataTypeForRTE(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)) Or schemaMgr.IsPrimaryKeyColumn(Me.cdfAttributes.GetAttribute("Table", Nothing), Me.cdfAttributes.GetAttribute("Field", Nothing)) Then
                isValidDatatype = False
            End If
        Catch ex As Exception
            isValidDatatype = False
        End Try
        ' Without the rich text editor license feature the field is never diverted to an editor,
        ' whatever its editor settings.
        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RichTextEditor) Then

            If Me.cdfAttributes.IsPropertyExists("TextMode", False) Then
                If Me.cdfAttributes.GetPropertyString("TextMode", True, Nothing) = "MultiLine" Then
                    If Me.cdfAttributes.IsPropertyExists("RichTextEditorType", False) Then
                        ' Explicit editor names send the field to RenderEditor regardless of
                        ' column length. "Default" needs both the matching global editor and a
                        ' qualifying column, so a "Default" type on a short column falls through
                        ' to a plain text box.
                        If Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "FCKEditor" Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "HTML Editor" Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Cute Editor" Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "CKEditor" Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                        ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "FCKEditor" And _
                        isValidDatatype Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                        ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "HTML Editor" And _
                        isValidDatatype Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                        ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "Cute Editor" And _
                        isValidDatatype Or _
                        Me.cdfAttributes.GetPropertyString("RichTextEditorType", False, Nothing) = "Default" And _
                        ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "CKEditor" And _
                        isValidDatatype Then
                            RenderEditor(isMobile)
                            Exit Sub
                        End If


                    Else
                        ' Records "Default" as the editor type on the component's attributes, a
                        ' change that stays for later reads. It then picks the renderer from the
                        ' global default, but only for a qualifying column. Errors here are
                        ' swallowed and the field becomes a plain text box.
                        cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorType", "Default")
                        Try
                            If isValidDatatype Then
                                If ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "FCKEditor" Then

                                    RenderEditor(isMobile)
                                    Exit Sub
                                ElseIf ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "HTML Editor" Then
                                    RenderHTMLEditor(isMobile)
                                    Exit Sub
                                ElseIf ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "Cute Editor" Then
                                    RenderCuteEditor(isMobile)
                                    Exit Sub
                                ElseIf ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", isMobile) = "CKEditor" Then
                                    RenderCKEditor(isMobile)
                                    Exit Sub
                                End If
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                End If
            End If

        End If

        ' Nothing is written when neither a column definition nor a Field property can be found.
        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ' Columns is defaulted only when the CDF sets it neither directly nor as
        ' "<controlId>:Columns". The width comes from the column definition when a Table attribute
        ' exists. Otherwise, or when the lookup yields Nothing or throws, "25" is used.
        If Not cdfAttributes.IsPropertyExists("Columns", True) AndAlso _
            Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "Columns", True) Then
            Dim vw As String = "25"
            Try
                ' field was captured by RenderPrimaryTag, so a text box rendered before that
                ' method runs looks up an empty column name.
                Dim col As String = field
                Dim tablename As String = Nothing
                If cdfAttributes.IsAttributePresent("Table") Then
                    tablename = cdfAttributes.GetAttribute("Table", Nothing)
                End If
                If Len(tablename) > 0 Then
                    vw = ColumnDefinition.GetDefaultVisibleWidth(tablename, col)
                    If IsNothing(vw) Then
                        vw = "25"
                    End If
                End If
            Catch e As Exception
                ' no width available for Column;
            End Try
            uiWriter.AddAttribute("Columns", vw, False)
        End If

        ' MaxLength uses the same rule as Columns, with the column's default maximum length.
        If Not cdfAttributes.IsPropertyExists("MaxLength", True) AndAlso _
            Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "MaxLength", True) Then
            Dim vw As String = "25"
            Try
                Dim col As String = field
                Dim tablename As String = Nothing
                If cdfAttributes.IsAttributePresent("Table") Then
                    tablename = cdfAttributes.GetAttribute("Table", Nothing)
                End If
                If Len(tablename) > 0 Then
                    ' Returns the default maximum length for the column; Nothing falls back to
                    ' "25", just as for Columns.
                    vw = ColumnDefinition.GetDefaultMaxLength(tablename, col)
                    If IsNothing(vw) Then
                        vw = "25"
                    End If
                End If
            Catch e As Exception
                ' no width available for Column;
            End Try
            uiWriter.AddAttribute("MaxLength", vw, False)
        End If
        ' From the special text box path this adds the onkeyup handler; the plain calls pass
        ' nothing, so no attribute is added.
        If attributeToAdd <> "" AndAlso attributeToAddValue <> "" Then
            uiWriter.AddAttribute(attributeToAdd, attributeToAddValue)
        End If

        ' These designer-only properties are kept off the generated asp:TextBox.
        Dim filteredAttributes As String() = Nothing
        Try
            Dim tempAttributeList As New ArrayList
            tempAttributeList.Add("CaseSensitive")
            tempAttributeList.Add("Fields")
            tempAttributeList.Add("EnableIncrementDecrementButtons")
            tempAttributeList.Add("DateSelectorType")
            tempAttributeList.Add("RichTextEditorType")
            filteredAttributes = DirectCast(tempAttributeList.ToArray(GetType(String)), String())
        Catch ex As Exception

        End Try

        ProcessPrimaryTagPassthroughAttributes(filteredAttributes, Nothing)

        ' Writes the element with every attribute queued on uiWriter since AddIdAndRunat.
        uiWriter.RenderBeginAndEndTags("asp:TextBox", True)
    End Sub

    ''' <summary>
    ''' Writes a custom:HTMLEditor tag inside record controls or a custom:CustomEditor tag inside
    ''' tables. Every CDF property not on CompareExclusionProperty's list is passed through as
    ''' name="value" text. Width and Height fall back to the record or table defaults, and the tag
    ''' prefix is registered against the application's UI namespace.
    ''' </summary>
    Private Sub RenderHTMLEditor(Optional ByVal isMobile As Boolean = False)
        Dim appName As String
        Dim appNameSpace As Object
        Dim appType As SharedUtils.ApplicationProjectType
        Dim type As String
        Dim h As Double
        Dim h1 As String
        Dim EditorSize As String
        Dim Exclusions As List(Of String) = New List(Of String)
        Dim excludedProperties As String = ""
        Dim passVal As GalvaVik.Designer.Cdf.PassthroughValue

        If Not IsNothing(cdfAttributes) Then

            Dim tempList As IDictionary = cdfAttributes.GetSortedProperties

            For Each item As DictionaryEntry In tempList
                Dim PropertyName As String

                Dim PropertyValue As String
                Dim CompareExclusionPropertyResult As Boolean
                ' Property values are resolved before being written, so the tag carries the
                ' resolved value rather than the raw passthrough value.
                PropertyValue = CommonUtils.GetResolvedValue(CType(item.Value, GalvaVik.Designer.Cdf.PassthroughValue), False)
                PropertyName = CType(item.Key, String)
                CompareExclusionPropertyResult = True
                ' CssClass is also on CompareExclusionProperty's list, so both branches leave it
                ' off the tag.
                Select Case PropertyName
                    Case "CssClass"
                        If Not (PropertyValue.Equals("field_input")) Then
                            CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)
                        Else
                            CompareExclusionPropertyResult = True
                        End If
                    Case Else
                        CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)

                End Select
                ' Despite its name, Exclusions collects the properties that are written into the
                ' tag, quoted as name="value".
                If Not (CompareExclusionPropertyResult) Then
                    Exclusions.Add(PropertyName + "=""" + PropertyValue + """")


                End If
            Next
        End If

        If Exclusions.Count > 0 Then

            ' ArrayToString puts a space before each pair, giving text such as ` A="1" B="2"` that
            ' follows runat="server" directly.
            excludedProperties = ArrayToString(Exclusions.ToArray())

        End If
        Dim insideControl As String
        If (Me.cdfAttributes.IsAttributePresent("InsideControl")) Then
            If (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
                insideControl = "Record"
            ElseIf (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
                insideControl = "Table"
            Else
                insideControl = "Table"
            End If
        Else
            insideControl = "Table"
        End If
        If cdfAttributes.IsPropertyExists("RichTextEditorWidth", False) Then
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
        End If

        If cdfAttributes.IsPropertyExists("RichTextEditorHeight", False) Then
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
        End If
        ' Width and Height, not the RichTextEditor* properties, size this editor; missing ones are
        ' filled with the record or table defaults.
        If Not (cdfAttributes.IsPropertyExists("Width", False)) Then
            If insideControl = "Record" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", isMobile)
            Else
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", isMobile)
            End If

            cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", EditorSize)
        End If
        If Not (cdfAttributes.IsPropertyExists("Height", False)) Then
            If insideControl = "Record" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", isMobile)
            Else
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", isMobile)
            End If

            cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", EditorSize)
        End If
        h1 = cdfAttributes.GetPropertyString("Height", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else
                cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", h1)
        End If

        h1 = cdfAttributes.GetPropertyString("Width", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else
                cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", h1)
        End If
        cdfAttributes.CreateOrUpdatePassthroughAttribute("GenerateValidator", Boolean.FalseString)

        ' "Web Site" projects register the namespace without an assembly name; any other
        ' application type names the application assembly.
        type = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", False)
        appType = SharedUtils.GetAppTypeNum(type)
        appName = ApplicationFunctions.GetApplicationName()
        appNameSpace = ApplicationFunctions.GetApplicationNamespace()
        If insideControl = "Record" Then
            EditorSize = Me.cdfAttributes.GetPropertyString("Width", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("Height", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", isMobile)
            End If
            ' AutoFocus is not on CompareExclusionProperty's list, so when it is set it can reach
            ' the tag through the passed-through properties. When it is not set, AutoFocus="False"
            ' is written explicitly.
            If cdfAttributes.IsPropertyExists("AutoFocus", False) Then
                uiWriter.Write("<custom:HTMLEditor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")

            Else
                uiWriter.Write("<custom:HTMLEditor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ AutoFocus=""False""  />")
            End If


            If type.Equals("Web Site") Then
                uiWriter.AddDirective("<%@ Register Namespace=""" + appNameSpace + ".UI"" " + "TagPrefix=""custom"" %>")
            Else
                uiWriter.AddDirective("<%@ Register Assembly=""" + appName + """" + " Namespace=""" + appNameSpace + ".UI"" " + "TagPrefix=""custom"" %>")
            End If
        Else
            EditorSize = Me.cdfAttributes.GetPropertyString("Width", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("Height", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", isMobile)
            End If
            If cdfAttributes.IsPropertyExists("AutoFocus", False) Then
                uiWriter.Write("<custom:CustomEditor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")
            Else
                uiWriter.Write("<custom:CustomEditor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ AutoFocus=""False""  />")
            End If


            If type.Equals("Web Site") Then
                uiWriter.AddDirective("<%@ Register Namespace=""" + appNameSpace + ".UI"" " + "TagPrefix=""custom"" %>")
            Else
                uiWriter.AddDirective("<%@ Register Assembly=""" + appName + """" + " Namespace=""" + appNameSpace + ".UI"" " + "TagPrefix=""custom"" %>")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a CE:Editor tag sized from RichTextEditorWidth and RichTextEditorHeight and registers
    ''' the CuteEditor assembly. "Default" sizes resolve to the record or table defaults. The tag
    ''' itself carries only ID, runat, Height and Width.
    ''' </summary>
    Private Sub RenderCuteEditor(Optional ByVal isMobile As Boolean = False)
        Dim appName As String
        Dim appNameSpace As Object
        Dim appType As SharedUtils.ApplicationProjectType
        Dim type As String
        Dim h As Double
        Dim h1 As String
        Dim Exclusions As List(Of String) = New List(Of String)
        Dim excludedProperties As String = ""
        Dim passVal As GalvaVik.Designer.Cdf.PassthroughValue
        Dim EditorSize As String
        If Not IsNothing(cdfAttributes) Then

            Dim tempList As IDictionary = cdfAttributes.GetSortedProperties

            For Each item As DictionaryEntry In tempList
                Dim PropertyName As String

                Dim PropertyValue As String
                Dim CompareExclusionPropertyResult As Boolean

                PropertyValue = CommonUtils.GetResolvedValue(CType(item.Value, GalvaVik.Designer.Cdf.PassthroughValue), False)

                PropertyName = CType(item.Key, String)
                CompareExclusionPropertyResult = True
                Select Case PropertyName
                    Case "CssClass"
                        If Not (PropertyValue.Equals("field_input")) Then
                            CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)
                        Else
                            CompareExclusionPropertyResult = True
                        End If
                    Case Else
                        CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)

                End Select
                If Not (CompareExclusionPropertyResult) Then
                    Exclusions.Add(PropertyName + "=""" + PropertyValue + """")

                End If
            Next
        End If

        If Exclusions.Count > 0 Then

            excludedProperties = ArrayToString(Exclusions.ToArray())

        End If
        Dim insideControl As String
        If (Me.cdfAttributes.IsAttributePresent("InsideControl")) Then
            If (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
                insideControl = "Record"
            ElseIf (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
                insideControl = "Table"
            Else
                insideControl = "Table"
            End If
        Else
            insideControl = "Table"
        End If
        ' RTE Global Settings

        If Not (cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
            ' Missing size properties are created as "Default" so that the later
            ' GetPropertyString(...).ToString() calls have a value to read.
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
        End If

        If Not (cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
        End If

        h1 = cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else

                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
        End If

        h1 = cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else

                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
        End If

        ' As with the other editors, validators are turned off for this field before
        ' RenderPrimaryTag checks GenerateValidator.
        cdfAttributes.CreateOrUpdatePassthroughAttribute("GenerateValidator", Boolean.FalseString)


        type = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", False)
        appType = SharedUtils.GetAppTypeNum(type)
        appName = ApplicationFunctions.GetApplicationName()
        appNameSpace = ApplicationFunctions.GetApplicationNamespace()

        ' Inside record controls "Default" maps to the record sizes; otherwise it maps to the
        ' table sizes.
        If insideControl = "Record" Then
            EditorSize = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", isMobile)
            End If

            uiWriter.Write("<CE:Editor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server""  " + "Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")
            If type.Equals("Web Site") Then

                uiWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" + "TagPrefix=""CE""  Assembly=""CuteEditor"" %>")
            Else

                uiWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" + "TagPrefix=""CE""  Assembly=""CuteEditor"" %>")
            End If
        Else
            EditorSize = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", isMobile)
            End If
            uiWriter.Write("<CE:Editor ID=""" + GetControlNamePrefix() + controlId + """ runat=""server""  " + "Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")
            If type.Equals("Web Site") Then

                uiWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" + "TagPrefix=""CE""  Assembly=""CuteEditor"" %>")
            Else

                uiWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" + "TagPrefix=""CE""  Assembly=""CuteEditor"" %>")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a CKEditor:CKEditorControl tag that, unlike the CE:Editor tag, also carries the
    ''' passed-through CDF properties. Sizing follows RichTextEditorWidth and RichTextEditorHeight,
    ''' with "Default" mapped to the record or table settings.
    ''' </summary>
    Private Sub RenderCKEditor(Optional ByVal isMobile As Boolean = False)
        Dim appName As String
        Dim appNameSpace As Object
        Dim appType As SharedUtils.ApplicationProjectType
        Dim type As String
        Dim h As Double
        Dim h1 As String
        Dim EditorSize As String
        Dim Exclusions As List(Of String) = New List(Of String)
        Dim excludedProperties As String = ""
        Dim passVal As GalvaVik.Designer.Cdf.PassthroughValue

        If Not IsNothing(cdfAttributes) Then

            Dim tempList As IDictionary = cdfAttributes.GetSortedProperties

            For Each item As DictionaryEntry In tempList
                Dim PropertyName As String

                Dim PropertyValue As String
                Dim CompareExclusionPropertyResult As Boolean

                PropertyValue = CommonUtils.GetResolvedValue(CType(item.Value, GalvaVik.Designer.Cdf.PassthroughValue), False)

                PropertyName = CType(item.Key, String)
                CompareExclusionPropertyResult = True
                Select Case PropertyName
                    Case "CssClass"
                        If Not (PropertyValue.Equals("field_input")) Then
                            CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)
                        Else
                            CompareExclusionPropertyResult = True
                        End If
                    Case Else
                        CompareExclusionPropertyResult = CompareExclusionProperty(PropertyName)

                End Select
                If Not (CompareExclusionPropertyResult) Then

                    Exclusions.Add(PropertyName + "=""" + PropertyValue + """")

                End If
            Next
        End If

        If Exclusions.Count > 0 Then

            excludedProperties = ArrayToString(Exclusions.ToArray())

        End If
        Dim insideControl As String
        If (Me.cdfAttributes.IsAttributePresent("InsideControl")) Then
            If (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
                insideControl = "Record"
            ElseIf (Me.cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
                insideControl = "Table"
            Else
                insideControl = "Table"
            End If
        Else
            insideControl = "Table"
        End If
        ' RTE Global Settings

        If Not (cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")

        End If

        If Not (cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")

        End If

        h1 = cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", h1)
        End If

        h1 = cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing)
        If h1 IsNot Nothing Then
            If h1.Trim = "" Then
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
            ElseIf h1 = "Default" Or _
            Not Double.TryParse(h1, h) Then
            Else
                cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
            End If
        Else
            cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", h1)
        End If


        cdfAttributes.CreateOrUpdatePassthroughAttribute("GenerateValidator", Boolean.FalseString)

        type = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", False)
        appType = SharedUtils.GetAppTypeNum(type)
        appName = ApplicationFunctions.GetApplicationName()
        appNameSpace = ApplicationFunctions.GetApplicationNamespace()

        If insideControl = "Record" Then

            EditorSize = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", isMobile)
            End If
            uiWriter.Write("<CKEditor:CKEditorControl ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")
            ' Registers the CKEditor.NET assembly and namespace under the CKEditor tag prefix used
            ' in the tag above.
            uiWriter.AddDirective("<%@ Register Assembly= ""CKEditor.NET""" + "Namespace=""CKEditor.NET""" + "TagPrefix=""CKEditor""%>")


        Else

            EditorSize = Me.cdfAttributes.GetPropertyString("RichTextEditorWidth", False, Nothing).ToString()

            If EditorSize = "Default" Then
                EditorSize = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", isMobile)
            End If
            Dim EditorHeight As String

            EditorHeight = Me.cdfAttributes.GetPropertyString("RichTextEditorHeight", False, Nothing).ToString()

            If EditorHeight = "Default" Then
                EditorHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", isMobile)
            End If

            uiWriter.Write("<CKEditor:CKEditorControl ID=""" + GetControlNamePrefix() + controlId + """ runat=""server"" " + _
                               excludedProperties + " Height=""" + EditorHeight + """ " + "Width=""" + EditorSize + """ />")
            uiWriter.AddDirective("<%@ Register Assembly= ""CKEditor.NET""" + "Namespace=""CKEditor.NET""" + "TagPrefix=""CKEditor""%>")

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the property must not be copied onto an editor tag. The match is exact and
    ''' case-sensitive, so "Width" is excluded while "width" returns False and is passed through.
    ''' Prefixed names such as "RequiredFieldValidator:Text" match only as written.
    ''' </summary>
    Public Function CompareExclusionProperty(ByRef propertyName As String) As Boolean
        Dim cssFxColor As String
        Dim cssValColor As String
        Dim cssCaptionColor As String
        Dim ValSep As String
        Dim tempValue As Boolean

        Dim exclusionList As String() = {"Columns", "RequiredFieldValidator:Enabled", _
        "RequiredFieldValidator:Text", _
        "EnableIncrementDecrementButtons", "GenerateValidator", "InternalUse:DataSource", "RichTextEditorHeight", "RichTextEditorWidth", "RichTextEditorType", _
        "Rows", "TextMode", "CssClass", "Height", "Width"}

        If exclusionList.Contains(propertyName) Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Joins the items with a space before each one, so {"A", "B"} gives " A B" and an empty array
    ''' gives "". Each element is read as a String.
    ''' </summary>
    Public Function ArrayToString(ByVal propertyList As Array) As String
        Dim tempPropertyList As String = ""
        Dim temp As String


        For Each temp In propertyList
            tempPropertyList = tempPropertyList + " " + temp

        Next
        Return tempPropertyList
    End Function

    ''' <summary>
    ''' True only for the Enterprise product level reported by LicenseFeatures.
    ''' </summary>
    Private Function IsEnterpriseEdition() As Boolean

        If LicenseFeatures.GetProductLevel() = LicenseFeatures.Levels.Enterprise Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the pattern of the simple renderers: skip when no field can be resolved, add ID and
    ''' runat, copy the passthrough properties except Text, then write the self-closed element.
    ''' </summary>
    Private Sub RenderLabel()

        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:Label", True)
    End Sub

    Private Sub RenderLiteral()

        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:Literal", True)
    End Sub

    Private Sub RenderImage()
        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:Image", True)
    End Sub

    Private Sub RenderDropDown(ByVal baseClassControlType As String)


        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        Select Case baseClassControlType
            Case "RadioButtonList"
                ' RadioButtonList defaults to RepeatLayout="Flow" unless the CDF sets it directly
                ' or as "<controlId>:RepeatLayout".
                If Not cdfAttributes.IsPropertyExists("RepeatLayout", True) AndAlso _
                   Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "RepeatLayout", True) Then
                    uiWriter.AddAttribute("RepeatLayout", "Flow", False)
                End If
        End Select

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        ' A missing AutoGenerateItems attribute means True; a non-Boolean value makes
        ' Boolean.Parse throw.
        Dim autoGenerateItems As Boolean = IsAutoGenerateItems()

        If autoGenerateItems Then
            uiWriter.RenderBeginAndEndTags("asp:" + baseClassControlType, True)
        Else

            ' The begin tag is written open so the items can be nested inside it. The indent is
            ' raised for the items and lowered again before the end tag.
            uiWriter.RenderBeginTag("asp:" + baseClassControlType, True)
            uiWriter.Indent += 1

            Dim fvEnumPropList As ArrayList = InstanceDefinition.GetFVEnumerations(Me.ComponentName)

            ' When the enumeration list is Nothing, the element is written with no items.
            If fvEnumPropList IsNot Nothing Then

                For Each enumEntry As DictionaryEntry In fvEnumPropList
                    Dim value As String = CStr(enumEntry.Key)
                    Dim text As String = CStr(enumEntry.Value)

                    uiWriter.AddAttribute("Value", value)
                    ' Text is written only when it differs from the value. Key "1" with text "One"
                    ' gives Value="1" Text="One", while "Red"/"Red" gives only Value="Red".
                    If value <> text Then
                        uiWriter.AddAttribute("Text", text)
                    End If

                    uiWriter.RenderBeginAndEndTags("asp:ListItem", True)
                Next

            End If

            uiWriter.Indent -= 1
            uiWriter.RenderEndTag(True)

        End If

        Dim genValidator As Boolean = True
        If cdfAttributes.IsPropertyExists("GenerateValidator", True) Then
            Try
                genValidator = Boolean.Parse(Me.cdfAttributes.GetPropertyString("GenerateValidator", True, Nothing))
            Catch ex As Exception

            End Try

        End If

    End Sub
    Private Sub RenderDropDown()
        RenderDropDown("DropDownList")
    End Sub

    Private Sub RenderRadioButtonList()
        RenderDropDown("RadioButtonList")
    End Sub

    Private Sub RenderListBox()
        RenderDropDown("ListBox")
    End Sub

    ''' <summary>
    ''' Text and Field are both kept off the passthrough attributes. Framework 1.1 projects use the
    ''' BaseClasses:FileUpload element instead of asp:FileUpload.
    ''' </summary>
    Private Sub RenderFileUpload()

        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        Dim fieldName = Me.cdfAttributes.IsAttributePresent("Field")

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text", "Field"}), Nothing)
        Dim openString As String = "asp:"
        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_1 Then
            openString = "BaseClasses:"
        End If

        uiWriter.RenderBeginAndEndTags(openString + "FileUpload", True)

    End Sub

    Private Sub RenderLinkButton()


        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)


        ' Link buttons default to CommandName="Redirect" unless the CDF sets it directly or as
        ' "<controlId>:CommandName". RedirectURL is kept off the tag.
        If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso _
          Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "CommandName", True) Then
            uiWriter.AddAttribute("CommandName", "Redirect", False)
        End If

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text", "RedirectURL"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:LinkButton", True)


    End Sub

    Private Sub RenderPushButton()


        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ' Push buttons get the same CommandName default as link buttons, but RedirectURL is not
        ' excluded here.
        If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso _
          Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "CommandName", True) Then
            uiWriter.AddAttribute("CommandName", "Redirect", False)
        End If

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:Button", True)


    End Sub

    Private Sub RenderImageButton()


        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso _
          Not cdfAttributes.IsPropertyExists(Me.controlId + ":" + "CommandName", True) Then
            uiWriter.AddAttribute("CommandName", "Redirect", False)
        End If

        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:ImageButton", True)

    End Sub

    Private Sub RenderCheckBox()

        If ShouldSkipGeneration() Then
            WarnThatPartiallyBoundFVIsBeingSkipped()
            Return
        End If

        AddIdAndRunat(controlId)

        ' The value-mapping properties for the checked and unchecked states are kept off the
        ' asp:CheckBox.
        ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text", _
                                                                 "CheckedValue", _
                                                                 "TreatOtherValuesasChecked", _
                                                                 "UncheckedValue"}), Nothing)

        uiWriter.RenderBeginAndEndTags("asp:CheckBox", True)

    End Sub

    ''' <summary>
    ''' Writes the ValSep:Text property before each validator, or a non-breaking space when it is
    ''' not set.
    ''' </summary>
    Private Sub RenderStandardValidatorSeparator()
        Dim validatorSeparatorText As String

        If Not cdfAttributes.IsPropertyExists("ValSep:Text", True) Then
            validatorSeparatorText = "&nbsp;"
        Else
            validatorSeparatorText = cdfAttributes.GetPropertyString("ValSep:Text", True, Nothing)
        End If

        uiWriter.Write(validatorSeparatorText)

    End Sub

    ''' <summary>
    ''' Writes an asp:RequiredFieldValidator only for drop-down lists, text boxes, file uploads and
    ''' radio button lists. It also requires "&lt;controlId&gt;RequiredFieldValidator:Enabled" to be
    ''' present and not "FALSE" in any case. File uploads additionally need the 2.0 or 3.5
    ''' framework.
    ''' </summary>
    Private Sub RenderStandardRequiredFieldValidator()
        Select Case fieldType
            Case "DropDownList", "TextBox", "FileUpload", "RadioButtonList"

                If StringUtils.InvariantUCase(fieldType).Equals(StringUtils.InvariantUCase("FileUpload")) Then
                    ' Make File Upload control point to another page 

                    ' Rendering the required field validator for FileUpload control only if the framework is 2.0 or 3.5
                    If Not (ApplicationFunctions.IsFrameWork20()) AndAlso Not (ApplicationFunctions.IsFrameWork35()) Then
                        Exit Sub
                    End If
                End If

                Dim requiredFieldValidatorId As String = GetRequiredFieldValidatorId()

                ' Unlike for the max length validator, a missing Enabled property means no
                ' required-field validator.
                If Not cdfAttributes.IsPropertyExists(requiredFieldValidatorId + ":" + "Enabled", True) Then
                    Return
                End If

                If StringUtils.InvariantUCase(cdfAttributes.GetPropertyString(requiredFieldValidatorId + ":" + "Enabled", True, Nothing)) = "FALSE" Then
                    Return
                End If
                Dim reqFieldVal As String()
                RenderStandardValidatorSeparator()

                AddIdAndRunat(requiredFieldValidatorId)

                uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() + Me.controlId, False)

                Dim _errorMessage As String
                ' Without an explicit ErrorMessage the localized "Val:ValueIsRequired" text is
                ' used, with FieldName replaced by fieldDisplayName, so RenderPrimaryTag must have
                ' set the display name first.
                If Not cdfAttributes.IsPropertyExists(requiredFieldValidatorId + ":" + "ErrorMessage", True) Then
                    Dim replacements As New Hashtable

                    replacements.Add("FieldName", fieldDisplayName)
                    _errorMessage = G10NRoutines.GetLocalizedString("Val:ValueIsRequired", replacements)

                    uiWriter.AddAttribute("ErrorMessage", _errorMessage, True)
                    uiWriter.WriteLine()
                End If

                ' When the validator has its own Text property, the Exclusions list is used;
                ' otherwise Text is also excluded.
                If cdfAttributes.IsPropertyExists(requiredFieldValidatorId + ":" + "Text", True) Then
                    reqFieldVal = Exclusions
                Else
                    reqFieldVal = GetFinalExlusions(New String() {"Text"})
                End If

                ProcessPassthroughAttributes(requiredFieldValidatorId, reqFieldVal, Nothing)

                uiWriter.RenderBeginAndEndTags("asp:RequiredFieldValidator", False)

        End Select

    End Sub

    ''' <summary>
    ''' The max length validator is written for every TextBox field unless its Enabled property is
    ''' "FALSE" in any case; a missing property counts as enabled. Its default error message uses
    ''' "Val:ValueTooLong" with the field's display name.
    ''' </summary>
    Private Sub RenderStandardTextBoxMaxLengthValidator()
        If fieldType <> "TextBox" Then
            Return
        End If

        Dim validatorId As String = GetTextBoxMaxLengthValidatorId()

        If cdfAttributes.IsPropertyExists(validatorId + ":" + "Enabled", True) Then
            If StringUtils.InvariantUCase(cdfAttributes.GetPropertyString(validatorId + ":" + "Enabled", True, Nothing)) = "FALSE" Then
                Return

            End If
        End If

        RenderStandardValidatorSeparator()

        AddIdAndRunat(validatorId)

        uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() + Me.controlId, False)

        If Not cdfAttributes.IsPropertyExists(validatorId + ":" + "ErrorMessage", True) Then
            Dim replacements As New Hashtable

            replacements.Add("FieldName", fieldDisplayName)

            Dim _errorMessage As String = G10NRoutines.GetLocalizedString("Val:ValueTooLong", replacements)

            uiWriter.AddAttribute("ErrorMessage", _errorMessage, True)
            uiWriter.WriteLine()
        End If

        ProcessPassthroughAttributes(validatorId, GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("BaseClasses:TextBoxMaxLengthValidator", False)
    End Sub


    ''' <summary>
    ''' Writes a Selectors:FvLlsHyperLink that updates the drop-down. It carries a localized Text
    ''' ("more" when the resource is empty), an optional MinListItems threshold and the control's
    ''' hidden state. Its Table, Field and DisplayField attributes tell the link which records to
    ''' fetch and which column to show.
    ''' </summary>
    Private Sub RenderStandardLargeListSelectorLink()
        Dim largeListSelectorLinkId As String = GetLargeListSelectorLinkId()
        AddIdAndRunat(largeListSelectorLinkId)

        uiWriter.AddAttribute("ControlToUpdate", Me.GetControlNamePrefix() + controlId, False)


        If Not cdfAttributes.IsPropertyExists(largeListSelectorLinkId + ":" + "Text", True) Then
            Dim temptext As String = G10NRoutines.GetLocalizedString("LLS:Text", New Hashtable)
            If Len(temptext) < 1 Then
                temptext = "more"
            End If
            uiWriter.AddAttribute("Text", temptext, True)
        End If

        Dim minimumListItemThreshold As String

        ' "Default" in any case is replaced by the site's LargeListSelectorThreshold option; any
        ' other value is written as given.
        If cdfAttributes.IsPropertyExists("MinListItems", True) Then
            minimumListItemThreshold = cdfAttributes.GetPropertyString("MinListItems", False, Nothing)
            If String.Equals(StringUtils.InvariantUCase(minimumListItemThreshold), "DEFAULT") Then
                minimumListItemThreshold = CStr(AppInfoSettings.Current.GetOptionValue("LargeListSelectorThreshold", "GeneralAppOptions/WebPageOptions/LargeListSelectorControls", False))
            Else
                minimumListItemThreshold = cdfAttributes.GetPropertyString("MinListItems", False, Nothing)
            End If
            uiWriter.AddAttribute("MinListItems", minimumListItemThreshold, False)
        End If

        Dim visibleExists As Boolean = False

        ' When the link has no Visible property of its own, it follows the control's. Only a
        ' "false" value, in any case, hides the link; "true" or other values add nothing.
        If Not cdfAttributes.IsPropertyExists(largeListSelectorLinkId + ":Visible", True) Then
            Dim visibleValue As String
            Dim visibleValueLC As String

            If cdfAttributes.IsPropertyExists("Visible", True) Then
                visibleValue = cdfAttributes.GetPropertyString("Visible", True, Nothing)
            ElseIf cdfAttributes.IsPropertyExists(controlId + ":Visible", True) Then
                visibleValue = cdfAttributes.GetPropertyString(controlId + ":Visible", True, Nothing)
            End If

            If Not IsNothing(visibleValue) Then
                visibleValueLC = StringUtils.InvariantLCase(visibleValue)
                Select Case visibleValueLC
                    Case "true"
                    Case "false"
                        uiWriter.AddAttribute("Visible", "False", False)
                End Select
            End If
        End If


        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()
        If column IsNot Nothing Then
            'Add the table and field attributes with their values
            ' these attributes will later be used by the control to set   
            ' their control properties appropriately. The'll determine 
            ' how much to show etc.
            If column.IsNonCompositeForeignKeyElement Then
                ' For a foreign key the link points at the parent table and parent column.
                ' DisplayField is chosen in order of preference: first the URL-encoded display
                ' expression, when it starts with "=" and display-as is applied, then the first
                ' display column, then the parent column itself.
                Dim fk As BaseClasses.Data.ForeignKey = column.TableDefinition.GetForeignKey(column)
                uiWriter.AddAttribute("Table", TableNamingManager.GetTableCodeNameFromTableUniqueName(fk.PrimaryKeyTableDefinition.Name), False)
                uiWriter.AddAttribute("Field", fk.GetParentColumn(column).UniqueName, False)
                ' Handle lengthy expression
                If fk.PrimaryKeyDisplayColumns.Trim.StartsWith("=") And fk.IsApplyDisplayAs Then
                    ' URL encoding keeps characters such as "=", spaces and quotes from breaking
                    ' the attribute value.
                    uiWriter.AddAttribute("DisplayField", System.Web.HttpUtility.UrlEncode(fk.PrimaryKeyDisplayColumns), False)
                Else
                    If fk.GetPrimaryKeyDisplayColumns IsNot Nothing AndAlso fk.GetPrimaryKeyDisplayColumns.Length > 0 AndAlso fk.IsApplyDisplayAs Then
                        uiWriter.AddAttribute("DisplayField", fk.GetPrimaryKeyDisplayColumns(0).UniqueName, False)
                    Else
                        uiWriter.AddAttribute("DisplayField", fk.GetParentColumn(column).UniqueName, False)
                    End If
                End If

            Else
                ' A plain column points at its own table and column.
                uiWriter.AddAttribute("Table", TableNamingManager.GetTableCodeNameFromTableUniqueName(column.TableDefinition.Name), False)
                uiWriter.AddAttribute("Field", column.UniqueName, False)
            End If
        End If

        ProcessPassthroughAttributes(largeListSelectorLinkId, GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("Selectors:FvLlsHyperLink", False)

    End Sub


    ''' <summary>
    ''' Writes an AJAX calendar extender for a date text box. Nothing is written for framework 1.0
    ''' or 1.1, for other display styles, for a disabled control, or when DateSelectorType is absent
    ''' or resolves to none. "calendarwithbutton", and "default" when the site option is "Calendar
    ''' with button", also write an image button that opens the calendar.
    ''' </summary>
    Private Sub RenderAjaxDateSelectorLink()
        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
            'Do nothing
        ElseIf AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_1 Then
            Return
        Else

            Dim textBoxControlType As String = Me.cdfAttributes.GetAttribute("FieldDisplayStyle", "")
            Select Case textBoxControlType
                Case "TextBox"


                    Dim dateSelectorLinkId As String = GetAjaxDateSelectorLinkId()
                    Dim standardDateSelectorLinkId As String = GetDateSelectorLinkId()
                    Dim imageButtonId As String = GetAjaxDateSelectorImageButtonId()
                    Dim imageRequired As Boolean = False
                    Dim dateFormatForAjaxCalendar As String = "d"

                    Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()

                    Dim isEnabled As Boolean = True
                    If cdfAttributes.IsPropertyExists("Enabled", True) Then
                        If StringUtils.InvariantLCase(cdfAttributes.GetPropertyString("Enabled", True, Nothing)) = "false" Then
                            isEnabled = False
                        End If
                    End If


                    If isEnabled = True Then
                        ' A DateSelectorType value other than none, calendarwithbutton or default
                        ' still gets the extender, just without a popup button.
                        If cdfAttributes.IsPropertyExists("DateSelectorType", True) Then
                            Dim dateSelectorType As String = cdfAttributes.GetPropertyString("DateSelectorType", True, Nothing)

                            If Not IsNothing(dateSelectorType) Then
                                Select Case StringUtils.InvariantLCase(dateSelectorType)
                                    Case "none"
                                        Return
                                    Case "calendarwithbutton"
                                        ' Creates an image button whose click pops up the calendar
                                        uiWriter.WriteBeginTag("asp:ImageButton")
                                        uiWriter.WriteAttribute("runat", "server")
                                        uiWriter.WriteAttribute("ID", imageButtonId)
                                        uiWriter.WriteAttribute("ImageUrl", "~/Images/DateSelector.gif")
                                        uiWriter.WriteAttribute("CausesValidation", "false")
                                        uiWriter.WriteLine(">"c)
                                        uiWriter.WriteEndTag("asp:ImageButton")
                                        ' imageRequired ties the extender to this button through
                                        ' PopupButtonID below.
                                        imageRequired = True

                                    Case "default"

                                        Dim calendarType As String
                                        calendarType = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False))
                                        If calendarType = "Calendar with button" Then
                                            uiWriter.WriteBeginTag("asp:ImageButton")
                                            uiWriter.WriteAttribute("runat", "server")
                                            uiWriter.WriteAttribute("ID", imageButtonId)
                                            uiWriter.WriteAttribute("ImageUrl", "~/Images/DateSelector.gif")
                                            uiWriter.WriteAttribute("CausesValidation", "false")
                                            uiWriter.WriteLine(">"c)
                                            uiWriter.WriteEndTag("asp:ImageButton")
                                            imageRequired = True

                                        ElseIf calendarType = "None" Then
                                            Return
                                        End If

                                End Select

                            End If

                            uiWriter.WriteBeginTag("Selectors:CalendarExtendarClass")
                            uiWriter.WriteAttribute("runat", "server")
                            uiWriter.WriteAttribute("ID", dateSelectorLinkId)
                            ' TargetControlID uses the prefixed control name so it matches the
                            ' text box ID.
                            uiWriter.WriteAttribute("TargetControlID", GetControlNamePrefix() + controlId)
                            uiWriter.WriteAttribute("CssClass", "MyCalendar")
                            If imageRequired Then
                                uiWriter.WriteAttribute("PopupButtonID", imageButtonId)
                            End If


                            ' Lower-case "mm" is turned into "MM" before the whitelist check, and
                            ' anything not on the list becomes "d". For example, "D" is kept,
                            ' while "dd/mm/yyyy" becomes "d".
                            dateFormatForAjaxCalendar = GetDateFormat(column).Replace("mm", "MM")
                            If Not IsValidDateFormatForAjaxCalendar(dateFormatForAjaxCalendar) Then
                                dateFormatForAjaxCalendar = "d"
                            End If
                            uiWriter.WriteAttribute("Format", dateFormatForAjaxCalendar)
                            uiWriter.WriteLine(">"c)
                            uiWriter.WriteEndTag("Selectors:CalendarExtendarClass")
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Writes a Selectors:FvDsHyperLink that updates the text box with a picked date. It carries a
    ''' localized Text ("select" when the resource is empty), the control's hidden state, and a
    ''' Format taken from DataFormat or from the column's display format. With neither available, no
    ''' Format is written.
    ''' </summary>
    Private Sub RenderStandardDateSelectorLink()
        Dim dateSelectorLinkId As String = GetDateSelectorLinkId()
        AddIdAndRunat(dateSelectorLinkId)

        uiWriter.AddAttribute("ControlToUpdate", GetControlNamePrefix() + controlId, False)

        If Not cdfAttributes.IsPropertyExists(dateSelectorLinkId + ":" + "Text", True) Then
            Dim temptext As String = G10NRoutines.GetLocalizedString("DS:Text", New Hashtable)
            If Len(temptext) < 1 Then
                temptext = "select"
            End If
            uiWriter.AddAttribute("Text", temptext, True)
        End If

        Dim visibleExists As Boolean = False

        If Not cdfAttributes.IsPropertyExists(dateSelectorLinkId + ":Visible", True) Then
            Dim visibleValue As String
            Dim visibleValueLC As String

            If cdfAttributes.IsPropertyExists("Visible", True) Then
                visibleValue = cdfAttributes.GetPropertyString("Visible", True, Nothing)
            ElseIf cdfAttributes.IsPropertyExists(Me.controlId + ":Visible", True) Then
                visibleValue = cdfAttributes.GetPropertyString(Me.controlId + ":Visible", True, Nothing)
            End If

            If Not IsNothing(visibleValue) Then
                visibleValueLC = StringUtils.InvariantLCase(visibleValue)
                Select Case visibleValueLC
                    Case "true"

                    Case "false"
                        uiWriter.AddAttribute("Visible", "False", False)
                End Select

            End If
        End If

        If cdfAttributes.IsPropertyExists("DataFormat", True) Then
            uiWriter.AddAttribute("Format", cdfAttributes.GetPropertyString("DataFormat", False, Nothing), False)
        Else
            Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()
            If column IsNot Nothing Then
                uiWriter.AddAttribute("Format", column.ToDisplayStringFormat, False)
            End If
        End If

        ProcessPassthroughAttributes(dateSelectorLinkId, GetFinalExlusions(New String() {"Text"}), Nothing)

        uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)

    End Sub

    ''' <summary>
    ''' Validator and link IDs are the control ID plus a fixed suffix; for example, "Price" gives
    ''' "PriceRequiredFieldValidator".
    ''' </summary>
    Private Function GetRequiredFieldValidatorId() As String
        Return Me.controlId + "RequiredFieldValidator"
    End Function

    Private Function GetTextBoxMaxLengthValidatorId() As String
        Return Me.controlId + "TextBoxMaxLengthValidator"
    End Function

    Private Function GetFieldValueValidatorId() As String
        Return Me.controlId + "FieldValueValidator"
    End Function

    Private Function GetRecordControlCustomValidatorId() As String
        Return Me.controlId + "RecordControlCustomValidator"
    End Function

    Private Function GetCustomValidatorId() As String
        Return Me.controlId + "CustomValidator"
    End Function

    ''' <summary>
    ''' The nesting level is appended as text, so "Price" at level 2 gives "PriceRecord2".
    ''' </summary>
    Private Function GetRecordControlId(ByVal controlNestingLevel As Int32) As String
        Return Me.controlId + "Record" + controlNestingLevel.ToString()
    End Function

    Private Function GetLargeListSelectorLinkId() As String
        Return Me.controlId + "FvLlsHyperLink"
    End Function

    Private Function GetDateSelectorLinkId() As String
        Return Me.controlId + "FvDsHyperLink"
    End Function

    ''' <summary>
    ''' Unlike the other ID helpers, this one and the next include the control name prefix. The same
    ''' value is used for the image button's ID and for PopupButtonID, so the two match.
    ''' </summary>
    Private Function GetAjaxDateSelectorLinkId() As String
        ' Will return a unique name for the ajax calendar control, something like ##{controlId of the datatextbox}CalendarExtender##
        Return GetControlNamePrefix() + Me.controlId + "CalendarExtender"
    End Function

    Private Function GetAjaxDateSelectorImageButtonId() As String
        ' Will return a unique name for the ajax calendar control, something like ##{controlId of the datatextbox}PopupButton##
        Return GetControlNamePrefix() + Me.controlId + "PopupButton"
    End Function

    ''' <summary>
    ''' Returns the InternalUse:DataSource property when it exists, and Nothing otherwise.
    ''' </summary>
    Protected Overridable Function GetDataSource() As String

        Dim dataSource As String

        If Me.cdfAttributes.IsPropertyExists("InternalUse:DataSource", True) Then
            dataSource = Me.cdfAttributes.GetPropertyString("InternalUse:DataSource", True, Nothing)
        End If

        Return dataSource

    End Function

    ''' <summary>
    ''' Estimates a text box width in characters from a column's type and declared length, using
    ''' only the integer part of the length set, so "10.2" gives 10. Booleans, dates, IDs and a few
    ''' formats get fixed widths. Numbers of unknown size, currency and strings derive the width
    ''' from the length, capped at 20 or 50. Anything that is not numeric and positive is returned
    ''' as Nothing.
    ''' </summary>
    Friend Shared Function CalculateDefaultVisibleWidth(ByVal column As ColumnDefinition) As String
        Dim lengthPart As String = Nothing
        Dim vw As String = Nothing
        Dim pos As Integer

        If Len(column.LengthSet) > 0 Then
            pos = column.LengthSet.IndexOf("."c)
            If pos < 0 Then
                lengthPart = column.LengthSet
            Else
                lengthPart = column.LengthSet.Substring(0, pos)
            End If
        End If
        'vw is estimated from the length if one is present
        Select Case column.Type
            Case "Boolean"
                vw = "5"
            Case "Date", "Credit Card Date"
                vw = "20"
            Case "User ID", "Workflow ID"
                vw = "15"
            Case "Number", "Latitude", "Longitude"
                ' Integer-sized numbers get fixed widths from their OleDb type, which is mapped
                ' through the column's server type.
                Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
                    Case System.Data.OleDb.OleDbType.BigInt, System.Data.OleDb.OleDbType.UnsignedBigInt
                        vw = "25"
                    Case System.Data.OleDb.OleDbType.Integer, System.Data.OleDb.OleDbType.UnsignedInt
                        vw = "14"
                    Case System.Data.OleDb.OleDbType.SmallInt, System.Data.OleDb.OleDbType.UnsignedSmallInt
                        vw = "7"
                    Case System.Data.OleDb.OleDbType.TinyInt, System.Data.OleDb.OleDbType.UnsignedTinyInt
                        vw = "4"
                    Case Else
                        If IsNumeric(lengthPart) Then
                            ' The width is the integer length plus 4 plus a quarter of the length,
                            ' capped at 20. For "10.2" that is 10 + 4 + CInt(2.5); CInt rounds
                            ' half to even, giving 2, so the result is "16". A length of 40 gives
                            ' 40 + 4 + 10 = 54, which is capped to "20".
                            vw = CStr(Math.Min(20, CInt(lengthPart) + 4 + CInt(CDbl(lengthPart) / 4)))
                        End If
                End Select
            Case "Currency", "Percentage"
                If IsNumeric(lengthPart) Then
                    ' Currency and percentages add 7 instead of 4, so a length of 8 gives 8 + 7 +
                    ' 2 = "17".
                    vw = CStr(Math.Min(20, CInt(lengthPart) + 7 + CInt(CDbl(lengthPart) / 4)))
                End If
            Case "Credit Card Number"
                vw = "20"
            Case "Unique Identifier"
                vw = "40"
            Case "USA State"
                vw = "20"
            Case "String", "Country", "Email", "File", "Password", "USA Phone Number", "USA Zip Code", "Web Url"
                If IsNumeric(lengthPart) Then
                    ' Strings use their length up to 50, so 100 gives "50" and 30 gives "30"; a
                    ' length that is not numeric gives "20".
                    vw = CStr(Math.Min(50, CInt(lengthPart)))
                Else
                    vw = "20"
                End If
            Case "Very Large String"
                vw = "50"
            Case Else
                vw = Nothing
        End Select

        ' A zero or negative width, such as from a declared length of "0", returns Nothing, as do
        ' unknown types.
        If IsNumeric(vw) Then
            If CDbl(vw) > 0 Then
                Return vw
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Skips only when the column cannot be resolved and there is no Field property either; a Field
    ''' property alone is enough to render.
    ''' </summary>
    Private Function ShouldSkipGeneration() As Boolean
        'Check if the field is present.         
        If GetColumnObject() Is Nothing Then
            'In case the column defn information is not available, look in the CDF.
            'If the field CDF property is present, then do not skip generation.
            If Not cdfAttributes.IsPropertyExists("Field", False) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Resolves the table definition named by the Table attribute through the table loader. A
    ''' missing attribute, an empty name or any exception returns Nothing.
    ''' </summary>
    Private Function GetTableObject() As BaseClasses.Data.TableDefinition
        Dim tableName As String

        Try
            If Me.cdfAttributes.IsAttributePresent("Table") Then
                tableName = Me.cdfAttributes.GetAttribute("Table", Nothing)
            End If

            If Len(tableName) > 0 Then

                Dim tableLoader As TableDefinitionLoader
                tableLoader = GetTableLoader()

                Return tableLoader.GetTableDefinition(tableName)
            End If
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The result is not cached, so every type check re-runs the table and column lookup. For
    ''' ordinary tables the Field value is matched by internal name first and then by any name;
    ''' virtual tables use only the any-name match. A missing table, a missing column or an error
    ''' gives Nothing.
    ''' </summary>
    Private Function GetColumnObject() As BaseClasses.Data.BaseColumn

        Try
            Dim tableDefn As BaseClasses.Data.TableDefinition
            tableDefn = GetTableObject()
            If Not IsNothing(tableDefn) Then
                Dim columnName As String
                If Me.cdfAttributes.IsAttributePresent("Field") Then
                    columnName = Me.cdfAttributes.GetAttribute("Field", Nothing)
                End If
                Dim columnDefn As BaseClasses.Data.BaseColumn = Nothing
                ' for some files tableDefn.TabelName will be nothing, and we will need to match the inernlName of the column
                If tableDefn.TableType <> BaseClasses.Data.TableDefinition.TableTypes.Virtual Then

                    columnDefn = tableDefn.ColumnList.GetByInternalName(columnName)

                    If IsNothing(columnDefn) Then
                        columnDefn = tableDefn.ColumnList.GetByAnyName(columnName)
                    End If

                Else
                    columnDefn = tableDefn.ColumnList.GetByAnyName(columnName)
                End If

                Return columnDefn
            End If
        Catch ex As Exception

        End Try


        Return Nothing
    End Function

    Private Function IsFieldNonCompositeFK() As Boolean
        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()

        Return Not IsNothing(column) AndAlso column.IsNonCompositeForeignKeyElement
    End Function


    ''' <summary>
    ''' Date-time columns count as dates unless their database type is time-only, so time columns
    ''' get neither date buttons nor a calendar.
    ''' </summary>
    Private Function IsFieldDateType() As Boolean

        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()

        If Not IsNothing(column) AndAlso column.IsColumnValueTypeDateTime Then
            If BaseClasses.Data.DataTypes.IsDbTypeTime(column.DbDataType) Then
                Return False
            End If
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' The currency, credit card date and number checks compare the resolved column's ColumnType; a
    ''' column that cannot be resolved matches none of them.
    ''' </summary>
    Private Function IsFieldCurrencyType() As Boolean
        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()

        Return Not IsNothing(column) AndAlso column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Currency
    End Function

    Private Function IsFieldCreditCardDateType() As Boolean
        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()

        Return Not IsNothing(column) AndAlso column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Credit_Card_Date
    End Function

    Private Function IsFieldNumberType() As Boolean
        Dim column As BaseClasses.Data.BaseColumn = GetColumnObject()

        Return Not IsNothing(column) AndAlso column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Number
    End Function

    Private Function IsAutoGenerateItems() As Boolean
        Dim returnValue As Boolean = True

        If Me.cdfAttributes.IsAttributePresent("AutoGenerateItems") Then
            returnValue = Boolean.Parse(Me.cdfAttributes.GetAttribute("AutoGenerateItems", Nothing))
        End If

        Return returnValue
    End Function


    ''' <summary>
    ''' Defaults to True, and a GenerateValidator value that is not a Boolean keeps that default
    ''' instead of failing. The editor renderers write False here to switch validators off.
    ''' </summary>
    Friend Overridable Function IsRendersValidatorControls() As Boolean
        Dim returnValue As Boolean = True

        If Me.cdfAttributes.IsPropertyExists("GenerateValidator", True) Then

            Try
                returnValue = Boolean.Parse(Me.cdfAttributes.GetPropertyString("GenerateValidator", True, Nothing))
            Catch ex As Exception

            End Try


        End If

        Return returnValue

    End Function

    Friend Overridable Function IsRendersWithLargeListSelectorLink() As Boolean

        If Not CBool(AppInfoSettings.Current.GetOptionValue("DisplayLargeListSelector", "GeneralAppOptions/WebPageOptions/LargeListSelectorControls", False)) Then
            Return False
        End If

        Dim tempFieldValueType As String = Me.fieldType

        Select Case tempFieldValueType
            Case "DropDownList"

                If Me.IsFieldNonCompositeFK AndAlso Me.IsAutoGenerateItems Then

                    Return True

                End If

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Reads FieldDisplayStyle straight from the attributes rather than from fieldType, which
    ''' matters because RenderPrimaryTag calls it before copying that field. A "None"
    ''' CalendarControl option disables the link; otherwise only date text boxes qualify.
    ''' </summary>
    Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean

        'Based on site preferences
        Dim dateSelectorLinkOnFieldValue As String
        dateSelectorLinkOnFieldValue = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False))
        If dateSelectorLinkOnFieldValue = "None" Then
            Return False
        End If

        Dim tempFieldValueType As String = ""
        If Me.cdfAttributes.IsAttributePresent("FieldDisplayStyle") Then
            tempFieldValueType = Me.cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)
        End If

        Select Case tempFieldValueType
            Case "TextBox"

                If Me.IsFieldDateType Then
                    Return True
                End If
        End Select

        Return False

    End Function


    Private Function WarnThatPartiallyBoundFVIsBeingSkipped()

    End Function

#End Region

End Class

End Namespace
