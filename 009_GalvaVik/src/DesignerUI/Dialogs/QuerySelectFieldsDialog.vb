Imports System
Imports GalvaVik.Designer
Imports system.Collections
Imports GalvaVik.Designer.Tbf
Imports GalvaVik.DesignerUI.DatabasePages
Imports System.Windows.Forms
Imports GalvaVik.CSharpUtilities.CustomControls
Imports GalvaVik.Web.UI
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer.SchemaLookup
Imports ListItem = System.Web.UI.WebControls.ListItem
Namespace DesignerUI.Dialogs
Friend Class QuerySelectFieldsDialog
    Inherits System.Windows.Forms.Form

    Private Const NodeTypeTables As String = "Tables"
    Private Const NodeTypeViews As String = "Views"

    Private _tableInfo As TableSchemaManager
    Private _currentQueryDef As QueryDefinition

    'Many of the methods for this class need to keep track
    'of which parts of the tree are for tables and which are 
    'for views.  This is done with two global variables, one for
    '"views" and one for "tables".  Those parts of the tree that
    'contain views will be linked to the _availableViews global.
    'The same goes for tables and _availableTables.  These variables
    '"point" to a particular part of the tree.  This allows easy
    'determination of whether a node is a table or a view when
    'managing the tree.
    Private _availableViews As TreeNode
    Private _availableTables As TreeNode
    Private _selectedViews As TreeNode
    Private _selectedTables As TreeNode

    'Timestamp exception handling
    Private _timestampCount As Integer = 0
    Private _timestampAliasName As String = ""
    Private _timestampFieldName As String = ""

    'The fields dialog starts with a list of all the fields in a
    'selected table.  By default the first field is selected. When the
    'user clicks the OK button, the next field is automatically selected.
    'This process continues until the last field is selected cause 
    'a second click of OK.  This means that when the user has selected
    'all the fields in the table and is about to add the last field
    'the number of fields selected in the prior table should be subtracted.
    'This is dealt with by setting a global and using it where appropriate.
    Private _fieldsToSkip As Integer = 0

    Private _initFailure As Boolean = False
    Friend ReadOnly Property InitFailure() As Boolean
        Get
            Return _initFailure
        End Get
    End Property

#Region "Initialization"

    Friend Sub New(ByRef queryDefinition As QueryDefinition, _
    ByRef tableInfo As TableSchemaManager)

        MyBase.New()

        ' The constructor stores these before InitializeControls runs, because InitializeControls
        ' reads both.
        _currentQueryDef = queryDefinition
        _tableInfo = tableInfo

        'This call is required by the Win Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = Me.Text & " for " & _tableInfo.TableName

        InitializeControls()

        ' KeyPreview sends keys to the form first, so F1 reaches Dialog_KeyPress whichever control
        ' has focus.
        KeyPreview = True
    End Sub


    ''' <summary>
    ''' Maps a table type string to the root it belongs under. Any type not listed falls off the end
    ''' and returns Nothing.
    ''' </summary>
    Private Function StandardizeTableType(ByVal tableType As String) As String
        Select Case tableType
            Case "GENERIC", "TABLE", "USER"
                Return NodeTypeTables
            Case "VIEW", "USERVIEW"
                Return NodeTypeViews
            Case "VIRTUAL"
                Return "Custom Queries"
        End Select
    End Function

#End Region

#Region "Methods for both available and selected tables treeviews"
    Private _currentCursor As Cursor
    ''' <summary>
    ''' StartEdit and EndEdit must not nest. A second StartEdit would save the wait cursor, and
    ''' EndEdit would then restore it.
    ''' </summary>
    Private Sub StartEdit()
        _currentCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub EndEdit()
        Me.Cursor = _currentCursor
    End Sub
#End Region

#Region "Initializations"

    Private Sub InitializeControls()
        'Note that the order of these methods is important.
        '1 -  PopulateAvailableTablesTree
        '2 -  PopulateSelectedFieldsTree
        '

        Try
            StartEdit()
            Dim aliases As IDictionary = _currentQueryDef.GetAllTableAliases()

            PopulateAvailableTablesTree()
            Dim success As Boolean = PopulateSelectedFieldsTree()

            If success = False Then
                ' The caller should read InitFailure before showing the dialog. In that case OK
                ' has already been disabled.
                _initFailure = True
                Exit Sub
            End If

            ' With no aliases the user starts by choosing a table. Otherwise the focus goes to the
            ' field list.
            If aliases.Count = 0 Then
                tvAvailableTables.Focus()
            Else
                lbAvailableFields.Focus()
            End If

            Dim components As New ComponentModel.Container
            Dim tt As ToolTip

            tt = New ToolTip(components)
            tt.SetToolTip(btnNewAlias, "Creates an alias for the selected table or view.  " & _
                "Aliases allow you to create queries that join a table with itself.")

            tt = New ToolTip(components)
            tt.SetToolTip(btnDeleteAlias, "Deletes the selected alias and any of its selected fields.")

            tt = New ToolTip(components)
            tt.SetToolTip(btnAdd, "Adds the fields selected in the Available Fields list to your query.")

            tt = New ToolTip(components)
            tt.SetToolTip(btnRemove, "Removes the fields selected from your query.")

        Catch excp As Exception
            _initFailure = True
            btnOk.Enabled = False
        Finally
            EndEdit()
        End Try

    End Sub

    Private Sub PopulateAvailableTablesTree()
        Try
            tvAvailableTables.SuspendLayout()
            Dim de As DictionaryEntry
            Dim aliases As IDictionary = _currentQueryDef.GetAllTableAliases()
            Dim aliasName As String
            Dim tableName As String
            Dim possibleNode As TreeNode
            Dim firstTable As Boolean
            Dim firstNode As String = ""
            Dim firstTreeNode As TreeNode = Nothing

            tvAvailableTables.Nodes.Clear()

            Dim thisTableName As String = ""
            aliasName = ""
            possibleNode = Nothing

            '_availableTable and _availableViews hold the nodes
            'for tables and views in the Available Tables tree.
            _availableTables = New TreeNode(NodeTypeTables)
            _availableViews = New TreeNode(NodeTypeViews)
            _availableTables.Tag = Nothing
            _availableViews.Tag = Nothing
            tvAvailableTables.Nodes.Add(_availableTables)
            tvAvailableTables.Nodes.Add(_availableViews)

            Dim tableType As String = ""
            Dim parentNode As TreeNode
            Dim node As TreeNode
            Dim schemaMgr As SchemaManager

            ' The alias dictionary maps alias name to table name. The first alias whose table is
            ' not this dialog's own table is the node preselected below.
            For Each de In aliases
                If de.Value <> _tableInfo.TableName Then
                    firstNode = de.Key
                    Exit For
                End If
            Next

            thisTableName = ""

            'See if database can be connected to.
            firstTable = VerifyConnection(_tableInfo.ConnectionName, Nothing, False, False)
            If firstTable Then
                'There is a table database.  Get a list
                'of the tables from the table database.

                'Add all tables to the Available Table Controls.
                Dim table As DataTable = GetTables(_tableInfo.ConnectionName)

                Dim tableRow As DataRow = Nothing
                Dim fieldType As String = ""

                For Each tableRow In table.Rows
                    ' Fields of a Deleted DataRow cannot be read, so such rows are skipped before
                    ' any Item access.
                    If tableRow.RowState <> DataRowState.Deleted Then
                        parentNode = Nothing

                        tableType = tableRow.Item("TABLE_TYPE")

                        ' Only TABLE and VIEW rows are shown. Any other TABLE_TYPE value leaves
                        ' parentNode Nothing and gets no node.
                        If tableType = "TABLE" Then
                            parentNode = _availableTables
                        ElseIf tableType = "VIEW" Then
                            parentNode = _availableViews
                        End If

                        If Not IsNothing(parentNode) Then
                            thisTableName = tableRow.Item("TABLE_NAME")
                            aliasName = thisTableName
                            possibleNode = New TreeNode(aliasName)
                            possibleNode.Tag = thisTableName
                            parentNode.Nodes.Add(possibleNode)
                            ' With no preselected alias, the first table added claims firstNode,
                            ' so later nodes do not take the selection from it.
                            If firstNode = "" Or firstNode = aliasName Then
                                firstNode = aliasName
                                firstTreeNode = possibleNode
                            End If

                            'Need to create nodes for aliases also.
                            For Each de In aliases
                                If de.Value = thisTableName Then
                                    'The value 0 represents the TABLE name.  They
                                    'can be more than one entry if a table is selected
                                    'more than once.  In this case a table name can exist
                                    'that has 2 aliases.  In this case the table names in the
                                    'Table Field is the same, but the entries will have a different 0
                                    'value.  The Field 1 value points to the table entry.
                                    If de.Value <> de.Key Then
                                        'Not the default entry
                                        'Get the name.
                                        thisTableName = de.Value
                                        aliasName = de.Key
                                        node = New TreeNode(aliasName)
                                        node.Tag = thisTableName
                                        parentNode.Nodes.Add(node)
                                        If firstNode = "" Or firstNode = aliasName Then
                                            firstTreeNode = node
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If
                Next
            Else

                'Get links' tables and views from the SchemaMgr
                Dim linkedTables As List(Of XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, True)
                Dim xmlTableDef As XmlTableDefinition
                Dim tableStr As String
                tableName = ""
                tableStr = ""
                Dim count As Integer = 0
                schemaMgr = SchemaManagement.Common.SchemaMgr
                For count = 0 To linkedTables.Count - 1
                    xmlTableDef = linkedTables.Item(count)
                    thisTableName = xmlTableDef.TableName
                    aliasName = thisTableName
                    tableStr = xmlTableDef.ConnectionName
                    ' Connection names are compared without regard to case.
                    If tableStr.ToLower = _tableInfo.ConnectionName.ToLower Then
                        parentNode = Nothing

                        ' StandardizeTableType returns "Custom Queries" or Nothing for types that
                        ' are neither tables nor views. Neither matches below, so those tables get
                        ' no node.
                        tableType = StandardizeTableType(schemaMgr.GetCurrentlyLinkedTableDefinition(thisTableName, _tableInfo.ConnectionName, Nothing).GetTableType().ToString())

                        If tableType = NodeTypeTables Then
                            parentNode = _availableTables
                        ElseIf tableType = NodeTypeViews Then
                            parentNode = _availableViews
                        End If

                        If Not IsNothing(parentNode) Then
                            possibleNode = New TreeNode(aliasName)
                            possibleNode.Tag = thisTableName
                            parentNode.Nodes.Add(possibleNode)

                            If firstNode = "" Or firstNode = aliasName Then
                                firstNode = aliasName
                                firstTreeNode = possibleNode
                            End If

                            'Need to create nodes for aliases also.
                            For Each de In aliases
                                If de.Value = thisTableName Then
                                    'The value 0 represents the TABLE name.  They
                                    'can be more than one entry if a table is selected
                                    'more than once.  In this case a table name can exist
                                    'that has 2 aliases.  In this case the table names in the
                                    'Table Field is the same, but the entries will have a different 0
                                    'value.  The Field 1 value points to the table entry.
                                    If de.Value <> de.Key Then
                                        'Not the default entry
                                        'Get the name.
                                        thisTableName = de.Value
                                        aliasName = de.Key
                                        Dim newnode As New TreeNode(aliasName)
                                        newnode.Tag = thisTableName
                                        parentNode.Nodes.Add(newnode)
                                        If firstNode = "" Or firstNode = aliasName Then
                                            firstTreeNode = newnode
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            ' If no node matched firstNode, the last table node added is selected. If no table or
            ' view was found at all, this is Nothing and no node is selected.
            If IsNothing(firstTreeNode) Then
                firstTreeNode = possibleNode
            End If
            _availableTables.Expand()
            _availableViews.Expand()
            ' Assigning SelectedNode raises AfterSelect, which fills Available Fields for this
            ' node. When called from InitializeControls, the selected-fields roots do not exist
            ' yet, and IsFieldAlreadySelected returns False for them.
            tvAvailableTables.SelectedNode = firstTreeNode

            TabUtils.AddInfotip("You can create a query from any of the tables or views listed in the ""Available " & _
                "Tables/Views"" tree.  After selecting a table or tree, select the fields you want " & _
                "to add to the query from the ""Available Fields"" list.  Click the >> button to add " & _
                "those fields to your query.  Next, you will want to add ""Where"" clauses to your " & _
                "query.", pnlBasic, 10, 576)
        Finally
            tvAvailableTables.ResumeLayout()
        End Try

    End Sub

    Private Function IsFieldAlreadySelected(ByVal tableAliasName As String, _
    ByVal fieldname As String) As Boolean

        Dim selectedAliasParentNode As TreeNode
        Dim selectedField As TreeNode

        ' The parent root is chosen by looking the alias up in the available views. An alias
        ' missing from that tree is treated as a table.
        If IsAliasAView(tableAliasName) Then
            selectedAliasParentNode = _selectedViews
        Else
            selectedAliasParentNode = _selectedTables
        End If

        ' This is Nothing before PopulateSelectedFieldsTree has run. All fields then count as not
        ' selected.
        If IsNothing(selectedAliasParentNode) Then
            Return False
        End If

        'Get the node for the alias name
        Dim selectedAliasNode As TreeNode = Nothing
        For Each child As TreeNode In selectedAliasParentNode.Nodes
            If child.Text = tableAliasName Then
                selectedAliasNode = child
                Exit For
            End If
        Next

        If IsNothing(selectedAliasNode) Then
            Return False
        End If

        For Each selectedField In selectedAliasNode.Nodes
            If selectedField.Text = fieldname And _
            selectedField.Tag = tableAliasName Then
                Return True
            End If
        Next

        Return False
    End Function

    ' Populates the _lbAvailableFields list box with the names of the
    ' fields of the table represented by the selected _tvAvailableTables
    ' node.  Previously selected fields from this same table are not redisplayed;
    ' however, if a field in the table has been selected from a different table
    ' or another aliased copy of the table, then the field is redisplayed for use
    ' by _tableInfo.
    Private Sub PopulateAvailableFieldsList()
        Dim newItem As ListItem

        Try
            lbAvailableFields.SuspendLayout()

            Dim currentFieldname As String = lbAvailableFields.Text

            ' remove existing fields from _lbAvailableFields list
            lbAvailableFields.Items.Clear()

            Dim currentTable As String = GetCurrentTableName()
            Dim errString As String = ""
            ' Roots have no Tag, so selecting one gives an empty table name and leaves Available
            ' Fields empty.
            If currentTable <> "" Then
                If Not TableSchemaManager.IsValidTableName(currentTable, errString) Then
                    MessageBox.Show("Unable to retrieve field information for table " & currentTable & " " & errString, _
                    "Schema Querying Problem", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    tvAvailableTables.Focus()
                    Exit Sub
                End If

                Dim schema As XmlTableDefinition = Nothing
                ' The live schema is read when the database answers. Otherwise the definition
                ' already linked in the schema manager is used, which can be Nothing and then
                ' yields an empty list.
                Dim isSuccess As Boolean = VerifyConnection(_tableInfo.ConnectionName, Nothing, False, False)

                If isSuccess Then
                    schema = GetTableSchema(Nothing, currentTable, _tableInfo.ConnectionName)
                Else
                    Dim schemaMgr As SchemaManager = Common.SchemaMgr
                    schema = schemaMgr.GetCurrentlyLinkedTableDefinition(currentTable, _tableInfo.ConnectionName, Nothing)
                End If

                If Not IsNothing(schema) Then

                    For Each column As ColumnDefinition In schema.GetColumns
                        ' Fields already listed under this alias in Selected Fields are left out.
                        ' The same field under another alias of the same table is still offered.
                        If Not IsFieldAlreadySelected(GetCurrentAliasName(), column.DisplayName) Then
                            ' add fields in aliased _tableInfo which have not been selected
                            newItem = New ListItem(column.DisplayName, GetCurrentAliasName)
                            lbAvailableFields.Items.Add(newItem)
                            ' select the same field in the aliased _tableInfo as was selected
                            ' in previous alias (or if the table is changed, keep the same 
                            ' field selected)
                            If column.DisplayName = currentFieldname Then
                                lbAvailableFields.SelectedItem = Nothing
                                lbAvailableFields.SelectedItem = newItem
                            End If
                        End If
                    Next
                End If

                ' When nothing is selected after filling, the first field is selected so the Add
                ' button has something to act on.
                If lbAvailableFields.Items.Count > 0 And IsNothing(lbAvailableFields.SelectedItem) Then
                    lbAvailableFields.SelectedItem = Nothing
                    lbAvailableFields.SelectedItem = lbAvailableFields.Items(0)
                End If
            End If
        Finally
            lbAvailableFields.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Adds each listed field to schema as a virtual column under aliasName. The linked definition
    ''' is preferred, and a field whose display name is not found there is skipped.
    ''' </summary>
    Friend Sub UpdateColumnsForAlias(ByRef schema As XmlTableDefinition, _
    ByVal fieldNodes As TreeNodeCollection, _
    ByVal aliasName As String, ByVal tableName As String)

        Dim sm As SchemaManager = Common.SchemaMgr
        Dim tsm As TableSchemaManager = sm.GetTableSchemaManager(tableName, _tableInfo.ConnectionName)
        Dim ds As XmlTableDefinition = tsm.CurrentlyLinkedTableDefintion
        If ds Is Nothing Then
            ds = tsm.TableDefintionAccordingToSchema
        End If

        Dim columns() As ColumnDefinition = ds.GetColumns()

        For Each f As TreeNode In fieldNodes
            Dim java As ColumnDefinition = ds.GetColumnByDisplayName(f.Text)
            If Not IsNothing(java) Then
                schema.AddColumnAsVirtual(aliasName, tableName, java)
            End If
        Next
    End Sub

    Friend Function IsFieldSelected(ByVal tableAliasName As String, _
    ByVal fieldName As String) As Boolean
        ' The first alias node with this text decides the answer. Both roots must already exist.
        For Each node As TreeNode In _selectedTables.Nodes()
            If node.Text = tableAliasName Then
                For Each child As TreeNode In node.Nodes
                    If child.Text = fieldName Then
                        Return True
                    End If
                Next
                Return False
            End If
        Next

        For Each node As TreeNode In _selectedViews.Nodes()
            If node.Text = tableAliasName Then
                For Each child As TreeNode In node.Nodes
                    If child.Text = fieldName Then
                        Return True
                    End If
                Next
                Return False
            End If
        Next

        Return False
    End Function

    Private Sub CleanoutSelectedTablesWithoutFields()
        'The purpose of this function is to remove from the selected
        'Field tree any table alias nodes that don't have any
        'field nodes.
        Dim node As TreeNode
        'Use the Array.CreateInstance() to create a list of nodes
        'to examined.  This can be modified while iterating thru
        'the array, unlike the Nodes collection.
        Dim delete As Array = System.Array.CreateInstance(GetType(TreeNode), _selectedTables.Nodes.Count)
        _selectedTables.Nodes.CopyTo(delete, 0)

        For Each node In delete
            If node.Nodes.Count = 0 Then
                node.Remove()
            End If
        Next

        delete = System.Array.CreateInstance(GetType(TreeNode), _selectedViews.Nodes.Count)
        _selectedViews.Nodes.CopyTo(delete, 0)

        For Each node In delete
            If node.Nodes.Count = 0 Then
                node.Remove()
            End If
        Next
    End Sub

    ''' <summary>
    ''' An alias that is not in the Available tree is returned unchanged as its own table name.
    ''' </summary>
    Private Function GetTableFromAlias(ByVal aliasName As String) As String
        For Each aliasNode As TreeNode In _availableTables.Nodes
            If aliasNode.Text = aliasName Then
                Return aliasNode.Tag
            End If
        Next
        For Each aliasNode As TreeNode In _availableViews.Nodes
            If aliasNode.Text = aliasName Then
                Return aliasNode.Tag
            End If
        Next

        Return aliasName
    End Function

    ' Populates the selected Field tree based on all of the currently known
    ' field aliases (including the selected _tableInfo and all join aliased).
    Private Function PopulateSelectedFieldsTree() As Boolean
        Try
            tvSelectedFields.SuspendLayout()

            ' remove existing selected table/field/copied items
            tvSelectedFields.Nodes.Clear()
            _selectedTables = New TreeNode(NodeTypeTables)
            _selectedViews = New TreeNode(NodeTypeViews)
            tvSelectedFields.Nodes.Add(_selectedTables)
            tvSelectedFields.Nodes.Add(_selectedViews)
            ' set up to add all _tableInfo aliases
            Dim deTableAlias As DictionaryEntry
            Dim allTableAliases As IDictionary = _currentQueryDef.GetAllTableAliases()

            Dim columns() As ColumnDefinition = _tableInfo.GetColumns()
            Dim possibleNode As TreeNode

            _timestampCount = 0

            ' loop thru all _tableInfo aliases (usually just the selected objects)
            For Each deTableAlias In allTableAliases
                ' The alias entry keyed by the dialog's own table name is not shown as an alias
                ' node.
                If deTableAlias.Key.ToString() <> _tableInfo.TableName Then
                    Dim tableDef As XmlTableDefinition = SchemaLookup.GetTableSchema(Nothing, deTableAlias.Value.ToString(), _tableInfo.ConnectionName)

                    ' If the live schema lookup finds nothing, the linked definition is tried. If
                    ' both are missing, OK is disabled and the caller sees InitFailure.
                    If IsNothing(tableDef) Then
                        Dim sm As SchemaManager
                        sm = SchemaManagement.Common.SchemaMgr
                        tableDef = sm.GetCurrentlyLinkedTableDefinition(deTableAlias.Value.ToString(), _tableInfo.ConnectionName, Nothing)
                        If IsNothing(tableDef) Then
                            MessageBox.Show("This query uses the " & deTableAlias.Value.ToString() & _
                            " table/view, which no is longer on the database server.  Please use the Databases->" & _
                            "Synchronize Database Schema menu to remove these references to " & _
                            deTableAlias.Value.ToString() & ".", "Missing Table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            btnOk.Enabled = False
                            Return False
                        End If
                    End If

                    ' USERVIEW and VIEW definitions go under the Views root. Every other type goes
                    ' under Tables.
                    If tableDef.Type = Definition.TABLETYPES.USERVIEW Or tableDef.Type = Definition.TABLETYPES.VIEW Then
                        possibleNode = _selectedViews
                    Else
                        possibleNode = _selectedTables
                    End If

                    Dim aliasNode As TreeNode
                    Dim fieldNode As TreeNode
                    aliasNode = New TreeNode(deTableAlias.Key.ToString)
                    ' An alias node's Tag holds its table name, while each field node's Tag holds
                    ' the alias name.
                    aliasNode.Tag = deTableAlias.Value.ToString()
                    possibleNode.Nodes.Add(aliasNode)

                    Dim c As ColumnDefinition
                    Dim t As System.Data.OleDb.OleDbType
                    For Each c In columns
                        ' Only columns of _tableInfo that belong to this alias become field nodes.
                        If c.TableAliasName = deTableAlias.Key.ToString Then
                            t = BaseClasses.Data.DataTypes.DbTypeToOleDbType(c.DatabaseType, c.TableDef.Connection.TypeOfServer)

                            ' Every timestamp column found is counted. The name and alias kept are
                            ' those of the last one seen.
                            If t = OleDb.OleDbType.DBTimeStamp Then
                                _timestampCount = _timestampCount + 1
                                _timestampFieldName = c.DisplayName
                                _timestampAliasName = c.TableAliasName
                            End If

                            fieldNode = New TreeNode(c.DisplayName)
                            fieldNode.Tag = deTableAlias.Key.ToString
                            aliasNode.Nodes.Add(fieldNode)

                            'The action following the add also sets the Selected field for this tree.  
                            If IsNothing(tvSelectedFields.SelectedNode) Then
                                tvSelectedFields.SelectedNode = fieldNode
                            End If
                        End If
                    Next
                End If
            Next
            _selectedTables.ExpandAll()
            _selectedViews.ExpandAll()
            Return True
        Finally
            tvSelectedFields.ResumeLayout()

        End Try
    End Function

    Private Sub tvAvailableTables_AfterSelect(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.TreeViewEventArgs) _
    Handles tvAvailableTables.AfterSelect
        ' user selected a different table/join alias
        PopulateAvailableFieldsList()

        Dim currentTable As String = GetCurrentTableName()
        Dim aliasName As String = GetCurrentAliasName()

        Dim disableDeleteAlias As Boolean = False
        Dim enableNewAliasButton As Boolean = False

        If Not IsNothing(currentTable) AndAlso currentTable <> "" Then
            enableNewAliasButton = True
        End If
        ' Delete Alias is enabled only for nodes whose text differs from their table name, which
        ' are the alias nodes.
        If Not IsNothing(currentTable) AndAlso (Not currentTable = "" And Not currentTable = aliasName) Then
            disableDeleteAlias = True
        End If

        btnNewAlias.Enabled = enableNewAliasButton
        btnDeleteAlias.Enabled = disableDeleteAlias

    End Sub

#End Region

#Region "Common Methods for both Tree Views and Lists"

    Private Sub SelectAllLeafnodes(ByRef tree As MultiSelectTreeView, _
    ByRef node As TreeNode)

        Dim nodes As TreeNodeCollection = node.Nodes
        ' The selection is built on a copy and assigned back once at the end.
        Dim selectedNodes As ArrayList = tree.SelectedNodes.Clone
        ' These compare against the modifier state exactly, so Ctrl together with Shift counts as
        ' neither, and the earlier selection is replaced.
        Dim ctrlBeingPressed As Boolean = (Control.ModifierKeys = Keys.Control)
        Dim shiftBeingPressed As Boolean = (Control.ModifierKeys = Keys.Shift)

        tree.SuspendLayout()

        'If control key is pressed, the newly mouse-selected item
        'will just be added to the selectedNodes array.
        If ctrlBeingPressed = False And shiftBeingPressed = False Then
            selectedNodes.Clear()
            tree.SelectedNodes.Clear()
            tree.SelectedNode = Nothing

            ' Layout is resumed and the tree updated so the cleared selection repaints before the
            ' new one is drawn.
            tree.ResumeLayout(True)
            tree.Update()

            tree.SuspendLayout()
        End If

        If selectedNodes.IndexOf(node) < 0 Then
            selectedNodes.Add(node)
        End If

        ' Two levels are walked because the tree is root, then alias, then field. Selecting a root
        ' therefore reaches every field under it.
        For Each subNode As TreeNode In nodes
            If selectedNodes.IndexOf(subNode) >= 0 Then
                Continue For
            End If

            selectedNodes.Add(subNode)

            For Each subsubNode As TreeNode In subNode.Nodes
                If selectedNodes.IndexOf(subsubNode) >= 0 Then
                    Continue For
                End If

                selectedNodes.Add(subsubNode)
            Next
        Next

        tree.SelectedNodes.Clear()
        For Each selectedNode As TreeNode In selectedNodes : tree.SelectedNodes.Add(selectedNode) : Next

        tree.ResumeLayout(True)

    End Sub


    Private Sub tvSelectedFields_BeforeSelect(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) _
    Handles tvSelectedFields.BeforeSelect

        ' select all leaf node children of parent (or those sibling AND
        ' leaf node children if CTRL pressed), with the selection highlights ONLY
        ' ON the leafs (i.e., the view _tableInfo doesn't actually select the selected node,
        ' just its leafs).

        'We are not interested in the leaf nodes as they can contain just
        'one field.  Need to expand the selection to include all the field
        'names of a table.

        If e.Node.Nodes.Count > 0 Then
            SelectAllLeafnodes(tvSelectedFields, e.Node)
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Table nodes and alias nodes both carry the underlying table name in Tag. The roots carry
    ''' Nothing and give "".
    ''' </summary>
    Private Function GetCurrentTableName() As String
        ' if there is a selected node and the tag is not nothing, return its string
        ' representation
        ' Note that selecting a parent node puts the table name in a node tag, while
        ' a user-selected node (i.e. added with a different alias) does not.
        If Not IsNothing(tvAvailableTables.SelectedNode) AndAlso _
        Not IsNothing(tvAvailableTables.SelectedNode.Tag) Then
            Return tvAvailableTables.SelectedNode.Tag.ToString
        Else
            Return ""
        End If
    End Function

    Private Function GetCurrentAliasName() As String
        ' (only meaningful if a node is selected)
        If Not IsNothing(tvAvailableTables.SelectedNode) AndAlso _
        Not IsNothing(tvAvailableTables.SelectedNode.Text) Then
            Return tvAvailableTables.SelectedNode.Text.ToString
        Else
            Return ""
        End If
    End Function

    Private Function IsAliasAView(ByVal aliasName As String) As Boolean
        For Each child As TreeNode In _availableViews.Nodes
            If child.Text = aliasName Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function IsCurrentAliasAView() As Boolean
        If IsNothing(tvAvailableTables.SelectedNode) Then
            Return False
        Else
            Return IsAliasAView(tvAvailableTables.SelectedNode.Text)
        End If
    End Function

    ' Adds aliasName/fieldName item to the selected Field tree.
    ' A returned Nothing means failure for ANY REASON.
    Private Function AddSelectedItem(ByVal tableAliasName As String, _
    ByVal tableName As String, ByVal fieldName As String) As TreeNode
        Dim bTimestampFail As Boolean = False

        If bTimestampFail Then
            If _timestampCount = 0 Then
                _timestampCount = 1
                _timestampFieldName = fieldName
                _timestampAliasName = tableAliasName
            Else
                'Returning Nothing will show that the add field was unsuccessful.
                Return Nothing
            End If
        End If

        Dim selectedAliasParentNode As TreeNode
        If IsAliasAView(tableAliasName) Then
            selectedAliasParentNode = _selectedViews
        Else
            selectedAliasParentNode = _selectedTables
        End If

        ' get the selected alias node, or add it if not present
        Dim selectedAliasNode As TreeNode = Nothing
        For Each child As TreeNode In selectedAliasParentNode.Nodes
            If child.Text = tableAliasName Then
                selectedAliasNode = child
                Exit For
            End If
        Next

        ' A new alias node gets an empty Tag. btnRemove_Click acts only on nodes with a non-empty
        ' Tag, so this marker keeps the node from being treated as a field.
        If IsNothing(selectedAliasNode) Then
            selectedAliasNode = New TreeNode(tableAliasName)
            selectedAliasNode.Tag = ""
            selectedAliasParentNode.Nodes.Add(selectedAliasNode)
        End If

        ' add the selected field to the named alias
        Dim selectedField As TreeNode
        selectedField = New TreeNode(fieldName)
        ' The field's Tag is its alias. OKToRemoveNode, RemoveNodeFromWHEREClause,
        ' IsFieldAlreadySelected and the timestamp check all read it.
        selectedField.Tag = tableAliasName
        selectedAliasNode.Nodes.Add(selectedField)
        selectedAliasParentNode.Expand()
        selectedAliasNode.Expand()
        selectedField.Expand()
        selectedField.EnsureVisible()
        Return selectedField
    End Function

    ' Adds field(s) from the selected _tableInfo to the selected Field tree.
    ' Only meaningful if _tableInfo is selected and has aliases for any fields.
    ' Then, deletes those fields from the _lbAvailableFields list box and
    ' selects both the tree and list box as appropriate.
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnAdd.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' get the _tableInfo alias (or real _tableInfo name, if no alias is used) and the fields
            ' in the list box (if any selected)
            Dim aliasName As String = GetCurrentAliasName()
            Dim tableName As String = GetCurrentTableName()

            ' An empty alias means no node, or a node without text, is selected on the left, so
            ' there is nothing to add from.
            If aliasName = "" Then
                Exit Sub
            End If

            Dim errString As String = ""
            If Not TableSchemaManager.IsValidTableName(tableName, errString) Then
                MessageBox.Show("Unable to include " & tableName & " in this custom query " & errString, _
                "Error Including Table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            lbAvailableFields.SuspendLayout()
            tvSelectedFields.SuspendLayout()

            ' for better user experience, save the lbAvailableFields.SelectedIndex
            ' before removing columns from the available columns list
            Dim formerSelectedFieldIndex As Integer = lbAvailableFields.SelectedIndex

            ' for better user experience, create a local variable to save which
            ' selected fields have been added to select Field tree

            Dim firstAddedSelectedField As Boolean = False
            Dim addedSelectedFields As New ArrayList
            Dim selectednode As TreeNode
            ' This is a local copy of the count. The first numFieldsToSkip refusals in this click
            ' are fields already reported in an earlier pass, so they are passed over silently.
            ' Only a new refusal shows a message and raises _fieldsToSkip.
            Dim numFieldsToSkip As Integer = _fieldsToSkip

            ' add each selected field in lbAvailableFields to the selected Field tree
            For Each item As ListItem In lbAvailableFields.SelectedItems
                ' add the field to the selected Field tree
                selectednode = AddSelectedItem(aliasName, tableName, item.Text)
                ' A Nothing result means the field was not added. The item then stays in the list
                ' and is not counted in addedSelectedFields.
                If IsNothing(selectednode) Then

                    If numFieldsToSkip > 0 Then
                        numFieldsToSkip -= 1
                    Else
                        MessageBox.Show("The " & item.Text & " field has a timestamp data type.  The query " & _
                        "already has a field with a timestamp data type and each query can have only one " & _
                        "such field.", "Unable To Add Column", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        _fieldsToSkip = _fieldsToSkip + 1
                    End If
                Else
                    ' add the field to the list of fields added to the selected Field tree
                    addedSelectedFields.Add(item)

                    ' select the tree item if this is the first item added to the tree
                    If Not firstAddedSelectedField Then
                        firstAddedSelectedField = True
                        tvSelectedFields.SelectedNode = selectednode
                    End If

                End If

            Next

            ' remove the newly added fields from the _lbAvailableFields
            Dim i As Integer = 0
            ' Removal waits until after the loop, because removing items changes SelectedItems
            ' while it is being enumerated.
            For Each item As Object In addedSelectedFields
                lbAvailableFields.Items.Remove(item)
            Next

            ' adjust the _lbAvailableFields selection after removing items
            If lbAvailableFields.Items.Count > 0 Then
                ' Keeps the selection at the same position, clamped to the last item. For example,
                ' a former index of 4 with 5 items, 3 of them added, leaves 2 items, so index 1 is
                ' selected.
                If formerSelectedFieldIndex >= lbAvailableFields.Items.Count Then
                    lbAvailableFields.SelectedIndex = lbAvailableFields.Items.Count - 1
                Else
                    lbAvailableFields.SelectedIndex = formerSelectedFieldIndex
                End If
            End If

            lbAvailableFields.Select()
            tvSelectedFields.ResumeLayout()
            lbAvailableFields.ResumeLayout()

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Function OKToRemoveNode(ByVal node As TreeNode) As Boolean
        Dim fieldName As String = node.Text
        Dim tableName As String = node.Tag

        Dim foundwhereClauseReferingToField As Boolean = False
        Dim queryDef As QueryDefinition = _currentQueryDef

        Dim whereClauseList As SortedList = queryDef.whereClauses

        If whereClauseList.Count = 0 Then
            Return True
        End If

        ' Where clauses are read by position from 1 to Count. The loop stops at the first clause
        ' that names the field, because one match is enough to ask the user.
        For i As Integer = 1 To whereClauseList.Count
            Dim whereClause As IDictionary = queryDef.GetWhereClause(i)

            Dim field As String = CType(whereClause("Field"), String)
            Dim leftFieldTableAlias As String = SchemaManager.ExtractTableAliasFromLeftOperand(field)
            Dim leftFieldName As String = SchemaManager.ExtractFieldFromLeftOperand(field)
            ' The Tag of a field node holds its alias name, not the table name, so this compares
            ' the clause's alias and field with the node's alias and field.
            If leftFieldTableAlias = tableName And leftFieldName = fieldName Then
                foundwhereClauseReferingToField = True
                Exit For
            End If

            Dim OpType As String = CType(whereClause("Operand.Type"), String)
            ' Only a FieldReference operand names a second field. Other operand types hold values
            ' and cannot refer to the field being removed.
            If OpType.Equals("FieldReference") Then
                Dim OpValue As String = CType(whereClause("Operand.Value"), String)
                Dim FieldValueTableAlias As String = SchemaManager.ExtractUniqueFieldValueAliasFromOperandValue(OpValue)
                Dim FieldValueName As String = SchemaManager.ExtractFieldValueFromOperandValue(OpValue)
                If FieldValueTableAlias = tableName And FieldValueName = fieldName Then
                    foundwhereClauseReferingToField = True
                    Exit For
                End If
            End If
        Next

        If foundwhereClauseReferingToField Then
            If MessageBox.Show("The " & tableName & "." & fieldName & " field is refered to be one or " & _
            "more of this query's WHERE clauses.  If you remove this field, those WHERE clause(s) " & _
            "will be removed also.  Remove " & tableName & "." & fieldName & " field?", "Field Used " & _
            "by Where Clause", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                tvSelectedFields.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub RemoveNodeFromWHEREClause(ByVal node As TreeNode)
        Dim indexesToBeDeleted As New ArrayList
        Dim fieldName As String = node.Text
        Dim tableName As String = node.Tag

        Dim queryDef As QueryDefinition = _currentQueryDef

        Dim whereClauseList As SortedList = queryDef.whereClauses

        If whereClauseList.Count = 0 Then
            Exit Sub
        End If

        ' Start with most recent entry to avoid having the entries collapse
        For i As Integer = whereClauseList.Count To 1 Step -1
            Dim whereClause As IDictionary = queryDef.GetWhereClause(i)

            Dim field As String = CType(whereClause("Field"), String)
            Dim leftFieldTableAlias As String = SchemaManager.ExtractTableAliasFromLeftOperand(field)
            Dim leftFieldName As String = SchemaManager.ExtractFieldFromLeftOperand(field)
            If leftFieldTableAlias = tableName And leftFieldName = fieldName Then
                indexesToBeDeleted.Add(i)
                Continue For
            End If

            Dim OpType As String = CType(whereClause("Operand.Type"), String)
            If OpType.Equals("FieldReference") Then
                Dim OpValue As String = CType(whereClause("Operand.Value"), String)
                Dim FieldValueTableAlias As String = SchemaManager.ExtractUniqueFieldValueAliasFromOperandValue(OpValue)
                Dim FieldValueName As String = SchemaManager.ExtractFieldValueFromOperandValue(OpValue)
                If FieldValueTableAlias = tableName And FieldValueName = fieldName Then
                    indexesToBeDeleted.Add(i)
                End If
            End If
        Next

        ' The indexes arrive highest first. Sorting them or reversing this loop would remove a
        ' lower clause before a higher one and could shift the higher one's index.
        For Each f As Integer In indexesToBeDeleted
            queryDef.RemoveWhereClause(f)
        Next

    End Sub
#End Region

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnRemove.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' get the selected alias name and the fields in the selected fields list box (if any selected)
            Dim currentAliasName As String = GetCurrentAliasName()
            If currentAliasName = "" Then
                Exit Sub
            End If
            Dim firstRemovedField As Boolean = False
            Dim node As TreeNode
            Dim nodeToBeSelected As TreeNode


            'Sometimes with row selection the Table Nodes and/or the View
            'Nodes are selected.  In this case it is possible to inadvertently
            'delete the Table Nodes which is depicted by the hightlight.  We
            'don't want the user to be able to do that.  Elminate the Table
            'nodes from the delete list.  Remember that the Array.Copyto()
            'was then performed.

            tvSelectedFields.SelectedNodes.Remove(tvSelectedFields.Nodes.Item(0))
            tvSelectedFields.SelectedNodes.Remove(tvSelectedFields.Nodes.Item(1))


            ' copy the selected nodes collection into a new collection for loop processing
            ' as the selected Field tree is modified and affects the underlying collection
            Dim nodes As Array = System.Array.CreateInstance(GetType(TreeNode), tvSelectedFields.SelectedNodes.Count)
            tvSelectedFields.SelectedNodes.CopyTo(nodes)

            nodeToBeSelected = Nothing

            'First make sure that the user really wants to remove the fields
            Dim removedCanceled As Boolean = True
            ' Every field is confirmed before anything changes. A Cancel on any one field ends the
            ' whole removal with the tree and the where clauses untouched.
            For Each node In nodes
                ' Roots have no Tag and alias nodes made by AddSelectedItem have an empty Tag, so
                ' only field nodes pass this test.
                If Not IsNothing(node.Tag) AndAlso node.Tag <> "" Then
                    'if node has no children
                    If IsNothing(node.Nodes) OrElse node.Nodes.Count = 0 Then
                        If Not OKToRemoveNode(node) Then
                            removedCanceled = False
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not removedCanceled Then
                'User doesn't want to do it.
                Exit Sub
            End If

            For Each node In nodes
                If Not IsNothing(node.Tag) AndAlso node.Tag <> "" Then
                    'if node has no children
                    If IsNothing(node.Nodes) OrElse node.Nodes.Count = 0 Then
                        ' Where clauses that use the field are dropped before the node leaves the
                        ' tree, while its Text and Tag are still at hand.
                        RemoveNodeFromWHEREClause(node)

                        If Not IsNothing(node.Tag) Then
                            ' The field goes back into Available Fields only when its alias is the
                            ' one selected on the left, because that list shows only the selected
                            ' alias's fields.
                            If node.Tag = currentAliasName Then
                                ' a non-empty tag indicates that field belongs to selected table
                                ' so add it back to the available fields list
                                Dim item As New ListItem(node.Text)
                                lbAvailableFields.Items.Add(item)
                                ' select the first field that is added back to the list
                                If Not firstRemovedField Then
                                    firstRemovedField = True
                                    lbAvailableFields.SelectedItem = Nothing
                                    lbAvailableFields.SelectedItem = item
                                End If
                            End If

                            If node.Tag = "" Then
                                ' select all nodes from the alias
                                For Each item As TreeNode In node.Nodes
                                    ' an empty tag indicates that field belongs to an 
                                    ' aliased copy of the selected table
                                    ' if the table has just been selected, then when the alias
                                    ' is removed, the selected table should also be removed
                                    ' note that fields are added to the available list only once,
                                    ' preventing deleted copies of the selected table from being
                                    ' added multiple times
                                    If lbAvailableFields.Items.IndexOf(item.Text) >= 0 Then
                                        Dim fieldItem As New ListItem(item.Text)
                                        lbAvailableFields.Items.Add(fieldItem)
                                        ' select the first field in the field list
                                        If Not firstRemovedField Then
                                            firstRemovedField = True
                                            lbAvailableFields.SelectedItem = Nothing
                                            lbAvailableFields.SelectedItem = fieldItem
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' next node selection logic:
                        ' if next node is an option, select it; otherwise, select any prior node
                        If IsNothing(node.NextNode) Then
                            nodeToBeSelected = node.PrevNode
                        Else
                            nodeToBeSelected = node.NextNode
                        End If

                        ' The recorded timestamp field is identified by field name and alias
                        ' together. Removing it clears the record so another timestamp field can
                        ' be added.
                        If Me._timestampCount > 0 AndAlso _
                        (node.Text = _timestampFieldName And _
                        node.Tag = _timestampAliasName) Then
                            _timestampCount = 0
                            _timestampFieldName = ""
                            _timestampAliasName = ""
                        End If

                        ' TreeNodeCollection.Remove takes the node out of its own parent, so
                        ' calling it on the root collection removes this field from its alias
                        ' node.
                        tvSelectedFields.Nodes.Remove(node)
                    End If
                End If
            Next

            ' update the selected nodes collection so remaining
            ' nodes are not re-processed
            nodes = System.Array.CreateInstance(GetType(TreeNode), tvSelectedFields.SelectedNodes.Count)
            tvSelectedFields.SelectedNodes.CopyTo(nodes)

            tvSelectedFields.SelectedNode = nodeToBeSelected

            ' Runs after all removals, so any alias left with no fields is dropped from Selected
            ' Fields in one pass.
            CleanoutSelectedTablesWithoutFields()
            tvSelectedFields.Select()


        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub lbAvailableFields_DoubleClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles lbAvailableFields.DoubleClick
        btnAdd.PerformClick()
        lbAvailableFields.Select()
    End Sub

    Private Sub SelectSubtree(ByRef parentNode As TreeNode, ByVal selectIt As Boolean)
        'selected all the subnodes of a given parent node.
        'Selecting the parent node implies selecting all the children
        'Deselecting a parent node implies deseting the selected
        'children.
        If selectIt Then
            'add the parent node if it is currently not selected.
            If (tvSelectedFields.SelectedNodes.IndexOf(parentNode) < 0) Then
                tvSelectedFields.SelectedNodes.Add(parentNode)
            End If
        Else
            'If we want to deselect the row then make sure that the 
            'the parent node isn't selected.
            If (tvSelectedFields.SelectedNodes.IndexOf(parentNode) >= 0) Then
                tvSelectedFields.SelectedNodes.Remove(parentNode)
            End If
        End If


        If IsNothing(parentNode.Nodes) Then
            'There are no children nodes.
            Exit Sub
        End If

        For Each childNode As TreeNode In parentNode.Nodes
            'if we are selecting the nodes..
            If selectIt Then
                'Add all the children subnodes that are not already selected.
                If (tvSelectedFields.SelectedNodes.IndexOf(childNode) < 0) Then
                    tvSelectedFields.SelectedNodes.Add(childNode)
                End If
            Else
                'If deselecting the node then if the subnode is selected then remove it.
                If (tvSelectedFields.SelectedNodes.IndexOf(childNode) >= 0) Then
                    tvSelectedFields.SelectedNodes.Remove(childNode)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Only non-root nodes trigger a removal on double click.
    ''' </summary>
    Private Sub tvSelectedFields_DoubleClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles tvSelectedFields.DoubleClick

        If Not IsNothing(tvSelectedFields.SelectedNode) AndAlso _
        Not IsNothing(tvSelectedFields.SelectedNode.Parent) Then

            btnRemove.PerformClick()

            tvSelectedFields.Select()
        End If
    End Sub

    Private Sub tvAvailableTables_DoubleClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles tvAvailableTables.DoubleClick

        ' Only table or alias nodes add all their fields. A root is ignored.
        If Not IsNothing(tvAvailableTables.SelectedNode) AndAlso _
        Not IsNothing(tvAvailableTables.SelectedNode.Parent) Then

            'Note that the number of fields that have been added because of this
            'double click are 1 less for the first time than the subsequent table 
            'selections.  This is purposefulbut confusing code.
            lbAvailableFields.SuspendLayout()
            tvSelectedFields.SuspendLayout()

            ' btnAdd_Click removes each added item from the list, so the item that was next moves
            ' up to index _fieldsToSkip. For example, with 3 fields and none rejected, index 0 is
            ' added three times while the list shrinks 3 → 2 → 1 → 0.
            _fieldsToSkip = 0
            Do While lbAvailableFields.Items.Count > _fieldsToSkip

                ' Items before index _fieldsToSkip are ones btnAdd_Click refused and counted.
                ' Selecting at _fieldsToSkip steps past them.
                lbAvailableFields.SelectedIndex = _fieldsToSkip
                btnAdd.PerformClick()
            Loop

            tvSelectedFields.ResumeLayout()
            lbAvailableFields.ResumeLayout()


            'Find the node that was selected to be added and select it.
            Dim addedAlias As String = GetCurrentAliasName()
            Dim possibleNode As TreeNode
            If IsAliasAView(addedAlias) Then
                possibleNode = _selectedViews
            Else
                possibleNode = _selectedTables
            End If

            Dim addedSelectedAliasNode As TreeNode = Nothing
            For Each child As TreeNode In possibleNode.Nodes
                If child.Text = addedAlias Then
                    tvSelectedFields.SelectedNode = child
                    Exit For
                End If
            Next

            tvAvailableTables.Select()
        End If
    End Sub


#Region "Alias Handlers"

    ''' <summary>
    ''' SortedList.Add throws on a duplicate key, so alias texts must be unique across the Tables
    ''' and Views roots together.
    ''' </summary>
    Private Function GetAliasList() As IDictionary
        Dim list As IDictionary = New SortedList

        Dim node As TreeNode
        For Each node In Me._availableTables.Nodes
            list.Add(node.Text, node.Tag.ToString)
        Next

        For Each node In Me._availableViews.Nodes
            list.Add(node.Text, node.Tag.ToString)
        Next

        Return list
    End Function

    Private Sub btnNewAlias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnNewAlias.Click

        Dim currentTable As String = GetCurrentTableName()
        If currentTable = "" Then
            MessageBox.Show("Please select a table or view that you would like to create an alias" & _
            " for.  An alias will allow you to join a table with itself by creating multiple" & _
            " instances of the table, each with a unique alias.", "Table Needed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim list As IDictionary = GetAliasList()

        Dim queryAliasDialogInfo As New QueryAliasDialogInfo(Me._tableInfo.TableName, _
        currentTable, list)

        Dim queryAliasDialog As New QueryTableAliasDialog(queryAliasDialogInfo)

        queryAliasDialog.ShowDialog()

        ' SelectedNode is a table or alias node here, because roots have no Tag and were turned
        ' away above. Its Parent is therefore a root, and the new alias lands under the same root.
        If queryAliasDialog.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim node As New TreeNode(queryAliasDialogInfo.AliasName)
            ' The Tag holds the underlying table so the new alias resolves to it in
            ' GetCurrentTableName and GetTableFromAlias.
            node.Tag = currentTable
            Me.tvAvailableTables.SelectedNode.Parent.Nodes.Add(node)
            tvAvailableTables.SelectedNode = node
            node.Expand()

        End If
        lbAvailableFields.Focus()
    End Sub

    Private Sub btnDeleteAlias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDeleteAlias.Click

        Dim currentAliasName As String = GetCurrentAliasName()
        Dim CurrentTableName As String = GetCurrentTableName()
        If IsNothing(CurrentTableName) Then
            Exit Sub
        End If
        ' A node whose text equals its table name is the table itself, not an alias, and is never
        ' deleted here.
        If CurrentTableName = "" Then
            Exit Sub
        ElseIf CurrentTableName = currentAliasName Then
            'We can't delete the original table.  Only delete secondary (aliased) tables
            'The original table/view will disappear when the user interface is closed down
            Exit Sub
        End If

        If MessageBox.Show("Delete the alias " & currentAliasName & " from this " & _
        "query?  Doing so will remove any of that aliases selected fields.", "Delete Alias Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> DialogResult.OK Then
            Exit Sub
        End If

        If Not IsNothing(tvAvailableTables.SelectedNode) Then
            tvAvailableTables.SelectedNode.Remove()

            Dim node As TreeNode
            Dim allNodes As TreeNodeCollection
            Dim targetNode As TreeNode = Nothing

            allNodes = _selectedTables.Nodes
            For Each node In allNodes
                If node.Text = currentAliasName Then
                    targetNode = node
                    Exit For
                End If
            Next

            If IsNothing(targetNode) Then
                allNodes = _selectedViews.Nodes
                For Each node In allNodes
                    If node.Text = currentAliasName Then
                        targetNode = node
                        Exit For
                    End If
                Next
            End If

            If Not IsNothing(targetNode) Then
                For Each fieldNode As TreeNode In targetNode.Nodes
                    RemoveNodeFromWHEREClause(fieldNode)
                Next
                targetNode.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only aliases under the Tables root are checked. A table that is already linked skips the
    ''' IsTableValid check.
    ''' </summary>
    Private Function ValidateTables() As Boolean
        Dim aliasName As String = ""
        Dim table As String = ""
        Dim allNodes As TreeNodeCollection
        Dim node As TreeNode

        allNodes = _selectedTables.Nodes
        For Each node In allNodes
            aliasName = node.Text
            table = GetTableFromAlias(aliasName)
            If Not TableSchemaManager.IsValidTableName(table) Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                MessageBox.Show("Unable to save changes because table name (" & table & _
                ") is not valid for GalvaVik Designer.", "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Dim errString As String = ""
            If Not TabUtils.IsTableAlreadyLinked(table, _tableInfo.ConnectionName) AndAlso _
            Not ApplicationFunctions.IsTableValid(table, _tableInfo.ConnectionName, errString) Then
                MessageBox.Show(errString, "Invalid Table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnOk.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            If Not ValidateTables() Then
                ' btnOk's DialogResult closes the form after Click, so setting None here keeps the
                ' dialog open.
                Me.DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If

            'In the tableinfo, get all the Columns in the _tableInfo
            Dim availableColumns() As ColumnDefinition
            Dim availableField As ColumnDefinition

            Dim tableSchema As XmlTableDefinition = _tableInfo.CurrentlyLinkedTableDefintion
            Dim schemaSchema As XmlTableDefinition = _tableInfo.TableDefintionAccordingToSchema
            If schemaSchema Is Nothing Then
                schemaSchema = tableSchema
            End If

            Dim schemaFields() As ColumnDefinition = tableSchema.GetColumns

            availableColumns = schemaSchema.GetColumns

            ' Make sure the XmlTableDefinition has a field alias entry. 
            If tableSchema.GetQueryDefinition() = "" Then
                _currentQueryDef.AddTableAlias(tableSchema.TableName, tableSchema.TableName)

                ' Transform the Query Definition to String and save it.
                tableSchema.SetQueryDefinition(TableDefinitionRoutines.GetXmlStrFromQueryDefinition(_currentQueryDef))
            End If

            availableColumns = tableSchema.GetColumns
            ' Columns of the linked definition that no longer appear in Selected Fields, matched
            ' by alias and display name, are deleted.
            For Each availableField In availableColumns
                If Not IsFieldSelected(availableField.TableAliasName, availableField.DisplayName) Then
                    tableSchema.DeleteColumn(availableField.InternalName)
                End If
            Next

            'Remove all the Aliases from the Currently selected table that might 
            'be included in the schema that are in the database.  The schema 
            'only contains the original table, but the currently linked may 
            'also contain aliases that are not pertinant to this definition.
            Dim q As QueryDefinition = _
            TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(_tableInfo.CurrentlyLinkedTableDefintion.GetQueryDefinition())
            Dim toberemoved As IDictionary = q.GetAllTableAliases()
            Dim de As DictionaryEntry
            ' Every stored alias except the table's own is removed before the loops below add back
            ' only those left in the tree. An alias deleted in the dialog therefore does not
            ' remain.
            For Each de In toberemoved
                If de.Key.ToString() <> _tableInfo.TableName Then
                    _currentQueryDef.RemoveTableAlias(de.Key.ToString())
                End If
            Next

            ' Now I need to set the querySchema to match the QueryDef
            Dim selectedNodes As TreeNodeCollection
            Dim selectedNode As TreeNode
            Dim aliasName As String
            Dim table As String

            Dim bAlreadyReported As Boolean = False

            selectedNodes = _selectedTables.Nodes
            For Each selectedNode In selectedNodes
                aliasName = selectedNode.Text
                table = GetTableFromAlias(aliasName)
                If Not TableSchemaManager.IsValidTableName(table) Then
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    MessageBox.Show("Unable to save changes because table name (" & table & _
                    ") is not valid for GalvaVik Designer.", "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Each alias is added to the query definition and its fields are added as virtual
                ' columns of the linked table definition.
                _currentQueryDef.AddTableAlias(aliasName, table)
                UpdateColumnsForAlias(tableSchema, selectedNode.Nodes, aliasName, table)
            Next

            selectedNodes = _selectedViews.Nodes
            For Each selectedNode In selectedNodes
                aliasName = selectedNode.Text
                table = GetTableFromAlias(aliasName)
                _currentQueryDef.AddTableAlias(aliasName, table)
                UpdateColumnsForAlias(tableSchema, selectedNode.Nodes, aliasName, table)
            Next

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

    Private Sub btnHelp_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnHelp.Click

        HelpMenuHandler.ShowHelp(Me, "QuerySelectFieldsDialog")
    End Sub

    ''' <summary>
    ''' Insert adds the selected fields, just as the Add button does.
    ''' </summary>
    Private Sub lbAvailableFields_KeyDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbAvailableFields.KeyDown

        If e.KeyCode = Keys.Insert Then
            btnAdd.PerformClick()
            e.Handled = True
        End If
    End Sub

    Private Sub SelectAllListItems(ByRef list As ListBox)
        For Each item As ListItem In list.Items
            item.Selected = True
        Next
    End Sub

    Private Sub tvAvailableTables_KeyDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvAvailableTables.KeyDown
        If e.KeyCode = Keys.Insert Then
            ' The handler does not read its arguments, so Nothing is passed for both.
            tvAvailableTables_DoubleClick(Nothing, Nothing)
            tvAvailableTables.Select()
            e.Handled = True
        End If
    End Sub

    Private Sub tvSelectedFields_KeyDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvSelectedFields.KeyDown
        ' Delete removes the selected fields, just as the Remove button does.
        If e.KeyCode = Keys.Delete Then
            btnRemove.PerformClick()
            e.Handled = True
        End If
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub
End Class
End Namespace
