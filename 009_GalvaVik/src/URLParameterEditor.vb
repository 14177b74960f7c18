' Windows Forms dialog that builds one redirect URL parameter, either a constant or a value taken
' from a record, table or row-template control on the page being designed. Before showing it, the
' caller sets Mode, ComponentDef and Binder, and usually AllParameters. The Load handler fills the
' source list from ComponentDef's attribute groups and from table nodes found in the Binder tree,
' then arranges the radio buttons for the mode. Choosing a source reloads the foreign-key and
' field lists from the linked schema table and sets the ForeignKeysPresent and FieldValuesPresent
' flags, which the radio handlers read to decide what to enable. On OK the input is validated and
' written into Parameter, including a ValueString such as name={control:KEY:value}, and the form
' closes only when no check failed.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Friend Class URLParameterEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates an empty parameter and an empty list of sibling parameters, so btnOK_Click can run
    ''' its duplicate-name scan without the caller supplying any. KeyPreview lets the form's KeyDown
    ''' handler see F1 before the focused control does.
    ''' </summary>
    Friend Sub New(Optional ByVal emailMode As String = "")
        Parameter = New GalvaVik.Designer.RedirectUrlParameter
        AllParameters = New ArrayList

        _emailSelectionMode = emailMode

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Edits a new RedirectUrlParameter built from the given parameter's Name and ValueString, so
    ''' the caller's own object is not changed by this dialog; the caller reads Parameter back after
    ''' OK. Unlike the parameterless constructor, this one sets neither AllParameters nor
    ''' KeyPreview. The caller therefore assigns AllParameters before a renamed parameter is
    ''' confirmed, because btnOK_Click iterates it.
    ''' </summary>
    Friend Sub New(ByVal urlParameter As GalvaVik.Designer.RedirectUrlParameter, Optional ByVal emailMode As String = "")
        Me.Parameter = New GalvaVik.Designer.RedirectUrlParameter(urlParameter.Name, urlParameter.ValueString)
        _emailSelectionMode = emailMode
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds one of the MODE_ constants. Load treats any value other than MODE_ADD or MODE_EDIT,
    ''' MODE_EDIT_EXPRESSION included, as the restricted expression layout.
    ''' </summary>
    Private _mode As String
    ''' <summary>
    ''' Empty, "all records" or "selected records" lets table sources appear in Load. The two named
    ''' values also hide the clicked-row template sources. Any other value hides table sources but
    ''' keeps the templates.
    ''' </summary>
    Private _emailSelectionMode As String = ""

    ''' <summary>
    ''' Mode values are compared as exact strings. MODE_ADD_EXPRESSION additionally keeps the
    ''' primary-key radio and the conversion radios disabled in the handlers, and skips the name
    ''' checks in btnOK_Click.
    ''' </summary>
    Friend Const MODE_ADD As String = "Add"
    Friend Const MODE_EDIT As String = "Edit"
    Friend Const MODE_ADD_EXPRESSION As String = "Add Expression"
    Friend Const MODE_EDIT_EXPRESSION As String = "Edit Expression"

    Friend Property Mode() As String
        Get
            Return _mode
        End Get
        Set(ByVal Value As String)
            _mode = Value
        End Set
    End Property

    Friend Property EmailSelectionMode() As String
        Get
            Return _emailSelectionMode
        End Get
        Set(ByVal Value As String)
            _emailSelectionMode = Value
        End Set
    End Property

    Private _parameter As GalvaVik.Designer.RedirectUrlParameter
    ''' <summary>
    ''' RedirectUrlParameter items already on the URL; btnOK_Click scans them to reject a new name
    ''' that matches one of them.
    ''' </summary>
    Private _allParameters As ArrayList = Nothing
    ''' <summary>
    ''' Set True when the chosen source is a compositor whose Type is Table, and False for records
    ''' and row templates.
    ''' </summary>
    Private _isTableControl As Boolean
    ''' <summary>
    ''' The two presence flags say whether the chosen source's linked table has explicit foreign
    ''' keys or any columns; the radio handlers enable the foreign-key and field-value options from
    ''' them.
    ''' </summary>
    Private _foreignKeysPresent As Boolean
    Private _fieldValuesPresent As Boolean
    Private _currentBindingControl As DesignerUI.TagBinderBase
    Private _componentDef As Cdf.ComponentDefinition
    ''' <summary>
    ''' Name captured in Load before any editing, so btnOK_Click only runs the duplicate check when
    ''' the user has actually changed the name.
    ''' </summary>
    Private _originalParameterName As String = ""

    Friend Property Parameter() As GalvaVik.Designer.RedirectUrlParameter
        Get
            Return Me._parameter
        End Get
        Set(ByVal Value As GalvaVik.Designer.RedirectUrlParameter)
            Me._parameter = Value
        End Set
    End Property

    Friend Property AllParameters() As ArrayList
        Get
            Return Me._allParameters
        End Get
        Set(ByVal Value As ArrayList)
            Me._allParameters = Value
        End Set
    End Property

    Friend Property IsTableControl() As Boolean
        Get
            Return Me._isTableControl
        End Get
        Set(ByVal Value As Boolean)
            Me._isTableControl = Value
        End Set
    End Property

    Friend Property ForeignKeysPresent() As Boolean
        Get
            Return Me._foreignKeysPresent
        End Get
        Set(ByVal Value As Boolean)
            Me._foreignKeysPresent = Value
        End Set
    End Property

    Friend Property FieldValuesPresent() As Boolean
        Get
            Return Me._fieldValuesPresent
        End Get
        Set(ByVal Value As Boolean)
            Me._fieldValuesPresent = Value
        End Set
    End Property

    Friend Property CurrentBindingControl() As DesignerUI.TagBinderBase
        Get
            Return Me._currentBindingControl
        End Get
        Set(ByVal Value As DesignerUI.TagBinderBase)
            Me._currentBindingControl = Value
        End Set
    End Property


    Friend Property ComponentDef() As GalvaVik.Designer.Cdf.ComponentDefinition
        Get
            Return Me._componentDef
        End Get
        Set(ByVal Value As GalvaVik.Designer.Cdf.ComponentDefinition)
            Me._componentDef = Value
        End Set
    End Property

    ''' <summary>
    ''' Switches to a data-bound value. It shows the source list and enables the key-type radios
    ''' only once a source is selected; foreign key and field value also need the flags set by
    ''' cmbBoxRecordControl_SelectedIndexChanged. Dependent inputs are hidden and conversion radios
    ''' disabled as a baseline, then the handler of whichever key radio is checked is called to
    ''' re-apply its own layout. The selection handler calls this method after every source change,
    ''' so this is the common refresh point.
    ''' </summary>
    Private Sub rbtnDataValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnDataValue.Click
        rbtnConstant.Checked = False
        cmbBoxRecordControl.Visible = True
        cmbBoxRecordControl.Enabled = True

        ' With no source selected (index -1) every key-type radio stays visible but disabled, so
        ' the user has to pick a control first.
        If cmbBoxRecordControl.SelectedIndex >= 0 Then
            rbtnPrimaryKey.Visible = True
            If Mode = MODE_ADD_EXPRESSION Then 'dbugger bug
                rbtnPrimaryKey.Enabled = False
            Else
                rbtnPrimaryKey.Enabled = True
            End If

            If ForeignKeysPresent Then
                rbtnForeignKey.Visible = True
                rbtnForeignKey.Enabled = True
            Else
                rbtnForeignKey.Visible = True
                rbtnForeignKey.Enabled = False
            End If

            If FieldValuesPresent Then
                rbtnFieldValue.Visible = True
                rbtnFieldValue.Enabled = True
            Else
                rbtnFieldValue.Visible = True
                rbtnFieldValue.Enabled = False
            End If

            rbtnTableName.Visible = True
            rbtnTableName.Enabled = True
        Else
            rbtnPrimaryKey.Visible = True
            rbtnPrimaryKey.Enabled = False

            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = False

            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = False

            rbtnTableName.Enabled = False
            rbtnTableName.Visible = True
        End If

        cmbForeignKey.Visible = False
        cmbForeignKey.Enabled = False
        cmbFieldValue.Visible = False
        cmbFieldValue.Enabled = False
        txtConstant.Visible = False
        txtConstant.Enabled = False

        rbtnStringConversion.Visible = True
        rbtnStringConversion.Enabled = False
        rbtnReparsable.Visible = True
        rbtnReparsable.Enabled = False
        rbtnFieldDisplayFormat.Visible = True
        rbtnFieldDisplayFormat.Enabled = False

        ' Order matters: the baseline above has hidden cmbForeignKey, cmbFieldValue and the
        ' conversion radios, and the chosen sub-handler turns its own ones back on. Calling it
        ' before the baseline would have its work undone.
        If rbtnPrimaryKey.Checked Then
            rbtnPrimaryKey_Click(sender, e)
        ElseIf rbtnForeignKey.Checked Then
            rbtnForeignKey_Click(sender, e)
        ElseIf rbtnFieldValue.Checked Then
            rbtnFieldValue_Click(sender, e)
        ElseIf rbtnTableName.Checked Then
            rbtnTableName_Click(sender, e)
        End If

        cmbBoxRecordControl.Focus()
    End Sub

    ''' <summary>
    ''' A table-name value needs no extra input, so both key combos and the constant box are hidden
    ''' and the conversion radios are disabled and unchecked. The foreign-key and field-value radios
    ''' follow the presence flags. The primary-key radio is left as the previous handler set it.
    ''' </summary>
    Private Sub rbtnTableName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnTableName.Click
        If ForeignKeysPresent Then
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = True
        Else
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = False
        End If

        If FieldValuesPresent Then
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = True
        Else
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = False
        End If

        cmbForeignKey.Visible = False
        cmbForeignKey.Enabled = False
        cmbFieldValue.Visible = False
        cmbFieldValue.Enabled = False
        txtConstant.Visible = False
        txtConstant.Enabled = False

        rbtnStringConversion.Visible = True
        rbtnStringConversion.Enabled = False
        rbtnReparsable.Visible = True
        rbtnReparsable.Enabled = False
        rbtnFieldDisplayFormat.Visible = True
        rbtnFieldDisplayFormat.Enabled = False

        rbtnStringConversion.Checked = False
        rbtnReparsable.Checked = False
        rbtnFieldDisplayFormat.Checked = False
    End Sub

    ''' <summary>
    ''' A primary-key value also needs no extra input. This mirrors rbtnTableName_Click and also
    ''' enables the table-name radio. Its own Enabled state is left to the caller, which is how the
    ''' expression mode keeps it disabled.
    ''' </summary>
    Private Sub rbtnPrimaryKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnPrimaryKey.Click
        If ForeignKeysPresent Then
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = True
        Else
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = False
        End If

        If FieldValuesPresent Then
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = True
        Else
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = False
        End If

        rbtnTableName.Visible = True
        rbtnTableName.Enabled = True

        cmbForeignKey.Visible = False
        cmbForeignKey.Enabled = False
        cmbFieldValue.Visible = False
        cmbFieldValue.Enabled = False
        txtConstant.Visible = False
        txtConstant.Enabled = False

        rbtnStringConversion.Visible = True
        rbtnStringConversion.Enabled = False
        rbtnReparsable.Visible = True
        rbtnReparsable.Enabled = False
        rbtnFieldDisplayFormat.Visible = True
        rbtnFieldDisplayFormat.Enabled = False

        rbtnStringConversion.Checked = False
        rbtnReparsable.Checked = False
        rbtnFieldDisplayFormat.Checked = False
    End Sub

    ''' <summary>
    ''' Shows cmbForeignKey, which the selection handler has filled, and focuses it. Conversion
    ''' choices do not apply to foreign keys, so those radios are cleared. The primary-key radio is
    ''' re-enabled except in MODE_ADD_EXPRESSION.
    ''' </summary>
    Private Sub rbtnForeignKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnForeignKey.Click
        rbtnPrimaryKey.Visible = True
        If Mode = MODE_ADD_EXPRESSION Then 'dbugger bug
            rbtnPrimaryKey.Enabled = False
        Else
            rbtnPrimaryKey.Enabled = True
        End If

        If FieldValuesPresent Then
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = True
        Else
            rbtnFieldValue.Visible = True
            rbtnFieldValue.Enabled = False
        End If

        rbtnTableName.Visible = True
        rbtnTableName.Enabled = True

        cmbForeignKey.Visible = True
        cmbForeignKey.Enabled = True
        cmbFieldValue.Visible = False
        cmbFieldValue.Enabled = False
        txtConstant.Visible = False
        txtConstant.Enabled = False

        rbtnStringConversion.Visible = True
        rbtnStringConversion.Enabled = False
        rbtnReparsable.Visible = True
        rbtnReparsable.Enabled = False
        rbtnFieldDisplayFormat.Visible = True
        rbtnFieldDisplayFormat.Enabled = False

        cmbForeignKey.Focus()

        rbtnStringConversion.Checked = False
        rbtnReparsable.Checked = False
        rbtnFieldDisplayFormat.Checked = False
    End Sub

    ''' <summary>
    ''' Shows cmbFieldValue and, outside MODE_ADD_EXPRESSION, enables the three conversion radios
    ''' that btnOK_Click maps to FV, FVS or FDV.
    ''' </summary>
    Private Sub rbtnFieldValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnFieldValue.Click
        rbtnPrimaryKey.Visible = True

        If Mode = MODE_ADD_EXPRESSION Then 'dbugger bug
            rbtnPrimaryKey.Enabled = False
        Else
            rbtnPrimaryKey.Enabled = True
        End If

        If ForeignKeysPresent Then
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = True
        Else
            rbtnForeignKey.Visible = True
            rbtnForeignKey.Enabled = False
        End If

        rbtnTableName.Visible = True
        rbtnTableName.Enabled = True

        cmbForeignKey.Visible = False
        cmbForeignKey.Enabled = False
        cmbFieldValue.Visible = True
        cmbFieldValue.Enabled = True
        txtConstant.Visible = False
        txtConstant.Enabled = False

        If Mode <> MODE_ADD_EXPRESSION Then 'dbugger bug
            rbtnStringConversion.Visible = True
            rbtnStringConversion.Enabled = True
            rbtnReparsable.Visible = True
            rbtnReparsable.Enabled = True
            rbtnFieldDisplayFormat.Visible = True
            rbtnFieldDisplayFormat.Enabled = True
        End If

        ' String conversion becomes the default only when no conversion radio is checked. In
        ' MODE_EDIT, Load checks the matching radio before calling here, so a restored choice
        ' survives. In MODE_ADD_EXPRESSION the radio gets checked while disabled, and btnOK_Click
        ' uses FDV there without reading it.
        If Not rbtnStringConversion.Checked And Not rbtnReparsable.Checked And Not rbtnFieldDisplayFormat.Checked Then
            rbtnStringConversion.Checked = True
        End If

        cmbFieldValue.Focus()
    End Sub

    ''' <summary>
    ''' Switches to a constant value. It hides the source list and disables and unchecks every
    ''' key-type and conversion radio, so none of them can feed btnOK_Click. The constant text box
    ''' is then shown and given focus.
    ''' </summary>
    Private Sub rbtnConstant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbtnConstant.Click
        rbtnDataValue.Checked = False
        cmbBoxRecordControl.Visible = False
        cmbBoxRecordControl.Enabled = False

        rbtnPrimaryKey.Visible = True
        rbtnPrimaryKey.Enabled = False
        rbtnPrimaryKey.Checked = False

        rbtnForeignKey.Visible = True
        rbtnForeignKey.Enabled = False
        rbtnForeignKey.Checked = False

        rbtnFieldValue.Visible = True
        rbtnFieldValue.Enabled = False
        rbtnFieldValue.Checked = False

        rbtnTableName.Visible = True
        rbtnTableName.Enabled = False
        rbtnTableName.Checked = False

        cmbForeignKey.Visible = False
        cmbForeignKey.Enabled = False
        cmbFieldValue.Visible = False
        cmbFieldValue.Enabled = False
        txtConstant.Visible = True
        txtConstant.Enabled = True

        rbtnStringConversion.Visible = True
        rbtnStringConversion.Enabled = False
        rbtnReparsable.Visible = True
        rbtnReparsable.Enabled = False
        rbtnFieldDisplayFormat.Visible = True
        rbtnFieldDisplayFormat.Enabled = False

        rbtnStringConversion.Checked = False
        rbtnReparsable.Checked = False
        rbtnFieldDisplayFormat.Checked = False

        txtConstant.Focus()
        txtConstant.Select()
    End Sub

    ''' <summary>
    ''' Binding wizard whose treeBinderMain supplies the page tree. PopulateItemTemplatesList reads
    ''' it during Load, so it must be set before the form is shown.
    ''' </summary>
    Private _binder As GalvaVik.DesignerUI.BindingWizard
    Friend Property Binder() As GalvaVik.DesignerUI.BindingWizard
        Get
            Return Me._binder
        End Get
        Set(ByVal Value As GalvaVik.DesignerUI.BindingWizard)
            Me._binder = Value
        End Set
    End Property


    ''' <summary>
    ''' Walks Parent links up from the wizard tree's selected node and returns the root, the first
    ''' node that has no parent. It expects a node to be selected, and each ancestor is cast to
    ''' BinderTreeNode.
    ''' </summary>
    Friend Function GetPageNode() As DesignerUI.BinderTreeNode
        Dim returnNode As DesignerUI.BinderTreeNode
        returnNode = CType(Binder.treeBinderMain.SelectedNode, DesignerUI.BinderTreeNode)
        Do Until IsNothing(returnNode.Parent)
            returnNode = CType(returnNode.Parent, DesignerUI.BinderTreeNode)
        Loop

        Return returnNode
    End Function


    ''' <summary>
    ''' Depth-first, pre-order search by exact, case-sensitive Text. A node is tested first, then
    ''' its first child's subtree, then its next sibling, each by recursion. The matching call sets
    ''' nodeFound True, which stops the sibling search in callers up the stack; a Nothing child or
    ''' sibling returns Nothing and ends that branch. Callers pass nodeFound as False. Because
    ''' siblings are also reached by recursion, stack depth grows with sibling count as well as tree
    ''' depth.
    ''' </summary>
    Private Function FindNode(ByVal targetNodeName As String, _
            ByVal currentNode As DesignerUI.BinderTreeNode, _
            ByRef nodeFound As Boolean) _
        As DesignerUI.BinderTreeNode

        Dim foundNode As DesignerUI.BinderTreeNode

        If currentNode Is Nothing Then
            Return Nothing
        End If

        If Not currentNode Is Nothing AndAlso currentNode.Text.Equals(targetNodeName) Then
            nodeFound = True
            Return currentNode
        End If

        'See if the children have the node we're looking
        foundNode = FindNode(targetNodeName, _
                        CType(currentNode.FirstNode, DesignerUI.BinderTreeNode), _
                        nodeFound)

        If nodeFound Then
            Return foundNode
        Else
            'See if some sibling of this node has it
            foundNode = FindNode(targetNodeName, _
                        CType(currentNode.NextNode, DesignerUI.BinderTreeNode), _
                        nodeFound)

            Return foundNode
        End If

    End Function


    ''' <summary>
    ''' Asks NamingPolicy for the id of the row-template record control inside the named table. Load
    ''' lists that id as a clicked-row source, and btnOK_Click writes it as codeText.
    ''' </summary>
    Private Function GetItemTemplateIDInTable(ByVal tableName As String) As String
        Return Designer.NamingPolicy.GetItemTemplateRecordControlId(tableName)
    End Function

    ''' <summary>
    ''' HashItemTemplateID and HashItemTemplateTableName are parallel lists filled by
    ''' PopulateItemTemplatesList, so index i in one pairs with index i in the other.
    ''' cmbBoxRecordControl_SelectedIndexChanged relies on that pairing to map a template id back to
    ''' its table node's text.
    ''' </summary>
    Friend Property HashItemTemplateID() As ArrayList
        Get
            Return _hashItemTemplateID
        End Get
        Set(ByVal Value As ArrayList)
            _hashItemTemplateID = Value
        End Set
    End Property

    Private _hashItemTemplateID As ArrayList

    Friend Property HashItemTemplateTableName() As ArrayList
        Get
            Return _hashItemTemplateTableName
        End Get
        Set(ByVal Value As ArrayList)
            _hashItemTemplateTableName = Value
        End Set
    End Property

    Private _hashItemTemplateTableName As ArrayList

    ''' <summary>
    ''' Rebuilds both template lists from scratch on each call. It searches below the first root of
    ''' the wizard tree rather than the selected node's root from GetPageNode, so the tree needs at
    ''' least one root node.
    ''' </summary>
    Private Sub PopulateItemTemplatesList()
        Dim pageNode As DesignerUI.BinderTreeNode = CType(Binder.treeBinderMain.Nodes(0), DesignerUI.BinderTreeNode)
        Dim repeatersList As Generic.List(Of DesignerUI.BinderTreeNode) = New Generic.List(Of DesignerUI.BinderTreeNode)()

        ' Loop at each child of pageNode, our scope is any child of pageNode
        Dim itemNode As DesignerUI.BinderTreeNode
        If Not pageNode Is Nothing Then
            ' Only descendants of the root are searched; the root's own Text is never tested.
            For Each itemNode In pageNode.Nodes
                FindTablesInSubNodes(itemNode, repeatersList)
            Next
        End If
        HashItemTemplateID = New ArrayList
        HashItemTemplateTableName = New ArrayList

        ' The list has table type controls
        If repeatersList.Count > 0 Then
            Dim iListIndex As Integer
            Dim tableNode As DesignerUI.BinderTreeNode

            ' Insert at the loop index acts as an append, because the lists start empty and
            ' repeatersList holds no Nothing entries. Example: table nodes A and B found in that
            ' order give ids [id(A), id(B)] and names [A, B], so IndexOf on id(B) returns 1, which
            ' is B's index.
            For iListIndex = 0 To repeatersList.Count - 1
                tableNode = repeatersList.Item(iListIndex)

                If Not IsNothing(tableNode) Then
                    HashItemTemplateID.Insert(iListIndex, GetItemTemplateIDInTable(tableNode.Text))
                    HashItemTemplateTableName.Insert(iListIndex, tableNode.Text)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Adds a node to repeaterList when ComponentDef has a compositor named by the node's Text
    ''' whose Type attribute is Table, compared case-insensitively. It then recurses into the
    ''' children in order, so results come out in pre-order. A node whose Text is Nothing or blank
    ''' returns at once, which also skips its whole subtree.
    ''' </summary>
    Private Sub FindTablesInSubNodes(ByVal node As DesignerUI.BinderTreeNode, ByRef repeaterList As Generic.List(Of DesignerUI.BinderTreeNode))
        Dim childNode As DesignerUI.BinderTreeNode
        Dim compDef As ComponentAttributeGroup

        If Not node Is Nothing Then

            If node.Text Is Nothing Then Exit Sub

            If node.Text.Trim = "" Then Exit Sub

            If ComponentDef.IsCompositorExisting(node.Text) Then
                compDef = ComponentDef.GetCompositor(node.Text, False)
                If Not compDef Is Nothing Then
                    If compDef.IsAttributePresent("Type") Then
                        If compDef.GetAttribute("Type", Nothing).ToLowerInvariant = "Table".ToLowerInvariant Then
                            repeaterList.Add(node)
                        End If
                    End If
                End If
            End If

            If node.Nodes.Count > 0 Then
                For Each childNode In node.Nodes
                    FindTablesInSubNodes(childNode, repeaterList)
                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' Classifies a value from the source list. An item-template id wins over a compositor name, so
    ''' a name found in both is treated as a template. It returns "" for neither, which leaves
    ''' codeText empty in btnOK_Click. PopulateItemTemplatesList must have run first, since
    ''' HashItemTemplateID starts as Nothing.
    ''' </summary>
    Private Function DetermineRecordControlTypeWithName(ByVal recordControl As String) As String
        If HashItemTemplateID.Contains(recordControl) Then
            'This is an itemTemplate id in a table control.
            Return "ITEMTEMPLATE"
        ElseIf _componentDef.IsCompositorExisting(recordControl) Then
            Return "CompositorType"
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Fills the source list, resets the presence flags, records the original name, and then lays
    ''' out the controls for Mode. ComponentDef and Binder must be set before the form loads. The
    ''' layout is applied by calling the click handlers directly, so loading and user clicks share
    ''' the same enable rules.
    ''' </summary>
    Private Sub URLParameterEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbBoxRecordControl.Items.Clear()
        PopulateItemTemplatesList()

        Dim compAttrGroup As ComponentAttributeGroup
        ' Only attribute groups whose Type is exactly Table or Record become sources; this
        ' comparison is case-sensitive, unlike the one in FindTablesInSubNodes. Items are
        ' System.Web ListItem objects: the combo shows Text through ToString, and Value holds the
        ' component name. Example: a table component named Orders appears as "Orders (selected
        ' row)" with value "Orders".
        For Each compAttrGroup In ComponentDef.GetAttributeGroups.Values
            If compAttrGroup.GetAttribute("Type", Nothing) = "Table" Or compAttrGroup.GetAttribute("Type", Nothing) = "Record" Then
                If compAttrGroup.GetAttribute("Type", Nothing) = "Table" Then
                    If Me.EmailSelectionMode = "" OrElse Me.EmailSelectionMode = "all records" OrElse Me.EmailSelectionMode = "selected records" Then
                        Dim lstTable As New System.Web.UI.WebControls.ListItem(compAttrGroup.GetAttribute("Name", Nothing) & " (selected row)", compAttrGroup.GetAttribute("Name", Nothing))
                        ' Names starting with TableTable or RecordRecord, in any letter case, are
                        ' left out of the list; the same filter is applied to records and
                        ' templates below.
                        If BaseClasses.Utils.StringUtils.InvariantUCase(lstTable.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TableTable")) = False And _
                            BaseClasses.Utils.StringUtils.InvariantUCase(lstTable.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("RecordRecord")) = False Then
                            cmbBoxRecordControl.Items.Add(lstTable)
                        End If
                    End If
                Else
                    Dim lstOther As New System.Web.UI.WebControls.ListItem(compAttrGroup.GetAttribute("Name", Nothing), compAttrGroup.GetAttribute("Name", Nothing))
                    If BaseClasses.Utils.StringUtils.InvariantUCase(lstOther.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TableTable")) = False And _
                        BaseClasses.Utils.StringUtils.InvariantUCase(lstOther.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("RecordRecord")) = False Then
                        cmbBoxRecordControl.Items.Add(lstOther)
                    End If
                End If
            End If
        Next

        ' Clicked-row templates are offered only when the email mode is neither record-selection
        ' mode. Items.Contains relies on ListItem equality of text and value, and template entries
        ' carry the "(clicked row)" suffix, so they do not collide with table entries.
        If Me.EmailSelectionMode <> "selected records" AndAlso Me.EmailSelectionMode <> "all records" Then
            If HashItemTemplateID.Count > 0 Then
                Dim iIndex As Integer
                Dim itemTemplateName As String
                Dim itemTemplateItem As System.Web.UI.WebControls.ListItem

                For iIndex = 0 To HashItemTemplateID.Count - 1
                    itemTemplateName = DirectCast(HashItemTemplateID.Item(iIndex), String)
                    itemTemplateItem = New System.Web.UI.WebControls.ListItem(itemTemplateName & " (clicked row)", itemTemplateName)
                    If Not cmbBoxRecordControl.Items.Contains(itemTemplateItem) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(itemTemplateItem.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TableTable")) = False And _
                        BaseClasses.Utils.StringUtils.InvariantUCase(itemTemplateItem.Value).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("RecordRecord")) = False Then
                        cmbBoxRecordControl.Items.Add(itemTemplateItem)
                    End If
                Next
            End If
        End If

        ' The flags start False, and choosing a source in the list sets them again.
        IsTableControl = False
        ForeignKeysPresent = False
        FieldValuesPresent = False

        _originalParameterName = Parameter.Name

        ' In MODE_ADD, URL encoding defaults on. With no sources, the dialog is forced into
        ' constant mode and the data-value radio is shown but disabled. Otherwise data value is
        ' chosen with every sub-option cleared, and because no source is selected yet,
        ' rbtnDataValue_Click leaves the key radios disabled.
        If Mode = MODE_ADD Then
            UseURLEncode.Checked = True

            If cmbBoxRecordControl.Items.Count = 0 Then
                rbtnConstant.Checked = True
                rbtnConstant_Click(sender, e)
                rbtnDataValue.Visible = True
                rbtnDataValue.Enabled = False
                txtParameterName.Focus()
                txtParameterName.Select()
            Else
                rbtnDataValue.Checked = True
                rbtnPrimaryKey.Checked = False
                rbtnForeignKey.Checked = False
                rbtnFieldValue.Checked = False
                rbtnTableName.Checked = False
                rbtnStringConversion.Checked = False
                rbtnReparsable.Checked = False
                rbtnFieldDisplayFormat.Checked = False

                rbtnDataValue_Click(sender, e)
            End If
        ElseIf Mode = MODE_EDIT Then
            txtParameterName.Text = Parameter.Name
            UseURLEncode.Checked = Not Parameter.NoUrlEncode

            ' Restores a data-bound parameter. rbtnDataValue_Click runs first to set the baseline.
            ' Setting SelectedIndex in the loop then raises
            ' cmbBoxRecordControl_SelectedIndexChanged, which fills the foreign-key and field
            ' lists and sets the presence flags before the key-specific restore below. If several
            ' items share the value, the last one wins; if none matches, ilst stays empty and
            ' nothing is selected.
            If Not Parameter.IsConstantValue Then
                rbtnDataValue.Checked = True
                rbtnDataValue_Click(sender, e)
                Dim ilst As New System.Web.UI.WebControls.ListItem("", "")
                Dim i As Int32
                For i = 0 To cmbBoxRecordControl.Items.Count - 1
                    If CType(cmbBoxRecordControl.Items(i), System.Web.UI.WebControls.ListItem).Value.Equals(Parameter.ControlName) Then
                        cmbBoxRecordControl.SelectedIndex = i
                        ilst.Text = CType(cmbBoxRecordControl.Items(i), System.Web.UI.WebControls.ListItem).Text
                        ilst.Value = CType(cmbBoxRecordControl.Items(i), System.Web.UI.WebControls.ListItem).Value
                    End If
                Next

                Dim controlName As String = ilst.Value
                ' Marks the restored source as a table control when its compositor's Type is
                ' Table. An unmatched ControlName leaves controlName empty and IsTableControl
                ' False.
                If ComponentDef.IsCompositorExisting(controlName) Then
                    Dim compDef As ComponentAttributeGroup = ComponentDef.GetCompositor(controlName, False)
                    If compDef.IsAttributePresent("Type") Then
                        Dim controlType As String = compDef.GetAttribute("Type", Nothing)
                        If controlType.Equals("Table") Then
                            IsTableControl = True
                        End If
                    End If
                End If

                ' A stored field or foreign key is added to its combo when the current schema list
                ' lacks it, so the saved choice is still shown and selected. The matching
                ' conversion radio is checked before rbtnFieldValue_Click runs, so that handler
                ' keeps it instead of defaulting. TNAME only checks its radio, and the layout from
                ' the earlier rbtnDataValue_Click calls stays as it is.
                Select Case Parameter.Key
                    Case RedirectUrlParameter.KeyType.FV, RedirectUrlParameter.KeyType.FDV, RedirectUrlParameter.KeyType.FVS
                        Dim lstFieldValue As New System.Web.UI.WebControls.ListItem(Parameter.KeyValue, Parameter.KeyValue)
                        If Not cmbFieldValue.Items.Contains(lstFieldValue) Then
                            cmbFieldValue.Items.Add(lstFieldValue)
                        End If

                        cmbFieldValue.SelectedIndex = cmbFieldValue.Items.IndexOf(lstFieldValue)
                        rbtnFieldValue.Checked = True
                        rbtnFieldValue.Visible = True
                        rbtnFieldValue.Enabled = True
                        If Parameter.Key = RedirectUrlParameter.KeyType.FV Then
                            rbtnStringConversion.Checked = True
                        ElseIf Parameter.Key = RedirectUrlParameter.KeyType.FDV Then
                            rbtnFieldDisplayFormat.Checked = True
                        ElseIf Parameter.Key = RedirectUrlParameter.KeyType.FVS Then
                            rbtnReparsable.Checked = True
                        Else
                            rbtnStringConversion.Checked = True
                        End If
                        rbtnFieldValue_Click(sender, e)
                    Case RedirectUrlParameter.KeyType.FK
                        Dim lstForeignKey As New System.Web.UI.WebControls.ListItem(Parameter.KeyValue, Parameter.KeyValue)
                        If Not cmbForeignKey.Items.Contains(lstForeignKey) Then
                            cmbForeignKey.Items.Add(lstForeignKey)
                        End If

                        cmbForeignKey.SelectedIndex = cmbForeignKey.Items.IndexOf(lstForeignKey)

                        rbtnForeignKey.Checked = True
                        rbtnForeignKey.Visible = True
                        rbtnForeignKey.Enabled = True
                        rbtnForeignKey_Click(sender, e)
                    Case RedirectUrlParameter.KeyType.PK
                        rbtnPrimaryKey.Checked = True
                        rbtnPrimaryKey.Visible = True

                        If Mode = MODE_ADD_EXPRESSION Then 'dbugger bug
                            rbtnPrimaryKey.Enabled = False
                        Else
                            rbtnPrimaryKey.Enabled = True
                        End If
                        rbtnPrimaryKey_Click(sender, e)
                    Case RedirectUrlParameter.KeyType.TNAME
                        rbtnTableName.Checked = True
                End Select
            Else
                ' The constant view is laid out first, then the stored constant text is put into
                ' txtConstant.
                rbtnConstant.Checked = True
                rbtnConstant_Click(sender, e)
                If cmbBoxRecordControl.Items.Count <= 0 Then
                    rbtnDataValue.Enabled = False 'if no items exist, disable the item to prevent "want to add now?" dialog.
                End If
                txtConstant.Text = Parameter.ConstantString
            End If
        Else
            ' Any other Mode, including both expression modes, gives the expression layout. The
            ' name, constant, primary-key, conversion and encoding controls are locked, so the
            ' user picks only a source and a key type.
            txtParameterName.Enabled = False
            lblParameterName.Enabled = False
            rbtnPrimaryKey.Enabled = False
            rbtnConstant.Enabled = False
            txtConstant.Enabled = False
            rbtnStringConversion.Enabled = False
            rbtnFieldDisplayFormat.Enabled = False
            rbtnReparsable.Enabled = False
            UseURLEncode.Enabled = False

            ' Setting DialogResult on a form shown with ShowDialog closes it, so when there are no
            ' sources the dialog ends as Cancel right after the message.
            If cmbBoxRecordControl.Items.Count = 0 Then
                MessageBox.Show("No controls found. You cannot add expression.", "No controls found")
                DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                ' SelectedIndex = 0 comes last because it raises the selection handler. That
                ' handler loads the lists and flags for the first source and ends by calling
                ' rbtnDataValue_Click again.
                rbtnDataValue.Checked = True
                rbtnPrimaryKey.Checked = True
                rbtnForeignKey.Checked = False
                rbtnFieldValue.Checked = False
                rbtnTableName.Checked = False
                rbtnDataValue_Click(sender, e)
                cmbBoxRecordControl.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the chosen source. It clears both key combos, enables the
    ''' key radios, and sets both presence flags True, then refines them from the source's schema
    ''' table. Each branch that cannot reach a table turns both flags False. It ends by calling
    ''' rbtnDataValue_Click so the radios reflect the new flags.
    ''' </summary>
    Private Sub cmbBoxRecordControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmbBoxRecordControl.SelectedIndexChanged

        cmbForeignKey.Items.Clear()
        cmbFieldValue.Items.Clear()

        If Mode = MODE_ADD_EXPRESSION Then 'dbugger bug
            rbtnPrimaryKey.Enabled = False
        Else
            rbtnPrimaryKey.Enabled = True
        End If

        rbtnForeignKey.Enabled = True
        rbtnFieldValue.Enabled = True
        rbtnTableName.Enabled = True

        ForeignKeysPresent = True
        FieldValuesPresent = True

        Dim lstSelectedBox As System.Web.UI.WebControls.ListItem = CType(cmbBoxRecordControl.SelectedItem, System.Web.UI.WebControls.ListItem)
        Dim controlName As String = lstSelectedBox.Value
        Dim recordControlType As String = DetermineRecordControlTypeWithName(controlName)

        ' Compositor sources read their own Table attribute, while item templates (the Else
        ' branch) go through the table they belong to.
        If Not recordControlType.Equals("ITEMTEMPLATE") Then
            If ComponentDef.IsCompositorExisting(controlName) Then
                Dim compDef As ComponentAttributeGroup = ComponentDef.GetCompositor(controlName, False)
                If compDef.IsAttributePresent("Type") Then
                    Dim controlType As String = compDef.GetAttribute("Type", Nothing)

                    If controlType.Equals("Table") Then

                        IsTableControl = True

                        rbtnTableName.Enabled = True

                        If compDef.IsAttributePresent("Table") Then
                            Dim controlTable As String = compDef.GetAttribute("Table", Nothing)

                            ' Only explicit foreign keys are listed. Column names use DisplayName,
                            ' or UniqueName for virtual tables, and a repeated name is added once
                            ' because Contains compares ListItem text and value.
                            Dim currentTable As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(controlTable)
                            Dim foreignKeys As ArrayList = currentTable.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                            Dim columns() As Designer.SchemaManagement.ColumnDefinition = currentTable.GetColumns
                            Dim iFKIndex As Integer

                            For iFKIndex = 0 To foreignKeys.Count - 1
                                Dim foreignKey As Designer.SchemaManagement.ForeignKey = CType(foreignKeys.Item(iFKIndex), Designer.SchemaManagement.ForeignKey)
                                Dim listItem As New System.Web.UI.WebControls.ListItem(foreignKey.Name, foreignKey.Name)
                                cmbForeignKey.Items.Add(listItem)
                            Next

                            ' Example: a table with 2 explicit foreign keys and 0 columns sets
                            ' ForeignKeysPresent True and FieldValuesPresent False.
                            ' rbtnDataValue_Click then enables the foreign-key radio and disables
                            ' the field-value one.
                            If foreignKeys.Count <= 0 Then
                                ForeignKeysPresent = False
                            Else
                                ForeignKeysPresent = True
                            End If

                            If columns.Length > 0 Then
                                rbtnFieldValue.Enabled = True

                                Dim iColumnIndex As Integer
                                For iColumnIndex = 0 To columns.Length - 1
                                    Dim columnName As String = columns(iColumnIndex).DisplayName
                                    If currentTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                                        columnName = columns(iColumnIndex).UniqueName
                                    End If
                                    Dim listItem As New System.Web.UI.WebControls.ListItem(columnName, columnName)
                                    If Not cmbFieldValue.Items.Contains(listItem) Then
                                        cmbFieldValue.Items.Add(listItem)
                                    End If
                                Next

                                FieldValuesPresent = True
                            Else
                                FieldValuesPresent = False
                                rbtnFieldValue.Checked = False
                                rbtnFieldValue.Enabled = False
                            End If
                        Else
                            ForeignKeysPresent = False
                            FieldValuesPresent = False
                        End If
                    ElseIf controlType.Equals("Record") Then
                        ' For a record control, the table-name option is pre-selected unless
                        ' primary key is already checked. Unlike the table branch, the Table
                        ' attribute is read without an IsAttributePresent test.
                        IsTableControl = False

                        If Not Me.rbtnPrimaryKey.Checked Then
                            rbtnTableName.Enabled = True
                            rbtnTableName.Checked = True
                        End If

                        Dim controlTable As String = compDef.GetAttribute("Table", Nothing)

                        Dim currentTable As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(controlTable)
                        Dim foreignKeys As ArrayList = currentTable.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                        Dim columns() As Designer.SchemaManagement.ColumnDefinition = currentTable.GetColumns

                        Dim iFKIndex As Integer

                        For iFKIndex = 0 To foreignKeys.Count - 1
                            Dim foreignKey As Designer.SchemaManagement.ForeignKey = CType(foreignKeys.Item(iFKIndex), Designer.SchemaManagement.ForeignKey)
                            Dim listItem As New System.Web.UI.WebControls.ListItem(foreignKey.Name, foreignKey.Name)
                            cmbForeignKey.Items.Add(listItem)
                        Next

                        If foreignKeys.Count <= 0 Then
                            ForeignKeysPresent = False
                        Else
                            ForeignKeysPresent = True
                        End If

                        If columns.Length > 0 Then
                            rbtnFieldValue.Enabled = True

                            Dim iColumnIndex As Integer

                            For iColumnIndex = 0 To columns.Length - 1
                                Dim columnName As String = columns(iColumnIndex).DisplayName
                                If currentTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                                    columnName = columns(iColumnIndex).UniqueName
                                End If
                                Dim listItem As New System.Web.UI.WebControls.ListItem(columnName, columnName)
                                If Not cmbFieldValue.Items.Contains(listItem) Then
                                    cmbFieldValue.Items.Add(listItem)
                                End If
                            Next

                            FieldValuesPresent = True
                        Else
                            FieldValuesPresent = False
                            rbtnFieldValue.Enabled = False
                            rbtnFieldValue.Checked = False
                        End If
                    Else
                        ForeignKeysPresent = False
                        FieldValuesPresent = False
                    End If
                Else
                    ForeignKeysPresent = False
                    FieldValuesPresent = False
                End If
            Else
                ForeignKeysPresent = False
                FieldValuesPresent = False
            End If
        Else
            ' A clicked-row template cannot supply a table name, so that option is turned off and
            ' unchecked. The template's table comes from the parallel list, at the index of its id
            ' in HashItemTemplateID.
            IsTableControl = False

            Dim itemTemplateName As String = controlName
            rbtnTableName.Enabled = False
            rbtnTableName.Checked = False
            Dim tableName As String = ""
            tableName = CType(HashItemTemplateTableName.Item(HashItemTemplateID.IndexOf(controlName)), String)
            If tableName <> "" Then
                Dim currentTable As Designer.SchemaManagement.XmlTableDefinition

                ' CInt of a Boolean gives -1 for True and 0 for False, so this test passes only
                ' when the table name does not start with TableTable. Such names fall to the Else
                ' branch with both flags False.
                If CInt(BaseClasses.Utils.StringUtils.InvariantUCase(tableName).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TableTable"))) = 0 Then
                    Dim tableCompAttrGrp As Designer.Cdf.ComponentAttributeGroup
                    ' A failing compositor lookup is caught and treated as no compositor, which
                    ' leaves both flags False.
                    Try
                        If ComponentDef.IsCompositorExisting(tableName) Then
                            tableCompAttrGrp = ComponentDef.GetCompositor(tableName, False)
                        Else
                            tableCompAttrGrp = Nothing
                        End If
                    Catch ex As Exception
                        tableCompAttrGrp = Nothing
                    End Try

                    If Not IsNothing(tableCompAttrGrp) Then
                        If tableCompAttrGrp.IsAttributePresent("Type") Then
                            Dim tableControlType As String = tableCompAttrGrp.GetAttribute("Type", Nothing)
                            If tableControlType.Equals("Table") Then
                                If tableCompAttrGrp.IsAttributePresent("Table") Then
                                    Dim controlTable As String = tableCompAttrGrp.GetAttribute("Table", Nothing)

                                    currentTable = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(controlTable)
                                    Dim foreignKeys As ArrayList = currentTable.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                    Dim columns() As Designer.SchemaManagement.ColumnDefinition = currentTable.GetColumns

                                    Dim iFKIndex As Integer

                                    For iFKIndex = 0 To foreignKeys.Count - 1
                                        Dim foreignKey As Designer.SchemaManagement.ForeignKey = CType(foreignKeys.Item(iFKIndex), Designer.SchemaManagement.ForeignKey)
                                        Dim listItem As New System.Web.UI.WebControls.ListItem(foreignKey.Name, foreignKey.Name)
                                        cmbForeignKey.Items.Add(listItem)
                                    Next

                                    If foreignKeys.Count <= 0 Then
                                        ForeignKeysPresent = False
                                    Else
                                        ForeignKeysPresent = True
                                    End If

                                    If columns.Length > 0 Then
                                        rbtnFieldValue.Enabled = True

                                        Dim iColumnIndex As Integer

                                        For iColumnIndex = 0 To columns.Length - 1
                                            Dim columnName As String = columns(iColumnIndex).DisplayName
                                            If currentTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                                                columnName = columns(iColumnIndex).UniqueName
                                            End If
                                            Dim listItem As New System.Web.UI.WebControls.ListItem(columnName, columnName)
                                            If Not cmbFieldValue.Items.Contains(listItem) Then
                                                cmbFieldValue.Items.Add(listItem)
                                            End If
                                        Next

                                        FieldValuesPresent = True
                                    Else

                                        FieldValuesPresent = False
                                        rbtnFieldValue.Checked = False
                                        rbtnFieldValue.Enabled = False
                                    End If
                                Else
                                    ForeignKeysPresent = False
                                    FieldValuesPresent = False
                                End If
                            Else
                                ForeignKeysPresent = False
                                FieldValuesPresent = False
                            End If
                        Else
                            ForeignKeysPresent = False
                            FieldValuesPresent = False
                        End If
                    Else
                        ForeignKeysPresent = False
                        FieldValuesPresent = False
                    End If 'If Not IsNothing(tableCompAttrGrp)
                Else
                    ForeignKeysPresent = False
                    FieldValuesPresent = False
                End If
            Else
                ForeignKeysPresent = False
                FieldValuesPresent = False
            End If
        End If

        ' Runs last so the radio layout uses the flags just computed.
        rbtnDataValue_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Validates the name, then builds Parameter from the chosen value source. Each failed check
    ''' sets OK False and shows a message, and the dialog closes with DialogResult OK only when none
    ''' failed. Parameter is written as the checks go, so after a failure it may already hold a new
    ''' Name, NoUrlEncode, Key or ValueString while the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnOK.Click
        Dim OK As Boolean = True

        ' The trimmed text is written back, so the checks below and the stored values all see the
        ' same text.
        txtParameterName.Text = txtParameterName.Text.Trim
        txtConstant.Text = txtConstant.Text.Trim

        Dim bHasValidParameterName As Boolean = True

        ' Only MODE_ADD_EXPRESSION skips the name requirement, the duplicate check and the
        ' character check.
        If Mode <> MODE_ADD_EXPRESSION Then
            bHasValidParameterName = Not IsNothing(txtParameterName) AndAlso Not txtParameterName.Text = ""
        End If

        If bHasValidParameterName Then
            If Mode <> MODE_ADD_EXPRESSION Then 'dbugger bug
                ' Only a changed name is compared against AllParameters, using exact,
                ' case-sensitive equality, and the loop keeps going after a match.
                If txtParameterName.Text <> _originalParameterName Then
                    Dim rup As GalvaVik.Designer.RedirectUrlParameter
                    For Each rup In AllParameters
                        If txtParameterName.Text = rup.Name Then
                            OK = False
                            txtParameterName.Focus()
                            txtParameterName.Select()
                            MessageBox.Show(Me, "The URL already has a parameter named " & txtParameterName.Text & ".  Please type a different name.", "Duplicate Parameter Name")
                        End If
                    Next

                    If OK Then
                        ' The character class covers space and common punctuation, and the first
                        ' offending character is reported. Example: "order id" fails on the space,
                        ' while "order_id" passes because letters and underscore are not in the
                        ' class.
                        Dim invalidCharacters As String = "[ ~!@#\$\%\^&\*\(\)\+=`\{\}\[\]\|""'\:\\;<>\?\.\,/\-]"

                        Dim objPattern As New System.Text.RegularExpressions.Regex(invalidCharacters)
                        Dim objMatch As System.Text.RegularExpressions.Match = objPattern.Match(txtParameterName.Text)

                        If objMatch.Success Then
                            OK = False
                            txtParameterName.Focus()
                            txtParameterName.Select()
                            MessageBox.Show(Me, "The URL parameter name cannot contain the '" & objMatch.Value & "' character.", "Invalid Parameter Name")
                        End If
                    End If
                End If
            End If

            ' The name and encoding flag are stored even when a name check above has failed.
            Parameter.Name = txtParameterName.Text
            Parameter.NoUrlEncode = Not UseURLEncode.Checked

            If OK AndAlso Not IsNothing(rbtnDataValue) AndAlso rbtnDataValue.Checked Then
                If Not IsNothing(cmbBoxRecordControl) AndAlso cmbBoxRecordControl.SelectedIndex >= 0 Then
                    Dim selectedItem As System.Web.UI.WebControls.ListItem = CType(cmbBoxRecordControl.SelectedItem, System.Web.UI.WebControls.ListItem)
                    Dim selectedText As String = selectedItem.Value
                    Dim codeText As String = ""

                    ' codeText is the token placed inside the braces. For a template it is the id
                    ' as is; for a compositor it is the control id NamingPolicy derives from the
                    ' component name. For an unclassified value, ControlName keeps its previous
                    ' value and codeText stays empty.
                    Dim currentControlType As String = DetermineRecordControlTypeWithName(selectedText)

                    If currentControlType.Equals("ITEMTEMPLATE") Then
                        Parameter.ControlName = selectedText
                        codeText = selectedText
                    ElseIf currentControlType.Equals("CompositorType") Then
                        Parameter.ControlName = selectedText
                        codeText = Designer.NamingPolicy.GetControlIdFromComponentName(Parameter.ControlName)
                    End If

                    ' An empty ControlName means no recognised source, so the data-bound value is
                    ' rejected.
                    If Parameter.ControlName = "" Then
                        OK = False
                        cmbBoxRecordControl.Focus()
                        MessageBox.Show(Me, "Please select the source table, record, view or a query for the parameter value.", "Missing Table or Record")
                    End If

                    ' Each key branch tests Enabled as well as Checked, so a radio that is checked
                    ' but disabled by the current layout is passed over. Example: name id,
                    ' codeText X and encoding on give id={X:PK}; with encoding off the result is
                    ' id={X:NoUrlEncode:PK}. The enum member name supplies the key text.
                    If rbtnPrimaryKey.Enabled AndAlso rbtnPrimaryKey.Checked Then
                        Parameter.Key = RedirectUrlParameter.KeyType.PK
                        If Not Parameter.NoUrlEncode Then
                            Parameter.ValueString = Parameter.Name & "={" & codeText & ":" & Parameter.Key.ToString & "}"
                        Else
                            Parameter.ValueString = Parameter.Name & "={" & codeText & ":NoUrlEncode:" & Parameter.Key.ToString & "}"
                        End If
                    ElseIf rbtnTableName.Enabled AndAlso rbtnTableName.Checked Then
                        ' A table-name parameter has no braces. It is name=Table attribute of the
                        ' source compositor, or an empty ValueString when the compositor or its
                        ' Table attribute is missing. Key is TNAME in either case.
                        Parameter.Key = RedirectUrlParameter.KeyType.TNAME

                        Dim strTableName As String = ""

                        If Not Me.ComponentDef Is Nothing AndAlso Not Me.ComponentDef.GetCompositor(Me.Parameter.ControlName, False) Is Nothing Then
                            strTableName = Me.ComponentDef.GetCompositor(Me.Parameter.ControlName, False).GetAttribute("Table", Nothing)
                        End If
                        If Not strTableName Is Nothing AndAlso strTableName <> "" Then
                            Parameter.ValueString = Parameter.Name & "=" & strTableName
                        Else
                            Parameter.ValueString = ""
                        End If
                    ElseIf rbtnForeignKey.Enabled AndAlso rbtnForeignKey.Checked Then
                        ' Example: foreign key K1 with codeText X gives cust={X:FK:K1}. With no
                        ' foreign key selected, the value is rejected and ValueString keeps its
                        ' earlier content.
                        Parameter.Key = RedirectUrlParameter.KeyType.FK

                        If Not IsNothing(cmbForeignKey.SelectedItem) Then
                            Parameter.KeyValue = cmbForeignKey.GetItemText(cmbForeignKey.SelectedItem)
                            If Not Parameter.NoUrlEncode Then
                                Parameter.ValueString = Parameter.Name & "={" & codeText & ":" & Parameter.Key.ToString & ":" & Parameter.KeyValue & "}"
                            Else
                                Parameter.ValueString = Parameter.Name & "={" & codeText & ":NoUrlEncode:" & Parameter.Key.ToString & ":" & Parameter.KeyValue & "}"
                            End If
                        Else
                            OK = False
                            MessageBox.Show(Me, "Please select the source foreign key field for the parameter value.", "Missing Foreign Key Field")
                            cmbForeignKey.Focus()
                        End If
                    ElseIf rbtnFieldValue.Enabled AndAlso rbtnFieldValue.Checked Then
                        ' FDV is the default and is kept in MODE_ADD_EXPRESSION. Otherwise the
                        ' enabled, checked conversion radio picks FDV, FV or FVS, and having none
                        ' checked is an error. Example: field Price with string conversion gives
                        ' p={X:FV:Price}.
                        Parameter.Key = RedirectUrlParameter.KeyType.FDV

                        If Mode <> MODE_ADD_EXPRESSION Then 'dbugger bug
                            If rbtnFieldDisplayFormat.Enabled AndAlso rbtnFieldDisplayFormat.Checked Then
                                Parameter.Key = RedirectUrlParameter.KeyType.FDV
                            ElseIf rbtnStringConversion.Enabled AndAlso rbtnStringConversion.Checked Then
                                Parameter.Key = RedirectUrlParameter.KeyType.FV
                            ElseIf rbtnReparsable.Enabled AndAlso rbtnReparsable.Checked Then
                                Parameter.Key = RedirectUrlParameter.KeyType.FVS
                            Else
                                OK = False
                                MessageBox.Show(Me, "Please select a conversion type.", "Missing Conversion Type")

                            End If
                        End If
                        Parameter.KeyValue = cmbFieldValue.GetItemText(cmbFieldValue.SelectedItem)

                        ' An empty field name is rejected, though the ValueString below is still
                        ' built from it.
                        If Parameter.KeyValue = "" Then
                            OK = False
                            cmbFieldValue.Focus()
                            MessageBox.Show(Me, "Please select the source field for the parameter value.", "Missing Field")
                        End If

                        If Not Parameter.NoUrlEncode Then
                            Parameter.ValueString = Parameter.Name & "={" & codeText & ":" & Parameter.Key.ToString & ":" & Parameter.KeyValue & "}"
                        Else
                            Parameter.ValueString = Parameter.Name & "={" & codeText & ":NoUrlEncode:" & Parameter.Key.ToString & ":" & Parameter.KeyValue & "}"
                        End If
                    Else
                        ' Reached when no enabled key-type radio is checked.
                        OK = False
                        MessageBox.Show(Me, "Please select a parameter type.", "Missing Parameter Type")
                        rbtnPrimaryKey.Focus()
                    End If
                Else
                    ' Reached when the data-value radio is checked but no source is selected.
                    cmbBoxRecordControl.Focus()
                    MessageBox.Show(Me, "Please select the source table, view or a query for the parameter value.", "Missing Data Source")
                    OK = False
                End If
            ElseIf OK Then
                ' Taken when the name checks passed and the data-value radio is not checked, which
                ' is the constant mode.
                If Not IsNothing(txtConstant) AndAlso txtConstant.Text <> "" Then

                    ' A constant containing =, & or ? forces URL encoding on. Example: constant
                    ' a=b with encoding off turns encoding on, sets NoUrlEncode False, and then
                    ' gives x=a=b for a parameter named x.
                    If Not txtConstant.Text.IndexOf("=") < 0 OrElse Not txtConstant.Text.IndexOf("&") < 0 OrElse Not txtConstant.Text.IndexOf("?") < 0 Then
                        If Not UseURLEncode.Checked Then
                            UseURLEncode.Checked = True
                            Parameter.NoUrlEncode = Not UseURLEncode.Checked
                            MessageBox.Show(Me, "The constant supplied contains reserved characters (such as space, =, &, or ?) and must be URL encoded.  URL Encoding has been turned on.", "Constant Requires Encoding")
                        End If
                    End If

                    ' Constant values are stored as name=text, with no braces or key token.
                    Parameter.ValueString = Parameter.Name & "=" & txtConstant.Text
                    Parameter.Key = RedirectUrlParameter.KeyType.CONSTANT

                ElseIf txtConstant.Text = "" Then
                    txtConstant.Focus()
                    MessageBox.Show(Me, "Please enter a constant value.", "Missing Constant")
                    OK = False
                End If
            End If
        Else
            txtParameterName.Focus()
            MessageBox.Show(Me, "Please type a parameter name.", "Missing Parameter Name")
            OK = False
        End If

        ' Setting DialogResult OK before Close lets a ShowDialog caller see that the parameter was
        ' accepted.
        If OK Then
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Opens the help topic URLParameterProperties with this form as the owner.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, _
          ByVal e As System.EventArgs) Handles btnHelp.Click
        DesignerUI.HelpMenuHandler.ShowHelp(Me, "URLParameterProperties")
    End Sub


    ''' <summary>
    ''' KeyData holds the key together with its modifier bits, so it equals Keys.F1 only for a bare
    ''' F1, and the modifier tests agree with that. The key press goes through btnHelp, so help
    ''' opens the same way as a click.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub


End Class
