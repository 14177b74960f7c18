Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.DesignerUI
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports System.Windows.Forms
Imports System.Data

Namespace DesignerUI
''' --------------------------------------------------------------------------------
''' <summary>
''' Summary of FieldFilterBinder.
''' </summary>
''' --------------------------------------------------------------------------------
Partial Friend Class FieldFilterBinder
    Inherits TagBinderBase

    Private _binding As ComponentDefinition

    Private Property Bindings() As ComponentDefinition
        Get
            Return _binding
        End Get
        Set(ByVal value As ComponentDefinition)
            _binding = value
        End Set
    End Property

    ''' <summary>
    ''' Checkbox state captured at construction and compared in SaveBindings.
    ''' </summary>
    Private _initialCheckboxState As Boolean

#Region " InitBinder() "
    ''' --------------------------------------------------------------------------------
    ''' <summary>        
    ''' Fills the form with values obtained from the TagBase class obtained as a parameter.
    ''' </summary>
    ''' <param name="node">BinderTreeNode whose attributes will be used to populate the form.
    ''' Cannot be null.</param>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)

        ' node is dereferenced here, so it must not be Nothing.
        MyBase.New(node, cbf, node.TagType)

        'This call is required by the Windows Forms designer.
        InitializeComponent()

        'Set the reference to this ComponentDefinition             
        Bindings = Binder.ComponentBinding

        'Set the reference to the parameter in the control that holds the width of the input control within the FieldFilter.
        _textBoxWidthParamName = Me.CurrentCompositorName & "TextBox:Columns"

        Dim tableViewQuery As String
        ' When the parent group carries a Table attribute, the table choice comes from it and the
        ' combo is locked below.
        If (Not ParentCompositor Is Nothing) AndAlso ParentCompositor.IsAttributePresent("Table") Then
            Dim tableValue As String = ParentCompositor.GetAttribute("Table", Nothing)

            tableViewQuery = Me.GetPassthrough("InternalUse:Table")

            If (tableValue <> "") Then
                ' A stored InternalUse:Table takes precedence over the parent's Table for the
                ' initial selection.
                If tableViewQuery = "" Then
                    'Populate the table/view names drop down
                    PopulateTableList(tableValue, cmbTableViewQuery, True, True, True)
                Else
                    'Populate the table/view names drop down with the provided table, view or query names
                    PopulateTableList(tableViewQuery, cmbTableViewQuery, True, True, True)
                End If

                ' Disabled so the user cannot pick a table other than the one inherited from the
                ' parent.
                cmbTableViewQuery.Enabled = False

                'Populate the field list based on the provided table/view or query name
                If (Me.GetPassthrough("Field") <> "") Then
                    ' Requires PopulateTableList to leave an item selected, because SelectedItem
                    ' is dereferenced directly.
                    PopulateFieldList(Me.GetPassthrough("Field"), cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldFilter", True, True)
                Else
                    PopulateFieldList("", cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldFilter", True, True)
                End If
            Else
                ' The parent has an empty Table attribute. The combo stays enabled and the
                ' table and field lists are filled in this branch.
                If Me.GetPassthrough("InternalUse:Table") <> "" Then
                    PopulateTableList(Me.GetPassthrough("InternalUse:Table"), cmbTableViewQuery, True, True, True)
                Else
                    PopulateTableList("", cmbTableViewQuery, True, True, True)
                End If
                PopulateFieldList(Me.GetPassthrough("Field"), BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldFilter", True, True)
            End If
        Else
            tableViewQuery = Me.GetPassthrough("InternalUse:Table")

            If (tableViewQuery <> "") Then
                PopulateTableList(tableViewQuery, cmbTableViewQuery, True, True, True)
            Else
                PopulateTableList("", cmbTableViewQuery, True, True, True)
            End If

            If (Me.GetPassthrough("Field") <> "") Then
                ' Same requirement as above: cmbTableViewQuery must have a selected item.
                PopulateFieldList(Me.GetPassthrough("Field"), cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldFilter", True, True)
            Else
                PopulateFieldList("", cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldFilter", True, True)
            End If
        End If

        If (Me.GetPassthrough("FilterOperator") <> "") Then
            PopulateFieldFilterOperatorList(Me.GetPassthrough("FilterOperator"), cmbOperator)
        Else
            ' Defaults to "=" when no operator was saved.
            PopulateFieldFilterOperatorList("=", cmbOperator)
        End If


        ' set the checkbox to indicate if the Type of filtered data is DateFilter or not
        Me.cbxIgnoreTimesInDates.Checked = (Me.GetAttribute("Type") = "DateFilter")
        ' Kept so SaveBindings can tell whether the filter type must change.
        _initialCheckboxState = Me.cbxIgnoreTimesInDates.Checked

        ' Prepare an empty consumer table
        CreateConsumerTable()

        ' Focus goes to the consumer list even though it is hidden at this point.
        SetFocus()

        ' For super basic mode, hide the date and operator options
        If (Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic) Then
            ' The hidden controls still hold values. SaveBindings writes FilterOperator from
            ' cmbOperator in every mode.
            Me.cbxIgnoreTimesInDates.Visible = False
            Me.lblOperator.Visible = False
            Me.cmbOperator.Visible = False
        End If
    End Sub       'InitBinder

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Create and return a datatable to hold possible consumer components.  
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Function CreateConsumerTable() As DataTable
        Dim tempDt As DataTable
        tempDt = New DataTable("Consumers")
        tempDt.Columns.Add(New DataColumn("Consumer Name", GetType(String)))

        ' The list box is filled as part of this call.
        PopulateConsumerTable(tempDt)

        Return tempDt
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Hides the list of possible consumer components.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Function HideConsumerList() As Boolean
        Me.lbxConsumers.Visible = False
        Me.lblConsumers.Visible = False
        Me.gbxEventNotification.Visible = False
        Return True
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Shows the list of possible consumer components.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Function ShowConsumerList() As Boolean
        Me.lbxConsumers.Visible = True
        Me.lblConsumers.Visible = True
        Me.gbxEventNotification.Visible = True
        Return True
    End Function


    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Set the focus on this control
    ''' </summary>
    ''' <returns>Boolean: Indicates the success of the operation.</returns>
    ''' --------------------------------------------------------------------------------
    Private Function SetFocus() As Boolean
        Me.lbxConsumers.Focus()
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Fill the passed in data table with a list of Event Consumer components.
    ''' </summary>
    ''' <param name="dt">DataTable to be filled.</param>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub PopulateConsumerTable(ByVal dt As DataTable) 
        Dim compositors As System.Collections.IList, compositor As ComponentAttributeGroup
        Dim pgc As ComponentAttributeGroup
        Dim isConsumer As Boolean
        Dim i As Integer
        Dim tableName As String
        Dim consumerString As String
        Dim consumers() As String
        Dim consumer As String
        Dim tempConsumerTable As Hashtable
        Dim selectedConsumerFound As Boolean
        Dim isTable As Boolean, isRelatedTable As Boolean
        Dim definiteTable As Boolean

        ' If no bindings for this compositor, exit now.
        ' This can happen for opsStart.Aspx, which doesn't have ALPsyncinstrn included in the project file.
        If IsNothing(Bindings) Then
            Return
        End If

        pgc = CurrentCompositor
        compositors = Bindings.SelectCompositors(Nothing)

        tableName = ""
        ' tableName stays "" when the property is absent. Then only controls whose Table attribute
        ' is "" match below.
        If pgc.IsPropertyExists("InternalUse:Table", False) Then
            tableName = pgc.GetPropertyString("InternalUse:Table", False, Nothing)
        End If

        ' Used as a set of already-saved consumer names, and the values are ignored. Hashtable.Add
        ' throws on a duplicate key, so the Contains check guards repeated names such as "T1,T1".
        ' Split does not trim, so "T1, T2" yields " T2", which matches no control name.
        tempConsumerTable = New Hashtable(10)
        If pgc.IsPropertyExists("Consumers", False) Then
            consumerString = pgc.GetPropertyString("Consumers", False, Nothing)
            If Not consumerString Is Nothing Then
                If (consumerString.Trim = "") Then
                Else
                    ' Initialize the set of possible consumers based on existing consumers
                    consumers = Split(consumerString, ",")
                    For Each consumer In consumers
                        If Not tempConsumerTable.Contains(consumer) Then
                            tempConsumerTable.Add(consumer, "")
                        End If
                    Next
                End If
            End If
        End If

        ' Only add in Event Consumers if this is an Event Producer (Grid, DV, FieldFilter...)
        If (pgc.IsEventProducer = True) Then
            ' i counts only the items added to the list box, so it equals the list index of the
            ' item just added. It must be incremented only inside the add branch.
            i = 0
            selectedConsumerFound = False

            For Each compositor In compositors
                isConsumer = compositor.IsEventConsumer()

                If (isConsumer = True) Then
                    Dim name As String
                    name = compositor.GetAttribute("Name", Nothing)
                    'for now only allow table as the consumer...
                    isRelatedTable = False
                    isTable = (compositor.GetAttribute("Type", Nothing) = "Table")

                    ' Search and select record panels count as table controls even when their Type
                    ' is not "Table".
                    If compositor.IsPropertyExists("PanelType", False) Then
                        If compositor.GetPropertyString("PanelType", False, Nothing).Equals("SearchRecord") OrElse compositor.GetPropertyString("PanelType", False, Nothing).Equals("SelectRecord") Then
                            isTable = True
                        End If
                    End If

                    definiteTable = compositor.IsAttributePresent("Table")

                    If (definiteTable) Then
                        ' The comparison is case-insensitive, so "Orders" matches "ORDERS".
                        isRelatedTable = (StringUtils.InvariantUCase(compositor.GetAttribute("Table", Nothing)).Equals(StringUtils.InvariantUCase(tableName)))
                    End If

                    If (isTable) Then
                        If (definiteTable) Then
                            If (isRelatedTable) Then
                                ' Insert table control to the listbox
                                lbxConsumers.Items.Add(name)

                                If (tempConsumerTable.Contains(name)) Then
                                    lbxConsumers.SelectedIndex = i
                                    selectedConsumerFound = True
                                End If

                                i = i + 1
                            End If
                        End If
                    End If
                End If
            Next
            ' None of the existing consumers was found in the list. This might happen if the table
            ' name was changed, or a table control was moved somewhere else, etc.
            ' Just select the first item; the consumers are updated at save.
            If (selectedConsumerFound = False) Then
                ' Setting SelectedIndex to 0 on an empty ListBox would throw, hence the count
                ' check.
                If (lbxConsumers.Items.Count > 0) Then
                    lbxConsumers.SelectedIndex = 0
                End If
            End If
        End If

        ' The list is hidden even when items were added. Its selection is still read at save.
        HideConsumerList()

    End Sub       'PopulateConsumerTable


#End Region
#Region " cmbTableViewQuery_SelectedValueChanged "
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the 'cmbField' value based on the new selected table, view or query name.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTableViewQuery.SelectedValueChanged
        ' The field list is rebuilt with no preselected field, so a field chosen for the previous
        ' table is not kept. With no selection the table name passed is "".
        If (Not cmbTableViewQuery.SelectedItem Is Nothing) Then
            PopulateFieldList("", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldFilter", True, True)
        Else
            PopulateFieldList("", "", cmbField, "FieldFilter", True, True)
        End If
    End Sub       'cmbTableViewQuery_SelectedValueChanged
#End Region
#Region " PopulateFieldFilterOperatorList() "
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' This routine populates the drop down list with appropriate filter operators 
    ''' and selects the initialOperatorValue from the list.
    ''' </summary>
    ''' <param name="initialOperatorValue">String.  Operator that will be selected
    '''   from the list. </param>
    ''' <param name="operatorDropdownList">ComboBox.  Operator selection dropdown</param>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Protected Sub PopulateFieldFilterOperatorList(ByVal initialOperatorValue As String, ByVal operatorDropdownList As ComboBox)
        Dim operatorList As ArrayList
        ' 50 is only the initial capacity. The list holds 12 operators.
        operatorList = New ArrayList(50)

        ' The second argument is the value stored as FilterOperator, for example "CONTAINS". The
        ' first is the text shown. The order of the Add calls is the order in the drop-down.
        operatorList.Add(New DropDownListItemProperties("is equal to", "="))
        operatorList.Add(New DropDownListItemProperties("is not equal to", "<>"))
        operatorList.Add(New DropDownListItemProperties("is greater than", ">"))
        operatorList.Add(New DropDownListItemProperties("is greater than or equal to", ">="))
        operatorList.Add(New DropDownListItemProperties("is less than", "<"))
        operatorList.Add(New DropDownListItemProperties("is less than or equal to", "<="))
        operatorList.Add(New DropDownListItemProperties("contains", "CONTAINS"))
        operatorList.Add(New DropDownListItemProperties("does not contain", "NOT_CONTAINS"))
        operatorList.Add(New DropDownListItemProperties("starts with", "STARTS_WITH"))
        operatorList.Add(New DropDownListItemProperties("does not start with", "NOT_STARTS_WITH"))
        operatorList.Add(New DropDownListItemProperties("ends with", "ENDS_WITH"))
        operatorList.Add(New DropDownListItemProperties("does not end with", "NOT_ENDS_WITH"))

        ' initialOperatorValue selects the item whose value matches, such as "=" by default.
        PopulateDropDownList(initialOperatorValue, operatorList, operatorDropdownList, True, False, False)

    End Sub       'PopulateFieldFilterOperatorList

#End Region

    ''' <summary>
    ''' The compositor name plus "TextBox:Columns". For a compositor named "Filter1" this gives
    ''' "Filter1TextBox:Columns".
    ''' </summary>
    Private _textBoxWidthParamName As String


#Region " SaveBinding() "
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Saves the form values in the TagBase class obtained as a parameter.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
        ' The group is rebuilt only when the checkbox differs from its state at load. Checking
        ' maps to the DateFilter type and unchecking to FieldFilter. An unchanged checkbox leaves
        ' the group and its type untouched.
        If (Me.cbxIgnoreTimesInDates.Checked <> _initialCheckboxState) Then
            ' Read before the group is removed. The FieldFilter branch writes it back onto the new
            ' group.
            Dim fieldDisplayStyleAttribute As String = GetAttribute("FieldDisplayStyle")
            Dim textBoxWidthParamValue As String = GetPassthrough(_textBoxWidthParamName)

            ' The properties are snapshotted into a new list before RemoveCompositor, so they can
            ' be replayed onto the replacement group.
            Dim currentProperties As ArrayList = New ArrayList(Me.CurrentCompositor.GetSortedProperties())

            'Remove the existing selected CDF component
            ComponentDef.RemoveCompositor(CurrentCompositorName, False)

            Dim newCompositor As ComponentAttributeGroup
            If (Not Me.cbxIgnoreTimesInDates.Checked) Then
                'Recreate the CDF component with the new type (FieldFilter)
                newCompositor = New ComponentAttributeGroup(Me.CurrentCompositorName, "FieldFilter")
                ComponentDef.AddCompositor(CurrentCompositorName, newCompositor)

                'Reinit the currently selected compositor
                CurrentCompositor = ComponentDef.GetCompositor(CurrentCompositorName, False)

                ' Runs after the new group is added and CurrentCompositor is reassigned, so the
                ' attribute does not target the removed group.
                Me.SetAttribute("FieldDisplayStyle", fieldDisplayStyleAttribute)
                For Each de As DictionaryEntry In currentProperties
                    Dim currentPassthroughValue As PassthroughValue = CType(de.Value, PassthroughValue)

                    Dim isRuntime As Boolean
                    ' An empty Type or RuntimeValue replays as a runtime passthrough. Any other
                    ' type replays as non-runtime. The keys are replayed in the order
                    ' GetSortedProperties returned them.
                    If (currentPassthroughValue.Type = "" OrElse currentPassthroughValue.Type = [Enum].GetName(GetType(PassThroughValueType), PassThroughValueType.RuntimeValue)) Then
                        isRuntime = True
                    Else
                        isRuntime = False
                    End If
                    Me.SetPassthrough(CType(de.Key, String), currentPassthroughValue.Value, isRuntime)
                Next
            Else
                'Recreate the CDF component with the new type (DateFilter)
                newCompositor = New ComponentAttributeGroup(Me.CurrentCompositorName, "DateFilter")
                ComponentDef.AddCompositor(CurrentCompositorName, newCompositor)

                'Reinit the currently selected compositor
                CurrentCompositor = ComponentDef.GetCompositor(CurrentCompositorName, False)

                ' DateFilter always gets TextBox here, whatever display style the FieldFilter had.
                Me.SetAttribute("FieldDisplayStyle", "TextBox")
                For Each de As DictionaryEntry In currentProperties
                    Dim currentPassthroughValue As PassthroughValue = CType(de.Value, PassthroughValue)

                    Dim isRuntime As Boolean
                    If (currentPassthroughValue.Type = "" OrElse currentPassthroughValue.Type = [Enum].GetName(GetType(PassThroughValueType), PassThroughValueType.RuntimeValue)) Then
                        isRuntime = True
                    Else
                        isRuntime = False
                    End If
                    Me.SetPassthrough(CType(de.Key, String), currentPassthroughValue.Value, isRuntime)
                Next
            End If
        End If

        ' A default is written only when no CssClass exists and the style is not QuickSelector. An
        ' existing CssClass is never overwritten.
        If CurrentCompositor.IsPropertyExists("CssClass", False) = False AndAlso CurrentCompositor.GetAttribute("FieldDisplayStyle", "") <> "QuickSelector" Then
            SetPassthrough("CssClass", "Filter_Input", True)
        End If

        SetPassthrough("InternalUse:Table", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), True)
        SetPassthrough("Field", BinderUtils.GetSelectedItemValue(cmbField), True)
        SetPassthrough("FilterOperator", BinderUtils.GetSelectedItemValue(cmbOperator), True)

        Dim selectedItems As ListBox.SelectedObjectCollection
        selectedItems = Me.lbxConsumers.SelectedItems

        ' Add consumers if the list holds any table controls.
        If Me.lbxConsumers.Items.Count > 0 Then
            ' This returns before MyBase.SaveBindings, but the type switch and the table, field
            ' and operator passthroughs above have already been written.
            If Me.lbxConsumers.SelectedItems.Count = 0 Then
                MessageBox.Show("""Control"" is ignored, no value selected from control list.", """Control"" ignored", MessageBoxButtons.OK)
                Me.lbxConsumers.Focus()
                Return
            End If

            ' Existing consumers are cleared before each selected item is bound, so names
            ' deselected in the list are not kept.
            If (CurrentCompositor.IsPropertyExists("Consumers", False) = True) Then
                ' Remove old consumer values
                RemovePassthrough("Consumers")
            End If

            Dim consumer As Object
            Dim target As String

            For Each consumer In selectedItems
                target = CStr(consumer)
                'filter event consumers according to target tableName, which is obtained from CurrentCompositor's attribute "Table"
                PanelBinder.BindEvents(CurrentCompositorName, "FieldLabel", target, "Table", False, ComponentDef)
            Next
        Else
            ' Remove old consumer values
            If (CurrentCompositor.IsPropertyExists("Consumers", False) = True) Then
                ' With no table controls listed, any stored consumers are dropped.
                RemovePassthrough("Consumers")
            End If
        End If

        MyBase.SaveBindings(deviceSize)
    End Sub   'SaveBinding

#End Region

	Private Sub FieldFilterBinder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

	End Sub
End Class
End Namespace
