Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Friend Class FieldValueBinder
    Inherits TagBinderBase

    Private _cssClass As String
    Private _oldDisplayStyle As String
    Private _ignoreEvents As Boolean = False

    Const TEXT_PARAM_NAME As String = "Text"
    Const CSSCLASS_PARAM_NAME As String = "CssClass"

    Friend Const DEFAULT_TEXTBOX_COLUMNS As Integer = 20
    Private Const EDITABLE_DISABLED_TOOLTIP As String = "Only data in physical tables with primary keys are editable."

    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
        MyBase.New(node, cbf, "FieldValue")
        _ignoreEvents = True
        ' Designer required call
        InitializeComponent()

        InitializeBindableControls(node)

        ' The field list is filled again here when no Field is stored, repeating the fill
        ' already done in InitializeBindableControls.
        If GetAttribute("Field") = "" Then
            PopulateFieldList("", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldLabel", True, True)
        End If

        chkEnableViewState.Checked = True
        Dim sEnableViewState As String = GetPassthrough("EnableViewState")
        ' The box starts checked, and only a value that Boolean.Parse reads as false unchecks it.
        ' For example, " false " unchecks it, while "no" throws, is swallowed, and leaves the box
        ' checked.
        If sEnableViewState IsNot Nothing AndAlso sEnableViewState.Trim <> "" Then
            Try
                Dim bEnableViewState As Boolean = Boolean.Parse(sEnableViewState)
                If bEnableViewState = False Then chkEnableViewState.Checked = False
            Catch ex As Exception

            End Try
        End If
        _ignoreEvents = False

        ' The box is only hidden. SaveBindings still writes or removes the passthrough from its
        ' checked state.
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
            Me.chkEnableViewState.Visible = False
        End If
    End Sub

    Private Sub InitializeBindableControls(ByVal node As BinderTreeNode)
        If (GetAttribute("Table") <> "") Then
            PopulateTableList(GetAttribute("Table"), cmbTableViewQuery, True, True, True)
            'The list of fields should be related to the table specified
            PopulateFieldList("", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldLabel", True, True)


            ' FindStringExact returns -1 when the stored field is not in the list, which leaves no
            ' field selected.
            cmbField.SelectedIndex = cmbField.FindStringExact(GetAttribute("Field"))
        ElseIf ParentCompositor IsNot Nothing AndAlso ComponentDef.IsCompositorAttributeExisting(ParentCompositor.GetAttribute("Name", Nothing), "Table") AndAlso ParentCompositor.GetAttribute("Table", Nothing) <> "" Then
            ' The parent's table is used only when the parent's definition declares a Table
            ' attribute and it holds a value.
            PopulateTableList(ParentCompositor.GetAttribute("Table", Nothing), cmbTableViewQuery, True, True, True)
            PopulateFieldList("", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldLabel", True, True)
            cmbField.SelectedIndex = cmbField.FindStringExact(GetAttribute("Field"))
        Else
            PopulateTableList("", cmbTableViewQuery, True, True, True)
            PopulateFieldList("", "", cmbField, "FieldLabel", True, True)
        End If

        ' Both definitions must be set before GetDisplayFKAsLabelText, which reads CurrentTableDef
        ' and CurrentColumnDef, not its arguments.
        SetTableDef(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery))
        SetColumnDef(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbField))
        If cmbTableViewQuery.SelectedItem IsNot Nothing And cmbField.SelectedItem IsNot Nothing Then
            lblDFKAText.Text = GetDisplayFKAsLabelText(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbField))
        Else
            lblDFKAText.Text = ""
        End If

        _cssClass = GetPassthrough(CSSCLASS_PARAM_NAME)

        ' In order to fix the display of literal values with
        ' HTML tags issue, assume by default we will be using
        ' a literal for field values, then if for whatever reason
        ' this needs to change to a GridViewLabel then do so.

        Dim oldAttrValue As String = GetAttribute("FieldDisplayStyle")

        ' The display style comes from the stored FieldDisplayStyle, then from the node's
        ' TypeParam, then falls back to "Literal". It is always written back, so the attribute
        ' exists once the panel opens.
        If (oldAttrValue <> "") Then
            _oldDisplayStyle = oldAttrValue
        ElseIf (node.TypeParam <> "") Then
            _oldDisplayStyle = CStr(node.TypeParam)
        Else
            _oldDisplayStyle = "Literal"
        End If

        SetAttribute("FieldDisplayStyle", _oldDisplayStyle)
    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
        SetAttribute("Table", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery))
        SetAttribute("Field", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbField))

        ' save if a LayoutPane or GridViewColumn (detail) item is bound to a field on
        ' a grid.  When a field is inserted into a grid the FieldLabelColumnBinder has
        ' logic to set the InternalUse:DataSource to "TableOrQuery".  At that point we can determine
        ' that it is a detail field as opposed to a header or summary field for a grid column.
        ' Afterwards the nested FieldValueBinder for a GridViewLabel is completed which is where
        ' we can determine if it is a detail field.  That is why we can save the DataSource attribute in the layoutpane or detail column
        ' bind here.
        If Not CurrentCompositor.IsPropertyExists("InternalUse:DataSource", True) Then
            ' DataSource is written only when absent. "Parent" means the selected table equals the
            ' parent's Table attribute, and every other case gets "TableOrQuery".
            If ParentCompositor IsNot Nothing Then
                If ParentCompositor.IsAttributePresent("Table") Then
                    Dim parentTable As String = ParentCompositor.GetAttribute("Table", Nothing)
                    If parentTable = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery) Then
                        'if field is bound to a parent datadiv then ...
                        SetPassthrough("InternalUse:DataSource", "Parent", True)
                    Else
                        SetPassthrough("InternalUse:DataSource", "TableOrQuery", True)
                    End If
                Else
                    SetPassthrough("InternalUse:DataSource", "TableOrQuery", True)
                End If

            Else
                SetPassthrough("InternalUse:DataSource", "TableOrQuery", True)
            End If
        End If

        'if chkEnableViewState is checked, remove EnableViewState=False passthrough if it exists else add
        'passthrough EnableViewState=False
        If chkEnableViewState.Checked = True Then
            ' Enabled view state is stored as the absence of the passthrough. Only "False" is ever
            ' written, so a checked box removes any existing entry rather than writing "True".
            If CurrentCompositor.IsPropertyExists("EnableViewState", False) = True Then
                RemovePassthrough("EnableViewState")
            End If
        Else
            CurrentCompositor.CreateOrUpdatePassthroughAttribute("EnableViewState", Boolean.FalseString)
        End If
        MyBase.SaveBindings(deviceSize)
    End Sub

    Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTableViewQuery.SelectedValueChanged
        ' The field list follows the selected table, and an empty selection gives an empty-table
        ' field list.
        If _ignoreEvents Then Exit Sub
        If cmbTableViewQuery.SelectedItem IsNot Nothing Then
            PopulateFieldList("", GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldLabel", True, True)
        Else
            PopulateFieldList("", "", cmbField, "FieldLabel", True, True)
        End If

        SetTableDef(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery))
    End Sub

    Private Sub cmbField_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbField.SelectedValueChanged
        If _ignoreEvents Then Exit Sub
        SetColumnDef(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbField))

        If cmbTableViewQuery.SelectedItem IsNot Nothing And cmbField.SelectedItem IsNot Nothing Then
            lblDFKAText.Text = GetDisplayFKAsLabelText(GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbTableViewQuery), GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbField))
        Else
            lblDFKAText.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' This returns the text for the first explicit foreign key column with a non-empty DisplayAs.
    ''' It returns "" when no column is selected or the column has no explicit foreign keys.
    ''' </summary>
    Friend Function GetDisplayFKAsLabelText(ByVal tableName As String, ByVal columnName As String) As String
        Dim displayAsText As String
        If CurrentColumnDef IsNot Nothing Then
            Dim foreignKeys As ArrayList = CurrentTableDef.GetForeignKeys(CurrentColumnDef, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
            If foreignKeys.Count > 0 Then
                For Each foreignKey As GalvaVik.Designer.SchemaManagement.ForeignKey In foreignKeys
                    For Each foreignKeyColumn As GalvaVik.Designer.SchemaManagement.ForeignKeyColumn In foreignKey.Columns
                        If foreignKeyColumn.DisplayAs IsNot Nothing AndAlso foreignKeyColumn.DisplayAs <> "" Then
                            displayAsText = "(will display " + GalvaVik.Designer.TableNamingManager.GetFieldDisplayText(foreignKey.ParentTable, foreignKeyColumn.DisplayAs) + ")"
                            Return displayAsText
                        End If
                    Next foreignKeyColumn
                Next foreignKey
            Else
                Return ""
            End If
        Else
            Return ""
        End If
        Return displayAsText
    End Function

    Private Sub pbxCustomFunctionHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "CustomFunctions")
    End Sub

    Private Sub pbxURLQueryStringHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "UsingURLParameters")
    End Sub

    Private Sub lnkDisplayingFKs_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDisplayingFKs.LinkClicked
        HelpMenuHandler.ShowHelp(CType(sender, Control), "PrimaryAndForiegnKeyOptions")
    End Sub

    Private Sub chkEnableViewState_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnableViewState.CheckedChanged
        If _ignoreEvents Then Exit Sub

        'if chkEnableViewState is checked, remove EnableViewState=False passthrough if it exists else add
        'passthrough EnableViewState=False
        If chkEnableViewState.Checked = True Then
            RemovePassthrough("EnableViewState")
        Else
            CurrentCompositor.CreateOrUpdatePassthroughAttribute("EnableViewState", Boolean.FalseString)
        End If
    End Sub

End Class
End Namespace
