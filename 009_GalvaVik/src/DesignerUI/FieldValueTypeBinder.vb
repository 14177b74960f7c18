' Binds a field-value page tag to a designer panel of display-style radio buttons. The constructor
' reads the tag's Table/Field attributes or passthroughs to label the bound field, and checks the
' radio button named by the stored FieldDisplayStyle. On save, SaveBindings turns the checked
' button back into a style name and writes it to FieldDisplayStyle. It then fills in defaults for
' passthroughs that apply to that style and removes those that do not, before handing over to the
' base class. The CSS class captured at construction decides on save whether a mobile default
' class may be replaced.
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Binding

Namespace DesignerUI
    ''' <summary>
    ''' Designer panel for a FieldValue tag. Style names are mapped case-insensitively to radio
    ''' buttons on load and back to canonical spellings on save.
    ''' </summary>
    Friend Class FieldValueTypeBinder
        Inherits TagBinderBase

        ' const strings for parameters of page tags 
        Const TEXTBOXWIDTH_PARAM_NAME = "Columns"
        Const TEXTMODE_PARAM_NAME = "TextMode"
        Const TEXTBOXROWS_PARAM_NAME = "Rows"
        Const MULTILINE_VALUE = "MultiLine"
        Const SINGLELINE_VALUE = "SingleLine"
        Const PASSWORD_VALUE = "Password"
        Const CLASS_PARAM_NAME As String = "Class"
        Const CSSCLASS_PARAM_NAME As String = "CssClass"
        ''' <summary>
        ''' Fallback CSS class used when the tag has neither Class nor CssClass; on save it also
        ''' marks a CssClass that may be dropped for styles other than the input styles.
        ''' </summary>
        Const FIELDINPUT As String = "field_input"
        Const CHECKEDVALUE_PARAM_NAME = "CheckedValue"
        Const UNCHECKEDVALUE_PARAM_NAME = "UncheckedValue"
        Const CHECKEDVALUE_DEFAULT = "Yes"
        Const UNCHECKEDVALUE_DEFAULT = "No"
        ''' <summary>
        ''' Stored as a tag attribute rather than a passthrough, and removed on save unless a
        ''' list-type style or QuickSelector is chosen.
        ''' </summary>
        Const AUTOGENERATEITEMS_PARAM_NAME = "AutoGenerateItems"
        ''' <summary>
        ''' Passthrough kept on save only for DropDownList, ListBox and RadioButtonList.
        ''' </summary>
        Const MAXITEMS_PARAM_NAME = "MaxGeneratedItems"

        ''' <summary>
        ''' CssClass passthrough as read at construction; SaveBindings compares it with the known
        ''' mobile defaults to decide whether it may overwrite it.
        ''' </summary>
        Private _cssClass As String
        ''' <summary>
        ''' Display style that was checked when the panel was loaded.
        ''' </summary>
        Private _oldDisplayStyle As String

        Const DEFAULT_NULL_VALUE_TEXT As String = "&nbsp;"
        Const DEFAULT_TEXT_FORMAT As String = "{0}"
        Dim wModified As Boolean = False
        Dim hModified As Boolean = False

        Private _ignoreNotifications As Boolean = False
        Const DEFAULT_FORMAT_SENTINEL As String = "(default)"

        ''' <summary>
        ''' Per-compositor passthrough names, built by prefixing the compositor name to the suffixes
        ''' below.
        ''' </summary>
        Private _requiredPassthroughName As String
        Private _requiredPassthroughInitialValue As String
        Const REQUIRED_PASSTHROUGH_ATTRIBUTE_NAME_SUFFIX = "RequiredFieldValidator:Enabled"
        Const REQUIRED_PASSTHROUGH_INITIAL_VALUE_SUFFIX = "RequiredFieldValidator:InitialValue"

        Const EDITABLE_DISABLED_TOOLTIP As String = "Only data in physical tables with primary keys are editable."

        ''' <summary>
        ''' Removed on save whenever a button style is chosen.
        ''' </summary>
        Friend Const SAVEDATA_PARAM_NAME = "SaveData"
        ''' <summary>
        ''' Passthrough kept only for the FileDownload and FileUpload styles.
        ''' </summary>
        Friend Const FilenameField As String = "FilenameField"
        Private _dateSelectorPassthroughName As String
        Private _selectedValue As String = "Default"
        ''' <summary>
        ''' Passthrough name removed on save for the Literal and Label styles.
        ''' </summary>
        Private Const _generateDateSelector As String = "DateSelectorType"
        Private Const DATE_SELECTOR_PASSTHROUGH_SUFFIX As String = "FvDsHyperLink:Visible"
        Private _suppressRequiredCheckedChangedHandling As Boolean

        ''' <summary>
        ''' Parameterless constructor; only builds the designer controls and reads no tag data.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Builds the panel for a tree node and component definition. CompType is passed to the
        ''' base class and defaults to "FieldValue".
        ''' </summary>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Cdf.ComponentDefinition, _
                       Optional ByVal disabled As Boolean = False, Optional ByVal bindable As Boolean = True, _
                       Optional ByVal CompType As String = "FieldValue")

            MyBase.New(node, cbf, CompType)

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me._requiredPassthroughName = Me.CurrentCompositorName + REQUIRED_PASSTHROUGH_ATTRIBUTE_NAME_SUFFIX
            Me._requiredPassthroughInitialValue = Me.CurrentCompositorName + REQUIRED_PASSTHROUGH_INITIAL_VALUE_SUFFIX
            Me._dateSelectorPassthroughName = Me.CurrentCompositorName + DATE_SELECTOR_PASSTHROUGH_SUFFIX

            'Set the table/table definitions and field/field definitions for the ColumnWidth Binding 
            SetTableDef(GetAttribute("Table"))
            SetColumnDef(GetAttribute("Field"))

            ' Must follow InitializeComponent, because it sets the labels and radio buttons
            ' created there.
            InitializeBindableControls(node, bindable)

            ' A disabled panel makes SaveBindings return at once, so the tag is left untouched.
            Me.Enabled = Not disabled
            Me.Visible = True ' has to be done to overcome cBinderAccessors.ObjectValue. 
        End Sub


        ''' <summary>
        ''' Fills the field label and checks the display-style radio button from the tag. It returns
        ''' False when the stored style is not one of the known names; in that case no radio button
        ''' changes and the device-size check is skipped.
        ''' </summary>
        Private Function InitializeBindableControls(ByVal node As BinderTreeNode, ByVal bindable As Boolean) As Boolean
            ' Table/Field attributes come first; when Table is set but Field is empty, the label
            ' says so instead of hiding.
            If GetAttribute("Table") <> "" Then
                If GetAttribute("Field") <> "" Then
                    lblTableField.Text = TableNamingManager.GetFieldDisplayText(GetAttribute("Table"), GetAttribute("Field"))
                Else
                    lblTableField.Text = "(no field selected)"
                End If
                lblNoTableField.Visible = False
            ElseIf Me.GetPassthrough("Field") <> "" Then
                lblTableField.Text = TableNamingManager.GetFieldDisplayText(Me.GetPassthrough("InternalUse:Table"), Me.GetPassthrough("Field"))
                lblNoTableField.Visible = False
            Else
                ' Without any field, the "no field" label is shown only for bindable tags; for
                ' non-bindable tags both labels are hidden.
                If bindable Then
                    lblTableField.Visible = False
                    lblNoTableField.Visible = True
                Else
                    lblTableField.Visible = False
                    lblNoTableField.Visible = False
                End If

            End If


            ' Snapshot taken before any save, so SaveBindings sees the class the user last stored.
            _cssClass = GetPassthrough(CSSCLASS_PARAM_NAME)

            Dim displayStyle As String = GetAttribute("FieldDisplayStyle")
            ' A missing or empty FieldDisplayStyle is treated as Literal, so such a tag loads with
            ' the Literal button checked.
            If displayStyle = "" Then
                displayStyle = "Literal"
            End If

            If displayStyle <> "" Then
                ' An unknown style name aborts here, before _oldDisplayStyle is recorded.
                If SetDisplayStyleRadioButton(displayStyle) = False Then
                    Return False
                End If
                _oldDisplayStyle = displayStyle
            Else
                If (node.TypeParam <> "" AndAlso node.TagType.ToUpperInvariant() = "FieldValue".ToUpperInvariant()) Then
                    If Not SetDisplayStyleRadioButton(CStr(node.TypeParam)) Then
                        Return False
                    End If
                    _oldDisplayStyle = CStr(node.TypeParam)
                ElseIf node.TagType <> "" Then
                    If Not SetDisplayStyleRadioButton(node.TagType) Then
                        Return False
                    End If
                    _oldDisplayStyle = node.TagType
                Else
                    rbtnDSLiteral.Checked = True
                    _oldDisplayStyle = "Literal"
                End If
            End If

            ' Based on the current device size, determine the new available set of choices.
            Dim deviceSize As Cdf.Constants.DeviceSizeEnum = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
            ' On small devices the QuickSelector choice is disabled; a stored QuickSelector style
            ' stays checked, but the user cannot pick it again after leaving it.
            If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                rbtnDSSelector.Enabled = False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Compares lower-cased invariant strings, so "dropdownlist" and "DropDownList" both check
        ''' rbtnDSDropDownList. An unknown name returns False and leaves every button as it was.
        ''' </summary>
        Private Function SetDisplayStyleRadioButton(ByVal displayStyle As String) As Boolean
            Select Case StringUtils.InvariantLCase(displayStyle)
                Case StringUtils.InvariantLCase("CheckBox")
                    rbtnDSCheckBox.Checked = True
                Case StringUtils.InvariantLCase("DropDownList")
                    rbtnDSDropDownList.Checked = True
                Case StringUtils.InvariantLCase("FileUpload")
                    rbtnDSFileUpload.Checked = True
                Case StringUtils.InvariantLCase("Image")
                    rbtnDSImage.Checked = True
                Case StringUtils.InvariantLCase("ImageButton")
                    rbtnDSImageButton.Checked = True
                Case StringUtils.InvariantLCase("Label")
                    rbtnDSLabel.Checked = True
                Case StringUtils.InvariantLCase("LinkButton")
                    rbtnDSLinkButton.Checked = True
                Case StringUtils.InvariantLCase("ListBox")
                    rbtnDSListBox.Checked = True
                Case StringUtils.InvariantLCase("Literal")
                    rbtnDSLiteral.Checked = True
                Case StringUtils.InvariantLCase("PushButton")
                    rbtnDSPushButton.Checked = True
                Case StringUtils.InvariantLCase("RadioButtonList")
                    rbtnDSRadioButtonList.Checked = True
                Case StringUtils.InvariantLCase("QuickSelector")
                    rbtnDSSelector.Checked = True
                Case StringUtils.InvariantLCase("TextBox")
                    rbtnDSTextBox.Checked = True
                Case StringUtils.InvariantLCase("FileDownload")
                    rbtnDSFileDownLoad.Checked = True
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Reverse of SetDisplayStyleRadioButton with the same set of names. Select Case True
        ''' returns the first checked button in this order and gives "" when none is checked.
        ''' </summary>
        Private Function GetSelectedDisplayStyle() As String

            ' display style (three sets of radio buttons)
            Select Case True
                Case rbtnDSCheckBox.Checked
                    Return "CheckBox"
                Case rbtnDSDropDownList.Checked
                    Return "DropDownList"
                Case rbtnDSListBox.Checked
                    Return "ListBox"
                Case rbtnDSRadioButtonList.Checked
                    Return "RadioButtonList"
                Case rbtnDSSelector.Checked
                    Return "QuickSelector"
                Case rbtnDSFileUpload.Checked
                    Return "FileUpload"
                Case rbtnDSImage.Checked
                    Return "Image"
                Case rbtnDSLabel.Checked
                    Return "Label"
                Case rbtnDSLiteral.Checked
                    Return "Literal"
                Case rbtnDSImageButton.Checked
                    Return "ImageButton"
                Case rbtnDSLinkButton.Checked
                    Return "LinkButton"
                Case rbtnDSPushButton.Checked
                    Return "PushButton"
                Case rbtnDSTextBox.Checked
                    Return "TextBox"
                Case rbtnDSFileDownLoad.Checked
                    Return "FileDownload"
            End Select
            Return ""
        End Function

        ' Save out the Composite control instanace and table/column into the page tag
        Friend Overrides Sub SaveBindings(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            ' Early exit for disabled panels; the base SaveBindings is not called either.
            If Not (Me.Enabled) Then
                Return
            End If

            ' Save unconditionally whether we show a drop down (typeahead) for this field.
            If (rbtnDSDropDownList.Checked) Then
                ' The typeahead script is attached only for DropDownList and removed for every
                ' other style, so switching away clears it.
                Me.SetPassthrough("onkeypress", "dropDownListTypeAhead(this,false)", True)
            Else
                Me.RemovePassthrough("onkeypress")
            End If

            ' for enum fields - handle treating other values as checked.
            If (False = rbtnDSCheckBox.Checked) Then
                ' This passthrough belongs to the CheckBox style only.
                Me.RemovePassthrough("TreatOtherValuesAsChecked")
            End If

            Dim displayStyle As String
            Dim oldDisplayStyle As String
            Dim oldCSSClass As String
            Dim selectedDisplayStyle As String

            ' For mobile, set the css class of the control if the current class
            ' has not been changed to something that seems specific.
            If (deviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
                ' An empty class counts as not set by the user, so the mobile default below is
                ' applied.
                If (StringUtils.InvariantUCase(_cssClass) <> "") Then
                    ' A class equal to one of the six mobile defaults may be replaced by the
                    ' default for the new style; any other value is the user's own, and the GoTo
                    ' skips the whole mobile block.
                    If (StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileCheckbox")) OrElse _
                        StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileRadioButton")) OrElse _
                        StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileSelector")) OrElse _
                        StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileLink")) OrElse _
                        StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileFilterInput")) OrElse _
                        StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase("mobileFieldInput"))) Then
                        ' Fall through.
                    Else
                        ' GoTo end of if block because css class has been set specifically by the user , do nothing.
                        GoTo CssClassHasBeenSet
                    End If
                End If

                ' If node arrives here it means, class has not been set by the user or class has one of the default values.
                Dim cssClass As String = ""
                ' Example: on a small device, a tag whose class is "mobileFieldInput" and that now
                ' shows DropDownList gets "mobileFilterInput"; styles not listed fall back to
                ' "mobileFieldInput".
                If rbtnDSCheckBox.Checked Then
                    cssClass = "mobileCheckbox"
                ElseIf rbtnDSRadioButtonList.Checked Then
                    cssClass = "mobileRadioButton"
                ElseIf rbtnDSSelector.Checked Then
                    cssClass = "mobileSelector"
                ElseIf rbtnDSLinkButton.Checked Then
                    cssClass = "mobileLink"
                ElseIf rbtnDSDropDownList.Checked Then
                    cssClass = "mobileFilterInput"
                Else
                    cssClass = "mobileFieldInput"
                End If

                ' The passthrough is written only when the class actually changes.
                If Not StringUtils.InvariantUCase(_cssClass).Equals(StringUtils.InvariantUCase(cssClass)) Then
                    Me.SetPassthrough(CSSCLASS_PARAM_NAME, cssClass, True)
                End If
            End If

' Jump target for a user-set mobile class; processing resumes here for every device size.
CssClassHasBeenSet:

            oldDisplayStyle = GetAttribute("FieldDisplayStyle")

            Dim displayPopupThreshold As String = AppInfoSettings.Current.GetOptionString("DisplayPopupThreshold", "GeneralAppOptions/TextControls", _
                                                    "", Cdf.Constants.DeviceSizeEnum.Large)

            ' Literal and Label get defaults only for popup and length properties that are
            ' missing, so values the user already set are kept.
            If (rbtnDSLiteral.Checked = True) Or (rbtnDSLabel.Checked = True) Then
                ' If the popup threshold option does not exist then populate it with default value. This is done to fix a settings file entry error.
                If (Me.CurrentCompositor.IsPropertyExists("PopupThreshold", True) = False) Then
                    Me.SetPassthrough("PopupThreshold", "Default", True)
                End If
                ' If the FieldMaxLength option does not exist then populate it with default value. This is done to fix a settings file entry error.
                If (Me.CurrentCompositor.IsPropertyExists("FieldMaxLength", True) = False) Then
                    Me.SetPassthrough("FieldMaxLength", "Default", True)
                End If
                ' If the PopupDisplay option does not exist then populate it with default value. This is done to fix a settings file entry error.
                If (Me.CurrentCompositor.IsPropertyExists("PopupDisplay", True) = False) Then
                    Me.SetPassthrough("PopupDisplay", "True", True)
                End If
                ' The popup title defaults to the column's UI name and is skipped when no column
                ' definition is loaded.
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowTitle", True) = False AndAlso Not IsNothing(Me.CurrentColumnDef)) Then
                    Me.SetPassthrough("PopupWindowTitle", Me.CurrentColumnDef.DefaultUiName, True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowPersist", True) = False) Then
                    Me.SetPassthrough("PopupWindowPersist", "False", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowHeight", True) = False) Then
                    Me.SetPassthrough("PopupWindowHeight", "200", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowWidth", True) = False) Then
                    Me.SetPassthrough("PopupWindowWidth", "300", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True) = False) Then
                    Me.SetPassthrough("PopupWindowScrollBar", "True", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("HTMLEncodeValue", True) = False) Then
                    Me.SetPassthrough("HTMLEncodeValue", "Default", True)
                End If
                Me.RemovePassthrough("EnableIncrementDecrementButtons")
            Else
                ' Popup threshold and field max length apply only to Literal and Label.
                Me.RemovePassthrough("PopupThreshold")
                Me.RemovePassthrough("FieldMaxLength")
            End If
            ' Image gets the same popup defaults as Literal/Label, except the threshold and length
            ' settings.
            If (rbtnDSImage.Checked = True) Then
                If (Me.CurrentCompositor.IsPropertyExists("PopupDisplay", True) = False) Then
                    Me.SetPassthrough("PopupDisplay", "True", True)
                End If
                ' ImagePercentSize is added only for columns whose type is "Image".
                If Not IsNothing(Me.CurrentColumnDef) AndAlso Me.CurrentColumnDef.Type = "Image" AndAlso Not Me.CurrentCompositor.IsPropertyExists("ImagePercentSize", True) Then
                    Me.SetPassthrough("ImagePercentSize", "Default", True)
                End If
                If Me.CurrentCompositor.IsPropertyExists("PopupWindowTitle", True) = False AndAlso Me.CurrentColumnDef IsNot Nothing Then
                    Me.SetPassthrough("PopupWindowTitle", Me.CurrentColumnDef.DefaultUiName, True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowPersist", True) = False) Then
                    Me.SetPassthrough("PopupWindowPersist", "False", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowHeight", True) = False) Then
                    Me.SetPassthrough("PopupWindowHeight", "200", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowWidth", True) = False) Then
                    Me.SetPassthrough("PopupWindowWidth", "300", True)
                End If
                If (Me.CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True) = False) Then
                    Me.SetPassthrough("PopupWindowScrollBar", "True", True)
                End If
            Else
                ' Keep the popup properties only for Literal and Label when they exist.
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupDisplay", True)) Then
                    Me.RemovePassthrough("PopupDisplay")
                End If
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupWindowTitle", True)) Then
                    Me.RemovePassthrough("PopupWindowTitle")
                End If
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupWindowPersist", True)) Then
                    Me.RemovePassthrough("PopupWindowPersist")
                End If
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupWindowHeight", True)) Then
                    Me.RemovePassthrough("PopupWindowHeight")
                End If
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupWindowWidth", True)) Then
                    Me.RemovePassthrough("PopupWindowWidth")
                End If
                If Not ((rbtnDSLiteral.Checked Or rbtnDSLabel.Checked) And Me.CurrentCompositor.IsPropertyExists("PopupWindowScrollBar", True)) Then
                    Me.RemovePassthrough("PopupWindowScrollBar")
                End If
                ' The image size setting is dropped for every style but Image.
                Me.RemovePassthrough("ImagePercentSize")
            End If

            If (rbtnDSLabel.Checked = True) Or (rbtnDSLiteral.Checked = True) Then
                ' Nothing needs to be done here.
            Else
                ' Null text, whitespace encoding and wrapping apply only to the text-display
                ' styles Label and Literal.
                Me.RemovePassthrough("NullValueText")
                Me.RemovePassthrough("HtmlEncodeWhiteSpace")
                Me.RemovePassthrough("AllowWrapping")
            End If

            ' The style is written only when it differs from the stored attribute; with no button
            ' checked the attribute becomes "".
            selectedDisplayStyle = Me.GetSelectedDisplayStyle()
            displayStyle = Me.GetAttribute("FieldDisplayStyle")

            If displayStyle Is Nothing OrElse selectedDisplayStyle <> displayStyle Then
                Me.SetAttribute("FieldDisplayStyle", selectedDisplayStyle)
            End If


            If (rbtnDSTextBox.Checked = True) Then
                ' Nothing needs to be done here.
            Else
                ' The Columns width passthrough applies only to TextBox.
                Me.RemovePassthrough(TEXTBOXWIDTH_PARAM_NAME)
            End If

            ' we need to handle the flFieldName for File fields
            If Not (Me.rbtnDSFileDownLoad.Checked = True OrElse _
                rbtnDSFileUpload.Checked = True) Then
                Me.RemovePassthrough(FilenameField)
            End If


            If (rbtnDSTextBox.Checked = True) Then
                ' Nothing needs to be done here.
            Else
                ' Text mode and rich-text settings are TextBox only; Rows is also kept for
                ' ListBox, which uses it for its height.
                Me.RemovePassthrough(TEXTMODE_PARAM_NAME)
                If Not (rbtnDSListBox.Checked = True) Then
                    Me.RemovePassthrough(TEXTBOXROWS_PARAM_NAME)
                End If
                Me.RemovePassthrough("RichTextEditorHeight")
                Me.RemovePassthrough("RichTextEditorWidth")
                Me.RemovePassthrough("RichTextEditorType")
                Me.RemovePassthrough("RichTextEditorShowToolbar")
            End If

            ' MaxGeneratedItems is a Passthrough param "Max Options"
            ' It is applicable for fields which have generated items.
            ' So for DDL, ListBox and RBS
            If Not (rbtnDSDropDownList.Checked = True) Then
                If Not (rbtnDSListBox.Checked = True) Then
                    If Not (rbtnDSRadioButtonList.Checked = True) Then
                        Me.RemovePassthrough(MAXITEMS_PARAM_NAME)
                    End If
                End If
            End If

            ' AutoGenerateItems is a Passthrough param "Include Blank Option"
            ' It is applicable for fields which have generated items.
            ' So for DDL, ListBox, RBS and Selector
            If Not (rbtnDSDropDownList.Checked = True) Then
                If Not (rbtnDSListBox.Checked = True) Then
                    If Not (rbtnDSRadioButtonList.Checked = True) Then
                        If Not (rbtnDSSelector.Checked = True) Then
                            Me.RemoveAttribute(AUTOGENERATEITEMS_PARAM_NAME)
                        End If
                    End If
                End If
            End If

            ' save data
            If (rbtnDSImageButton.Checked = True OrElse _
                rbtnDSLinkButton.Checked = True OrElse _
                rbtnDSPushButton.Checked = True) Then
                ' Button styles never keep SaveData, while every other style keeps it.
                Me.RemovePassthrough(SAVEDATA_PARAM_NAME)
            End If

            ' for button types only
            ' Removing Confirmation message code
            If Not ((Me.rbtnDSImageButton.Checked = True) _
                OrElse (rbtnDSLinkButton.Checked = True) _
                OrElse (rbtnDSPushButton.Checked = True)) Then

                ' this is the code to remove LinkButton/PushButton/ImageButton specific passthroughs
                Me.ClearButtonStylePassthroughs()

                ' Removing SendEmail code
                Me.RemoveSendEmailPassthrough()
            End If

            ' save css class and display style

            oldCSSClass = ""

            ' Class takes priority over CssClass when reading the current class, and field_input
            ' is the fallback.
            If Me.CurrentCompositor.IsPropertyExists(CLASS_PARAM_NAME, False) Then
                oldCSSClass = Me.GetPassthrough(CLASS_PARAM_NAME)
            ElseIf Me.CurrentCompositor.IsPropertyExists(CSSCLASS_PARAM_NAME, False) Then
                oldCSSClass = Me.GetPassthrough(CSSCLASS_PARAM_NAME)
            End If

            If oldCSSClass = "" Then
                oldCSSClass = FIELDINPUT
            End If

            ' Literal renders no class. The four input styles get the old class as CssClass when
            ' CssClass is missing, and Class is always dropped. Example: Class="abc" with no
            ' CssClass and TextBox chosen ends with CssClass="abc" and no Class. Other styles lose
            ' CssClass only when it was absent or equal to field_input.
            If (rbtnDSLiteral.Checked = True) Then
                Me.RemovePassthrough(CSSCLASS_PARAM_NAME)
                Me.RemovePassthrough(CLASS_PARAM_NAME)
            ElseIf (rbtnDSDropDownList.Checked = True) Or _
                rbtnDSFileUpload.Checked = True Or _
                (rbtnDSListBox.Checked = True) Or _
                (rbtnDSTextBox.Checked = True) Then
                If Not Me.CurrentCompositor.IsPropertyExists(CSSCLASS_PARAM_NAME, True) Then
                    Me.SetPassthrough(CSSCLASS_PARAM_NAME, oldCSSClass, True)
                End If
                Me.RemovePassthrough(CLASS_PARAM_NAME)
            Else
                If (oldCSSClass = FIELDINPUT) Then
                    Me.RemovePassthrough(CSSCLASS_PARAM_NAME)
                End If
                Me.RemovePassthrough(CLASS_PARAM_NAME)
            End If

            ' Set Required Field Validation property for the PROPER display types
            oldDisplayStyle = Me.GetAttribute("FieldDisplayStyle")
            Select Case oldDisplayStyle
                Case "DropDownList", "ListBox", "RadioButtonList", "QuickSelector", "FileUpload", "TextBox"
                Case Else
                    ' Styles that take no user input have their required validator turned off and
                    ' its initial value removed, but only where these passthroughs already exist.
                    If Me.CurrentCompositor.IsPropertyExists(_requiredPassthroughName, False) Then
                        Me.SetPassthrough(_requiredPassthroughName, Boolean.FalseString, True)
                    End If
                    If Me.CurrentCompositor.IsPropertyExists(_requiredPassthroughInitialValue, False) Then
                        Me.RemovePassthrough(_requiredPassthroughInitialValue)
                    End If
            End Select

            ' Special handling for Date Selector Link controls. 
            If rbtnDSLiteral.Checked Or rbtnDSLabel.Checked Then
                Me.RemovePassthrough(_generateDateSelector)
            End If

            ' Called last, so the base class sees every passthrough and attribute change made
            ' above.
            MyBase.SaveBindings(deviceSize)

        End Sub

        ''' <summary>
        ''' Removes the passthroughs that only LinkButton, PushButton and ImageButton use.
        ''' </summary>
        Private Sub ClearButtonStylePassthroughs()
            ' this is the code to remove LinkButton/PushButton/ImageButton specific passthroughs
            Me.RemovePassthrough("CausesValidation")
            Me.RemovePassthrough("Consumers")
            Me.RemovePassthrough("RedirectURL")
            Me.RemovePassthrough("RedirectArgument")
            Me.RemovePassthrough("CommandName")
        End Sub

#Region "Help Handling functions"
        ''' <summary>
        ''' Opens the DisplayStyle help topic.
        ''' </summary>
        Private Sub pbxDisplayStyleHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxDisplayStyleHelp.Click
            HelpMenuHandler.ShowHelp(Me, "DisplayStyle")
        End Sub

        ''' <summary>
        ''' Shows the same DisplayStyle help topic as pbxDisplayStyleHelp_Click.
        ''' </summary>
        Private Sub pbxFlDownLoadFldHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            HelpMenuHandler.ShowHelp(Me, "DisplayStyle")
        End Sub

#End Region

    End Class

End Namespace
