' Defines a Windows Forms dialog that sets one email address, and in the "From" modes also a
' display name, each as a typed constant or as a field token built from a Table or Record control
' in the component definition. The caller sets the binding control, binder tree, component
' definition, mode and, in edit modes, the emailAddress object, then shows the form. Load gathers
' candidate controls from the component definition and from item templates found by walking the
' binder tree. It then either prepares add mode or restores the stored choices. Each
' record-control combo fills its field combo with email-capable columns when its selection
' changes. OK validates the inputs, writes the result back into emailAddress and closes with
' DialogResult.OK.
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Namespace DesignerUI
Friend Class EmailAddressEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load and the field-value handler compare Mode with these values; any other value, including
    ''' both edit modes, takes the restore path in Load.
    ''' </summary>
    Friend Const MODE_ADD_FROM As String = "AddFrom"
    Friend Const MODE_Edit_FROM As String = "EditFrom"
    Friend Const MODE_ADD_REST As String = "AddRest"
    Friend Const MODE_EDIT_REST As String = "EditRest"
    ''' <summary>
    ''' Load and GetParentCurrentControlName dereference this without a null check, so it must be
    ''' set before the form is shown.
    ''' </summary>
    Private _currentBindingControl As TagBinderBase
    ''' <summary>
    ''' Set to True whenever a selected or restored record control is a Table compositor, and to
    ''' False for Record compositors and item templates. Load resets it to False before restoring.
    ''' </summary>
    Private _isTableControl As Boolean
    ''' <summary>
    ''' Item template record control IDs, index-aligned with _hashItemTemplateTableName.
    ''' PopulateItemTemplatesList rebuilds both lists together on each Load.
    ''' </summary>
    Private _hashItemTemplateID As ArrayList
    ''' <summary>
    ''' Binder tree text of the Table whose item template ID sits at the same index in
    ''' _hashItemTemplateID.
    ''' </summary>
    Private _hashItemTemplateTableName As ArrayList
    ''' <summary>
    ''' Gives access to the binder tree; its root and selected node drive item template discovery
    ''' and parent control lookup.
    ''' </summary>
    Private _binder As BindingWizard
    Private _componentDef As ComponentDefinition
    ''' <summary>
    ''' One of the MODE_ constants, chosen by the caller before Load runs.
    ''' </summary>
    Private _mode As String
    ''' <summary>
    ''' When "selected records" or "all records", Load offers only Table controls; any other value
    ''' offers Tables, Records and item templates.
    ''' </summary>
    Private _selection As String
    ''' <summary>
    ''' Shared in/out state: edit modes read it during Load, and OK writes the email and display
    ''' name settings back into it for the caller to read.
    ''' </summary>
    Friend emailAddress As New GalvaVik.Designer.EmailAddress


    Friend Property CurrentBindingControl() As TagBinderBase
        Get
            Return _currentBindingControl
        End Get
        Set(ByVal Value As TagBinderBase)
            _currentBindingControl = Value
        End Set
    End Property

    Friend Property IsTableControl() As Boolean
        Get
            Return _isTableControl
        End Get
        Set(ByVal Value As Boolean)
            _isTableControl = Value
        End Set
    End Property

    Friend Property HashItemTemplateID() As ArrayList
        Get
            Return _hashItemTemplateID
        End Get
        Set(ByVal Value As ArrayList)
            _hashItemTemplateID = Value
        End Set
    End Property

    Friend Property HashItemTemplateTableName() As ArrayList
        Get
            Return _hashItemTemplateTableName
        End Get
        Set(ByVal Value As ArrayList)
            _hashItemTemplateTableName = Value
        End Set
    End Property

    Friend Property Binder As BindingWizard
        Get
            Return _binder
        End Get
        Set(ByVal Value As BindingWizard)
            _binder = Value
        End Set
    End Property

    Friend Property ComponentDef() As ComponentDefinition
        Get
            Return _componentDef
        End Get
        Set(ByVal Value As ComponentDefinition)
            _componentDef = Value
        End Set
    End Property

    Friend Property Mode() As String
        Get
            Return _mode
        End Get
        Set(ByVal Value As String)
            _mode = Value
        End Set
    End Property

    Friend Property Selection() As String
        Get
            Return _selection
        End Get
        Set(ByVal Value As String)
            _selection = Value
        End Set
    End Property

    ''' <summary>
    ''' KeyPreview makes the form see key events before its child controls do.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Same as the parameterless constructor, but also records the selection type that limits which
    ''' controls Load lists.
    ''' </summary>
    Friend Sub New(ByVal SelectionType As String)
        MyBase.New()
        InitializeComponent()
        Me.KeyPreview = True
        Selection = SelectionType
    End Sub

    ''' <summary>
    ''' Builds both record-control lists, then sets up the radio buttons and combos for the current
    ''' Mode; ends by choosing a default record control when none was restored.
    ''' </summary>
    Private Sub EmailAddressEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Only the email list is cleared here; PopulateItemTemplatesList must run before the loops
        ' below because they read HashItemTemplateID.
        cmbBoxEmailAddressRecordControl.Items.Clear()
        PopulateItemTemplatesList()
        Dim parentCurrentControlName As String = ""

        ' Remembered so that, for a binding in a column control outside an item template, its own
        ' Record can still be offered.
        If CurrentBindingControl.ParentCompositor.Type = "Record" Then
            parentCurrentControlName = CurrentBindingControl.ParentCompositor.Name
        End If

        Dim bcRecord As ComponentAttributeGroup
        Dim recordControlType As String
        ' In Visual Basic a string equal to Nothing also equals "", so an empty InsideControl
        ' attribute counts as not inside a column control.
        Dim inColumnControl As Boolean = Not (CurrentBindingControl.GetAttribute("InsideControl") = Nothing)
        Dim insideItemTemplate As String = CurrentBindingControl.GetAttribute("InsideItemTemplate")
        Dim isInsideItemTemplate As Boolean = False
        If (Not insideItemTemplate Is Nothing) Then
            ' Case-insensitive, so "True" and "TRUE" also count as inside an item template.
            isInsideItemTemplate = insideItemTemplate.Equals("true", StringComparison.InvariantCultureIgnoreCase)
        End If
        Dim recordControlName As String
        Dim recordControl As ListItem

        Dim recordControlID As String
        Dim recordControlProp As ListItem
        Dim parentItemTemplateRecordControlID As String = ""
        Dim item As ListItem

        Dim cmpAttrGroup As ComponentAttributeGroup
        Dim validTableName As String
        Dim currentControlName As String
        Dim currentControlType As String

        ' Sets the type filter for the loop below: "Table" restricts the list to Table
        ' compositors, and "" lets both Table and Record through.
        Select Case Selection
            Case "selected records"
                currentControlName = "Table"
            Case "all records"
                currentControlName = "Table"
            Case Else
                currentControlName = ""
        End Select

        'Populate the CMB box with the table/Record controls already present in the compDef which
        'satisfy all the constarints.
        Dim i As Integer

        ' Adds each Table and Record compositor to both record-control combos, in the order the
        ' attribute groups come back.
        For Each bcRecord In ComponentDef.GetAttributeGroups.Values
            recordControlType = bcRecord.GetAttribute("Type", Nothing)
            If (currentControlName = "" OrElse currentControlName = recordControlType) Then
                If (recordControlType = "Table" Or recordControlType = "Record") Then
                    If recordControlType = "Table" Then
                        recordControlName = bcRecord.GetAttribute("Name", Nothing)
                        ' Table entries show "(selected row)" after the name, while the value
                        ' stays the bare compositor name used for lookups and tokens.
                        recordControl = New ListItem(recordControlName + " (selected row)", recordControlName)
                        ' Names with these prefixes, compared in upper case, are kept out of both
                        ' lists.
                        If ((Not StringUtils.InvariantUCase(recordControl.Value).StartsWith(StringUtils.InvariantUCase("TableTable"))) And (Not StringUtils.InvariantUCase(recordControl.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")))) Then
                            cmbBoxEmailAddressRecordControl.Items.Add(recordControl)

                            cmbBoxDisplayNameRecordControl.Items.Add(recordControl)
                        End If
                    Else
                        ' A Record is listed when the binding is not in a column control, or is
                        ' inside an item template, or when this Record is the binding's parent
                        ' compositor. Only a column-control binding outside an item template
                        ' narrows the list to its parent.
                        If Not (inColumnControl And Not isInsideItemTemplate) OrElse (parentCurrentControlName = bcRecord.Name) Then
                            recordControlProp = New ListItem(bcRecord.GetAttribute("Name", Nothing), bcRecord.GetAttribute("Name", Nothing))
                            If ((Not StringUtils.InvariantUCase(recordControlProp.Value).StartsWith(StringUtils.InvariantUCase("TableTable"))) And (Not StringUtils.InvariantUCase(recordControlProp.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")))) Then
                                cmbBoxEmailAddressRecordControl.Items.Add(recordControlProp)
                                cmbBoxDisplayNameRecordControl.Items.Add(recordControlProp)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Dim recordControlPropVal As String
        Dim recordControlIDs As ListItem
        
        parentItemTemplateRecordControlID = ""
        ' Inside an item template with no Selection filter, only the item template of the
        ' binding's enclosing Table is offered, so a template is not listed from inside another
        ' one.
        If (isInsideItemTemplate AndAlso currentControlName = "") Then
            parentItemTemplateRecordControlID = GetParentCurrentControlName()
        End If

        ' The Select above only yields "Table" or "", so this block runs only when Selection
        ' matches neither records value.
        If (currentControlName = "" OrElse currentControlName = "Record") Then
            If (HashItemTemplateID.Count > 0) Then
                For i = 0 To HashItemTemplateID.Count - 1
                    recordControlID = DirectCast(HashItemTemplateID(i), String)
                    If (parentItemTemplateRecordControlID = "" OrElse parentItemTemplateRecordControlID = recordControlID) Then  ' Adding the condition here since item template record control should not come inside same item template.
                        recordControlIDs = New ListItem(recordControlID, recordControlID)
                        ' Contains uses ListItem equality, which compares both text and value, so
                        ' a Table entry showing "(selected row)" does not block an item template
                        ' with the same value.
                        If (Not cmbBoxEmailAddressRecordControl.Items.Contains(recordControlIDs)) Then
                            ' Adding the condition here since record control ID's are named with 'Table/Record' Table/Record prefix, So there could be a possibility that the user has named his tables to these names.  That
                            'tables on the drop-down-box appear as Table/Record controls.
                            If ((Not StringUtils.InvariantUCase(recordControlIDs.Value).StartsWith(StringUtils.InvariantUCase("TableTable"))) And (Not StringUtils.InvariantUCase(recordControlIDs.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")))) Then
                                cmbBoxEmailAddressRecordControl.Items.Add(recordControlIDs)
                                cmbBoxDisplayNameRecordControl.Items.Add(recordControlIDs)
                            End If
                        End If
                    End If

                Next

            End If
        End If
        ' Cleared before restoring; the edit branches set it to True again when the restored
        ' control is a Table.
        IsTableControl = False

        ' In add mode an empty record-control list forces the constant option and greys out the
        ' data-value option while leaving it visible.
        If Mode = MODE_ADD_FROM Then
            If (cmbBoxEmailAddressRecordControl.Items.Count = 0) Then
                rbtnEmailAddressConstant.Checked = True
                rbtnEmailAddressConstant_Click(sender, e)
                txtEmailAddressConstant.Focus()
                rbtnEmailAddressDataValue.Visible = True
                rbtnEmailAddressDataValue.Enabled = False
                lblEmailAddressFieldValue.Enabled = False
            Else
                rbtnEmailAddressDataValue.Checked = True
                ' Calling the click handler directly applies the same enabling and focus changes a
                ' user click would.
                rbtnEmailAddressDataValue_Click(sender, e)
                cmbBoxEmailAddressRecordControl.Focus()
                lblEmailAddressFieldValue.Enabled = True

            End If
            ' The display name gets the same fallback as the email address. When entries exist,
            ' only focus and the label are set, so the radio buttons keep their designer state.
            If (cmbBoxDisplayNameRecordControl.Items.Count = 0) Then
                rbtnDisplayNameConstant.Checked = True
                rbtnDisplayNameConstant_Click(sender, e)
                txtDisplayNameConstant.Focus()
                rbtnDisplayNameDataValue.Visible = True
                rbtnDisplayNameDataValue.Enabled = False
                lblDisplayNameFieldValue.Enabled = False
            Else
                cmbBoxDisplayNameRecordControl.Focus()
                lblDisplayNameFieldValue.Enabled = True
            End If

        ElseIf Mode = MODE_ADD_REST Then
            If (cmbBoxEmailAddressRecordControl.Items.Count = 0) Then
                rbtnEmailAddressConstant.Checked = True
                rbtnEmailAddressConstant_Click(sender, e)
                txtEmailAddressConstant.Focus()
                rbtnEmailAddressDataValue.Visible = True
                rbtnEmailAddressDataValue.Enabled = False
                lblEmailAddressFieldValue.Enabled = False
            Else
                rbtnEmailAddressDataValue.Checked = True
                rbtnEmailAddressDataValue_Click(sender, e)
                cmbBoxEmailAddressRecordControl.Focus()
                lblEmailAddressFieldValue.Enabled = True

            End If

            ' With these disabled, OK takes the constant display-name branch and stores the
            ' trimmed contents of the hidden text box.
            grpBxDisplayName.Visible = False
            rbtnDisplayNameConstant.Enabled = False
            txtDisplayNameConstant.Enabled = False
            rbtnDisplayNameDataValue.Enabled = False
            cmbBoxDisplayNameRecordControl.Enabled = False
            cmbDisplayNameFieldValue.Enabled = False
            lblDisplayNameFieldValue.Enabled = False

        Else
            ' Edit path: restores the stored email choice, either by reselecting the record
            ' control and field or by refilling the constant text.
            If Not (emailAddress.IsEmailAddressConstant) Then
                rbtnEmailAddressDataValue.Checked = True
                rbtnEmailAddressDataValue_Click(sender, e)
                lblEmailAddressFieldValue.Enabled = True
                recordControlIDs = New ListItem("", "")

                ' Every entry is checked and the last match wins. Setting SelectedIndex raises
                ' SelectedIndexChanged, which clears and refills the field combo for that control.
                For i = 0 To cmbBoxEmailAddressRecordControl.Items.Count - 1
                    If (CType(cmbBoxEmailAddressRecordControl.Items.Item(i), ListItem).Value.Equals(emailAddress.EmailAddressControlName)) Then
                        cmbBoxEmailAddressRecordControl.SelectedIndex = i
                        recordControlIDs.Text = CType(cmbBoxEmailAddressRecordControl.Items.Item(i), ListItem).Text
                        recordControlIDs.Value = CType(cmbBoxEmailAddressRecordControl.Items.Item(i), ListItem).Value
                    End If
                Next
                recordControlPropVal = recordControlIDs.Value
                ' Item template IDs are not compositors, so they leave IsTableControl False here.
                If ComponentDef.IsCompositorExisting(recordControlPropVal) Then

                    cmpAttrGroup = ComponentDef.GetCompositor(recordControlPropVal, False)
                    If cmpAttrGroup.IsAttributePresent("Type") Then

                        currentControlType = cmpAttrGroup.GetAttribute("Type", Nothing)
                        If currentControlType.Equals("Table") Then
                            IsTableControl = True
                        End If
                    End If
                End If
                ' Must run after the record control is selected, because selecting it clears the
                ' field combo. A stored field no longer offered by the schema is added back so the
                ' old choice can still be shown.
                item = New ListItem(emailAddress.EmailAddressFieldValue, emailAddress.EmailAddressFieldValue)
                If (Not cmbEmailAddressFieldValue.Items.Contains(item)) Then
                    cmbEmailAddressFieldValue.Items.Add(item)
                End If
                cmbEmailAddressFieldValue.SelectedIndex = cmbEmailAddressFieldValue.Items.IndexOf(item)
            Else
                rbtnEmailAddressConstant.Checked = True
                rbtnEmailAddressConstant_Click(sender, e)
                lblEmailAddressFieldValue.Enabled = True
                ' An edit of a constant address still keeps the data-value option enabled if any
                ' record control is available.
                If (cmbBoxEmailAddressRecordControl.Items.Count <= 0) Then
                    rbtnEmailAddressDataValue.Enabled = False
                    lblEmailAddressFieldValue.Enabled = False
                End If
                txtEmailAddressConstant.Text = emailAddress.Email
                ' A constant email always forces a constant display name, so EditFrom below
                ' restores the display name from the text box path.
                emailAddress.IsDisplayNameConstant = True
            End If
            ' Only EditFrom restores the display name; EditRest hides its group just as AddRest
            ' does.
            If (Mode = MODE_Edit_FROM) Then
                If (emailAddress.IsDisplayNameConstant) Then
                    rbtnDisplayNameConstant.Checked = True
                    rbtnDisplayNameConstant_Click(sender, e)

                    If (cmbBoxDisplayNameRecordControl.Items.Count <= 0) Then
                        rbtnDisplayNameDataValue.Enabled = False
                        lblDisplayNameFieldValue.Enabled = False
                    End If

                    txtDisplayNameConstant.Text = emailAddress.DisplayName

                Else
                    rbtnDisplayNameDataValue.Checked = True
                    rbtnDisplayNameDataValue_Click(sender, e)
                    Dim dn_idLI As New ListItem("", "")

                    ' Mirrors the email restore: the matching record control is selected, which
                    ' refills the display-name field combo before the stored field is selected.
                    For i = 0 To cmbBoxDisplayNameRecordControl.Items.Count - 1
                        If (CType(cmbBoxDisplayNameRecordControl.Items.Item(i), ListItem).Value.Equals(emailAddress.DisplayNameControlName)) Then
                            cmbBoxDisplayNameRecordControl.SelectedIndex = i
                            dn_idLI.Text = CType(cmbBoxDisplayNameRecordControl.Items.Item(i), ListItem).Text
                            dn_idLI.Value = CType(cmbBoxDisplayNameRecordControl.Items.Item(i), ListItem).Value
                        End If
                    Next
                    Dim dn_recordControlPropVal As String
                    Dim dn_RecordControlObject As ListItem

                    dn_recordControlPropVal = dn_idLI.Value
                    If ComponentDef.IsCompositorExisting(dn_recordControlPropVal) Then

                        cmpAttrGroup = ComponentDef.GetCompositor(dn_recordControlPropVal, False)
                        If cmpAttrGroup.IsAttributePresent("Type") Then

                            validTableName = cmpAttrGroup.GetAttribute("Type", Nothing)
                            If validTableName.Equals("Table") Then
                                IsTableControl = True
                            End If
                        End If
                    End If

                    ' Re-adds the stored display-name field when the refilled list lacks it, then
                    ' selects it by ListItem equality.
                    dn_RecordControlObject = New ListItem(emailAddress.DisplayNameFieldValue, emailAddress.DisplayNameFieldValue)
                    If (Not cmbDisplayNameFieldValue.Items.Contains(dn_RecordControlObject)) Then
                        cmbDisplayNameFieldValue.Items.Add(dn_RecordControlObject)
                    End If
                    cmbDisplayNameFieldValue.SelectedIndex = cmbDisplayNameFieldValue.Items.IndexOf(dn_RecordControlObject)

                End If
            Else
                grpBxDisplayName.Visible = False
                rbtnDisplayNameConstant.Enabled = False
                txtDisplayNameConstant.Enabled = False
                rbtnDisplayNameDataValue.Enabled = False
                cmbBoxDisplayNameRecordControl.Enabled = False
                cmbDisplayNameFieldValue.Enabled = False
                lblDisplayNameFieldValue.Enabled = False

            End If
        End If
        ' Runs after the edit-mode restore when no entry is selected yet. It selects the entry equal to the
        ' binding's enclosing Table/Record (or its item template ID), else the first entry. A
        ' change of index raises SelectedIndexChanged again.
        If (cmbBoxEmailAddressRecordControl.Items.Count > 0 AndAlso cmbBoxEmailAddressRecordControl.SelectedIndex < 0) Then
            ' GetParentCurrentControlName is evaluated on each pass and returns "" when no tree
            ' node is selected or no enclosing Table or Record exists.
            Dim k As Integer = 0
            Dim matchFound As Boolean = False
            For k = 0 To cmbBoxEmailAddressRecordControl.Items.Count - 1
                If (GetParentCurrentControlName() = CType(cmbBoxEmailAddressRecordControl.Items(k), ListItem).Value) Then
                    cmbBoxEmailAddressRecordControl.SelectedIndex = k
                    matchFound = True
                    Exit For
                End If
            Next
            If (matchFound = False) Then
                cmbBoxEmailAddressRecordControl.SelectedIndex = 0
            End If
        End If
        End Sub


    ''' <summary>
    ''' Validates the email side, then the display-name side. Any failure shows a message and keeps
    ''' the dialog open, and only a fully valid pass sets DialogResult.OK and closes.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim addressValid As Boolean = True
        If rbtnEmailAddressDataValue.Checked = True Then

            If cmbBoxEmailAddressRecordControl.SelectedIndex >= 0 Then
                Dim recordControlValue As String = CType(cmbBoxEmailAddressRecordControl.SelectedItem, ListItem).Value
                ' An empty value sets addressValid False but does not return, so the field check
                ' below still runs and the dialog stays open.
                If (recordControlValue = "") Then
                    addressValid = False
                    cmbBoxEmailAddressRecordControl.Focus()
                    MessageBox.Show(Me, "Email address is not specified. Please select a table or record control from the list.", "Missing table or record control")
                End If

                ' The control name is stored before validation finishes, so a rejected OK can
                ' still leave emailAddress partly updated.
                emailAddress.EmailAddressControlName = recordControlValue

                Dim recordControlID As String = ""

                ' Item template entries are already control IDs and are used as they are;
                ' compositor names are converted through NamingPolicy. Anything else leaves the ID
                ' empty.
                If (DetermineRecordControlTypeWithName(recordControlValue).Equals("ITEMTEMPLATE")) Then
                    recordControlID = recordControlValue
                ElseIf (DetermineRecordControlTypeWithName(recordControlValue).Equals("CompositorType")) Then
                    recordControlID = NamingPolicy.GetControlIdFromComponentName(recordControlValue)
                End If

                Dim strFieldValue As String
                strFieldValue = cmbEmailAddressFieldValue.GetItemText(cmbEmailAddressFieldValue.SelectedItem)

                ' An empty field text, for example with no field selected, is rejected here before
                ' anything about the field is stored.
                If (strFieldValue = "") Then
                    addressValid = False
                    cmbEmailAddressFieldValue.Focus()
                    MessageBox.Show(Me, "Email address is not specified. Please select a field from the list.", "Missing field")
                    cmbBoxEmailAddressRecordControl.Focus()
                    Return
                End If
                emailAddress.EmailAddressFieldValue = strFieldValue

                ' Token form is "{ID:NoUrlEncode:FV:Field}"; for example, ID "X" and field "Email"
                ' give "{X:NoUrlEncode:FV:Email}", and an unresolved ID gives
                ' "{:NoUrlEncode:FV:Email}".
                emailAddress.Email = "{" + recordControlID + ":NoUrlEncode:FV:" + strFieldValue + "}"

                emailAddress.IsEmailAddressConstant = False

            Else
                cmbBoxEmailAddressRecordControl.Focus()
                MessageBox.Show(Me, "Email address is not specified. Please select table or record control from the list.", "Missing table or record control")
                addressValid = False
                Return
            End If
        Else
            If (txtEmailAddressConstant.Text = "") Then
                txtEmailAddressConstant.Focus()
                MessageBox.Show(Me, "Email address is not specified. Please enter a constant value.", "Missing constant")
                addressValid = False
                Return
            ElseIf ((txtEmailAddressConstant.Text.IndexOf(",", StringComparison.InvariantCultureIgnoreCase)) > 0 OrElse (txtEmailAddressConstant.Text.IndexOf(";", StringComparison.InvariantCultureIgnoreCase)) > 0) Then
                txtEmailAddressConstant.Focus()
                MessageBox.Show(Me, "Only 1 Email address at a time may be entered in this form. Entry may not contain ',' or ';'", "Invalid entry")
                addressValid = False
                Return
            ElseIf Not BaseClasses.Data.EmailColumn.ValidateEmail(txtEmailAddressConstant.Text.Trim(), True) Then
                txtEmailAddressConstant.Focus()
                MessageBox.Show(Me, "Email address is not valid. Please enter a valid email address.", "Invalid email address")
                addressValid = False
                Return
            Else
                emailAddress.Email = txtEmailAddressConstant.Text.Trim()
                emailAddress.IsEmailAddressConstant = True

            End If
            End If
        ' The IsNothing checks guard the display-name controls before use; when the data-value
        ' radio is not checked, control falls to the constant branch.
        If (Not IsNothing(rbtnDisplayNameDataValue) AndAlso rbtnDisplayNameDataValue.Checked = True) Then
            If (Not (IsNothing(cmbBoxDisplayNameRecordControl))) Then
                If cmbBoxDisplayNameRecordControl.SelectedIndex >= 0 Then
                    Dim rcValue As String = CType(cmbBoxDisplayNameRecordControl.SelectedItem, ListItem).Value
                    If rcValue = "" Then
                        addressValid = False
                        cmbBoxDisplayNameRecordControl.Focus()
                        MessageBox.Show(Me, "Display name is not specified. Please select a table or record control from the list.", "Missing table or record control")
                        Return
                    Else
                        emailAddress.DisplayNameControlName = rcValue
                    End If
                    Dim recordControlID As String = ""

                    ' Resolves the display-name control ID by the same rules as the email token
                    ' above.
                    If (DetermineRecordControlTypeWithName(rcValue).Equals("ITEMTEMPLATE")) Then
                        recordControlID = rcValue
                    ElseIf (DetermineRecordControlTypeWithName(rcValue).Equals("CompositorType")) Then
                        recordControlID = NamingPolicy.GetControlIdFromComponentName(rcValue)
                    End If
                    Dim strFieldValue As String = cmbDisplayNameFieldValue.GetItemText(cmbDisplayNameFieldValue.SelectedItem)

                    If (strFieldValue = "") Then
                        addressValid = False
                        cmbDisplayNameFieldValue.Focus()
                        MessageBox.Show(Me, "Display name is not specified. Please select a field from the list.", "Missing field")
                        Return
                    Else
                        emailAddress.DisplayNameFieldValue = strFieldValue
                    End If

                    ' Same token format as the email address, so the display name is read from the
                    ' chosen field at run time.
                    emailAddress.DisplayName = "{" + recordControlID + ":NoUrlEncode:FV:" + strFieldValue + "}"
                    emailAddress.IsDisplayNameConstant = False
                    ' Re-applies the data-value state so the constant text box stays disabled
                    ' after a successful build.
                    rbtnDisplayNameDataValue.Checked = True
                    rbtnDisplayNameDataValue_Click(sender, e)
                End If
            End If
        Else
            ' Also reached in "Rest" modes, where the display-name group is hidden, so the trimmed
            ' text box contents, usually empty, are stored as a constant.
            emailAddress.DisplayName = txtDisplayNameConstant.Text.Trim()
            emailAddress.IsDisplayNameConstant = True
        End If
        If (addressValid) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Leaves emailAddress as it was after any earlier rejected OK, and reports Cancel to the
    ''' caller.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Switches the email side to data-value input: unchecks the constant radio, enables the combos
    ''' and disables the constant text box.
    ''' </summary>
    Private Sub rbtnEmailAddressDataValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnEmailAddressDataValue.Click
        rbtnEmailAddressConstant.Checked = False
        cmbBoxEmailAddressRecordControl.Enabled = True
        cmbEmailAddressFieldValue.Enabled = True
        lblEmailAddressFieldValue.Enabled = True
        txtEmailAddressConstant.Enabled = False
        cmbBoxEmailAddressRecordControl.Focus()
    End Sub

    ''' <summary>
    ''' Refills the email field combo with email-capable columns of the table behind the chosen
    ''' record control. Compositors are resolved directly, and item templates through the Table
    ''' recorded for them in PopulateItemTemplatesList.
    ''' </summary>
    Private Sub cmbBoxEmailAddressRecordControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBoxEmailAddressRecordControl.SelectedIndexChanged
        ' Cleared first so fields from the previously selected control never remain.
        cmbEmailAddressFieldValue.Items.Clear()

        Dim recordControl As ListItem
        recordControl = CType(cmbBoxEmailAddressRecordControl.SelectedItem, ListItem)

        Dim recordControlPropVal As String
        recordControlPropVal = recordControl.Value

        If Not DetermineRecordControlTypeWithName(recordControlPropVal).Equals("ITEMTEMPLATE") Then
            If ComponentDef.IsCompositorExisting(recordControlPropVal) Then

                Dim recordControlGroup As ComponentAttributeGroup
                recordControlGroup = ComponentDef.GetCompositor(recordControlPropVal, False)
                If recordControlGroup.IsAttributePresent("Type") Then
                    Dim rcType As String = recordControlGroup.GetAttribute("Type", Nothing)

                    ' A Table compositor contributes columns only when it also carries a "Table"
                    ' attribute naming its data table.
                    If rcType.Equals("Table") Then

                        IsTableControl = True
                        If recordControlGroup.IsAttributePresent("Table") Then

                            Dim tableName As String = recordControlGroup.GetAttribute("Table", Nothing)
                            Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                            Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                            If (columns.Length > 0) Then
                                Dim i As Integer = 0
                                For i = 0 To columns.Length - 1
                                    If (isEmailColumnType(columns(i).Type)) Then
                                        Dim recordControlFieldValue As String = columns(i).DisplayName
                                        ' For virtual tables the column's UniqueName is listed
                                        ' instead of its DisplayName.
                                        If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                            recordControlFieldValue = columns(i).UniqueName
                                        End If
                                        Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                        ' Skips a column whose name is already listed, so the same
                                        ' name appears only once.
                                        If (Not cmbEmailAddressFieldValue.Items.Contains(recordControlIDs)) Then
                                            cmbEmailAddressFieldValue.Items.Add(recordControlIDs)
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    ElseIf rcType.Equals("Record") Then
                        IsTableControl = False
                        Dim tableName As String = recordControlGroup.GetAttribute("Table", Nothing)
                        Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                        Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                        If (columns.Length > 0) Then
                            Dim i As Integer = 0
                            For i = 0 To columns.Length - 1
                                If (isEmailColumnType(columns(i).Type)) Then
                                    Dim recordControlFieldValue As String = columns(i).DisplayName
                                    If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                        recordControlFieldValue = columns(i).UniqueName
                                    End If
                                    Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                    If (Not cmbEmailAddressFieldValue.Items.Contains(recordControlIDs)) Then
                                        cmbEmailAddressFieldValue.Items.Add(recordControlIDs)
                                    End If
                                End If
                            Next
                        End If

                    End If

                End If
            End If
        Else

            IsTableControl = False
            Dim recordControlID As String
            recordControlID = recordControlPropVal

            'refering the ComponentDefinitio for repeatervalue whose table name is found in hashItemTemplateTableName collection

            Dim hashValue As String = ""
            ' Uses the index of this template ID in HashItemTemplateID to read the Table name
            ' stored at the same index in the parallel list.
            hashValue = CStr(HashItemTemplateTableName.Item(HashItemTemplateID.IndexOf(recordControlPropVal)))

            'Skipping item template ID in case it is not associated with Repeater in the correct manner or is not a table.

            If (hashValue = "" OrElse CInt(StringUtils.InvariantUCase(hashValue).StartsWith(StringUtils.InvariantUCase("TableTable"))) <> 0) Then
                'Do Nothing
            Else

                'Now find an entry in ComponentDefinition for this hashValue 
                Dim cdfRepeaterEntry As ComponentAttributeGroup
                ' Any exception during lookup is treated as no compositor found, so the field list
                ' simply stays empty.
                Try
                    If ComponentDef.IsCompositorExisting(hashValue) Then
                        cdfRepeaterEntry = ComponentDef.GetCompositor(hashValue, False)
                    Else
                        cdfRepeaterEntry = Nothing
                    End If

                Catch ex As Exception
                    cdfRepeaterEntry = Nothing
                End Try

                'Check whether a cdf entry is found or not.
                If (Not IsNothing(cdfRepeaterEntry) AndAlso cdfRepeaterEntry.IsAttributePresent("Type") = True) Then
                    Dim controlType As String = cdfRepeaterEntry.GetAttribute("Type", Nothing)
                    ' Only a Table entry that names its data table can supply columns for an item
                    ' template.
                    If (controlType.Equals("Table") = True AndAlso cdfRepeaterEntry.IsAttributePresent("Table")) Then
                        Dim tableName As String = cdfRepeaterEntry.GetAttribute("Table", Nothing)
                        Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                        Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                        Dim i As Integer
                        For i = 0 To columns.Length - 1
                            If (isEmailColumnType(columns(i).Type)) Then
                                Dim recordControlFieldValue As String = columns(i).DisplayName
                                If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                    recordControlFieldValue = columns(i).UniqueName
                                End If
                                Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                If (Not cmbEmailAddressFieldValue.Items.Contains(recordControlIDs)) Then
                                    cmbEmailAddressFieldValue.Items.Add(recordControlIDs)
                                End If
                            End If
                        Next
                    End If
                End If

            End If
        End If
        ' Runs for every index change, including changes made by code during Load, and always puts
        ' the email side into data-value state.
        rbtnEmailAddressDataValue_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Switches the email side to constant input and moves focus to the text box; the reverse of
    ''' the data-value handler.
    ''' </summary>
    Private Sub rbtnEmailAddressConstant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnEmailAddressConstant.Click
        rbtnEmailAddressDataValue.Checked = False
        cmbBoxEmailAddressRecordControl.Enabled = False
        cmbEmailAddressFieldValue.Enabled = False
        lblEmailAddressFieldValue.Enabled = False
        txtEmailAddressConstant.Enabled = True
        txtEmailAddressConstant.Focus()
        txtEmailAddressConstant.Select()
    End Sub

    ''' <summary>
    ''' Switches the display-name side to data-value input, mirroring the email data-value handler.
    ''' </summary>
    Private Sub rbtnDisplayNameDataValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDisplayNameDataValue.Click
        rbtnDisplayNameConstant.Checked = False
        cmbBoxDisplayNameRecordControl.Enabled = True
        cmbDisplayNameFieldValue.Enabled = True
        lblDisplayNameFieldValue.Enabled = True
        txtDisplayNameConstant.Enabled = False
        cmbBoxDisplayNameRecordControl.Focus()

    End Sub

    ''' <summary>
    ''' Switches the display-name side to constant input and focuses its text box.
    ''' </summary>
    Private Sub rbtnDisplayNameConstant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDisplayNameConstant.Click

        rbtnDisplayNameDataValue.Checked = False
        cmbBoxDisplayNameRecordControl.Enabled = False
        cmbDisplayNameFieldValue.Enabled = False
        lblDisplayNameFieldValue.Enabled = False
        txtDisplayNameConstant.Enabled = True
        txtDisplayNameConstant.Focus()
        txtDisplayNameConstant.Select()
    End Sub

    ''' <summary>
    ''' Same lookup as the email record-control handler, but it fills the display-name field combo
    ''' and ends in the display-name data-value state.
    ''' </summary>
    Private Sub cmbBoxDisplayNameRecordControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBoxDisplayNameRecordControl.SelectedIndexChanged
        cmbDisplayNameFieldValue.Items.Clear()

        Dim recordControl As ListItem
        recordControl = CType(cmbBoxDisplayNameRecordControl.SelectedItem, ListItem)

        Dim recordControlPropVal As String
        recordControlPropVal = recordControl.Value

        If Not DetermineRecordControlTypeWithName(recordControlPropVal).Equals("ITEMTEMPLATE") Then

            If ComponentDef.IsCompositorExisting(recordControlPropVal) Then

                Dim recordControlGroup As ComponentAttributeGroup
                recordControlGroup = ComponentDef.GetCompositor(recordControlPropVal, False)
                If recordControlGroup.IsAttributePresent("Type") Then
                    Dim rcType As String = recordControlGroup.GetAttribute("Type", Nothing)

                    If rcType.Equals("Table") Then

                        IsTableControl = True
                        If recordControlGroup.IsAttributePresent("Table") Then

                            Dim tableName As String = recordControlGroup.GetAttribute("Table", Nothing)
                            Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                            Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                            If (columns.Length > 0) Then
                                Dim i As Integer = 0
                                For i = 0 To columns.Length - 1
                                    If (isEmailColumnType(columns(i).Type)) Then
                                        Dim recordControlFieldValue As String = columns(i).DisplayName
                                        If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                            recordControlFieldValue = columns(i).UniqueName
                                        End If
                                        Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                        If (Not cmbDisplayNameFieldValue.Items.Contains(recordControlIDs)) Then
                                            cmbDisplayNameFieldValue.Items.Add(recordControlIDs)
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    ElseIf rcType.Equals("Record") Then
                        IsTableControl = False
                        Dim tableName As String = recordControlGroup.GetAttribute("Table", Nothing)
                        Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                        Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                        If (columns.Length > 0) Then
                            Dim i As Integer = 0
                            For i = 0 To columns.Length - 1
                                If (isEmailColumnType(columns(i).Type)) Then
                                    Dim recordControlFieldValue As String = columns(i).DisplayName
                                    If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                        recordControlFieldValue = columns(i).UniqueName
                                    End If
                                    Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                    If (Not cmbDisplayNameFieldValue.Items.Contains(recordControlIDs)) Then
                                        cmbDisplayNameFieldValue.Items.Add(recordControlIDs)
                                    End If
                                End If
                            Next
                        End If

                    End If

                End If
            End If
        Else

            IsTableControl = False
            Dim recordControlID As String
            recordControlID = recordControlPropVal

            'refering the ComponentDefinitio for repeatervalue whose table name is found in hashItemTemplateTableName collection
            Dim hashValue As String = ""
            ' Depends on the same index alignment between HashItemTemplateID and
            ' HashItemTemplateTableName that PopulateItemTemplatesList sets up.
            hashValue = CStr(HashItemTemplateTableName.Item(HashItemTemplateID.IndexOf(recordControlPropVal)))
            'Skipping item template ID in case it is not associated with Repeater in the correct manner or is not a table

            If (hashValue = "" OrElse CInt(StringUtils.InvariantUCase(hashValue).StartsWith(StringUtils.InvariantUCase("TableTable"))) <> 0) Then
                'Do Nothing
            Else

                'Now find an entry in ComponentDefinition for this hashValue
                Dim cdfRepeaterEntry As ComponentAttributeGroup
                Try
                    If ComponentDef.IsCompositorExisting(hashValue) Then
                        cdfRepeaterEntry = ComponentDef.GetCompositor(hashValue, False)
                    Else
                        cdfRepeaterEntry = Nothing
                    End If
                Catch ex As Exception
                    cdfRepeaterEntry = Nothing
                End Try

                'Check whether a cdf entry is found or not.
                If (Not IsNothing(cdfRepeaterEntry) AndAlso cdfRepeaterEntry.IsAttributePresent("Type")) Then
                    Dim controlType As String = cdfRepeaterEntry.GetAttribute("Type", Nothing)
                    If (controlType.Equals("Table") AndAlso cdfRepeaterEntry.IsAttributePresent("Table")) Then
                        Dim tableName As String = cdfRepeaterEntry.GetAttribute("Table", Nothing)
                        Dim xmlTableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                        Dim columns As ColumnDefinition() = xmlTableDef.GetColumns
                        Dim i As Integer
                        For i = 0 To columns.Length - 1
                            If (isEmailColumnType(columns(i).Type)) Then
                                Dim recordControlFieldValue As String = columns(i).DisplayName
                                If (xmlTableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                                    recordControlFieldValue = columns(i).UniqueName
                                End If
                                Dim recordControlIDs As ListItem = New ListItem(recordControlFieldValue, recordControlFieldValue)
                                If (Not cmbDisplayNameFieldValue.Items.Contains(recordControlIDs)) Then
                                    cmbDisplayNameFieldValue.Items.Add(recordControlIDs)
                                End If
                            End If
                        Next
                    End If
                End If

            End If
        End If
        ' Any selection here, including ones made by code, switches the display-name side to
        ' data-value input.
        rbtnDisplayNameDataValue_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Returns the name of the Table or Record that encloses the selected binder tree node. When
    ''' the binding is inside an item template, it returns that Table's item template ID instead; it
    ''' returns "" when either node is missing.
    ''' </summary>
    Private Function GetParentCurrentControlName() As String

        ' Reads _binder directly, so Binder must be set before the form is loaded.
        Dim currentNode As BinderTreeNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)
        If currentNode Is Nothing Then
            Return ""
        End If
        Dim parentNode As BinderTreeNode = FindParentControlNode(currentNode)

        If parentNode Is Nothing Then
            Return ""
        End If
        Dim insideItemTemplateString As String = CurrentBindingControl.GetAttribute("InsideItemTemplate")
        Dim isAttributeValueTrue As Boolean = False
        If (Not insideItemTemplateString Is Nothing) Then
            isAttributeValueTrue = insideItemTemplateString.Equals("true", StringComparison.InvariantCultureIgnoreCase)
        End If
        If isAttributeValueTrue Then

            ' Converts the Table name into the item template ID, so it can match entries that came
            ' from PopulateItemTemplatesList.
            Return GetItemTemplateIDInTable(parentNode.Text)
        Else
            Return parentNode.Text
        End If
    End Function

    ''' <summary>
    ''' Walks from the given node up through its parents and returns the first one whose text names
    ''' a compositor of type Table or Record, compared case-insensitively. The start node itself
    ''' counts, and the result is Nothing when the root is passed without a match.
    ''' </summary>
    Private Function FindParentControlNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode

        Dim tempNode As BinderTreeNode
        If (Not IsNothing(currentNode)) Then
            tempNode = currentNode
        Else
            Return Nothing 'Error
        End If
        While Not IsNothing(tempNode)
            If (_componentDef.IsCompositorExisting(tempNode.Text)) Then
                Dim cag As ComponentAttributeGroup = _componentDef.GetCompositor(tempNode.Text, False)
                ' A Nothing group, or one without a Type attribute, is passed over and the walk
                ' moves on to the parent.
                If IsNothing(cag) Then
                    'Error condition
                ElseIf (cag.IsAttributePresent("Type")) Then
                    If ((cag.GetAttribute("Type", Nothing).ToLowerInvariant() = "Table".ToLowerInvariant()) OrElse (cag.GetAttribute("Type", Nothing).ToLowerInvariant() = "Record".ToLowerInvariant())) Then
                        Return tempNode
                    End If
                End If
            End If
            tempNode = CType(tempNode.Parent, BinderTreeNode)
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the two parallel item template lists from every Table compositor found under the
    ''' first root node of the binder tree.
    ''' </summary>
    Private Sub PopulateItemTemplatesList()
        Dim pageNode As BinderTreeNode = CType(_binder.treeBinderMain.Nodes(0), BinderTreeNode)
        Dim nodeInPage As BinderTreeNode
        ' Filled by FindTablesInSubNodes in tree order, so nested Tables appear after the Table
        ' that contains them.
        Dim repeaterList As List(Of BinderTreeNode) = New List(Of BinderTreeNode)
        If Not (pageNode Is Nothing) Then

            For Each nodeInPage In pageNode.Nodes
                FindTablesInSubNodes(nodeInPage, repeaterList)
            Next
        End If

        Dim i As Integer

        ' New lists are created on each call, so entries from an earlier Load never carry over.
        HashItemTemplateID = New ArrayList()
        HashItemTemplateTableName = New ArrayList()
        If (repeaterList.Count > 0) Then
            For i = 0 To repeaterList.Count - 1
                Dim currentNode As BinderTreeNode = repeaterList.Item(i)
                If Not (IsNothing(currentNode)) Then
                    ' Insert at index i keeps each template ID at the same index as its Table name
                    ' in HashItemTemplateTableName.
                    HashItemTemplateID.Insert(i, GetItemTemplateIDInTable(currentNode.Text))
                    HashItemTemplateTableName.Insert(i, currentNode.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search that appends each node whose text names a Table compositor, then recurses
    ''' into its children. Nothing returns at once, and a node with null or blank text stops the
    ''' search of its whole subtree.
    ''' </summary>
    Private Sub FindTablesInSubNodes(ByVal node As BinderTreeNode, ByRef repeaterList As List(Of BinderTreeNode))
        If Not (node Is Nothing) Then
            If (node.Text Is Nothing) Then 'some error.
                Return
            End If
            If (node.Text.Trim = "") Then
                Return
            End If
            If (ComponentDef.IsCompositorExisting(node.Text)) Then
                Dim cag As ComponentAttributeGroup = ComponentDef.GetCompositor(node.Text, False)
                If Not (cag Is Nothing) Then
                    ' Type is compared case-insensitively, so "table" matches too; Record
                    ' compositors are not collected.
                    If (cag.IsAttributePresent("Type") AndAlso cag.GetAttribute("Type", Nothing).ToLowerInvariant() = "Table".ToLowerInvariant()) Then
                        repeaterList.Add(node)
                    End If
                End If
            End If
            If (node.Nodes.Count > 0) Then
                Dim tmpNode As BinderTreeNode
                For Each tmpNode In node.Nodes
                    FindTablesInSubNodes(tmpNode, repeaterList)
                Next
            End If
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Climbs from the selected tree node to the root and returns it; it needs a selected node,
    ''' since nodeNow is dereferenced straight away.
    ''' </summary>
    Friend Function GetPageNode() As BinderTreeNode
        Dim nodeNow As BinderTreeNode = CType(Binder.treeBinderMain.SelectedNode, BinderTreeNode)
        While (Not Information.IsNothing(nodeNow.Parent))
            nodeNow = CType(nodeNow.Parent, BinderTreeNode)
        End While
        Return nodeNow
    End Function

    ''' <summary>
    ''' Delegates to NamingPolicy so item template IDs here match the IDs used when building field
    ''' tokens.
    ''' </summary>
    Private Function GetItemTemplateIDInTable(ByVal tableName As String) As String
        'Convert item template record control ID to control's name.
        Return NamingPolicy.GetItemTemplateRecordControlId(tableName)
    End Function

    ''' <summary>
    ''' Classifies a list value: a known item template ID gives "ITEMTEMPLATE", an existing
    ''' compositor gives "CompositorType", and anything else gives "". The item template test comes
    ''' first, so a value in both wins as "ITEMTEMPLATE".
    ''' </summary>
    Private Function DetermineRecordControlTypeWithName(ByVal recordControl As String) As String
        If (HashItemTemplateID.Contains(recordControl)) Then
            Return "ITEMTEMPLATE"
        ElseIf (ComponentDef.IsCompositorExisting(recordControl)) Then
            Return "CompositorType"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Case-insensitive: "String", "email" and "EmailAddress" return True, while a type such as
    ''' "Integer" returns False.
    ''' </summary>
    Private Function isEmailColumnType(ByVal columnType As String) As Boolean
        If Not (columnType.Equals("String", StringComparison.InvariantCultureIgnoreCase)) _
            AndAlso (Not columnType.Equals("Email", StringComparison.InvariantCultureIgnoreCase) _
            AndAlso (Not columnType.Equals("EmailAddress", StringComparison.InvariantCultureIgnoreCase))) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' In AddFrom mode, copies the email token into the display-name constant so the display name
    ''' follows the email field. This happens only while that text is empty or still holds a token
    ''' this handler could have written.
    ''' </summary>
    Private Sub cmbEmailAddressFieldValue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmailAddressFieldValue.SelectedIndexChanged
        If (Mode = MODE_ADD_FROM) Then ' Currently we are populating it only for all the record binding.

            Dim populate As Boolean = False
            If txtDisplayNameConstant.Text = "" Then
                populate = True
            ElseIf (rbtnDisplayNameConstant.Checked AndAlso (cmbBoxEmailAddressRecordControl.SelectedIndex >= 0 And cmbEmailAddressFieldValue.SelectedIndex >= 0)) Then
                For Each item In cmbBoxEmailAddressRecordControl.Items
                    For Each fieldValue In cmbEmailAddressFieldValue.Items
                        If (txtDisplayNameConstant.Text.Equals("{" + (CType(item, ListItem).Value) + ":NoUrlEncode:FV:" + (CType(fieldValue, ListItem).Value) + "}", StringComparison.InvariantCultureIgnoreCase)) Then
                            populate = True
                        End If
                    Next
                Next
            End If
            If (populate = True AndAlso cmbBoxEmailAddressRecordControl.SelectedIndex >= 0 AndAlso cmbEmailAddressFieldValue.SelectedIndex >= 0) Then
                ' Built from the combo item values, not from the NamingPolicy control ID that OK
                ' uses, so this text can differ from the email token OK stores.
                txtDisplayNameConstant.Text = "{" + (CType(cmbBoxEmailAddressRecordControl.SelectedItem, ListItem).Value) + ":NoUrlEncode:FV:" + (CType(cmbEmailAddressFieldValue.SelectedItem, ListItem).Value) + "}"
            End If
        End If

    End Sub

End Class
End Namespace
