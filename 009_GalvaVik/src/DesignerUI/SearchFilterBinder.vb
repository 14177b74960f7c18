' Backs a designer panel that configures a search filter control: the operator, case sensitivity
' and which table-like components receive its events. The constructor reads the stored passthrough
' values into the controls. The Load handler then runs PreSelectTableViewQuery and
' CreateConsumerTable in that order, because the consumer list is filtered by the
' "InternalUse:Table" value that the preselection step may write. SaveBindings writes the control
' values and defaults back to the current compositor, re-binds events for the selected consumers
' and finishes with the base class save.
Option Explicit On
Option Strict On

Imports BaseClasses.Utils

Namespace DesignerUI
Partial Friend Class SearchFilterBinder
    Inherits TagBinderBase

    ''' <summary>
    ''' Component definition taken from the binder in the constructor; PopulateConsumerTable returns
    ''' early when it is Nothing.
    ''' </summary>
    Private Property Bindings() As Designer.Cdf.ComponentDefinition

    Friend Sub New(ByVal node As BinderTreeNode, _
                   ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, node.TagType)

        'This call is required by the Win Form Designer.
        InitializeComponent()

        ' Must be assigned before the Load handler runs, because both the preselection and the
        ' consumer population read compositors through this property.
        Bindings = Binder.ComponentBinding
        OrderedFieldSelector1.cmbTableViewQuery.Enabled = False

        ' Passes the stored operator so the list can show it as selected, or an empty value when
        ' none has been saved yet.
        If GetPassthrough("FilterOperator") <> "" Then
            PopulateSearchFilterOperatorList(GetPassthrough("FilterOperator"), cmbOperator)
        Else
            PopulateSearchFilterOperatorList("", cmbOperator)
        End If

        ' Seeds "Consumers" from the "InsideControl" attribute only when no consumer list is
        ' stored yet, so an existing selection is never overwritten here.
        If Not CurrentCompositor.IsPropertyExists("Consumers", False) Then
            If CurrentCompositor.IsAttributePresent("InsideControl") Then
                CurrentCompositor.CreateOrUpdatePassthroughAttribute("Consumers", CurrentCompositor.GetAttribute("InsideControl", Nothing))
            End If
        End If

        ' Checked only when the stored text equals Boolean.TrueString ("True"), which is the exact
        ' form SaveBindings writes; a missing value leaves the box unchecked.
        cbxCaseSensitive.Checked = (GetPassthrough("CaseSensitive") = Boolean.TrueString)

        SetFocus()

        'Hack to get rid of operator, if basic mode
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
            lblOperator.Visible = False
            cmbOperator.Visible = False
            cbxCaseSensitive.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' If a table is an event prodicer, then a list of table view can be specified
    ''' for data searching. This procedure preselects the name of the table view.
    ''' </summary>
    Private Sub PreSelectTableViewQuery()
        If Not IsNothing(CurrentCompositor) Then
            Dim parentTableName As String = ""
            Dim parentNode As BinderTreeNode

            ' Runs only when the control is not inside another control or no table has been
            ' recorded yet; otherwise the stored "InternalUse:Table" value stays as it is.
            If Not CurrentCompositor.IsAttributePresent("InsideControl") OrElse _
               Not CurrentCompositor.IsPropertyExists("InternalUse:Table", False) Then

                'need to retrieve the parent node to get the table name
                Dim currentNode As BinderTreeNode = DirectCast(Me.Binder.treeBinderMain.SelectedNode, BinderTreeNode)
                ' The parent node's text is used as a compositor name, so a Record or Table
                ' ancestor must be found before any table can be resolved.
                parentNode = FindParentTableOrRecordNode(currentNode)
                If IsNothing(parentNode) Then
                    Exit Sub
                Else
                    parentTableName = parentNode.Text
                End If

                ' Both checks are needed because GetCompositor is called again just below to read
                ' the "Table" attribute.
                If Not Bindings.IsCompositorExisting(parentTableName) OrElse _
                    Not Bindings.GetCompositor(parentTableName, False).IsAttributePresent("Table") Then
                    Exit Sub
                End If

                Dim tableName As String = Bindings.GetCompositor(parentTableName, False).GetAttribute("Table", Nothing)

                Dim index As Integer = -1

                ' FindStringExact does a case-insensitive whole-text match and returns the first
                ' hit, or -1 when nothing matches.
                index = CInt(Me.OrderedFieldSelector1.cmbTableViewQuery.FindStringExact(tableName))
                ' The table is recorded in "InternalUse:Table" only when the combo actually lists
                ' it, which keeps the stored value consistent with the selector.
                If (index >= 0) Then
                    Me.OrderedFieldSelector1.cmbTableViewQuery.SelectedIndex = index
                    CurrentCompositor.CreateOrUpdatePassthroughAttribute("InternalUse:Table", tableName)
                End If
            End If
        End If
    End Sub

    Private Function FindParentTableOrRecordNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode
        If IsNothing(currentNode) Then
            Return Nothing
        End If

        ' The walk starts at the given node itself, so a selected Table or Record node is returned
        ' unchanged.
        Dim returnNode As BinderTreeNode = currentNode
        Dim break As Boolean = False

        ' Compares tag types case-insensitively, so "record" and "TABLE" also stop the walk. For
        ' example, a "SearchFilter" node under a "Record" node returns that Record node.
        While (Not break AndAlso _
               Not (StringUtils.InvariantUCase(returnNode.TagType).Equals(StringUtils.InvariantUCase("Record")) OrElse _
                    StringUtils.InvariantUCase(returnNode.TagType).Equals(StringUtils.InvariantUCase("Table"))))
            returnNode = DirectCast(returnNode.Parent, BinderTreeNode)
            ' Reaching a node without a parent means no Record or Table ancestor exists, so the
            ' function returns Nothing.
            If IsNothing(returnNode) Then
                break = True
            End If
        End While

        If Not break Then
            Return returnNode
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' This routine creates a hidden table to hold a list of possible consumers, i.e., any
    ''' table component. All non-table components will be filtered out from this list.
    ''' </summary>
    Private Function CreateConsumerTable() As DataTable
        ' The table is handed to PopulateConsumerTable, which fills lbxConsumers; the Load handler
        ' does not use the returned table.
        Dim table As New DataTable("Consumers")

        table.Columns.Add(New DataColumn("Consumer Name", GetType(String)))

        PopulateConsumerTable(table)

        Return table
    End Function

    ''' <summary>
    ''' Hides the list, its label and the enclosing group together so that no partial
    ''' event-notification UI is left visible.
    ''' </summary>
    Private Function HideConsumerList() As Boolean

        lbxConsumers.Visible = False
        lblConsumers.Visible = False
        gbxEventNotification.Visible = False

        Return True
    End Function

    Private Function ShowConsumerList() As Boolean

        lbxConsumers.Visible = True
        lblConsumers.Visible = True
        gbxEventNotification.Visible = True

        Return True
    End Function

    Private Function SetFocus() As Boolean
        lbxConsumers.Focus()
    End Function

    Private Sub PopulateConsumerTable(ByVal dt As DataTable)

        If IsNothing(Bindings) Then Exit Sub

        Dim properties As Designer.Cdf.ComponentAttributeGroup
        Dim consumers As System.Collections.IList
        consumers = Bindings.SelectCompositors(Nothing)
        Dim compAttrGroup As Designer.Cdf.ComponentAttributeGroup = CurrentCompositor

        'remember currently selected tableviewquery
        Dim parentTableName As String = ""

        ' Holds the table chosen by PreSelectTableViewQuery; a consumer is listed only if its own
        ' "Table" attribute matches this name.
        If compAttrGroup.IsPropertyExists("InternalUse:Table", False) Then
            parentTableName = compAttrGroup.GetPropertyString("InternalUse:Table", False, Nothing)
        End If

        'remember currently selected consumer 
        Dim selectedConsumers As New Hashtable(10)
        Dim consumersString As String
        If compAttrGroup.IsPropertyExists("Consumers", False) Then
            consumersString = compAttrGroup.GetPropertyString("Consumers", False, Nothing)
            If Not consumersString Is Nothing AndAlso consumersString.Trim() <> "" Then
                Dim selectedConsumerArray As String()
                ' Stored consumers are comma-separated and are not trimmed, so an entry with a
                ' leading space will not match a listed name.
                selectedConsumerArray = Split(consumersString, ",")
                Dim selectedConsumer As String
                For Each selectedConsumer In selectedConsumerArray
                    ' The check is needed because Hashtable.Add throws on a duplicate key, which a
                    ' repeated name in the stored string would otherwise cause.
                    If (Not selectedConsumers.Contains(selectedConsumer)) Then
                        selectedConsumers.Add(selectedConsumer, "")
                    End If
                Next
            End If
        End If

        If compAttrGroup.IsEventProducer Then
            Dim z As Integer = 0
            Dim selected As Boolean = False
            For Each properties In consumers
                Dim isEventConsumer As Boolean = properties.IsEventConsumer()
                If isEventConsumer Then
                    Dim consumerName As String = properties.GetAttribute("Name", Nothing)
                    ' A consumer counts as a table when its Type is "Table" or when its PanelType
                    ' is "SearchRecord" or "SelectRecord".
                    Dim isCompTypeTable As Boolean = (properties.GetAttribute("Type", Nothing) = "Table")

                    If (properties.IsPropertyExists("PanelType", False)) Then
                        If (properties.GetPropertyString("PanelType", False, Nothing).Equals("SearchRecord") OrElse _
                            properties.GetPropertyString("PanelType", False, Nothing).Equals("SelectRecord")) Then
                            isCompTypeTable = True
                        End If
                    End If

                    Dim hasTable As Boolean = properties.IsAttributePresent("Table")
                    Dim consumerTable As Boolean = False
                    If hasTable Then
                        ' Compares the table names case-insensitively through InvariantUCase.
                        consumerTable = StringUtils.InvariantUCase(properties.GetAttribute("Table", Nothing)).Equals(StringUtils.InvariantUCase(parentTableName))
                    End If

                    If isCompTypeTable Then
                        If hasTable AndAlso _
                           consumerTable Then
                            'add all the tables into the consumer list
                            Me.lbxConsumers.Items.Add(consumerName)
                            If (selectedConsumers.Contains(consumerName)) Then
                                ' z counts only the names added so far, so it equals the new
                                ' item's index. For example, with "Grid1,Grid2" stored and only
                                ' Grid0 and Grid2 listed, index 1 is selected.
                                Me.lbxConsumers.SelectedIndex = z
                                selected = True
                            End If
                            z = z + 1
                        End If
                    End If
                End If
            Next

            ' When nothing stored matches, the first listed consumer is selected, so a save does
            ' not stop on an empty selection.
            If Not selected AndAlso Me.lbxConsumers.Items.Count > 0 Then
                Me.lbxConsumers.SelectedIndex = 0
            End If

            ShowConsumerList()
        Else
            ' Non-producers have no event targets, so the consumer UI is hidden rather than left
            ' empty.
            HideConsumerList()
        End If


    End Sub


    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        OrderedFieldSelector1.SaveBindings()

        Dim compositor As Designer.Cdf.ComponentAttributeGroup

        SetPassthrough("FilterOperator", Designer.BinderUtils.GetSelectedItemValue(cmbOperator), True)

        compositor = CurrentCompositor

        ' Each default below is written only when the property is absent, so values the user has
        ' set are kept.
        If Not compositor.IsPropertyExists("AutoTypeAhead", False) Then
            SetPassthrough("AutoTypeAhead", "True", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadDelay", False) Then
            SetPassthrough("AutoTypeAheadDelay", "Default", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadMinChars", False) Then
            SetPassthrough("AutoTypeAheadMinChars", "Default", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadListSize", False) Then
            SetPassthrough("AutoTypeAheadListSize", "Default", True)
        End If

        '(changed "Default" to "50")
        If Not compositor.IsPropertyExists("Columns", False) Then
            SetPassthrough("Columns", "50", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadSearch", False) Then
            SetPassthrough("AutoTypeAheadSearch", "Default", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadDisplayFoundText", False) Then
            SetPassthrough("AutoTypeAheadDisplayFoundText", "Default", True)
        End If

        If Not compositor.IsPropertyExists("AutoTypeAheadWordSeparators", False) Then
            SetPassthrough("AutoTypeAheadWordSeparators", "Default", True)
        End If

        If Not compositor.IsPropertyExists("CssClass", False) Then
            SetPassthrough("CssClass", "Search_Input", True)
        End If

        ' Always writes "True" or "False", matching the comparison the constructor uses to read
        ' the value back.
        If cbxCaseSensitive.Checked Then
            SetPassthrough("CaseSensitive", Boolean.TrueString, True)
        Else
            SetPassthrough("CaseSensitive", Boolean.FalseString, True)
        End If

        Dim selectedObject As Object
        Dim selectedItems As System.Windows.Forms.ListBox.SelectedObjectCollection

        selectedItems = Me.lbxConsumers.SelectedItems
        ' Returning here skips the consumer rebinding and MyBase.SaveBindings, but the
        ' passthroughs set above have already been written.
        If (lbxConsumers.Items.Count > 0 AndAlso lbxConsumers.SelectedItems.Count = 0) Then
            System.Windows.Forms.MessageBox.Show("""Control"" is ignored, no value selected from control list.", """Control"" ignored", Windows.Forms.MessageBoxButtons.OK)
            lbxConsumers.Focus()
            Exit Sub
        End If

        If Me.lbxConsumers.Items.Count > 0 Then
            Dim consumerId As String

            ' The old consumer list is removed before rebinding, so consumers that were deselected
            ' are dropped and only the current selection is bound.
            If (CurrentCompositor.IsPropertyExists("Consumers", False)) Then
                Me.RemovePassthrough("Consumers")
            End If

            For Each selectedObject In selectedItems
                consumerId = CStr(selectedObject)
                ' Each selected consumer name is bound through PanelBinder.BindEvents as a "Table"
                ' target of this compositor.
                Designer.PanelBinder.BindEvents(CurrentCompositorName, "FieldLabel", consumerId, "Table", False, ComponentDef)

            Next
        Else
            If CurrentCompositor.IsPropertyExists("Consumers", False) Then
                Me.RemovePassthrough("Consumers")
            End If
        End If

        MyBase.SaveBindings(deviceSize)
    End Sub


    Private Sub SearchFilterBinder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Must run first, because it can write the "InternalUse:Table" value that
        ' PopulateConsumerTable filters on.
        PreSelectTableViewQuery()

        CreateConsumerTable()
    End Sub
    
End Class

End Namespace
