' Saves the field-value properties panel into the current compositor's passthroughs and
' attributes, and loads parts of the panel back from them. SaveBindings is driven by ControlStyle.
' Each block writes the settings that apply to the chosen style and removes those that do not, so
' switching a field from one style to another drops the old style's values. Most defaults are
' seeded only when IsPropertyExists reports the key absent, so values the user already set are
' kept. SaveSpecifiedItems and RestoreSpecifiedItems turn the newline-separated item text into
' enumeration entries and back again. The three Set*Options/Controls routines pick a radio button
' from stored values only when none is checked yet.
Imports System.Collections.Generic
Imports System.Linq

Imports System.IO
Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlBuilder
Imports System.Windows.Forms
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Events
Imports System.Drawing
Imports System.ComponentModel
Imports System.Collections
Imports System.Data
Imports System


Namespace DesignerUI

    Partial Class FieldValueStyleBinder
        Inherits TagBinderBase

        ''' <summary>
        ''' Works through the settings in a fixed order and calls the base SaveBindings last, after
        ''' every passthrough and attribute here is written. deviceSize is only forwarded to that
        ''' base call.
        ''' </summary>
        Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)

            ' Only drop-down lists get the type-ahead keypress handler. Every other style has the
            ' onkeypress passthrough removed.
            If Not ControlStyle = controlStyles.DSDropDownList Then
                RemovePassthrough("onkeypress")
            Else
                SetPassthrough("onkeypress", "dropDownListTypeAhead(this,false)", True)
            End If

            '''''' TreatOtherValuesAsChecked passthrough not removed in SaveBinding()s for other two control styles
            '''''' since they can have sample content for users to set them; A UserPass file can be created for this passthrough
            '''''' for the checked control style.
            If Not ControlStyle = controlStyles.DSCheckBox Then
                ' Non-checkbox styles lose TreatOtherValuesAsChecked. For checkboxes it is neither
                ' set nor removed here.
                RemovePassthrough("TreatOtherValuesAsChecked")
            End If

            '''''' Get general setting of popup threshold 
            Dim popupThreshold As String = AppInfoSettings.Current.GetOptionString("DisplayPopupThreshold", "GeneralAppOptions/TextControls", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            ' Label and literal fields get popup and length defaults, each written only when the
            ' key is missing. For example, a newly created label gets PopupWindowHeight "200" and
            ' PopupWindowWidth "300", while a label whose height the user set to "400" keeps 400.
            If ControlStyle = controlStyles.DSLiteral _
            Or ControlStyle = controlStyles.DSLabel Then

                If Not CurrentCompositor.IsPropertyExists("PopupThreshold", True) Then
                    SetPassthrough("PopupThreshold", "Default", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("FieldMaxLength", True) Then
                    SetPassthrough("FieldMaxLength", "Default", True)
                End If


                If Not CurrentCompositor.IsPropertyExists("PopupDisplay", True) Then
                    SetPassthrough("PopupDisplay", "True", True)
                End If

                ' The popup title is seeded from the bound column's DefaultUiName. When no column
                ' definition is bound, the title stays unset rather than being given a
                ' placeholder.
                If Not CurrentCompositor.IsPropertyExists("PopupWindowTitle", True) _
                AndAlso Not IsNothing(CurrentColumnDef) Then
                    SetPassthrough("PopupWindowTitle", CurrentColumnDef.DefaultUiName, True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowPersist", True) Then
                    SetPassthrough("PopupWindowPersist", "False", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowHeight", True) Then
                    SetPassthrough("PopupWindowHeight", "200", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowWidth", True) Then
                    SetPassthrough("PopupWindowWidth", "300", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True) Then
                    SetPassthrough("PopupWindowScrollBar", "True", True)
                End If

                ' Need to set this for newly-created DSLabels and DSLiterals or DSLabels/DSLiterals
                ' that are being switched from one of the other control styles.
                If Not CurrentCompositor.IsPropertyExists("HTMLEncodeValue", True) Then
                    SetPassthrough("HTMLEncodeValue", "Default", True)
                End If
                ' Increment/decrement buttons do not apply to read-only label and literal display,
                ' so that passthrough is dropped for these two styles.
                RemovePassthrough(ENABLE_INCREMENT_DECREMENT)
            Else
                ' Only the threshold and max-length keys are dropped here. The popup window keys
                ' are decided in the image block below, because label and literal must keep
                ' theirs.
                RemovePassthrough("PopupThreshold")
                RemovePassthrough("FieldMaxLength")
            End If

            ' The image style gets the same popup window defaults as label and literal.
            ' ImagePercentSize is seeded only when the bound column's type is "Image".
            If ControlStyle = controlStyles.DSImage Then
                If Not CurrentCompositor.IsPropertyExists("PopupDisplay", True) Then
                    SetPassthrough("PopupDisplay", "True", True)
                End If

                If Not IsNothing(CurrentColumnDef) AndAlso CurrentColumnDef.Type = "Image" _
                    AndAlso Not CurrentCompositor.IsPropertyExists("ImagePercentSize", True) Then
                    SetPassthrough("ImagePercentSize", "Default", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowTitle", True) _
                AndAlso Not IsNothing(CurrentColumnDef) Then
                    SetPassthrough("PopupWindowTitle", CurrentColumnDef.DefaultUiName, True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowPersist", True) Then
                    SetPassthrough("PopupWindowPersist", "False", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowHeight", True) Then
                    SetPassthrough("PopupWindowHeight", "200", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowWidth", True) Then
                    SetPassthrough("PopupWindowWidth", "300", True)
                End If

                If Not CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True) Then
                    SetPassthrough("PopupWindowScrollBar", "True", True)
                End If

            Else
                ' A popup key is removed unless the style is label or literal and the key exists.
                ' For example, DSTextBox gives Not(False And …) = True, so the key is removed.
                ' DSLabel with PopupDisplay present gives Not(True And True) = False, so it is
                ' kept. This is why the label and literal defaults seeded above survive this
                ' block.
                Dim TestForPopupWindowParams As Boolean = ControlStyle = controlStyles.DSLabel _
                Or ControlStyle = controlStyles.DSLiteral

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupDisplay", True)) Then
                    RemovePassthrough("PopupDisplay")
                End If

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupWindowTitle", True)) Then
                    RemovePassthrough("PopupWindowTitle")
                End If

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupWindowPersist", True)) Then
                    RemovePassthrough("PopupWindowPersist")
                End If

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupWindowHeight", True)) Then
                    RemovePassthrough("PopupWindowHeight")
                End If

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupWindowWidth", True)) Then
                    RemovePassthrough("PopupWindowWidth")
                End If

                If Not (TestForPopupWindowParams And CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True)) Then
                    RemovePassthrough("PopupWindowScrollBar")
                End If
                ' ImagePercentSize is removed for every non-image style, whatever the column type.
                RemovePassthrough("ImagePercentSize")
            End If


            '''''' Save Attribute CheckedValue and UncheckedValue whenever the 
            '''''' field control style is 'CheckBox'
            If ControlStyle = controlStyles.DSCheckBox Then
                ' Empty checked or unchecked boxes are filled with the defaults in the UI itself
                ' before saving. The text boxes then show exactly what was written.
                If Me.txtCheckedValue.Text = "" Then
                    Me.txtCheckedValue.Text = CHECKEDVALUE_DEFAULT
                End If
                If Me.txtUncheckedValue.Text = "" Then
                    Me.txtUncheckedValue.Text = UNCHECKEDVALUE_DEFAULT
                End If

                SetPassthrough(CHECKEDVALUE_PARAM_NAME, txtCheckedValue.Text, True)
                SetPassthrough(UNCHECKEDVALUE_PARAM_NAME, txtUncheckedValue.Text, True)
            Else
                RemovePassthrough(CHECKEDVALUE_PARAM_NAME)
                RemovePassthrough(UNCHECKEDVALUE_PARAM_NAME)
            End If

            '''''' Save Attribute NullValueText whenever the 
            '''''' field control style is 'Label' or 'Literal'.
            If ControlStyle = controlStyles.DSLabel OrElse ControlStyle = controlStyles.DSLiteral Then
                ' Null text is trimmed at both ends before it is stored. For example, "  n/a " is
                ' stored as "n/a". A box holding only spaces is not "", so it stores an empty
                ' trimmed string instead of removing the key.
                If Me.txtNullText.Text <> "" Then
                    Dim displayText As String = Me.txtNullText.Text.TrimStart()
                    displayText = displayText.TrimEnd()
                    SetPassthrough("NullValueText", displayText, True)
                Else
                    RemovePassthrough("NullValueText")
                End If

                '''''' Save Attribute TextFormat whenever the 
                '''''' field control style is 'Literal' or 'Label'
                Dim formatText As String
                ' For label and literal, TextFormat is never removed: an empty box writes
                ' DEFAULT_TEXT_FORMAT, and other text is trimmed as NullValueText is.
                If Me.txtTextFormat.Text <> "" Then
                    formatText = Me.txtTextFormat.Text.TrimStart()
                    formatText = formatText.TrimEnd()
                    SetPassthrough("TextFormat", formatText, True)
                Else
                    SetPassthrough("TextFormat", DEFAULT_TEXT_FORMAT, True)
                End If

                ' Three radio buttons map onto two flags. No encoding sets neither.
                ' Encode-without-wrap sets only HtmlEncodeWhiteSpace. The remaining option sets
                ' both to True.
                If rbtnNoEncoding.Checked = True _
                Then
                    RemovePassthrough("HtmlEncodeWhiteSpace")
                    RemovePassthrough("AllowWrapping")
                ElseIf rbtnEncodeNoWrap.Checked = True _
                Then
                    SetPassthrough("HtmlEncodeWhiteSpace", Boolean.TrueString, True)
                    RemovePassthrough("AllowWrapping")
                Else
                    SetPassthrough("HtmlEncodeWhiteSpace", Boolean.TrueString, True)
                    SetPassthrough("AllowWrapping", Boolean.TrueString, True)
                End If

                ' The combo's display text maps onto HTMLEncodeValue as Default, True or False.
                ' Any other item, or no selection, leaves whatever was stored before, such as the
                ' "Default" seeded for new labels above.
                Select Case cmbShowAsHTML.SelectedItem
                    Case "Default"
                        SetPassthrough("HTMLEncodeValue", "Default", True)
                    Case "HTML source"
                        SetPassthrough("HTMLEncodeValue", "True", True)
                    Case "Rich text"
                        SetPassthrough("HTMLEncodeValue", "False", True)
                End Select

                ' SaveData is stored only as True. Unchecked means the key is absent.
                If Me.cbxSaveData.Checked Then
                    SetPassthrough(SAVEDATA_PARAM_NAME, Boolean.TrueString, True)
                Else
                    RemovePassthrough(SAVEDATA_PARAM_NAME)
                End If
            Else
                ' For other styles only these three keys are removed. TextFormat, HTMLEncodeValue
                ' and SaveData are left as they were.
                RemovePassthrough("NullValueText")
                RemovePassthrough("HtmlEncodeWhiteSpace")
                RemovePassthrough("AllowWrapping")
            End If


            ' The selected style string is compared with the stored FieldDisplayStyle attribute
            ' before anything is written.
            Dim selectedControlStyle As String = GetSelectedDisplayStyle()
            Dim currentControlStyle As String = GetAttribute("FieldDisplayStyle")

            '''''' First, we only set the display style if it has changed.  This guarantees we 
            '''''' won't set the CDF's DirtyNessState to True when it shouldn't be.
            If currentControlStyle Is Nothing OrElse selectedControlStyle <> currentControlStyle Then
                ' A missing attribute counts as changed, so a field with no stored style always
                ' gets one written.
                SetAttribute("FieldDisplayStyle", selectedControlStyle)
            End If

            '''''' TextBoxWidth
            If ControlStyle = controlStyles.DSTextBox Then
                ' The column width is stored exactly as typed in the text box and only for text
                ' boxes.
                SetPassthrough(TEXTBOXWIDTH_PARAM_NAME, Me.txtTextBoxColumns.Text, True)
            Else
                RemovePassthrough(TEXTBOXWIDTH_PARAM_NAME)
            End If

            ''''''  value of Attribute FilenameField will only save if the style is DSFileDownload
            If ControlStyle = controlStyles.DSFileDownLoad Then
                ' Index 0 of cmbField is treated as "no field" and clears the passthrough. Any
                ' other index stores the item text under the key name held in FilenameField.
                If Me.cmbField.SelectedIndex <> 0 Then
                    SetPassthrough(FilenameField, Me.cmbField.SelectedItem.ToString(), True)
                Else
                    ' clear this form value when first item is selected in the combo
                    RemovePassthrough(FilenameField)
                End If
            End If
            ''''''  value of Attribute FilenameField will only save if the style is DSFileUpload
            If ControlStyle = controlStyles.DSFileUpload Then
                If Me.cmbField.SelectedIndex <> 0 Then
                    SetPassthrough(FilenameField, Me.cmbField.SelectedItem.ToString(), True)
                Else
                    ' clear this form value when first item is selected in the combo
                    RemovePassthrough(FilenameField)
                End If
            End If

            '''''' RemovePassthrough(FilenameField) for all other style except DSFileDownload and DSFileUpload
            If Not ControlStyle = controlStyles.DSFileDownLoad AndAlso _
            Not ControlStyle = controlStyles.DSFileUpload Then
                ' Download and upload each handle FilenameField above. Every other style removes
                ' it.
                RemovePassthrough(FilenameField)
            End If

            ' UI element TextMode saves only when the TagBinder control style is not
            ' 'Checkbox' or 'Label' or 'Literal'
            If ControlStyle = controlStyles.DSTextBox Then
                ' Multi-line stores the mode and the row count and turns the rich editor on.
                ' Password stores the mode only. Single-line is the unstored default and removes
                ' the key. TextBoxRows is not removed when a text box switches to password or
                ' single-line.
                If rbtnTMMultiLine.Checked Then
                    SetPassthrough(TEXTMODE_PARAM_NAME, MULTILINE_VALUE, True)
                    SetPassthrough(TEXTBOXROWS_PARAM_NAME, txtTextBoxRows.Text, True)
                    use_Editor()
                ElseIf rbtnTMPassword.Checked Then
                    SetPassthrough(TEXTMODE_PARAM_NAME, PASSWORD_VALUE, True)
                    donotuse_Editor()
                Else
                    RemovePassthrough(TEXTMODE_PARAM_NAME)
                    donotuse_Editor()
                End If
            Else
                ' TextMode has no meaning outside text boxes.
                RemovePassthrough(TEXTMODE_PARAM_NAME)
                '''''' TextBoxRows is only saved if the TextMode is multi-line.
                If Not ControlStyle = controlStyles.DSListBox Then
                    ' List boxes keep TextBoxRows. Every other non-textbox style drops it.
                    RemovePassthrough(TEXTBOXROWS_PARAM_NAME)
                End If

                ''''''  value of richtextboxheight , richtextboxwidth , richtextbosType , richtextboxShowToolbar
                ''''''  will not save because we do not want clear TextMode in other realted control style by changing FieldEntryStype between Multilines ,password and singlelines.
                RemovePassthrough("RichTextEditorHeight")
                ' The rich text editor's settings are removed together with the editor being
                ' switched off for every non-textbox style.
                RemovePassthrough("RichTextEditorWidth")
                RemovePassthrough("RichTextEditorType")
                RemovePassthrough("RichTextEditorShowToolbar")
                donotuse_Editor()
            End If

            ''''''''''''''' save MaxItemsToDisplay attribute
            If ControlStyle = controlStyles.DSDropDownList OrElse ControlStyle = controlStyles.DSListBox _
               OrElse ControlStyle = controlStyles.DSSelector OrElse ControlStyle = controlStyles.DSRadioButtonList Then
                ' The four list-type styles store MaxItemsToDisplay exactly as typed. All others
                ' remove it.
                SetPassthrough(MAXITEMS_PARAM_NAME, Me.txtMaxItemsToDisplay.Text, True)
            Else
                RemovePassthrough(MAXITEMS_PARAM_NAME)
            End If

            ''''''''''''''' AutogenerateItems Attribute
            ''''''''''''''' description: if Attribute AutogenerateItems is missing set it to be true which is default.
            ''''''''''''''' if it is any value other than false or webconfig, set it always to be false
            ''''''''''''''' Thus when all ListMaker will be TRUE or FALSE.
            ''''''''''''''' We will handle the WEB.CONFIG behavior over the Users file later. The
            ''''''''''''''' deployment interface will handle the processing of converting the Attribute
            ''''''''''''''' value in UsersFile to "False"
            If ControlStyle = controlStyles.DSDropDownList OrElse ControlStyle = controlStyles.DSListBox _
               OrElse ControlStyle = controlStyles.DSSelector OrElse ControlStyle = controlStyles.DSRadioButtonList Then
                ' AutogenerateItems is an attribute, not a passthrough. Create-from-database is
                ' stored as its absence, and specified items as "False". SetListModeOptions reads
                ' it back by matching Boolean.FalseString exactly.
                If rbtnCreateFromDB.Checked Then
                    RemoveAttribute(AUTOGENERATEITEMS_PARAM_NAME)
                Else
                    SetAttribute(AUTOGENERATEITEMS_PARAM_NAME, Boolean.FalseString)
                End If
            Else
                RemoveAttribute(AUTOGENERATEITEMS_PARAM_NAME)
            End If


            ' The specified items are saved whenever that radio button is checked, whatever the
            ' control style. SaveSpecifiedItems returns the rejected lines, which are reported in
            ' a message box, and the save then continues.
            If rbtnSpecifyItems.Checked Then
                Dim restoredItems As String = SaveSpecifiedItems(txtSpecifiedItems.Text)
                If restoredItems <> "" Then
                    ' At least one of the values saved was a duplicate of a value from 
                    ' the Constraint items - warn the user:
                    MessageBox.Show("The following items were not saved because they conflict with Constraint items defined for " & Me.lblTableField.Text & ":" & ControlChars.NewLine & restoredItems, "Some items not saved", MessageBoxButtons.OK)
                End If
            End If

            ''''''''''''''' Save Button options Properties
            If ControlStyle = controlStyles.DSImageButton OrElse ControlStyle = controlStyles.DSLinkButton _
               OrElse ControlStyle = controlStyles.DSPushButton Then
                ' Button styles hand their options to the button options panel. SaveData, which is
                ' set only in the label/literal block, is removed for them.
                pnlButtonStyleOptions.SaveBindings()
                RemovePassthrough(SAVEDATA_PARAM_NAME)
                ''''''''''''''' end saving Button options Properties
            Else
                ' Non-button styles clear the button and send-email passthroughs, so a field
                ' switched away from a button keeps none of its button options.
                ClearButtonStylePassthroughs()
                RemoveSendEmailPassthrough()
            End If


            ' The current class is looked up with Class taking precedence over CssClass.
            ' FIELDINPUT is the fallback when neither holds a value.
            Dim cssClass As String = ""
            If CurrentCompositor.IsPropertyExists(CLASS_PARAM_NAME, False) Then
                cssClass = GetPassthrough(CLASS_PARAM_NAME)
            ElseIf CurrentCompositor.IsPropertyExists(CSSCLASS_PARAM_NAME, False) Then
                cssClass = GetPassthrough(CSSCLASS_PARAM_NAME)
            End If

            If cssClass = "" Then
                cssClass = FIELDINPUT
            End If

            ' A literal keeps no class at all. The four input styles below write CssClass only
            ' when it is absent. Every other style removes CssClass only when it holds the
            ' FIELDINPUT default, so a custom class survives. In every branch Class is removed.
            If ControlStyle = controlStyles.DSLiteral Then
                RemovePassthrough(CSSCLASS_PARAM_NAME)
                RemovePassthrough(CLASS_PARAM_NAME)

            ElseIf ControlStyle = controlStyles.DSDropDownList _
                      Or ControlStyle = controlStyles.DSFileUpload _
                      Or ControlStyle = controlStyles.DSListBox _
                      Or ControlStyle = controlStyles.DSTextBox Then

                ''''''    don't tune the CSSClass or Class properties for these Control Styles if they already exist.
                If Not CurrentCompositor.IsPropertyExists(CSSCLASS_PARAM_NAME, True) Then
                    ' This moves a Class value into CssClass. For example, Class="x" with no
                    ' CssClass gives cssClass "x", which is written to CssClass, and Class is then
                    ' removed on the next line.
                    SetPassthrough(CSSCLASS_PARAM_NAME, cssClass, True)
                End If
                RemovePassthrough(CLASS_PARAM_NAME)

            Else
                ''''  for all those wako fall in neither of above case
                If cssClass = FIELDINPUT Then
                    ''''''    case for label and  all other case
                    RemovePassthrough(CSSCLASS_PARAM_NAME)
                End If
                RemovePassthrough(CLASS_PARAM_NAME)
            End If

            ' Visibility is saved only when the checkbox is enabled. Checked is the default and
            ' removes the key, unchecked writes False. A disabled checkbox leaves any stored value
            ' untouched.
            If Me.cbxVisible.Enabled Then
                If (Me.cbxVisible.Checked) Then
                    RemovePassthrough(VISIBLE_PARAM_NAME)
                Else
                    SetPassthrough(VISIBLE_PARAM_NAME, Boolean.FalseString, True)
                End If
            End If

            ' The attribute is read again after it was possibly rewritten above, so the branch
            ' below follows the style being saved.
            Dim displayStyle As String = GetAttribute("FieldDisplayStyle")

            Select Case displayStyle
                Case "DropDownList", "ListBox", "RadioButtonList", "QuickSelector", "FileUpload", "TextBox"
                    ' Required is set to True for these six styles. A drop-down list also gets the
                    ' "--PLEASE_SELECT--" initial value if it has none, while the other five
                    ' styles lose any initial value.
                    If Me.cbxRequired.Checked Then
                        SetPassthrough(_requiredPassthroughName, Boolean.TrueString, True)
                        ' The drop-down test uses the selected style string, compared without
                        ' regard to case, rather than displayStyle.
                        If StringUtils.InvariantUCase(selectedControlStyle).Equals( _
                            StringUtils.InvariantUCase("DropDownList")) Then
                            If Not CurrentCompositor.IsPropertyExists(_requiredPassthroughInitialValue, False) Then
                                SetPassthrough(_requiredPassthroughInitialValue, "--PLEASE_SELECT--", True)
                            End If
                        Else
                            If CurrentCompositor.IsPropertyExists(_requiredPassthroughInitialValue, False) Then
                                RemovePassthrough(_requiredPassthroughInitialValue)
                            End If
                        End If
                    Else
                        ' Unchecking rewrites an existing required flag as False rather than
                        ' deleting it. The exception is FileUpload when neither IsFrameWork20 nor
                        ' IsFrameWork35 holds, where the flag is removed. A flag that is not
                        ' already present is never created.
                        If CurrentCompositor.IsPropertyExists(_requiredPassthroughName, False) Then
                            If StringUtils.InvariantUCase(displayStyle).Equals( _
                                StringUtils.InvariantUCase("FileUpload")) AndAlso _
                                Not ApplicationFunctions.IsFrameWork20() AndAlso _
                                Not ApplicationFunctions.IsFrameWork35() Then
                                RemovePassthrough(_requiredPassthroughName)
                            Else
                                SetPassthrough(_requiredPassthroughName, Boolean.FalseString, True)
                            End If
                        End If
                        If CurrentCompositor.IsPropertyExists(_requiredPassthroughInitialValue, False) Then
                            RemovePassthrough(_requiredPassthroughInitialValue)
                        End If
                    End If
                Case Else
                    ' Styles that cannot be required turn an existing flag to False and drop the
                    ' initial value. Neither key is created.
                    If CurrentCompositor.IsPropertyExists(_requiredPassthroughName, False) Then
                        SetPassthrough(_requiredPassthroughName, Boolean.FalseString, True)
                    End If
                    If CurrentCompositor.IsPropertyExists(_requiredPassthroughInitialValue, False) Then
                        RemovePassthrough(_requiredPassthroughInitialValue)
                    End If
            End Select

            If ControlStyle = controlStyles.DSLiteral Or ControlStyle = controlStyles.DSLabel Then
                ' Date selectors are removed only for label and literal. Other non-textbox styles
                ' leave the passthrough as it is.
                RemovePassthrough(_generateDateSelector)
            End If

            If ControlStyle = controlStyles.DSTextBox AndAlso Not CurrentColumnDef Is Nothing Then
                '''''' Saving choice to use date selectors only for DSTextbox for valid schema columns whose data type is Date.
                If CurrentColumnDef.Type = "Date" OrElse CurrentColumnDef.Type = "Credit Card Date" Then
                    ' Only text boxes bound to a "Date" or "Credit Card Date" column save this
                    ' choice. The three explicit radio buttons map to None, AutomaticPopup and
                    ' CalendarWithButton. The default radio stores its own caption text. For other
                    ' column types the passthrough is left unchanged.
                    If Me.rbtnUseDateSelectorNo.Checked Then
                        _selectedValue = "None"
                        SetPassthrough(_generateDateSelector, _selectedValue, True)
                    ElseIf Me.rbtnUseDateSelectorAuto.Checked Then
                        _selectedValue = "AutomaticPopup"
                        SetPassthrough(_generateDateSelector, _selectedValue, True)
                    ElseIf Me.rbtnUseDateSelectorPopup.Checked Then
                        _selectedValue = "CalendarWithButton"
                        SetPassthrough(_generateDateSelector, _selectedValue, True)
                    Else
                        SetPassthrough(_generateDateSelector, Me.rbtnUseDateSelectorDefault.Text, True)
                    End If
                End If
            End If


            If Not cmbDisplayFormat.Enabled Then
                ' A disabled format combo means no display format override, so DataFormat is
                ' removed.
                RemovePassthrough(DATAFORMAT_PARAM_NAME)
            Else
                Dim displayFormat As String
                ' The schema's column format is the baseline, and Nothing is treated as "". Only a
                ' format that differs from it is stored as an override.
                If Not (CurrentColumnDef.Format Is Nothing) Then
                    displayFormat = CurrentColumnDef.Format
                Else
                    displayFormat = ""
                End If

                ' For a fixed-list combo, a sentinel-marked item with no schema format means "use
                ' the schema" and is removed. Any other item that differs from the schema format
                ' is checked with the column's IsValidToDisplayStringFormat before it is stored.
                ' An invalid format shows a message and leaves any previously stored DataFormat in
                ' place. An item equal to the schema format is removed.
                If Me.cmbDisplayFormat.DropDownStyle = ComboBoxStyle.DropDownList Then
                    ''''''' selected format keeping consistent with schema one and no need to save into cdf passthrough file
                    If displayFormat = "" AndAlso Not Me.cmbDisplayFormat.SelectedItem Is Nothing AndAlso Me.cmbDisplayFormat.SelectedItem.Text.IndexOf(DEFAULT_FORMAT_SENTINEL) > -1 Then
                        RemovePassthrough(DATAFORMAT_PARAM_NAME)
                    ElseIf Me.cmbDisplayFormat.SelectedItem.value <> displayFormat Then
                        Dim dataColumn As BaseClasses.Data.BaseColumn = FieldPropertiesDialog.GetDataColumn(CurrentTableDef.TableName, CurrentColumnDef)

                        If dataColumn.IsValidToDisplayStringFormat(CStr(Me.cmbDisplayFormat.SelectedItem.value)) Then
                            SetPassthrough(DATAFORMAT_PARAM_NAME, Me.cmbDisplayFormat.SelectedItem.value, True)
                        Else
                            MessageBox.Show(("""" & Me.cmbDisplayFormat.SelectedItem.text) & """ is not a valid display format for columns of type " & CurrentColumnDef.Type & " and will be ignored.", "Invalid Display Format", MessageBoxButtons.OK)
                        End If

                    Else
                        RemovePassthrough(DATAFORMAT_PARAM_NAME)
                    End If
                Else
                    ''''''' the case user selected by UI registered user entered and need check it duplicate with schema
                    If Me.cmbDisplayFormat.Text <> displayFormat Then
                        ' For an editable combo the typed text is compared with the schema format
                        ' and validated in the same way.
                        Dim dataColumn As BaseClasses.Data.BaseColumn = FieldPropertiesDialog.GetDataColumn(CurrentTableDef.TableName, CurrentColumnDef)
                        If dataColumn.IsValidToDisplayStringFormat(Me.cmbDisplayFormat.Text) Then
                            SetPassthrough(DATAFORMAT_PARAM_NAME, Me.cmbDisplayFormat.Text, True)
                        Else
                            MessageBox.Show(("""" + Me.cmbDisplayFormat.Text) & """ is not a valid display format for columns of type " & CurrentColumnDef.Type & " and will be ignored.", "Invalid Display Format", MessageBoxButtons.OK)
                        End If
                    Else
                        RemovePassthrough(DATAFORMAT_PARAM_NAME)
                    End If
                End If
            End If

            ' The base class saves its own bindings only after all of the style-specific changes
            ' above.
            MyBase.SaveBindings(deviceSize)
        End Sub

        '''''' Iterates through each entered item line, creating
        '''''' corresponding CDF enumerations.
        Private Function SaveSpecifiedItems(ByVal items As String) As String

            ' Collects the rejected lines, each prefixed with "- " and separated by newlines. It
            ' stays "" when every line is accepted.
            Dim invalidItems As String = ""
            Dim item As String, constraintList As String
            Dim itemList As String()
            ' An empty constraint means no restriction, so every non-blank line is accepted.
            If CurrentColumnDef Is Nothing Then
                constraintList = ""
            Else
                constraintList = CurrentColumnDef.Constraint
            End If

            ' Splits only on CR+LF (ControlChars.NewLine). Lines separated by a bare LF would
            ' remain a single item.
            itemList = Split(items, ControlChars.NewLine)

            ' iterate through all the defined items and save them.  
            Dim bulletChar As String = "- "

            Dim savedEnums As New ArrayList
            ' Empty text passes Nothing, which clears the stored enumerations instead of writing
            ' an empty list.
            If items.Length > 0 Then
                For Each item In itemList
                    ' DictionaryEntry compares by its Key and Value fields, so Contains finds a
                    ' repeated line and only its first occurrence is kept. Blank lines, such as
                    ' the trailing one left by RestoreSpecifiedItems, are skipped.
                    If item <> "" And Not savedEnums.Contains(New DictionaryEntry(item, item)) Then
                        ' check for conflict with Constraint
                        If constraintList <> "" AndAlso constraintList.IndexOf("'" & item & "'") = -1 Then
                            invalidItems &= IIf(invalidItems = "", bulletChar & item, vbNewLine & bulletChar & item)
                        Else
                            savedEnums.Add(New DictionaryEntry(item, item))
                        End If
                    End If
                Next
                ' Each entry uses the item text as both key and value, and RestoreSpecifiedItems
                ' reads back only the value.
                ComponentDef.CreateOrUpdateFVEnumerations(CurrentCompositorName, savedEnums)
            Else
                ComponentDef.CreateOrUpdateFVEnumerations(CurrentCompositorName, Nothing)
            End If
            Return invalidItems
        End Function

        '''''' Gets the Enumerations from the CDF file and returns them as a string.
        Private Function RestoreSpecifiedItems() As String
            Dim enums As ArrayList = ComponentDef.GetFVEnumerations(CurrentCompositorName)
            If enums Is Nothing Then
                ' Returning Nothing leaves txtSpecifiedItems empty when the definition holds no
                ' enumerations.
                Return Nothing
            End If
            Dim entry As DictionaryEntry
            Dim restoredItems As String = ""
            For Each entry In enums
                ' Each value is followed by a newline, including the last. On saving, that
                ' trailing line splits off as "" and is skipped.
                restoredItems = restoredItems & (entry.Value & ControlChars.NewLine)
            Next
            Return restoredItems
        End Function

        Private Sub SetTextModeOptions()
            ' Runs only while no text-mode radio button is checked, so reading the stored TextMode
            ' passthrough does not override the user's choice after the first load. For password,
            ' the rows controls are disabled.
            If Not (rbtnTMMultiLine.Checked OrElse rbtnTMSingleLine.Checked _
            OrElse rbtnTMPassword.Checked) Then

                If GetPassthrough(TEXTMODE_PARAM_NAME) = MULTILINE_VALUE Then
                    rbtnTMMultiLine.Checked = True
                    use_Editor()
                    txtTextBoxRows.Text = GetPassthrough(TEXTBOXROWS_PARAM_NAME)
                ElseIf GetPassthrough(TEXTMODE_PARAM_NAME) = PASSWORD_VALUE Then
                    rbtnTMPassword.Checked = True
                    lblTextBoxRows.Enabled = False
                    txtTextBoxRows.Enabled = False
                Else
                    rbtnTMSingleLine.Checked = True
                    donotuse_Editor()
                End If
            End If
            ' Called on every path, so the date selector panel is updated whether or not a text
            ' mode was restored.
            SetDateSelectorControls()

        End Sub

        Private Sub SetListModeOptions()
            ' Also runs only while neither list radio button is checked. Only the exact string
            ' Boolean.FalseString selects specified items; a missing value or any other value
            ' means create from the database.
            If Not (rbtnCreateFromDB.Checked OrElse rbtnSpecifyItems.Checked) Then

                If GetAttribute(AUTOGENERATEITEMS_PARAM_NAME) = Boolean.FalseString Then
                    rbtnSpecifyItems.Checked = True
                    txtSpecifiedItems.Enabled = True
                    txtSpecifiedItems.Text = RestoreSpecifiedItems()
                    ' Max items applies only to database-generated lists, so its controls are
                    ' disabled in specified-items mode.
                    lblMaxItemsToDisplay.Enabled = False
                    txtMaxItemsToDisplay.Enabled = False
                Else
                    ''''''''''''''' GetAttribute(_autoGenerateItemsAttribute.Name) =true or missing
                    ''''''''''''''' sets Create from database raidio buton to be checked as default
                    ''''''''''''''' set maxitems to diplay control to be enabled

                    rbtnCreateFromDB.Checked = True
                    ' Create-from-database mode enables the max-items controls and locks the
                    ' specified-items box.
                    lblMaxItemsToDisplay.Enabled = True
                    txtMaxItemsToDisplay.Enabled = True
                    txtSpecifiedItems.Enabled = False
                End If
            End If
            If GetAttribute("Field") <> "" Then
                ' The caption names the bound table and field taken from the attributes. A generic
                ' caption is used when no field is bound.
                rbtnCreateFromDB.Text = "Create from " + GetAttribute("Table") + "." + GetAttribute("Field") + " or global permitted values list"
            Else
                rbtnCreateFromDB.Text = "Create from database or global permitted values list"
            End If
        End Sub


        Private Sub SetDateSelectorControls()

            '''''' Set up UI for DSTextbox data entry for valid schema columns whose data type is Date
            If GetAttribute("Field") = "" Then
                ' Fields with no bound column never offer date selectors.
                pnlDateSelectorOptions.Visible = False
                Return
            End If

            If Not CurrentColumnDef Is Nothing Then
                If CurrentColumnDef.Type = "Date" OrElse CurrentColumnDef.Type = "Credit Card Date" Then
                    '''''' Data is from a column with a Date data type.
                    If ControlStyle = controlStyles.DSTextBox Then
                        ' The panel is shown only for text boxes on "Date" or "Credit Card Date"
                        ' columns.
                        pnlDateSelectorOptions.Visible = True

                        '' To set the selected value, we need to read the _generateDateSelector's passthrough value
                        Dim passthroughValue As String = Me.GetPassthrough(_generateDateSelector)
                        ' The stored passthrough picks the radio button, mirroring the values
                        ' written in SaveBindings. A missing or unknown value selects the default
                        ' option.
                        If passthroughValue = "None" Then
                            Me.rbtnUseDateSelectorNo.Checked = True
                        ElseIf passthroughValue = "AutomaticPopup" Then
                            Me.rbtnUseDateSelectorAuto.Checked = True
                        ElseIf passthroughValue = "CalendarWithButton" Then
                            Me.rbtnUseDateSelectorPopup.Checked = True
                        Else
                            Me.rbtnUseDateSelectorDefault.Checked = True
                        End If
                        ' Leaving here keeps the panel visible. Every other path falls through to
                        ' the line that hides it.
                        Exit Sub
                    End If
                End If
            End If
            ' Reached for unbound column definitions, non-date column types and non-textbox
            ' styles.
            pnlDateSelectorOptions.Visible = False
        End Sub

    End Class

End Namespace
