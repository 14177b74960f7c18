' Edits the table and field binding of a label component in the designer, plus the consumers it
' notifies and whether it keeps view state. The constructor fills the table list first, then the
' field list for the selected table, then the view-state checkbox and the consumer list, and only
' then turns on the checkbox event handler. SaveBindings writes the combo box values back as
' passthrough attributes, binds events for each selected consumer and then calls the base save.
' The table and field attribute names are picked once in the constructor, so loading and saving
' use the same keys.
Option Explicit On

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports System.Windows.Forms
Imports GalvaVik.IO
Imports GalvaVik.Designer

Namespace DesignerUI
    Friend Class FieldLabelBinder

        ''' <summary>
        ''' Holds Binder.ComponentBinding; PopulateConsumerTable reads every compositor from it and
        ''' returns early, leaving the list empty, when it is Nothing.
        ''' </summary>
        Private _binding As ComponentDefinition
        ''' <summary>
        ''' Passthrough key for the bound table, chosen in the constructor and used again by
        ''' SaveBindings.
        ''' </summary>
        Private _currentTableAttributeName As String
        Private _currentFieldAttributeName As String
        ''' <summary>
        ''' True while the constructor loads the controls, so setting the checkbox there does not
        ''' write EnableViewState back to the compositor.
        ''' </summary>
        Private _IgnoreEvents As Boolean = False

        Private Property Bindings() As ComponentDefinition
            Get
                Return _binding
            End Get
            Set(ByVal Value As ComponentDefinition)
                _binding = Value
            End Set
        End Property

        ''' <summary>
        ''' The order matters: Bindings must be set before CreateConsumerTable, and the table list
        ''' must be filled before the field list, which is filtered by the selected table.
        ''' </summary>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
            MyBase.New(node, cbf, "FieldLabel")
            _IgnoreEvents = True

            '  this call is required by the Windows Form Designer.
            InitializeComponent()

            Bindings = Binder.ComponentBinding

            ' A FieldSort binder stores plain Table and Field keys; any other type, such as
            ' FieldLabel, uses the InternalUse:Table and InternalUse:Field keys.
            If Me.GetAttribute("Type") = "FieldSort" Then
                _currentTableAttributeName = "Table"
                _currentFieldAttributeName = "Field"
            Else
                _currentTableAttributeName = "InternalUse:Table"
                _currentFieldAttributeName = "InternalUse:Field"
            End If

            'Set the Table Binding
            '
            Dim tableName As String
            ' The table comes from this binder's own passthrough first, then from the parent
            ' compositor's Table attribute if the definition says that compositor has one,
            ' otherwise it is empty.
            If (Me.GetPassthrough(_currentTableAttributeName) <> "") Then
                tableName = Me.GetPassthrough(_currentTableAttributeName)
            ElseIf Not ParentCompositor Is Nothing AndAlso ComponentDef.IsCompositorAttributeExisting(ParentCompositor.GetAttribute("Name", Nothing), "Table") Then
                tableName = ParentCompositor.GetAttribute("Table", Nothing)
            Else
                tableName = ""
            End If
            PopulateTableList(tableName, cmbTableViewQuery, True, True, True)

            ' Set values for the Field combobox
            '
            If Not cmbTableViewQuery.SelectedItem Is Nothing Then
                ' If no table could be selected, the field list is filled with an empty table name
                ' and no preselected field.
                PopulateFieldList(Me.GetPassthrough(_currentFieldAttributeName), cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldLabel", True, True)
            Else
                PopulateFieldList("", "", cmbField, "FieldLabel", True, True)
            End If

            ' The box defaults to checked; only a stored value that Boolean.Parse reads as false,
            ' such as "False" or "false", clears it, and an unparseable value is swallowed and
            ' leaves it checked.
            chkEnableViewState.Checked = True
            Dim storedValue As String
            storedValue = Me.GetPassthrough("EnableViewState")
            If Not storedValue Is Nothing AndAlso storedValue.Trim <> "" Then
                Try
                    Dim parsedValue As Boolean
                    parsedValue = Boolean.Parse(storedValue)
                    If parsedValue = False Then
                        chkEnableViewState.Checked = False
                    End If
                Catch ex As Exception
                End Try
            End If


            ' Fills lbxConsumers as a side effect; the returned table is not kept.
            CreateConsumerTable()
            SetFocus()
            _IgnoreEvents = False

            ' SuperBasic mode only hides the checkbox; its loaded state still decides what
            ' SaveBindings writes for EnableViewState.
            If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
                chkEnableViewState.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Builds a single-column table named Consumers and hands it to PopulateConsumerTable,
        ''' which fills the consumer list box.
        ''' </summary>
        Private Function CreateConsumerTable() As DataTable
            Dim newTable As DataTable
            newTable = New DataTable("Consumers")
            newTable.Columns.Add(New DataColumn("Consumer Name", GetType(String)))
            PopulateConsumerTable(newTable)

            Return newTable
        End Function

        ''' <summary>
        ''' The list, its label and the event notification group are hidden or shown together,
        ''' depending on whether the current compositor produces events.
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

        ''' <summary>
        ''' Lists event-consumer compositors of Type "Table" whose Table attribute matches this
        ''' compositor's Table without regard to case, and preselects those named in the saved
        ''' Consumers property.
        ''' </summary>
        Private Sub PopulateConsumerTable(ByVal dt As DataTable)
            Dim prevTable As String
            Dim i As Integer
            Dim thisCompositor As ComponentAttributeGroup
            Dim atgList As IList
            If IsNothing(Bindings) Then Return
            atgList = Bindings.SelectCompositors(Nothing)

            Dim paneler As ComponentAttributeGroup
            paneler = Me.CurrentCompositor
            prevTable = ""
            ' prevTable stays empty without a Table property, so only consumers whose Table
            ' attribute is present but empty can match.
            If paneler.IsPropertyExists("Table", False) Then
                prevTable = paneler.GetPropertyString("Table", False, Nothing)
            End If

            Dim sortTable As Hashtable
            ' Used as a set of the saved consumer names. For example, "GridA,GridB" gives the keys
            ' GridA and GridB, taken exactly as split with no trimming, and duplicates are added
            ' once.
            sortTable = New Hashtable(10)
            If paneler.IsPropertyExists("Consumers", False) Then
                Dim myString As String

                myString = paneler.GetPropertyString("Consumers", False, Nothing)
                If Not myString Is Nothing AndAlso myString.Trim <> "" Then
                    Dim myArray() As String
                    Dim colName As String
                    myArray = Split(myString, ",")

                    For Each colName In myArray
                        If (Not sortTable.Contains(colName)) Then
                            sortTable.Add(colName, "")
                        End If
                    Next
                End If
            End If
            If paneler.IsEventProducer Then
                i = 0
                Dim selected As Boolean
                selected = False

                ' i counts only the names added to the list, so it is always the list index of the
                ' compositor just added.
                For Each thisCompositor In atgList
                    Dim isEventConsumer As Boolean
                    '  Only proceed if this compositor is an event consumer.
                    isEventConsumer = thisCompositor.IsEventConsumer
                    If Not isEventConsumer Then
                        '
                        '  Nothing else to do for this compositor.
                        '
                        Continue For
                    End If
                    Dim compositorName2 As String
                    Dim isSimpleComponent, isSimpleComponentRelatedToTheCurrentContainer As Boolean
                    compositorName2 = thisCompositor.GetAttribute("Name", Nothing)
                    isSimpleComponent = (thisCompositor.GetAttribute("Type", Nothing) = "Table")
                    isSimpleComponentRelatedToTheCurrentContainer = thisCompositor.IsAttributePresent("Table")
                    If isSimpleComponentRelatedToTheCurrentContainer Then
                        isSimpleComponentRelatedToTheCurrentContainer = BaseClasses.Utils.StringUtils.InvariantUCase(thisCompositor.GetAttribute("Table", Nothing)). _
                                    Equals(BaseClasses.Utils.StringUtils.InvariantUCase(prevTable))
                    End If

                    If (isSimpleComponent) Then
                        If (isSimpleComponentRelatedToTheCurrentContainer) Then
                            '
                            '  Add the compositor to the ListBox.
                            '   
                            Me.lbxConsumers.Items.Add(compositorName2)
                            If sortTable.Contains(compositorName2) Then
                                lbxConsumers.SelectedIndex = i
                                selected = True
                            End If
                            i = i + 1
                        End If
                    End If
                Next
                ' If no saved consumer is found, the first entry is selected so that a save does
                ' not stop on an empty selection.
                If selected = False AndAlso lbxConsumers.Items.Count > 0 Then
                    lbxConsumers.SelectedIndex = 0
                End If
                ShowConsumerList()
            Else
                HideConsumerList()
            End If

        End Sub

        Private Function SetFocus() As Boolean
            lbxConsumers.Focus()
        End Function

        ''' <summary>
        ''' Only acts when a field item is selected. If that item's value is empty, the field is
        ''' taken from CurrentCompositorName: "Orders.Name" gives the field Name, and with
        ''' AutoFillTableList true it also selects the table Orders. A name without a dot is used
        ''' whole as the field.
        ''' </summary>
        Public Function SmartFieldFill(ByVal AutoFillTableList) As Object
            Dim ind As Integer
            Dim table As String
            Dim FieldName As String

            If Not cmbField.SelectedItem Is Nothing Then
                ' Grab the fieldname from the selected field
                '
                FieldName = cmbField.SelectedItem.Value

                ' Break it up into table and Field name
                '
                If FieldName = "" Then
                    FieldName = CurrentCompositorName
                    ind = CurrentCompositorName.IndexOf(".")
                    If ind >= 0 Then
                        If CBool(AutoFillTableList) = True Then
                            table = CurrentCompositorName.Substring(0, ind)
                            PopulateTableList(table, cmbTableViewQuery, True, True, True)
                        End If
                        FieldName = CurrentCompositorName.Substring(ind + 1)
                    End If
                End If

                ' Set the Field binding
                '
                If Not cmbTableViewQuery.SelectedItem Is Nothing Then
                    PopulateFieldList(FieldName, cmbTableViewQuery.SelectedItem.Value, cmbField, "FieldLabel", True, True)
                Else
                    PopulateFieldList(FieldName, "", cmbField, "FieldLabel", True, True)
                End If
            End If
        End Function

        ''' <summary>
        ''' For a FieldLabel binder, this first makes sure a default Label compositor exists under
        ''' the current name and marks the definition dirty.
        ''' </summary>
        Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
            If Me.GetAttribute("Type") = "FieldLabel" Then
                ' Create the default Compositor for this Binder if it doesn't exist
                '
                Dim defaultCompositor As ComponentAttributeGroup
                defaultCompositor = BinderUtils.CreateDefaultCompositor(CurrentCompositorName, "Label", deviceSize)
                If Not ComponentDef.IsCompositorExisting(CurrentCompositorName) Then
                    ComponentDef.AddCompositor(CurrentCompositorName, defaultCompositor)
                End If
                Binder.CbfIsDirty = True
            End If

            ' Set the Field binding
            '
            If Me.GetPassthrough(_currentTableAttributeName) <> BinderUtils.GetSelectedItemValue(cmbTableViewQuery) OrElse _
                Me.GetPassthrough(_currentFieldAttributeName) <> BinderUtils.GetSelectedItemValue(cmbField) Then
                ' Text is reset only when the table or field changed, so a custom Text survives a
                ' save with an unchanged binding. For example, the table Orders and the field Name
                ' give "%LANRODEX_DEFAULT%Orders%Name".
                Me.SetPassthrough("Text", "%LANRODEX_DEFAULT%" & BinderUtils.GetSelectedItemValue(cmbTableViewQuery) & "%" & BinderUtils.GetSelectedItemValue(cmbField), True)
            End If
            ' Written after the Text check above, which compares against the values that were
            ' stored before this save.
            Me.SetPassthrough(_currentTableAttributeName, BinderUtils.GetSelectedItemValue(cmbTableViewQuery), True)
            Me.SetPassthrough(_currentFieldAttributeName, BinderUtils.GetSelectedItemValue(cmbField), True)

            Dim indices As ListBox.SelectedObjectCollection
            Dim data As Object
            Dim entry As String
            indices = lbxConsumers.SelectedItems

            ' If the list has entries but none is selected, the save stops here after the message.
            ' Table, field and Text are already written, but consumers, view state and the base
            ' save are skipped.
            If lbxConsumers.Items.Count > 0 AndAlso lbxConsumers.SelectedItems.Count = 0 Then
                MessageBox.Show("""Control"" is ignored, no value selected from control list.", """Control"" ignored", MessageBoxButtons.OK)
                lbxConsumers.Focus()
                Return
            End If

            ' The old Consumers value is removed before each selected name is bound again through
            ' PanelBinder.BindEvents with the Table type.
            If (lbxConsumers.Items.Count > 0) Then
                If CurrentCompositor.IsPropertyExists("Consumers", False) Then
                    RemovePassthrough("Consumers")
                End If
                For Each data In indices
                    entry = CType(data, String)
                    Global.GalvaVik.Designer.PanelBinder.BindEvents(CurrentCompositorName, "FieldLabel", entry, "Table", False, ComponentDef)
                Next
            Else
                If CurrentCompositor.IsPropertyExists("Consumers", False) Then
                    RemovePassthrough("Consumers")
                End If
            End If

            ' A missing EnableViewState means enabled, so only the False value is ever stored, and
            ' a checked box removes it.
            If chkEnableViewState.Checked = True Then
                If CurrentCompositor.IsPropertyExists("EnableViewState", False) Then
                    RemovePassthrough("EnableViewState")
                End If
            Else
                CurrentCompositor.CreateOrUpdatePassthroughAttribute("EnableViewState", False.ToString)
            End If
            ' The base save runs last, after all passthroughs for this binder are set.
            MyBase.SaveBindings(deviceSize)
        End Sub

        ''' <summary>
        ''' Changing the table refills the field list with no field preselected.
        ''' </summary>
        Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTableViewQuery.SelectedValueChanged
            If Not cmbTableViewQuery.SelectedItem Is Nothing Then
                PopulateFieldList("", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), cmbField, "FieldLabel", True, True)
            Else
                PopulateFieldList("", "", cmbField, "FieldLabel", True, True)
            End If
        End Sub
        ''' <summary>
        ''' Outside construction, the view-state change is written to the compositor at once, with
        ''' the same rule SaveBindings uses.
        ''' </summary>
        Private Sub chkEnableViewState_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnableViewState.CheckedChanged
            If _IgnoreEvents Then Exit Sub

            If chkEnableViewState.Checked = True Then
                RemovePassthrough("EnableViewState")
            Else
                CurrentCompositor.CreateOrUpdatePassthroughAttribute("EnableViewState", False.ToString)
            End If
        End Sub

    End Class
End Namespace
