' Builds the property panel for a field-value tag binding: it reads the tag's stored attributes
' and passthrough values, loads them into the panel's controls, and in SuperBasic mode hides the
' advanced controls and moves a few onto the form itself. The constructor builds the
' per-compositor passthrough names and sets the table and column definitions first, then
' InitializeBindableControls fills the panel in a fixed order: field label, display style,
' visibility, display format, style-specific values, date selector and required checkbox. The
' shared InitializeDisplayFormat picks a format from the stored passthrough, then the column's own
' format, then the list item marked as default.
Option Explicit On 

Imports System
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class FieldValueStyleBinder
    Inherits TagBinderBase
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, "FieldValue")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Select Case Me.GetPassthrough("HTMLEncodeValue")
            Case "False"
                cmbShowAsHTML.SelectedItem = "Rich text"
            Case "True"
                cmbShowAsHTML.SelectedItem = "HTML source"
            Case Else
                cmbShowAsHTML.SelectedItem = "Default"
        End Select

        ' When the option item is present, the editor list is replaced by six fixed entries;
        ' otherwise the items already in cmbEditorType are kept.
        If AppInfoSettings.Current.IsOptionItemPresent("RichTextEditor", "FCKEditor", "GeneralAppOptions/WebPageOptions/RichTextEditorControls") Then
            cmbEditorType.Items.Clear()
            cmbEditorType.Items.AddRange(New Object() {"ASP Multi-line", "Default", "HTML Editor", "Cute Editor", "CKEditor", "FCKEditor"})
        End If

        ' The companion field list reads the Table attribute directly, so it can be filled before
        ' SetTableDef runs.
        InitialiseFileCompanionField()
        ' Prefixing with the compositor name keeps the required, initial value and date selector
        ' settings of each compositor apart. These names must exist before
        ' InitializeBindableControls, because UpdateRequiredCheckboxSettings reads
        ' _requiredPassthroughName.
        _requiredPassthroughName = CurrentCompositorName + REQUIRED_PASSTHROUGH_ATTRIBUTE_NAME_SUFFIX
        _requiredPassthroughInitialValue = CurrentCompositorName + REQUIRED_PASSTHROUGH_INITIAL_VALUE_SUFFIX
        _dateSelectorPassthroughName = CurrentCompositorName + DATE_SELECTOR_PASSTHROUGH_SUFFIX

        ' set table and column defs
        Me.SetTableDef(GetAttribute("Table"))
        ' The column definition must be set before InitializeBindableControls, since the display
        ' format setup reads CurrentColumnDef and disables the format combo when it is Nothing.
        Me.SetColumnDef(GetAttribute("Field"))
        InitializeBindableControls(node)
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
            ' The gap is measured before anything moves and is passed with a zero second offset to
            ' both display format controls. For example, a label at X 130 and a checkbox at X 10
            ' give a difference of 120.
            Dim difference As Integer = lblDisplayFormat.Location.X - cbxVisible.Location.X

            cbxRequired.Visible = False
            cbxVisible.Visible = False
            btnEditDisplayProperties.Visible = False
            gbxDSOptions.Visible = False
            pnlLiteralLabelStyleOptions.Visible = False
            pnlListStyleOptions.Visible = False
            pnlCheckBoxStyleOptions.Visible = False
            pnlButtonStyleOptions.Location = New Point(0, 70)

            BindingWizard.MoveControlUpAndLeft(lblDisplayFormat, difference, 0)
            BindingWizard.MoveControlUpAndLeft(cmbDisplayFormat, difference, 0)

            ' The help icon is placed after the combo has moved: 2 pixels right of its edge and 2
            ' pixels below its top.
            PictureBox1.Location = New Point(cmbDisplayFormat.Location.X + cmbDisplayFormat.Width + 2, cmbDisplayFormat.Location.Y + 2)

            ' A control belongs to one Controls collection at a time, so the field controls are
            ' taken out of the hidden panel and added to the form to stay visible. They then form
            ' a row 30 pixels below the display format row, and the help icon is placed from
            ' cmbField's new position.
            If pnlFileDownload.Visible Then
                pnlFileDownload.Visible = False
                pnlFileDownload.Controls.Remove(lblFieldLabel)
                pnlFileDownload.Controls.Remove(cmbField)
                pnlFileDownload.Controls.Remove(pbxFlDownLoadFldHelp)

                lblFieldLabel.Location = New Point(lblDisplayFormat.Location.X, lblDisplayFormat.Location.Y + 30)

                cmbField.Location = New Point(cmbDisplayFormat.Location.X, cmbDisplayFormat.Location.Y + 30)

                pbxFlDownLoadFldHelp.Location = New Point(cmbField.Location.X + cmbField.Width + 2, cmbField.Location.Y + 2)
                Me.Controls.Add(lblFieldLabel)
                Me.Controls.Add(cmbField)
                Me.Controls.Add(pbxFlDownLoadFldHelp)
            End If

            ' The editor type controls move to the same +30 row. The label is left-aligned and the
            ' combo takes the display format combo's size, so the two rows line up.
            If pnlTextBoxStyleOptions.Visible Then
                pnlTextBoxStyleOptions.Visible = False
                pnlTextBoxStyleOptions.Controls.Remove(lblEditorType)
                pnlTextBoxStyleOptions.Controls.Remove(cmbEditorType)
                lblEditorType.Location = New Point(lblDisplayFormat.Location.X, lblDisplayFormat.Location.Y + 30)
                lblEditorType.TextAlign = ContentAlignment.MiddleLeft
                cmbEditorType.Location = New Point(cmbDisplayFormat.Location.X, cmbDisplayFormat.Location.Y + 30)
                cmbEditorType.Size = cmbDisplayFormat.Size
                Me.Controls.Add(lblEditorType)
                Me.Controls.Add(cmbEditorType)
            End If
        End If
    End Sub

    Private Sub InitializeBindableControls(ByVal node As BinderTreeNode)
        Dim tabl As String

        ' With no table, the field label is hidden, the "no table" label is shown and property
        ' editing is disabled. With a table but no field, the placeholder text is shown instead.
        tabl = GetAttribute("Table")
        If tabl <> "" Then
            Dim fld As String = GetAttribute("Field")
            If fld <> "" Then
                lblTableField.Text = TableNamingManager.GetFieldDisplayText(tabl, fld)
                btnEditDisplayProperties.Enabled = True
            Else
                lblTableField.Text = "(no field selected)"
                btnEditDisplayProperties.Enabled = False
            End If
            lblNoTableField.Visible = False
        Else
            lblTableField.Visible = False
            lblNoTableField.Visible = True
            btnEditDisplayProperties.Enabled = False
        End If
        _cssClass = Me.GetPassthrough(CSSCLASS_PARAM_NAME)

        ' The display style comes from the FieldDisplayStyle attribute, then the node's TypeParam,
        ' then Literal. A name that SetDisplayStyleRadioButton does not recognise leaves
        ' ControlStyle unchanged, but _oldDisplayStyle still records the raw string.
        Dim displayStyle As String = Me.GetAttribute("FieldDisplayStyle")
        If displayStyle <> "" Then
            SetDisplayStyleRadioButton(displayStyle)
            _oldDisplayStyle = displayStyle
        Else
            If node.TypeParam <> "" Then
                SetDisplayStyleRadioButton(CType(node.TypeParam, String))
                _oldDisplayStyle = CType(node.TypeParam, String)
            Else
                Me.ControlStyle = controlStyles.DSLiteral
                rbtnDSLiteral_Click(Me, Nothing)
                _oldDisplayStyle = "Literal"
            End If
        End If

        'Visible Property
        Dim visible As String = Me.GetPassthrough(VISIBLE_PARAM_NAME)
        ' The value is lowercased first, so "True" and "true" both check the box. A value starting
        ' with SERVER_TAG_OPEN disables the checkbox and leaves its checked state as it is. An
        ' empty value checks the box, and any other text, such as "false", clears it.
        visible = BaseClasses.Utils.StringUtils.InvariantLCase(visible)
        If visible.StartsWith(SERVER_TAG_OPEN) Then
            cbxVisible.Enabled = False
        Else
            cbxVisible.Enabled = True
            If visible = BaseClasses.Utils.StringUtils.InvariantLCase("") OrElse visible = BaseClasses.Utils.StringUtils.InvariantLCase(True.TrueString) Then
                cbxVisible.Checked = True
            Else
                cbxVisible.Checked = False
            End If
        End If

        ' These steps run after the display style is set, because SetStyleSpecificProperties
        ' branches on ControlStyle.
        InitializeDisplayFormatForPropertyDialog()

        SetStyleSpecificProperties()
        SetDateSelectorControls()
        UpdateRequiredCheckboxSettings()
    End Sub

    ''' <summary>
    ''' The flag is raised while cbxRequired is changed from code and lowered at the end, so the
    ''' change handler can tell these updates apart from the user's clicks.
    ''' </summary>
    Private Sub UpdateRequiredCheckboxSettings()
        _suppressRequiredCheckedChangedHandling = True
        Dim displayStyle As String = Me.GetAttribute("FieldDisplayStyle")
        Select Case displayStyle
            ' The match is case-sensitive on the attribute itself. A style taken only from
            ' TypeParam leaves the attribute empty and falls into Case Else, which clears and
            ' disables the checkbox. This branch never re-enables it.
            Case "QuickSelector", "DropDownList", "ListBox", "RadioButtonList", "FileUpload", "TextBox"
                Dim isRequired As String = Me.GetPassthrough(_requiredPassthroughName)

                ' Only the exact string "True" checks the box; an empty or missing value leaves it
                ' unchecked.
                Me.cbxRequired.Checked = IIf(isRequired = "True", True, False)
                If cbxRequired.Checked Then
                    ' A required FileUpload stays checked only when the framework 2.0 or 3.5 flag
                    ' is set; otherwise it is cleared.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(displayStyle).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("FileUpload")) Then
                        If Not ApplicationFunctions.IsFrameWork20 AndAlso Not ApplicationFunctions.IsFrameWork35 Then
                            cbxRequired.Checked = False
                        End If
                    End If
                End If
            Case Else
                cbxRequired.Checked = False
                cbxRequired.Enabled = False
        End Select
        _suppressRequiredCheckedChangedHandling = False
    End Sub

    ''' <summary>
    ''' Returns True when the column is flagged Required, or when it is NotNull with no default. For
    ''' example, a NotNull column with default "0" gives False, while a NotNull column with a
    ''' Nothing or empty default gives True. A missing column definition gives False.
    ''' </summary>
    Private Function MustBeRequired() As Boolean
        If CurrentColumnDef Is Nothing Then
            Return False
        End If

        If CurrentColumnDef.Required Then
            Return True
        End If
        If CurrentColumnDef.NotNull Then
            If Not IsNothing(CurrentColumnDef.DefaultValue) AndAlso CurrentColumnDef.DefaultValue <> "" Then
                Return False
            Else
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub InitializeDisplayFormatForPropertyDialog()
        If CurrentColumnDef Is Nothing Then
            Me.cmbDisplayFormat.Enabled = False
        Else
            ' PopulateFormat may leave the combo disabled. In that case the stored DataFormat
            ' passthrough is removed and the text is cleared, so no stale format survives.
            Dialogs.FieldPropertiesDialog.PopulateFormat(Me.cmbDisplayFormat, CurrentColumnDef.Type, CurrentColumnDef, False, True)
            If Not cmbDisplayFormat.Enabled Then
                RemovePassthrough(DATAFORMAT_PARAM_NAME)
                cmbDisplayFormat.Text = ""
            Else
                InitializeDisplayFormat(cmbDisplayFormat, CurrentColumnDef, ComponentDef, CurrentCompositor, CurrentCompositorName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The method is shared and takes the definitions as arguments, so it keeps no instance state.
    ''' A stored DataFormat passthrough wins over the column's Format, and an empty column Format
    ''' falls back to the sentinel item. A null column definition returns with the combo untouched.
    ''' </summary>
    Friend Shared Sub InitializeDisplayFormat(ByVal cmbCtrl As ComboBox, ByVal colDef As Designer.SchemaManagement.ColumnDefinition,
                                              ByVal compDef As Designer.Cdf.ComponentDefinition, ByVal comp As Designer.Cdf.ComponentAttributeGroup,
                                              ByVal compName As String)
        If colDef Is Nothing Then
            Return
        End If

        Dim dformat As String = ""
        If comp IsNot Nothing Then
            dformat = GetPassthrough(compDef, comp, compName, DATAFORMAT_PARAM_NAME)
        End If

        If dformat <> "" Then
            ' A format that matches no item's Value cannot be selected, so the combo switches to
            ' DropDown style and shows the raw string as editable text. Any custom format is kept
            ' this way.
            If FormatInList(dformat, cmbCtrl) Then
                BinderUtils.SetSelectedItemValue(cmbCtrl, GetPassthrough(compDef, comp, compName, DATAFORMAT_PARAM_NAME), False)
            Else
                cmbCtrl.SelectedIndex = -1
                cmbCtrl.DropDownStyle = ComboBoxStyle.DropDown
                cmbCtrl.Text = dformat
            End If
        Else
            ' Only when both the passthrough and the column format are empty is the
            ' sentinel-marked default chosen.
            If colDef.Format = "" Then
                SelectDefaultFormat(cmbCtrl)
            ElseIf FormatInList(colDef.Format, cmbCtrl) Then
                BinderUtils.SetSelectedItemValue(cmbCtrl, colDef.Format, False)
            Else
                cmbCtrl.SelectedIndex = -1
                cmbCtrl.DropDownStyle = ComboBoxStyle.DropDown
                cmbCtrl.Text = colDef.Format
            End If
        End If
    End Sub

    Private Shared Sub SelectDefaultFormat(ByVal cmbCtrl As ComboBox)
        Dim item As ListItem
        ' Each item is cast to ListItem by the loop, so every entry must be a ListItem or the cast
        ' throws. The first item whose text contains the sentinel wins. If none match, the
        ' selection is left as it was.
        For Each item In cmbCtrl.Items
            If item.Text.IndexOf(DEFAULT_FORMAT_SENTINEL) > -1 Then
                cmbCtrl.SelectedItem = item
                Return
            End If
        Next
    End Sub

    Private Shared Function FormatInList(ByVal fmt As String, ByVal cmbCtrl As ComboBox) As Boolean
        Dim item As ListItem

        For Each item In cmbCtrl.Items
            ' The check is an exact, case-sensitive comparison against each item's Value, not its
            ' display Text.
            If item.Value = fmt Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        HelpMenuHandler.ShowHelp(CType(sender, Control), "TablePropertiesDisplayFormat")
    End Sub

    Private Sub SetDisplayStyleRadioButton(ByVal displayStyle As String)
        ' Both sides are lowercased, so "textbox" and "TextBox" match. Each case sets ControlStyle
        ' and then calls the button's handler with a Nothing event argument, so the panel is laid
        ' out as if the user had clicked. FileDownload goes through its CheckedChanged handler
        ' instead. An unknown name matches no case and changes nothing.
        Select Case BaseClasses.Utils.StringUtils.InvariantLCase(displayStyle)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("CheckBox")
                Me.ControlStyle = controlStyles.DSCheckBox
                rbtnDSCheckBox_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("DropDownList")
                Me.ControlStyle = controlStyles.DSDropDownList
                rbtnDSDropDownList_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("FileUpload")
                Me.ControlStyle = controlStyles.DSFileUpload
                rbtnDSFileUpload_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("Image")
                Me.ControlStyle = controlStyles.DSImage
                rbtnDSImage_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("ImageButton")
                Me.ControlStyle = controlStyles.DSImageButton
                rbtnDSImageButton_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("Label")
                Me.ControlStyle = controlStyles.DSLabel
                rbtnDSLabel_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("LinkButton")
                Me.ControlStyle = controlStyles.DSLinkButton
                rbtnDSLinkButton_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("ListBox")
                Me.ControlStyle = controlStyles.DSListBox
                rbtnDSListBox_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("Literal")
                Me.ControlStyle = controlStyles.DSLiteral
                rbtnDSLiteral_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("PushButton")
                Me.ControlStyle = controlStyles.DSPushButton
                rbtnDSPushButton_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("RadioButtonList")
                Me.ControlStyle = controlStyles.DSRadioButtonList
                rbtnDSRadioButtonList_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("QuickSelector")
                Me.ControlStyle = controlStyles.DSSelector
                rbtnDSSelector_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("TextBox")
                Me.ControlStyle = controlStyles.DSTextBox
                rbtnDSTextBox_Click(Me, Nothing)

            Case BaseClasses.Utils.StringUtils.InvariantLCase("FileDownload")
                Me.ControlStyle = controlStyles.DSFileDownLoad
                rbtnDSFileDownLoad_CheckedChanged(Me, Nothing)

        End Select
    End Sub

    Private Function GetSelectedDisplayStyle() As String
        Dim displayStyle As String
        ' This maps ControlStyle back to the attribute strings accepted by
        ' SetDisplayStyleRadioButton, so the two mappings must be kept in step. An unmapped style
        ' returns an empty string.
        Select Case Me.ControlStyle
            Case controlStyles.DSCheckBox
                displayStyle = "CheckBox"

            Case controlStyles.DSDropDownList
                displayStyle = "DropDownList"

            Case controlStyles.DSListBox
                displayStyle = "ListBox"

            Case controlStyles.DSRadioButtonList
                displayStyle = "RadioButtonList"

            Case controlStyles.DSSelector
                displayStyle = "QuickSelector"

            Case controlStyles.DSFileUpload
                displayStyle = "FileUpload"

            Case controlStyles.DSImage
                displayStyle = "Image"

            Case controlStyles.DSLabel
                displayStyle = "Label"

            Case controlStyles.DSLiteral
                displayStyle = "Literal"

            Case controlStyles.DSImageButton
                displayStyle = "ImageButton"

            Case controlStyles.DSLinkButton
                displayStyle = "LinkButton"

            Case controlStyles.DSPushButton
                displayStyle = "PushButton"

            Case controlStyles.DSTextBox
                displayStyle = "TextBox"

            Case controlStyles.DSFileDownLoad
                displayStyle = "FileDownload"

            Case Else
                displayStyle = ""
        End Select
        Return displayStyle
    End Function

    Private Sub SetStyleSpecificProperties()
        ' Values are copied from passthroughs only for the current ControlStyle. FileUpload,
        ' FileDownload, Image, the button styles and QuickSelector load nothing here.
        Select Case Me.ControlStyle
            Case controlStyles.DSCheckBox
                ' An empty checked or unchecked passthrough falls back to its default constant, so
                ' the boxes never start blank.
                If Me.GetPassthrough(CHECKEDVALUE_PARAM_NAME) <> "" Then
                    Me.txtCheckedValue.Text = Me.GetPassthrough(CHECKEDVALUE_PARAM_NAME)
                Else
                    Me.txtCheckedValue.Text = CHECKEDVALUE_DEFAULT
                End If

                If Me.GetPassthrough(UNCHECKEDVALUE_PARAM_NAME) <> "" Then
                    Me.txtUncheckedValue.Text = Me.GetPassthrough(UNCHECKEDVALUE_PARAM_NAME)
                Else
                    Me.txtUncheckedValue.Text = UNCHECKEDVALUE_DEFAULT
                End If

            Case controlStyles.DSDropDownList, controlStyles.DSListBox, controlStyles.DSRadioButtonList

                Me.txtMaxItemsToDisplay.Text = Me.GetPassthrough(MAXITEMS_PARAM_NAME)

                SetListModeOptions()

            Case controlStyles.DSFileUpload

            Case controlStyles.DSFileDownLoad

            Case controlStyles.DSImage

            Case controlStyles.DSLabel, controlStyles.DSLiteral
                ' Both branches enable the null-text box; only the text differs.
                If Me.GetPassthrough("NullValueText") <> "" Then
                    Me.txtNullText.Text = Me.GetPassthrough("NullValueText")
                    Me.txtNullText.Enabled = True
                Else
                    Me.txtNullText.Text = ""
                    Me.txtNullText.Enabled = True
                End If


                If Me.GetPassthrough("TextFormat") <> "" Then
                    Me.txtTextFormat.Text = Me.GetPassthrough("TextFormat")
                    Me.txtTextFormat.Enabled = True
                Else
                    Me.txtTextFormat.Text = DEFAULT_TEXT_FORMAT
                    Me.txtTextFormat.Enabled = True
                End If

                ' Whitespace encoding needs HtmlEncodeWhiteSpace to be exactly "True".
                ' AllowWrapping then picks wrap or no wrap, and any other value selects no
                ' encoding.
                If Me.GetPassthrough("HtmlEncodeWhiteSpace") = True.TrueString Then
                    If Me.GetPassthrough("AllowWrapping") = True.TrueString Then
                        rbtnEncodeWrap.Checked = True
                    Else
                        rbtnEncodeNoWrap.Checked = True
                    End If

                Else
                    rbtnNoEncoding.Checked = True
                End If

                Select Case Me.GetPassthrough("HTMLEncodeValue")

                    Case "False"
                        cmbShowAsHTML.SelectedItem = "Rich text"

                    Case "True"
                        cmbShowAsHTML.SelectedItem = "HTML source"

                    Case "Default"
                        cmbShowAsHTML.SelectedItem = "Default"

                    ' An unrecognised or empty HTMLEncodeValue is normalised: "Default" is shown
                    ' and also stored as the passthrough value.
                    Case Else
                        cmbShowAsHTML.SelectedItem = "Default"
                        Me.SetPassthrough("HTMLEncodeValue", "Default", True)
                End Select



                ' Only the exact string "True" checks Save Data.
                If Me.GetPassthrough(SAVEDATA_PARAM_NAME) = True.TrueString Then
                    Me.cbxSaveData.Checked = True
                Else
                    Me.cbxSaveData.Checked = False
                End If

            Case controlStyles.DSImageButton, controlStyles.DSLinkButton, controlStyles.DSPushButton, controlStyles.DSSelector
            Case controlStyles.DSTextBox
                ' The column width is copied as raw text; an empty passthrough leaves the box
                ' empty.
                Me.txtTextBoxColumns.Text = Me.GetPassthrough(TEXTBOXWIDTH_PARAM_NAME)

                SetTextModeOptions()
        End Select
    End Sub

    ''' <summary>
    ''' Disables the rich text editor's size, type and row controls together, including their labels
    ''' and pixel captions.
    ''' </summary>
    Private Sub donotuse_Editor()
        txtRTEHeight.Enabled = False
        txtRTEWidth.Enabled = False
        lblRTEWidth.Enabled = False
        lblRTEHeight.Enabled = False
        lblEditorType.Enabled = False
        cmbEditorType.Enabled = False
        lblASPRows.Enabled = False
        lblRTEWidthPixels.Enabled = False
        lblRTEHeightPixels.Enabled = False
        txtTextBoxRows.Enabled = False
        lblTextBoxRows.Enabled = False
    End Sub

    Private Sub InitialiseFileCompanionField()
        ' Fills cmbField with the table's fields before a saved companion value is looked up in
        ' it.
        PopulateCompanionFieldList("", GetAttribute("Table"), Me.cmbField, "FieldValue", True, True)

        Dim CompFieldSavedValue As String = Me.GetPassthrough(FilenameField)
        ' A blank saved value keeps whatever selection the populate call made. A non-blank value
        ' selects the first item whose Text matches it exactly. If none matches, the first item is
        ' selected, so a renamed or removed field falls back to index 0.
        If Not CompFieldSavedValue Is Nothing AndAlso CompFieldSavedValue.Trim() <> "" AndAlso Not Me.cmbField Is Nothing Then
            Dim item As ListItem
            For Each item In Me.cmbField.Items
                If item.Text.Equals(CompFieldSavedValue) Then
                    Me.cmbField.SelectedItem = item
                    Return
                End If
            Next
            Me.cmbField.SelectedIndex = 0
        End If
    End Sub
End Class
End Namespace
