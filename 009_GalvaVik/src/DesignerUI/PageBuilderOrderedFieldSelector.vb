' A Windows Forms user control that moves searchable table fields between an available list
' (lbxFields) and a chosen list (lbxSelectedFields), and writes each choice back to the shared
' PageBuilderWizardDialog.Instance. Its mode depends on the parent control. Under SearchStep the
' choices are mirrored into SearchList. Under VPKPromptDialog they are recorded as key columns
' through AddVPKColumn and RemoveVPKColumn, and tempAddedList and originalList let CancelVPKAction
' undo them. In any other parent the chosen list can be reordered. Items move between the boxes as
' the same ListItem objects, and each is keyed by the Value built by CreateTableIdentifier.
#Region "Imports statements"
Imports GalvaVik.BaseClasses
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer
#End Region ' Imports statements

Namespace DesignerUI
''' <summary>
''' Both list boxes hold System.Web.UI.WebControls.ListItem objects; the box shows the ListItem's
''' Text through ToString, and all matching is done on Value.
''' </summary>
Friend Class PageBuilderOrderedFieldSelector
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

    ''''''''''''''''''''''''''''''''''''''''''' Class Variables '''''''''''''''''''''''''''''''''''''''''''
    Private tempAddedList As New ArrayList()
    ''' <summary>
    ''' originalList holds the key values selected when VPK mode started, and tempAddedList holds
    ''' values added after that; removing an item takes it out of tempAddedList but never out of
    ''' originalList, so CancelVPKAction can restore the starting set.
    ''' </summary>
    Private originalList As New ArrayList()
    ''''''''''''''''''''''''''''''''''''''''''' Class Variables '''''''''''''''''''''''''''''''''''''''''''
#End Region ' Variables

#Region "Constructors"

    ''' <summary>
    ''' Nothing is loaded here; lbxFields is filled later by Initialize, so this focus choice only
    ''' sees what InitializeComponent put in the list.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If lbxFields.Items.Count > 0 Then
            lbxFields.Focus()
        Else
            lbxSelectedFields.Focus()
        End If
    End Sub

#End Region ' Constructors

#Region "Methods"
    ''' <summary>
    ''' Population runs only at run time, when the control has no site or its site is not in design
    ''' mode, so the designer never reads the wizard singleton.
    ''' </summary>
    Private Sub OrderedFieldSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Site Is Nothing OrElse Not Me.Site.DesignMode Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' lbxFields must be filled first because each Populate method selects rows in it and then
    ''' moves them with the add handler. The mode tests read Parent, so this must run after the
    ''' control is placed in its container; the search-panel test is checked first.
    ''' </summary>
    Friend Sub Initialize()
        PopulateFieldListBox()
        Const searchInSearchPanel As Boolean = True
        Const searchInVPKPromptDialog As Boolean = True

        ' searchInSearchPanel is the constant True, so this test reduces to IsInSearchPanel(); the
        ' same holds for the VPK test below.
        If searchInSearchPanel = IsInSearchPanel() Then

            btnMoveDown.Visible = False
            btnMoveUp.Visible = False
            If Not IsNothing(Me.InfoTip1) Then
                InfoTip1.Visible = False
            End If
            PopulateSelectedFieldsList()
        ElseIf searchInVPKPromptDialog = IsInVPKPromptDialog() Then
            btnMoveDown.Visible = False
            btnMoveUp.Visible = False
            lblSelectedFields.Text = "&Selected key fields:"
            PopulateSelectedKeyFieldsList()
        Else
            btnMoveDown.Visible = True
            btnMoveUp.Visible = True
            PopulateSelectedFieldsList()
        End If
    End Sub

    ''' <summary>
    ''' Selects every row whose Value equals a SearchList entry, ignoring case, and then moves them
    ''' through btnAddFields_Click. The rows move in lbxFields order, not SearchList order, and
    ''' AddToSearchList skips them because they are already listed.
    ''' </summary>
    Private Sub PopulateSelectedFieldsList()
        lbxSelectedFields.Items.Clear()
        lbxFields.ClearSelected()

        For Each search As String In PageBuilderWizardDialog.Instance.SearchList
            For i As Integer = 0 To lbxFields.Items.Count - 1
                Dim item As ListItem = CType(Me.lbxFields.Items(i), ListItem)
                If BaseClasses.Utils.StringUtils.InvariantUCase(search) = BaseClasses.Utils.StringUtils.InvariantUCase(item.Value) Then
                    Me.lbxFields.SetSelected(i, True)
                End If
            Next
        Next

        ' Guarded because btnAddFields_Click shows a "No Fields Selected" box when nothing is
        ' selected.
        If lbxFields.SelectedItems.Count > 0 Then
            btnAddFields_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Explicit VPK columns win if any exist or the incoming table was virtual. Otherwise, if the
    ''' user never set keys, primary-key columns from ColumnDefs and RequiredButUnselectedColumns
    ''' are used. Moving them through the add handler also calls AddVPKColumn for each one.
    ''' </summary>
    Private Sub PopulateSelectedKeyFieldsList()
        lbxSelectedFields.Items.Clear()
        lbxFields.ClearSelected()
        If PageBuilderWizardDialog.Instance.VPKColumns.Count > 0 OrElse PageBuilderWizardDialog.Instance.IncomingTableWasVirtual Then
            PopulateSelectedKeyFromColumns(PageBuilderWizardDialog.Instance.VPKColumns)
        Else
            If Not PageBuilderWizardDialog.Instance.VPKsSetByUser Then
                PopulateSelectedKeyFromColumns(PageBuilderWizardDialog.Instance.ColumnDefs)
                PopulateSelectedKeyFromColumns(PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns)
            End If
        End If

        ' The keys found at start-up become the baseline, so they move from tempAddedList to
        ' originalList; a cancel then restores them instead of removing them.
        If Me.lbxFields.SelectedItems.Count > 0 Then
            btnAddFields_Click(Me, Nothing)
            Dim key As String
            For Each key In tempAddedList
                originalList.Add(key)
            Next
            tempAddedList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Items are cast to AliasColumnDefinition. With several tables the alias names the table,
    ''' otherwise the table definition's name does. Only columns flagged PrimaryKey are selected.
    ''' </summary>
    Private Sub PopulateSelectedKeyFromColumns(ByVal colList As ArrayList)
        Dim columnDef As AliasColumnDefinition
        Dim columnName As String
        Dim tableName As String
        For Each columnDef In colList
            tableName = columnDef.TableDef.TableName
            If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                tableName = columnDef.AliasName
            End If
            columnName = columnDef.UniqueName
            If columnDef.PrimaryKey Then
                SelectSearchItem(tableName, columnName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match on the built identifier; it stops at the first hit and does
    ''' nothing if the field is not in lbxFields, for example when it was already moved or its type
    ''' is not searchable.
    ''' </summary>
    Private Sub SelectSearchItem(ByVal tableName As String, ByVal fieldName As String)
        Dim identifier As String = PageBuilderBaseWizardStep.CreateTableIdentifier(tableName, fieldName)
        For i As Integer = 0 To lbxFields.Items.Count - 1
            Dim item As ListItem = CType(Me.lbxFields.Items(i), ListItem)
            If item.Value = identifier Then
                Me.lbxFields.SetSelected(i, True)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports whether the identifier is in the chosen list, using the same case-sensitive
    ''' comparison as SelectSearchItem.
    ''' </summary>
    Friend Function IsSelected(ByVal tableName As String, ByVal fieldName As String) As Boolean
        Dim identifier As String = PageBuilderBaseWizardStep.CreateTableIdentifier(tableName, fieldName)
        Dim item As ListItem
        For Each item In lbxSelectedFields.Items
            If item.Value = identifier Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function IsInSearchPanel() As Boolean
        Return (TypeOf (Parent) Is SearchStep)
    End Function

    Private Function IsInVPKPromptDialog() As Boolean
        Return (TypeOf (Parent) Is VPKPromptDialog)
    End Function

    ''' <summary>
    ''' Joins the chosen values in their current display order, e.g. values X then Y give "X,Y"; an
    ''' empty list gives "".
    ''' </summary>
    Private Function ConvertSelectedFieldsToString() As String
        Dim listString As String = ""
        Dim item As ListItem
        For Each item In lbxSelectedFields.Items
            If listString = "" Then
                listString = item.Value
            Else
                listString += ("," + item.Value)
            End If
        Next
        Return listString
    End Function

    ''' <summary>
    ''' For each table in DBTables it loads the linked or unlinked definition, skipping tables with
    ''' none, and adds only column types that isSearchable accepts. The display text is the
    ''' schema-and-table text plus "." plus the column, or the bare column for virtual tables. The
    ''' Value is always CreateTableIdentifier(alias, column).
    ''' </summary>
    Private Sub PopulateFieldListBox()
        lbxFields.Items.Clear()
        Dim aColDef As ColumnDefinition
        For Each aDBTable As DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
            Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(aDBTable.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
            If tableDef IsNot Nothing Then
                For Each aColDef In tableDef.GetColumns
                    If AppWizardUtils.isSearchable(aColDef.Type) Then
                        Dim fieldDisplayName As String = TableNamingManager.GetSchemaAndTableDisplayText(aDBTable.TableAlias, True) & "." & aColDef.UniqueName
                        If tableDef.Type = TABLETYPES.VIRTUAL Then
                            fieldDisplayName = aColDef.UniqueName
                        End If
                        Dim fieldUniqueName As String = PageBuilderBaseWizardStep.CreateTableIdentifier(aDBTable.TableAlias, aColDef.UniqueName)
                        lbxFields.Items.Add(New ListItem(fieldDisplayName, fieldUniqueName))
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Also called directly by the Populate methods and the double-click handler. Each selected row
    ''' is appended to the chosen list, becomes its only selected row and is logged in
    ''' tempAddedList, then is mirrored into SearchList or the VPK columns according to the parent.
    ''' </summary>
    Private Sub btnAddFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFields.Click

        If Me.lbxFields.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, _
            "Please select one or more fields from the ""Fields"" list.", "No Fields Selected", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        For Each item As ListItem In lbxFields.SelectedItems
            ' The table part of the first field added fixes SearchTable while it is still empty;
            ' later additions leave it alone.
            If PageBuilderWizardDialog.Instance.SearchTable = "" Then
                PageBuilderWizardDialog.Instance.SearchTable = PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(item.Value)
            End If
            Me.lbxSelectedFields.Items.Add(item)
            Me.lbxSelectedFields.ClearSelected()
            ' FindStringExact matches on the display Text, so if two rows share a text the first
            ' one gets the selection.
            Me.lbxSelectedFields.SetSelected(Me.lbxSelectedFields.FindStringExact(item.Text), True)
            Dim aliasedItemValue As String = item.Value
            tempAddedList.Add(aliasedItemValue)
            Dim itemValue As String = item.Value
            If IsInSearchPanel() Then
                Me.AddToSearchList(itemValue)
            End If
            If IsInVPKPromptDialog() Then
                Dim tableName As String = PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(itemValue)
                Dim fieldName As String = PageBuilderBaseWizardStep.GetFieldNameFromTableAndFieldName(itemValue)
                ' With several tables the prefix is an alias, so the schemaless table name is
                ' looked up in DBTables and the alias is passed as well; if no table matches, no
                ' key is recorded. With one table the parsed name is used with an empty alias.
                If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                    Dim dbTable As DatabaseTable = CType(PageBuilderWizardDialog.Instance.DBTables(tableName), DatabaseTable)
                    If Not dbTable Is Nothing Then
                        Dim schemalessTableName As String = dbTable.TableName
                        PageBuilderWizardDialog.Instance.AddVPKColumn(schemalessTableName, fieldName, tableName)
                    End If
                Else
                    PageBuilderWizardDialog.Instance.AddVPKColumn(tableName, fieldName, "")
                End If
            End If
        Next item

        Dim lastSelectedIndex As Integer = -1
        ' Removes rows from the end so the earlier indices stay valid. Because it walks downward,
        ' lastSelectedIndex ends at the lowest selected index. Example: six rows with 2 and 4
        ' selected leave four rows, and index 2, the old row 3, is selected.
        For i As Integer = lbxFields.Items.Count - 1 To 0 Step -1
            If lbxFields.GetSelected(i) Then
                lastSelectedIndex = i
                lbxFields.Items.RemoveAt(i)
            End If
        Next
        If lastSelectedIndex <> -1 AndAlso (lbxFields.Items.Count > 0) Then
            Dim lastIndex As Integer = lbxFields.Items.Count - 1
            ' Clamps when the lowest removed row was at the end, e.g. three rows with only index 2
            ' selected leave two rows, so index 1 is selected.
            If lastSelectedIndex > lastIndex Then
                lastSelectedIndex = lastIndex
            End If
            lbxFields.SetSelected(lastSelectedIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Adds only when no entry matches ignoring case, so SearchList keeps one entry per field.
    ''' </summary>
    Private Sub AddToSearchList(ByVal fieldName As String)
        If IndexInSearchList(fieldName) = -1 Then
            PageBuilderWizardDialog.Instance.SearchList.Add(fieldName)
        End If
    End Sub

    ''' <summary>
    ''' Keeps removing until no entry matches ignoring case, so duplicates differing only in case
    ''' also go.
    ''' </summary>
    Private Sub RemoveFromSearchList(ByVal fieldName As String)
        Dim index As Integer = IndexInSearchList(fieldName)
        Do While index > -1
            PageBuilderWizardDialog.Instance.SearchList.RemoveAt(index)
            index = IndexInSearchList(fieldName)
        Loop
    End Sub

    ''' <summary>
    ''' Returns the position of the first entry equal to fieldName ignoring case, or -1.
    ''' </summary>
    Private Function IndexInSearchList(ByVal fieldName As String) As Integer
        Dim i As Integer = 0
        For Each search As String In PageBuilderWizardDialog.Instance.SearchList
            If BaseClasses.Utils.StringUtils.InvariantUCase(search) = BaseClasses.Utils.StringUtils.InvariantUCase(fieldName) Then
                Return i
            End If
            i += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The first loop puts each selected row back into lbxFields at FindInsertPosition; because of
    ''' ClearSelected, only the last row put back stays selected. The second loop then removes the
    ''' rows from the chosen list and undoes their bookkeeping.
    ''' </summary>
    Private Sub btnRemoveFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFields.Click
        If Me.lbxSelectedFields.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, _
            "Please select one or more fields from the ""Selected fields"" list.", "No Fields Selected", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return
        End If
        For Each item As ListItem In Me.lbxSelectedFields.SelectedItems
            Dim i As Integer = FindInsertPosition(Me.lbxFields, item)
            Me.lbxFields.Items.Insert(i, item)
            Me.lbxFields.ClearSelected()
            Me.lbxFields.SetSelected(i, True)
        Next item

        ' Works backwards for index safety, as in the add handler. tempAddedList.Remove drops only
        ' the first equal value and does nothing for baseline keys, which stay in originalList.
        Dim lastSelectedIndex As Integer = -1
        For i As Integer = lbxSelectedFields.Items.Count - 1 To 0 Step -1
            If lbxSelectedFields.GetSelected(i) Then
                lastSelectedIndex = i
                Dim removeItemValue As String = (CType(Me.lbxSelectedFields.Items(i), ListItem)).Value
                tempAddedList.Remove(removeItemValue)
                If IsInSearchPanel() Then
                    Me.RemoveFromSearchList((CType(Me.lbxSelectedFields.Items(i), ListItem)).Value)
                End If
                If IsInVPKPromptDialog() Then
                    PageBuilderWizardDialog.Instance.RemoveVPKColumn(PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(removeItemValue), PageBuilderBaseWizardStep.GetFieldNameFromTableAndFieldName(removeItemValue))
                End If
                Me.lbxSelectedFields.Items.RemoveAt(i)
            End If
        Next
        If lastSelectedIndex <> -1 AndAlso (lbxSelectedFields.Items.Count > 0) Then
            If lastSelectedIndex > (lbxSelectedFields.Items.Count - 1) Then
                lastSelectedIndex = (lbxSelectedFields.Items.Count - 1)
            End If
            lbxSelectedFields.SetSelected(lastSelectedIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Moves exactly one row up by removing it and inserting it one place earlier. The row at index
    ''' 0 stays where it is. The new order is seen only through the list box, e.g. by
    ''' ConvertSelectedFieldsToString.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        If Me.lbxSelectedFields.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, _
            "Please select one field from the ""Selected Fields"" list.", "No Fields Selected", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        If Me.lbxSelectedFields.SelectedItems.Count > 1 Then
            MessageBox.Show(Me, _
            "Only one field can be moved at a time.  Please de-select the extra fields.", "Too many fields selected.", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        If Me.lbxSelectedFields.SelectedIndex > 0 Then
            Dim selIndex As Integer = Me.lbxSelectedFields.SelectedIndex
            Dim item As ListItem = CType(Me.lbxSelectedFields.SelectedItem, ListItem)
            Me.lbxSelectedFields.Items.Remove(item)
            Me.lbxSelectedFields.Items.Insert(selIndex - 1, item)
            Me.lbxSelectedFields.SetSelected(selIndex - 1, True)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnMoveUp_Click; the last row cannot move down.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        If Me.lbxSelectedFields.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, _
            "Please select one field from the ""Selected Fields"" list.", "No Fields Selected", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        If Me.lbxSelectedFields.SelectedItems.Count > 1 Then
            MessageBox.Show(Me, "Only one field can be moved at a time.  Please de-select the extra fields.", "To many fields selected.", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        If Me.lbxSelectedFields.SelectedIndex < Me.lbxSelectedFields.Items.Count - 1 Then
            Dim selIndex As Integer = Me.lbxSelectedFields.SelectedIndex
            Dim item As ListItem = CType(Me.lbxSelectedFields.SelectedItem, ListItem)
            Me.lbxSelectedFields.Items.Remove(item)
            Me.lbxSelectedFields.Items.Insert(selIndex + 1, item)
            Me.lbxSelectedFields.SetSelected(selIndex + 1, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first row whose Value compares greater, using Visual Basic string
    ''' comparison, so equal values go after existing ones. If none is greater, the For variable
    ''' ends at Count and the row is appended, e.g. "d" into "a","c" gives 2, and "b" gives 1.
    ''' </summary>
    Private Function FindInsertPosition(ByVal lbx As System.Windows.Forms.ListBox, ByVal li As ListItem) As Integer
        Dim i As Integer
        Dim c As ListItem
        For i = 0 To lbx.Items.Count - 1
            c = CType(lbx.Items(i), ListItem)
            If li.Value < c.Value Then
                Return i
            End If
        Next
        Return i
    End Function

    ''' <summary>
    ''' The non-empty check only stops the add handler on an empty list; with no selection the
    ''' handler still shows its message.
    ''' </summary>
    Private Sub lbxFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxFields.DoubleClick
        If (Me.lbxFields.Items.Count > 0) Then
            btnAddFields_Click(sender, e)
        End If
    End Sub

    Private Sub lbxSelectedFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSelectedFields.DoubleClick
        If (Me.lbxSelectedFields.Items.Count > 0) Then
            btnRemoveFields_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the add button enabled only while at least one available row is selected.
    ''' </summary>
    Private Sub lbxFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxFields.SelectedIndexChanged
        If (Me.lbxFields.SelectedItems.Count < 1) Then
            btnAddFields.Enabled = False
        Else
            btnAddFields.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The remove and move buttons follow whether any chosen row is selected; the move handlers
    ''' still reject a selection of several rows.
    ''' </summary>
    Private Sub lbxSelectedFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSelectedFields.SelectedIndexChanged
        If (Me.lbxSelectedFields.SelectedItems.Count < 1) Then
            btnRemoveFields.Enabled = False
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
        Else
            btnRemoveFields.Enabled = True
            btnMoveUp.Enabled = True
            btnMoveDown.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' PerformClick goes through the button, so Insert does nothing while the add button is
    ''' disabled.
    ''' </summary>
    Private Sub lbxFields_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbxFields.KeyDown
        If e.KeyCode = Keys.Insert Then
            btnAddFields.PerformClick()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Delete removes through the remove button in the same way.
    ''' </summary>
    Private Sub lbxSelectedFields_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbxSelectedFields.KeyDown
        If e.KeyCode = Keys.Delete Then
            btnRemoveFields.PerformClick()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Undoes the dialog: every key added since start-up is removed, then every baseline key is
    ''' added again, including keys the user removed. The re-add repeats the alias logic of
    ''' btnAddFields_Click. Neither list nor either list box is cleared here.
    ''' </summary>
    Friend Sub CancelVPKAction()
        For Each aliasedItemValue As String In tempAddedList
            PageBuilderWizardDialog.Instance.RemoveVPKColumn(PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(aliasedItemValue), PageBuilderBaseWizardStep.GetFieldNameFromTableAndFieldName(aliasedItemValue))
        Next
        For Each aliasedItemValue As String In originalList
            Dim tableName As String = PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(aliasedItemValue)
            Dim fieldName As String = PageBuilderBaseWizardStep.GetFieldNameFromTableAndFieldName(aliasedItemValue)
            If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                Dim dbTable As DatabaseTable = CType(PageBuilderWizardDialog.Instance.DBTables(tableName), DatabaseTable)
                If Not dbTable Is Nothing Then
                    Dim schemalessTableName As String = dbTable.TableName
                    PageBuilderWizardDialog.Instance.AddVPKColumn(schemalessTableName, fieldName, tableName)
                End If
            Else
                PageBuilderWizardDialog.Instance.AddVPKColumn(tableName, fieldName, "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' The caller sets both the text and the width; the label's size is not measured here.
    ''' </summary>
    Friend Sub SetWarningText(ByVal text As String, ByVal width As Integer)
        Me.lblWarning.Text = text
        Me.lblWarning.Width = width
    End Sub

#End Region ' Methods

End Class
End Namespace
