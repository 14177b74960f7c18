' Collects virtual primary keys and virtual foreign keys for the tables chosen in Step3 of the
' wizard, and shows them in two checkable trees laid out as connection node, then table node, then
' column node. OnShowStep compares Step3's table list with the tables already processed and
' removes any table that is gone, along with its nodes and keys. InitializeTreeViews then resolves
' table definitions for the remaining tables and gives them to a DatabaseTuningThread, which fills
' the trees; HandleBuildTreeThreadDoneEvent uses Invoke to finish the trees on the UI thread. The
' Add buttons open dialogs and insert nodes through AddKeyNodeToTree, and checking a node applies
' the key to its ColumnDefinition in the AfterCheck handlers. CheckIfAbleToLinkTable guards each
' add and each check, so one table name is never linked from two different databases or servers.
' Shared helpers build candidate key names and table names from naming conventions.
#Region "Imports statements"

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.TableProperties.TabUtils
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Configuration
Imports BaseClasses.Data.DataTypes
Imports System.Data.OleDb
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Designer.Logging.Tracking
Imports GalvaVik.Designer.ApplicationFunctions
Imports System.Runtime.InteropServices

#End Region

Namespace DesignerUI

    ''' <summary>
    ''' Wizard step whose Hashtable state is keyed case-insensitively by table unique name, or by
    ''' column keys derived from it, so lookups ignore letter case even where some string
    ''' comparisons below do not.
    ''' </summary>
    Friend Class DatabaseTuningStep

        ''' <summary>
        ''' Set in InitializeTreeViews to the worker thread of the most recent DatabaseTuningThread;
        ''' as a Shared field it is overwritten by each new build, whichever instance starts it.
        ''' </summary>
        Public Shared Thread As Threading.Thread

        ''' <summary>
        ''' Maps table name to the TableToManage of every Step3 table already fed into the trees;
        ''' OnShowStep compares it with Step3's list to decide whether to rebuild, and
        ''' CheckIfAbleToLinkTable reads the connection of each entry.
        ''' </summary>
        Private _selectedTableToSuggest As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        ''' <summary>
        ''' Keys come from GetColumnDefinitionHashkey ("Table[.]Column") and values are the checked
        ''' ColumnDefinition objects; OnShowStep drops entries by their "Table[.]" prefix.
        ''' </summary>
        Private _selectedVPKeys As New Hashtable(StringComparer.InvariantCultureIgnoreCase) ' List of Virtual Primary Keys
        ''' <summary>
        ''' Keys have the form "Table[.]Column-&gt;ParentTable[.]ParentColumn" and values are
        ''' VFKtoPKPair objects; OnShowStep removes an entry when the table on either side of the
        ''' arrow leaves the selection.
        ''' </summary>
        Private _selectedVFKeys As New Hashtable(StringComparer.InvariantCultureIgnoreCase) ' List of Virtual Foreign Keys
        ''' <summary>
        ''' Cache from table name to XmlTableDefinition, filled by both Add buttons and by
        ''' InitializeTreeViews; the same instance is passed to the foreign key dialog and to
        ''' DatabaseTuningThread, which is why InitializeTreeViews locks it.
        ''' </summary>
        Private _tableDefinitionMap As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

        ''' <summary>
        ''' Nodes created through the Add buttons, kept whether or not they are still checked;
        ''' HaveAddedNewVirtualKey and GetNewlyAddedVirtualKeyTablesToManage read these lists
        ''' through appwiz.Step4.
        ''' </summary>
        Friend _newlyAddedVFK As New ArrayList
        Friend _newlyAddedVPK As New ArrayList

        ''' <summary>
        ''' Assigned from Me.Wizard in the constructor and again in every OnShowStep; the accessors
        ''' below check it for Nothing before using it.
        ''' </summary>
        Private appwiz As AppWizard

        ' List of tables that need to replace the physical key with the virtual primary keys
        Friend tablesNeedToReplaceVirtualKeys As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

#Region "Accessors"

        Friend ReadOnly Property TableMap() As Hashtable
            Get
                ' Hashtable.Clone is shallow: callers get their own map, so adding or removing
                ' entries does not touch this step, but the XmlTableDefinition objects inside are
                ' shared.
                Return _tableDefinitionMap.Clone()
            End Get
        End Property

        Friend ReadOnly Property VPKTreeView() As TreeView
            Get
                Return trvVPK
            End Get
        End Property

        Friend ReadOnly Property VFKTreeView() As TreeView
            Get
                Return trvVFK
            End Get
        End Property

        Friend ReadOnly Property SelectedVPKeys() As Hashtable
            Get
                ' Unlike TableMap, this returns the live table, so changes made by a caller change
                ' this step's selection state directly.
                Return _selectedVPKeys
            End Get
        End Property

        Friend ReadOnly Property SelectedVFKeys() As Hashtable
            Get
                Return _selectedVFKeys
            End Get
        End Property

        Friend ReadOnly Property SelectedTableToSuggest() As Hashtable
            Get
                Return _selectedTableToSuggest
            End Get
        End Property

        ''' <summary>
        ''' True only while at least one node added through an Add button is still checked; nodes
        ''' that were added and then unchecked do not count, and the answer is False before appwiz
        ''' is set.
        ''' </summary>
        Friend ReadOnly Property HaveAddedNewVirtualKey() As Boolean
            Get

                If appwiz Is Nothing Then
                    Return False
                End If

                ' The lists are read through appwiz.Step4 rather than through this instance's own
                ' fields.
                For Each node As TreeNode In appwiz.Step4._newlyAddedVPK
                    If node.Checked Then
                        Return True
                    End If
                Next

                For Each node As TreeNode In appwiz.Step4._newlyAddedVFK
                    If node.Checked Then
                        Return True
                    End If
                Next

                Return False

            End Get

        End Property

        ''' <summary>
        ''' Builds TableToManage entries for every table on each connection that owns a newly added
        ''' key node, checked or not, so the result covers the whole database rather than only the
        ''' keyed tables; it is empty when appwiz is Nothing.
        ''' </summary>
        Friend Function GetNewlyAddedVirtualKeyTablesToManage() As ArrayList
            Dim map As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

            Dim result As New ArrayList()
            Dim connectionsList As New List(Of DatabaseConnection)
            Dim newlyAddedKeysList As New ArrayList()
            Dim connectionNode As TreeNode

            If Not (appwiz Is Nothing) Then

                newlyAddedKeysList.AddRange(appwiz.Step4._newlyAddedVPK)
                newlyAddedKeysList.AddRange(appwiz.Step4._newlyAddedVFK)

                For Each node As TreeNode In newlyAddedKeysList

                    ' Key nodes sit two levels below their connection node (column, then table,
                    ' then connection, as AddKeyNodeToTree and GetConnectionNode build them), so
                    ' the grandparent's Tag holds the DatabaseConnection.
                    connectionNode = DirectCast(node.Parent.Parent, TreeNode)
                    Dim connection As DatabaseConnection = CType(connectionNode.Tag, DatabaseConnection)

                    ' connectionsList makes each connection queried only once, however many added
                    ' keys belong to it; two nodes under one connection give its tables once.
                    If Not connectionsList.Contains(connection) Then
                        connectionsList.Add(connection)
                        ' Every row of the schema table becomes a TableToManage with
                        ' MigrationAction.Automatic, built from the TABLE_NAME column used as the
                        ' table unique name.
                        Dim tables As DataTable = SchemaLookup.GetTables(connection, True)

                        For Each table As DataRow In tables.Rows
                            Dim tableUniqueName As String = table("TABLE_NAME").ToString()
                            Dim tableName As String = TableNamingManager.GetServerNameFromTableUniqueName(tableUniqueName)
                            Dim databaseName As String = TableNamingManager.GetDatabaseNameFromTableUniqueName(tableUniqueName)
                            Dim serverType As DatabaseConnection.ServerType = TableNamingManager.GetServerTypeFromTableUniqueName(tableUniqueName)
                            Dim newTableToManage As New TableToManage(tableUniqueName, connection, TableSchemaManager.MigrationAction.Automatic, True)
                            result.Add(newTableToManage)

                        Next

                    End If

                Next

            End If

            Return result

        End Function

#End Region

#Region "Data Members"

        ''' <summary>
        ''' Lowercase name suffixes tried in this order by FindPossibleRelatedKeyName and
        ''' FindPossibleRelatedTableName; ParseName also skips any word that equals one of them.
        ''' </summary>
        Friend Shared keys() As String = New String() {"id", "num", "number", "numbers", "_no"}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' appwiz is taken from Me.Wizard here; OnShowStep assigns it again each time the step is
        ''' shown.
        ''' </summary>
        Friend Sub New(ByVal isEditMode As Boolean)
            InitializeComponent()

            Me.IsEditMode = isEditMode
            appwiz = DirectCast(Me.Wizard, AppWizard)

        End Sub

#End Region

        ''' <summary>
        ''' Set by OnShowStep when Step3's table list no longer matches _selectedTableToSuggest, and
        ''' cleared at the end of the same call.
        ''' </summary>
        Dim _needToRefresh As Boolean = False
        Const TABLES As String = "Tables"
        Const VIEWS As String = "Views"
        Const QUERIES As String = "Custom Queries"
        ''' <summary>
        ''' Text of the placeholder root node; it is found by case-insensitive text and removed as
        ''' soon as a real connection node appears.
        ''' </summary>
        Friend Const NO_SUGGESTION_STR As String = "No suggestions identified"
        ''' <summary>
        ''' Suffix added to the text of checked VPK column nodes while two or more columns of one
        ''' table are checked; see ModifyTrailingCompositeKeyWord.
        ''' </summary>
        Friend Const COMPOSITE As String = "(Composite Keys)"
        ''' <summary>
        ''' Joins table and column in hash keys; OnShowStep removes keys by the prefix "Table[.]",
        ''' so a table name is only matched when it is followed by this exact marker.
        ''' </summary>
        Friend Const SEPERATOR As String = "[.]"

        ''' <summary>
        ''' Table name mapped to the definition of each table that currently has a checked key;
        ''' CheckIfAbleToLinkTable uses it to reject the same name from another database or server.
        ''' </summary>
        Private _uniqueTables As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        ''' <summary>
        ''' Track whether the placeholder has been removed since InitializeTreeViews last added it,
        ''' so HandleBuildTreeThreadDoneEvent stops searching for it once it is gone.
        ''' </summary>
        Private foundVPK As Boolean
        Private foundVFK As Boolean


        ''' <summary>
        ''' Win32 SendMessage overloads for tree-view messages; HideTreeNodeCheckBox uses the IntPtr
        ''' overload to pass a marshalled TVITEM.
        ''' </summary>
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TVITEM) As Integer
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TVHITTESTINFO) As Integer
        Private Const TV_FIRST As Int32 = &H1100
        Private Const TVM_SETIMAGELIST As Int32 = (TV_FIRST + 9)
        Private Const TVM_GETITEM As Int32 = (TV_FIRST + 12)
        Private Const TVM_SETITEM As Int32 = (TV_FIRST + 13)

        ''' <summary>
        ''' 4352 equals &amp;H1100, so this value is TV_FIRST + 17, written in decimal.
        ''' </summary>
        Private Const TVM_HITTEST As Int32 = (4352 + 17)

        Private Const TVSIL_STATE As Int32 = 2
        Private Const TVIF_STATE As Int32 = &H8
        Private Const TVIF_HANDLE As Int32 = &H10
        ''' <summary>
        ''' State-image bits of a tree item; setting them to zero with TVM_SETITEM removes that
        ''' item's check box image.
        ''' </summary>
        Friend Const TVIS_STATEIMAGEMASK As Int32 = &HF000

        ''' <summary>
        ''' Sequential layout that Marshal.StructureToPtr copies for TVM_SETITEM;
        ''' HideTreeNodeCheckBox sets only mask, hItem, state and stateMask and leaves the rest
        ''' zero.
        ''' </summary>
        Private Structure TVITEM
            Dim mask As Int32
            Dim hItem As IntPtr
            Dim state As Int32
            Dim stateMask As Int32
            Dim pszText As Int32
            Dim cchTextMax As Int32
            Dim iImage As Int32
            Dim iSelectedImage As Int32
            Dim cChildren As Int32
            Dim lParam As Int32
        End Structure

        Private Structure POINTAPI
            Dim x As Int32
            Dim y As Int32
        End Structure

        Private Structure TVHITTESTINFO
            Dim pt As POINTAPI
            Dim flags As Int32
            Dim hItem As IntPtr
        End Structure

        Friend Const TVHT_ONITEMSTATEICON As Int32 = 64

        ''' <summary>
        ''' Location string passed to every SaveTrack call in this step.
        ''' </summary>
        Private Shared myLocation As String = "DatabaseTuningStep"

        ''' <summary>
        ''' The first suffix in keys that the lowercased name ends with feeds ParseName with that
        ''' suffix; with no match ParseName is skipped. "id" and the lowercased full name are then
        ''' always added, so even a name like "Amount" yields "id" and "amount".
        ''' </summary>
        Friend Shared Function FindPossibleRelatedKeyName(ByVal name As String) As ArrayList
            Dim possibleKeys As New ArrayList
            For Each key As String In keys
                ' Exit For keeps only the first match, so a name ending in "id" never also tries
                ' "_no".
                If InvariantLCase(name).EndsWith(key) Then
                    ParseName(name, key, possibleKeys)
                    Exit For
                End If
            Next
            possibleKeys.Add("id")
            If Not possibleKeys.Contains(InvariantLCase(name)) Then
                possibleKeys.Add(InvariantLCase(name))
            End If
            Return possibleKeys
        End Function

        ''' <summary>
        ''' Candidates always come from ParseName with an empty key, which for each non-suffix word
        ''' adds the word and its ParsePlural form; for a word "Order" that is "Order" and "Orders".
        ''' The loop only requires the name to be longer than a matching suffix.
        ''' </summary>
        Friend Shared Function FindPossibleRelatedTableName(ByVal name As String) As ArrayList
            Dim possibleTables As New ArrayList
            For Each key As String In keys
                If InvariantLCase(name).EndsWith(key) AndAlso _
                    name.Length > key.Length Then
                    ParseName(name, "", possibleTables)
                    Exit For
                End If
            Next
            If possibleTables.Count = 0 Then
                ParseName(name, "", possibleTables)
            End If
            Return possibleTables
        End Function

        ''' <summary>
        ''' Switches between singular and plural forms, whichever the name is: "Categories" gives
        ''' "Category", "Category" gives "Categories", "Class" gives "Classes", "Classes" gives
        ''' "Class", "Status" gives "Statuses" and "Customer" gives "Customers".
        ''' </summary>
        Friend Shared Function ParsePlural(ByVal name As String) As String
            Dim singular As String = name.Trim
            ' Tests run against the lowercased name but keep the original letters, so "CATEGORY"
            ' becomes "CATEGORies".
            If InvariantLCase(name).EndsWith("ies") Then
                singular = name.Substring(0, name.Length - 3) & "y"
            ElseIf InvariantLCase(name).EndsWith("y") Then
                singular = name.Substring(0, name.Length - 1) & "ies"
            ElseIf InvariantLCase(name).EndsWith("ss") Then
                singular = name & "es"
            ElseIf InvariantLCase(name).EndsWith("sses") Then
                singular = name.Substring(0, name.Length - 2)
            ElseIf InvariantLCase(name).EndsWith("s") Then
                ' A name ending in "s" whose letter before the final "s" is e, i, o or u, checked
                ' by LastIndexOf position, takes "es"; for "Status", "u" sits at index 4 = 6 - 2.
                If InvariantLCase(name).LastIndexOf("a") = name.Length - 1 OrElse _
                    InvariantLCase(name).LastIndexOf("e") = name.Length - 2 OrElse _
                    InvariantLCase(name).LastIndexOf("i") = name.Length - 2 OrElse _
                    InvariantLCase(name).LastIndexOf("o") = name.Length - 2 OrElse _
                    InvariantLCase(name).LastIndexOf("u") = name.Length - 2 Then
                    singular = name & "es"
                Else
                    singular &= "s"
                End If
            Else
                singular &= "s"
            End If
            Return singular
        End Function

        ''' <summary>
        ''' Appends candidates to the list passed in and returns that same list; each word of the UI
        ''' form of the name, split on spaces, is handled separately.
        ''' </summary>
        Friend Shared Function ParseName(ByVal name As String, ByVal key As String, ByRef list As ArrayList) As ArrayList
            Dim keyArray As New ArrayList(keys)
            Dim plural As String
            Dim uiName As String = CommonUtils.ConvertDBNameToUIName(name, True)

            For Each conv As String In uiName.Split(New Char() {" "c})

                ' Words that are themselves suffixes from keys, or whose forms are already in the
                ' list, are skipped; ArrayList.Contains compares case-sensitively.
                If keyArray.Contains(InvariantLCase(conv)) OrElse _
                    list.Contains(InvariantLCase(conv) & key) OrElse _
                    list.Contains(conv) Then

                Else
                    plural = ParsePlural(conv)
                    If InvariantLCase(conv) = plural Then
                        If key = "" Then
                            list.Add(plural)
                        Else
                            list.Add(plural & key)
                            list.Add(plural & " " & key)
                        End If
                    Else
                        ' For a word "Customer" and key "id" this adds "Customerid", "Customer
                        ' id", "Customersid" and "Customers id"; with an empty key it adds just
                        ' "Customer" and "Customers".
                        If key = "" Then
                            list.Add(conv)
                            list.Add(plural)
                        Else
                            list.Add(conv & key)
                            list.Add(conv & " " & key)
                            list.Add(plural & key)
                            list.Add(plural & " " & key)
                        End If
                    End If
                End If

            Next
            Return list
        End Function

        ''' <summary>
        ''' GUID columns qualify unless ignoreType is set, even when already primary or foreign
        ''' keys. Otherwise the uppercased display name must end in ID, NUM, NUMBER, NUMBERS or _NO,
        ''' and the column must be neither a primary key nor carry a foreign key. "OrderNumber"
        ''' qualifies; "Paid" also qualifies, through its "ID" ending.
        ''' </summary>
        Friend Shared Function IsAPossibleVirtualKey(ByVal coldef As ColumnDefinition, Optional ByVal ignoreType As Boolean = False) As Boolean
            Dim displayName As String = InvariantUCase(coldef.DisplayName)
            ' Needs coldef.TableDef and its Connection to be set, because the server type picks
            ' the OleDb type mapping.
            Dim oledbtype As System.Data.OleDb.OleDbType = DbTypeToOleDbType(coldef.DatabaseType, coldef.TableDef.Connection.TypeOfServer)
            If Not ignoreType AndAlso oledbtype = System.Data.OleDb.OleDbType.Guid Then
                Return True
            End If
            If displayName.EndsWith("ID") AndAlso Not coldef.PrimaryKey AndAlso coldef.ForeignKeyColumn = "" Then
                Return True
            ElseIf (displayName.EndsWith("NUM") OrElse _
                displayName.EndsWith("NUMBER") OrElse _
                displayName.EndsWith("NUMBERS") OrElse _
                displayName.EndsWith("_NO")) AndAlso _
                Not coldef.PrimaryKey AndAlso coldef.ForeignKeyColumn = "" Then
                Return True
            End If
            Return False
        End Function

#Region "VFK Treeview"

        ''' <summary>
        ''' On OK the dialog gives one connection, a target (referencing) table and field and a
        ''' parent (referenced) table and field. Both definitions are resolved and checked before
        ''' any node is created. An Abort result shows the multiple-database licence message
        ''' instead.
        ''' </summary>
        Private Sub BtnAddVFK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddVFK.Click

            SaveTrack(myLocation, "AddVFK", "Clicked")

            Dim connectionlist() As DatabaseConnection = GetConnectionList()
            Dim dlg As New GalvaVik.DesignerUI.Dialogs.VirtualForeignKeyDialog(appwiz.SchemaMgr, connectionlist, _tableDefinitionMap)
            dlg.ShowDialog()

            If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim conn As DatabaseConnection = DirectCast(DirectCast(dlg.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info, DatabaseConnection)
                Dim targetTableName As String = DirectCast(dlg.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
                Dim targetFieldName As String = DirectCast(dlg.DBFTGroup.cmbField.SelectedItem, RichListItem).Text

                Dim parentTableName As String = DirectCast(dlg.cmbTableName.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                Dim parentFieldName As String = DirectCast(dlg.cmbFieldName.SelectedItem, System.Web.UI.WebControls.ListItem).Text

                ' Target lookup order: this step's cache, then the schema manager's currently
                ' linked definition, then a fresh GetTableDefinition; the result is cached under
                ' its table name. Hashtable.Add throws on a key already present.
                Dim targetTableDef As XmlTableDefinition = DirectCast(_tableDefinitionMap(targetTableName), XmlTableDefinition)
                If targetTableDef Is Nothing Then
                    targetTableDef = appwiz.SchemaMgr.GetCurrentlyLinkedTableDefinition(targetTableName)
                    If targetTableDef Is Nothing Then
                        targetTableDef = GetTableDefinition(targetTableName, conn, True)
                    End If
                    _tableDefinitionMap.Add(GetTableDefinitionHashkey(targetTableDef), targetTableDef)
                End If

                Dim errorMsg As String
                errorMsg = CheckIfAbleToLinkTable(targetTableDef)
                If errorMsg IsNot Nothing Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMsg)
                    MessageBox.Show(errorMsg, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' The parent table is looked up in the cache and otherwise loaded through the same
                ' connection as the target, because the dialog supplies a single connection for
                ' both sides.
                Dim parentTableDef As XmlTableDefinition = DirectCast(_tableDefinitionMap(parentTableName), XmlTableDefinition)
                If parentTableDef Is Nothing Then
                    parentTableDef = GetTableDefinition(parentTableName, conn, True)
                    _tableDefinitionMap.Add(GetTableDefinitionHashkey(parentTableDef), parentTableDef)
                End If

                errorMsg = CheckIfAbleToLinkTable(parentTableDef)
                If errorMsg IsNot Nothing Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMsg)
                    MessageBox.Show(errorMsg, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' The first column is the foreign key side and the second the column it points to;
                ' the node's display text reads "Field -> ParentTable.ParentColumn".
                Dim addedNode As TreeNode = AddKeyNodeToTree(trvVFK, targetTableDef.GetColumnByAnyName(targetFieldName), parentTableDef.GetColumnByAnyName(parentFieldName))

                Dim virtualkeypair As VFKtoPKPair = CType(addedNode.Tag, VFKtoPKPair)
                ' FKInfo must be on the pair before Checked is set below, because
                ' trvVFK_AfterCheck reads pair.FKInfo.KeyName when it registers the key.
                Dim keyInfo As New FKInfo
                keyInfo.KeyName = dlg.cmbForeignKeyName.Text
                keyInfo.TargetTableOwner = parentTableDef.Owner
                keyInfo.TargetTableName = parentTableDef.TableName

                keyInfo.ConnectionName = ""
                ' Maps the target field name to the parent column's UniqueName as the single field
                ' of this key.
                keyInfo.TargetUniqueFieldNames.Add(New FKFieldInfo(targetFieldName, parentTableDef.GetColumnByAnyName(parentFieldName).UniqueName, False))
                keyInfo.TableName = targetTableDef.TableName
                virtualkeypair.FKInfo = keyInfo
                ' Setting Checked raises the tree's check events, so trvVFK_AfterCheck runs now,
                ' validates both tables again and records the key in _selectedVFKeys.
                addedNode.Checked = True
                addedNode.TreeView.SelectedNode = addedNode
                addedNode.TreeView.Focus()
                _newlyAddedVFK.Add(addedNode)

                ' Once a real key node exists the placeholder root is removed.
                Dim node As TreeNode = FindNodeByText(trvVFK.Nodes, NO_SUGGESTION_STR)
                If node IsNot Nothing Then trvVFK.Nodes.Remove(node)
                Tracking.SaveTrack(myLocation, "AddVFK", "Added")
            End If

            If dlg.DialogResult = Windows.Forms.DialogResult.Abort Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                Tracking.SaveTrack(myLocation, "AddVFK", "Aborted: MultipleDB not supported")
                Return
            End If

        End Sub

        ' Find a key of virtual foreign key
        Friend Shared Function FindKey(ByVal keysArray() As FKInfo, ByVal name As String) As FKInfo
            ' Case-sensitive exact match on KeyName, returning the first hit; an empty array or no
            ' match gives Nothing. IsKeyNameInUse and GenerateUniqueForeignKeyName inherit this
            ' case sensitivity.
            For Each key As FKInfo In keysArray
                If key.KeyName = name Then
                    Return key
                End If
            Next
            Return Nothing
        End Function

        ' given a key name, check whether it's already in used
        Friend Shared Function IsKeyNameInUse(ByVal keysArray() As FKInfo, ByVal name As String) As Boolean
            Dim return_fkinfo As FKInfo = FindKey(keysArray, name)
            If IsNothing(return_fkinfo) = True Then Return False
            Return True
        End Function

        ' given a key name, check whether it belongs to a primary key
        Private Function IsKeyNameForAPhysicalKey(ByVal keysArray() As FKInfo, ByVal name As String) As Boolean
            ' Only the first key with the name decides: False when it is virtual or when no key
            ' matches, True when it is not virtual.
            For Each key As FKInfo In keysArray
                If key.KeyName = name Then
                    If key.Virtual Then Return False Else Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Root nodes (connection nodes and the placeholder) and untagged nodes cannot be checked;
        ''' table nodes have a parent and a Tag, and rely on InsertNodeToTreeView hiding their check
        ''' box instead.
        ''' </summary>
        Private Sub trvVFK_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trvVFK.BeforeCheck
            Dim vpkTreeNode As TreeNode = e.Node
            If vpkTreeNode.Parent Is Nothing OrElse vpkTreeNode.Tag Is Nothing Then
                e.Cancel = True
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' Runs on user clicks and also when code sets Checked. Setting node.Checked = False after
        ''' a failed check re-enters this handler and runs the removal branch for a key that was
        ''' never registered; Hashtable.Remove ignores absent keys.
        ''' </summary>
        Private Sub trvVFK_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvVFK.AfterCheck
            Dim tree As TreeView = DirectCast(sender, TreeView)
            Dim node As TreeNode = e.Node
            If node.Parent Is Nothing Then Exit Sub
            If node.Tag Is Nothing Then Exit Sub

            Dim pair As VFKtoPKPair = DirectCast(node.Tag, VFKtoPKPair)
            ' For an Orders.CustomerID column pointing at Customers.ID, where those are the stored
            ' table names, the key is "Orders[.]CustomerID->Customers[.]ID".
            Dim hashKey As String = DatabaseTuningStep.GetColumnDefinitionHashkey(pair.ForeignKeyColumn) & "->" & pair.ParentFieldColumn.TableDef.TableName & SEPERATOR & pair.ParentFieldColumn.DisplayName
            If node.Checked Then
                Dim errormessage As String
                ' The parent table is checked and registered in _uniqueTables before the foreign
                ' key table; if the second check fails, the re-entrant uncheck calls
                ' RemoveTableDefFromUniqueList on both tables, which drops each one only if no
                ' other selected key still references it.
                errormessage = CheckIfAbleToLinkTable(pair.ParentFieldColumn.TableDef)
                If errormessage IsNot Nothing Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errormessage)
                    MessageBox.Show(errormessage, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    node.Checked = False
                    Exit Sub
                End If
                If _uniqueTables(pair.ParentFieldColumn.TableDef.TableName) Is Nothing Then
                    _uniqueTables.Add(pair.ParentFieldColumn.TableDef.TableName, pair.ParentFieldColumn.TableDef)
                End If

                errormessage = CheckIfAbleToLinkTable(pair.ForeignKeyColumn.TableDef)
                If errormessage IsNot Nothing Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errormessage)
                    MessageBox.Show(errormessage, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    node.Checked = False
                    Exit Sub
                End If
                If _uniqueTables(pair.ForeignKeyColumn.TableDef.TableName) Is Nothing Then
                    _uniqueTables.Add(pair.ForeignKeyColumn.TableDef.TableName, pair.ForeignKeyColumn.TableDef)
                End If
                If _selectedVFKeys(hashKey) Is Nothing Then _selectedVFKeys.Add(hashKey, pair)

                Dim existingNames As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
                Dim fkColDef As ForeignKey
                ' If the chosen name clashes case-insensitively with an explicit foreign key on
                ' the same table, it is replaced by a generated name such as
                ' "VFK_Orders_CustomerID_1", and by "_2" when that one is taken.
                For Each fkColDef In pair.ForeignKeyColumn.TableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                    If InvariantLCase(fkColDef.Name) = InvariantLCase(pair.FKInfo.KeyName) Then
                        pair.FKInfo.KeyName = GenerateUniqueForeignKeyNameFromFKs(pair.ForeignKeyColumn.TableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit), "VFK_" & pair.ForeignKeyColumn.TableDef.TableName & "_" & pair.ForeignKeyColumn.UniqueName)
                        Exit For
                    End If
                Next

                ' The name is written back to pair.FKInfo above, so the RemoveForeignKey call on
                ' uncheck receives the same name that is registered here as an Implicit foreign
                ' key.
                pair.ForeignKeyColumn.SetForeignKey(pair.FKInfo.KeyName, pair.ParentFieldColumn.TableDef.TableName, pair.ParentFieldColumn.TableDef.Owner, ForeignKey.ForeignKeyType.Implicit, pair.ParentFieldColumn.DisplayName, "")

            Else

                ' The pair leaves _selectedVFKeys before the tables are released, so
                ' RemoveTableDefFromUniqueList no longer counts this key as holding its parent
                ' table.
                _selectedVFKeys.Remove(hashKey)
                RemoveTableDefFromUniqueList(pair.ParentFieldColumn.TableDef)
                RemoveTableDefFromUniqueList(pair.ForeignKeyColumn.TableDef)


                pair.ForeignKeyColumn.RemoveForeignKey(pair.FKInfo.KeyName)

            End If
        End Sub
        ''' <summary>
        ''' Tries prefix_1, prefix_2 and so on, comparing case-insensitively with every name in
        ''' fkList, and returns the first unused one; with prefix_1 and prefix_2 taken the result is
        ''' prefix_3. The loop has no upper bound and ends because the list is finite.
        ''' </summary>
        Private Function GenerateUniqueForeignKeyNameFromFKs(ByVal fkList As ArrayList, ByVal prefix As String) As String
            Dim list_unique_name_not_found As Boolean = False
            Dim index As Integer = 1
            Dim uniqueKeyName As String = prefix & "_" & 99999
            While list_unique_name_not_found = False
                uniqueKeyName = prefix & "_" & index.ToString()
                Dim name_in_use_flag As Boolean = False
                For Each fk As ForeignKey In fkList
                    If InvariantLCase(fk.Name) = InvariantLCase(uniqueKeyName) Then
                        name_in_use_flag = True
                        Exit For
                    End If
                Next

                If name_in_use_flag Then
                    index += 1
                    name_in_use_flag = False
                Else
                    list_unique_name_not_found = True
                    Exit While
                End If
            End While
            Return uniqueKeyName
        End Function
#End Region

        ''' <summary>
        ''' The dialog returns one table and up to four column names; one VPK node is added and
        ''' checked per distinct column, so a composite key appears as several checked siblings
        ''' under one table node. An Abort result shows the multiple-database licence message.
        ''' </summary>
        Private Sub BtnAddVPK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddVPK.Click
            SaveTrack(myLocation, "AddVPK", "Clicked")

            Dim mywizard As DesignerUI.AppWizard = DirectCast(Me.Wizard, AppWizard)
            Dim currentNode As TreeNode = trvVPK.SelectedNode
            Dim connectionlist() As DatabaseConnection = GetConnectionList()

            Dim dlg As VirtualPrimaryKeyDlg
            dlg = New VirtualPrimaryKeyDlg(mywizard.SchemaMgr, connectionlist, Nothing)


            dlg.ShowDialog()

            If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim databasename As String = dlg.DatabaseName.Text
                Dim tablename As String = dlg.TableName
                Dim connection As DatabaseConnection = CType(dlg.DatabaseName.Info, DatabaseConnection)
                ' The cache key is the plain table name, the same key GetTableDefinitionHashkey
                ' gives for a definition.
                Dim tablehashKeySelected As String = GetTableDefinitionHashkey(Nothing, tablename)
                Dim selectedTableDef As XmlTableDefinition = DirectCast(_tableDefinitionMap(tablehashKeySelected), XmlTableDefinition)
                If selectedTableDef Is Nothing Then
                    Dim tsm As TableSchemaManager = mywizard.SchemaMgr.GetTableSchemaManager(connection.DatabaseServer, connection.DatabaseName, tablename, connection)

                    selectedTableDef = mywizard.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)

                    ' The schema-based definition is used only when a TableSchemaManager exists
                    ' and the table is not already linked; in every other case, including an
                    ' already linked table, a definition is loaded with GetTableDefinition.
                    If tsm IsNot Nothing AndAlso selectedTableDef Is Nothing Then
                        selectedTableDef = tsm.TableDefintionAccordingToSchema
                    Else
                        selectedTableDef = GetTableDefinition(tablename, connection, True)
                    End If
                    _tableDefinitionMap.Add(tablehashKeySelected, selectedTableDef)
                End If

                Dim errormessage As String
                errormessage = CheckIfAbleToLinkTable(selectedTableDef)
                If errormessage IsNot Nothing Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errormessage)
                    MessageBox.Show(errormessage, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If selectedTableDef IsNot Nothing Then
                    ' A table that already had a virtual primary key is recorded once, by table
                    ' name, in tablesNeedToReplaceVirtualKeys.
                    If selectedTableDef.HasPrimayKey AndAlso selectedTableDef.IsPrimaryKeyVirtual AndAlso tablesNeedToReplaceVirtualKeys(GetTableDefinitionHashkey(selectedTableDef)) Is Nothing Then
                        tablesNeedToReplaceVirtualKeys.Add(GetTableDefinitionHashkey(selectedTableDef), selectedTableDef)
                    End If
                    Dim pkcoldef As ColumnDefinition = selectedTableDef.GetColumnByAnyName(dlg.FieldName1.Value)
                    Dim addednode As TreeNode = AddKeyNodeToTree(trvVPK, pkcoldef)
                    ' Checking raises trvVPK_AfterCheck, which registers the key and sets the
                    ' column's primary key flags. Only this first node is selected and focused.
                    addednode.Checked = True
                    addednode.TreeView.SelectedNode = addednode
                    addednode.TreeView.Focus()

                    _newlyAddedVPK.Add(addednode)

                    ' Extra columns are added only when their combo's index is above 0 and their
                    ' name differs from every earlier field, so repeating a column creates no
                    ' duplicate node.
                    If dlg.CmbCompositeKeyField2.SelectedIndex > 0 AndAlso dlg.FieldName2.Text <> dlg.FieldName1.Text Then
                        pkcoldef = selectedTableDef.GetColumnByAnyName(dlg.FieldName2.Text)
                        addednode = AddKeyNodeToTree(trvVPK, pkcoldef)
                        addednode.Checked = True
                        _newlyAddedVPK.Add(addednode)
                    End If


                    If dlg.CmbCompositeKeyField3.SelectedIndex > 0 AndAlso dlg.FieldName3.Text <> dlg.FieldName1.Text AndAlso dlg.FieldName3.Text <> dlg.FieldName2.Text Then
                        pkcoldef = selectedTableDef.GetColumnByAnyName(dlg.FieldName3.Text)
                        addednode = AddKeyNodeToTree(trvVPK, pkcoldef)
                        addednode.Checked = True
                        _newlyAddedVPK.Add(addednode)
                    End If

                    If dlg.CmbCompositeKeyField4.SelectedIndex > 0 AndAlso dlg.FieldName4.Text <> dlg.FieldName1.Text AndAlso dlg.FieldName4.Text <> dlg.FieldName2.Text AndAlso dlg.FieldName4.Text <> dlg.FieldName3.Text Then
                        pkcoldef = selectedTableDef.GetColumnByAnyName(dlg.FieldName4.Text)
                        addednode = AddKeyNodeToTree(trvVPK, pkcoldef)
                        addednode.Checked = True
                        _newlyAddedVPK.Add(addednode)
                    End If
                    Dim nodeToRemove As TreeNode = FindNodeByText(trvVPK.Nodes, NO_SUGGESTION_STR)

                    If nodeToRemove IsNot Nothing Then
                        trvVPK.Nodes.Remove(nodeToRemove)
                    End If

                End If
                Tracking.SaveTrack(myLocation, "AddVPK", "Added")
            End If

            If dlg.DialogResult = Windows.Forms.DialogResult.Abort Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                Tracking.SaveTrack(myLocation, "AddVPK", "Aborted: MultipleDB not supported")
                Return
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the table may be linked, or an error message when a table with the
        ''' same name is already linked from another database or server. For example, adding Orders
        ''' from Archive while Orders from Sales is linked gives "Unable to link Archive.Orders
        ''' because Sales.Orders is already linked."
        ''' </summary>
        Private Function CheckIfAbleToLinkTable(ByVal addedTableDef As XmlTableDefinition) As String
            Dim existingTable As TableToManage = DirectCast(_selectedTableToSuggest(addedTableDef.TableName), TableToManage)
            If existingTable Is Nothing Then
                ' This branch runs only for tables not already in _selectedTableToSuggest, and
                ' compares them with the schema manager's currently linked table of the same name;
                ' here and in the next check names are compared case-sensitively.
                Dim LinkedDatabaseTable As XmlTableDefinition = appwiz.SchemaMgr.GetCurrentlyLinkedTableDefinition(addedTableDef.TableName)
                If Not LinkedDatabaseTable Is Nothing Then
                    If LinkedDatabaseTable.Connection.DatabaseName <> addedTableDef.Connection.DatabaseName OrElse _
                            LinkedDatabaseTable.Connection.DatabaseServer <> addedTableDef.Connection.DatabaseServer Then
                        Return "Unable to link " & addedTableDef.Connection.DatabaseName & "." & addedTableDef.TableName & _
                            " because " & LinkedDatabaseTable.Connection.DatabaseName & "." & _
                            LinkedDatabaseTable.TableName & " is already linked."
                    End If
                End If
            End If
            If existingTable IsNot Nothing Then
                If existingTable.Connection.DatabaseName <> addedTableDef.Connection.DatabaseName OrElse _
                        existingTable.Connection.DatabaseServer <> addedTableDef.Connection.DatabaseServer Then
                    Return "Unable to link " & addedTableDef.Connection.DatabaseName & "." & addedTableDef.TableName & _
                        " because " & existingTable.Connection.DatabaseName & "." & _
                        existingTable.TableName & " is already linked."
                End If
            End If

            'also checks whether there is a table with the same name existing?
            Dim existingTableDef As XmlTableDefinition
            ' The last check uses _uniqueTables, the tables holding checked keys, and compares
            ' server and database names case-insensitively.
            existingTableDef = _uniqueTables(addedTableDef.TableName)
            If existingTableDef IsNot Nothing Then
                If InvariantLCase(existingTableDef.Connection.DatabaseServer) <> InvariantLCase(addedTableDef.Connection.DatabaseServer) OrElse _
                        InvariantLCase(existingTableDef.Connection.DatabaseName) <> InvariantLCase(addedTableDef.Connection.DatabaseName) Then
                    Return "Unable to link " & addedTableDef.Connection.DatabaseName & "." & addedTableDef.TableName & _
                        " because " & existingTableDef.Connection.DatabaseName & "." & _
                        existingTableDef.TableName & " is already linked."
                End If
            End If


            Return Nothing
        End Function

        ''' <summary>
        ''' Starts from the connection list stored in the application directory and appends the
        ''' Step2 default connections whose connection string is empty.
        ''' </summary>
        Private Function GetUpdatedConnectionList() As ArrayList
            'updated connection list
            Dim updatedConnection As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory())
            Dim updatedConnectionList As ArrayList = updatedConnection.GetArrayList()

            For Each selectedConnection As DatabaseConnection In appwiz.Step2.DefaultConnections(True)
                If selectedConnection.ConnectionString = "" Then
                    updatedConnectionList.Add(selectedConnection)
                End If
            Next

            Return updatedConnectionList
        End Function

        ''' <summary>
        ''' Step3's checked connections come first; connections from the application directory are
        ''' appended only when their server and database pair, compared case-sensitively, is not
        ''' among them. updated stays Nothing when there is no application directory.
        ''' </summary>
        Private Function GetConnectionList() As DatabaseConnection()
            Dim result As New List(Of DatabaseConnection)()
            Dim connectionlist() As DatabaseConnection = Nothing
            Dim updated() As DatabaseConnection

            connectionlist = Me.appwiz.Step3.DatabaseTableSelection.CheckedDatabaseConnections

            Dim conn As DatabaseConnection
            If SharedUtils.GetApplicationDirectory() <> "" Then
                updated = CType(GetUpdatedConnectionList().ToArray(GetType(DatabaseConnection)), DatabaseConnection())
            End If
            result.AddRange(connectionlist)

            If updated IsNot Nothing Then
                For Each conn In updated
                    Dim found As Boolean = False
                    For Each c As DatabaseConnection In connectionlist
                        If conn.DatabaseServer = c.DatabaseServer AndAlso conn.DatabaseName = c.DatabaseName Then
                            found = True
                            Exit For
                        End If
                    Next
                    If found = False Then
                        result.Add(conn)
                    End If
                Next
            End If
            Return result.ToArray()
        End Function

        ''' <summary>
        ''' Finds or creates the table node, tagged with the table unique name and with its check
        ''' box hidden, under a connection node from GetConnectionNode. Then it finds or creates the
        ''' column node, tagged with the ColumnDefinition for a VPK or a VFKtoPKPair for a VFK.
        ''' </summary>
        Private Function AddKeyNodeToTree(ByVal treeView As TreeView, ByVal coldef As ColumnDefinition, Optional ByVal pointToColumn As ColumnDefinition = Nothing) As TreeNode
            Dim tableNode As TreeNode = FindNodeByTableUniqueName(treeView, coldef.TableDef.TableName)
            Dim serverName As String
            If tableNode Is Nothing Then
                serverName = TableNamingManager.GetTableNameFromTableUniqueName(coldef.TableDef.TableName)
                Dim connectionNode As TreeNode = GetConnectionNode(treeView, coldef.TableDef.Connection, coldef.TableDef.TableName)
                tableNode = InsertNodeToTreeView(connectionNode.Nodes, serverName, treeView, True)
                tableNode.Tag = coldef.TableDef.TableName
            End If

            Dim displayText As String = coldef.DisplayName
            ' For a VFK the text gains the referenced table and column, such as "CustomerID ->
            ' Customers.ID", which keeps each target distinct under one table node.
            If pointToColumn IsNot Nothing Then
                Dim parenttablename As String = TableNamingManager.GetTableNameFromTableUniqueName(pointToColumn.TableDef.TableName)
                displayText &= " -> " & parenttablename & "." & pointToColumn.DisplayName
            End If

            ' An existing child is matched by comparing its Tag's text with the display text; only
            ' a new node gets a Tag assigned here.
            Dim node As TreeNode = FindNodeByTag(tableNode.Nodes, displayText)
            If node Is Nothing Then
                'Addes new node to a tree
                node = InsertNodeToTreeView(tableNode.Nodes, displayText)
                If pointToColumn Is Nothing Then
                    node.Tag = coldef
                Else
                    node.Tag = New VFKtoPKPair(coldef, pointToColumn)
                End If
            End If
            treeView.ExpandAll()
            Return node

        End Function

        ''' <summary>
        ''' Drops a table from _uniqueTables only if the stored entry comes from the same database
        ''' and server. It also requires that no selected VFK uses the table as its parent side and
        ''' that no selected VPK column belongs to it.
        ''' </summary>
        Private Sub RemoveTableDefFromUniqueList(ByVal tabledef As XmlTableDefinition)
            Dim existingTableDef As XmlTableDefinition = _uniqueTables(tabledef.TableName)
            If Not existingTableDef Is Nothing AndAlso existingTableDef.Connection.DatabaseName = tabledef.Connection.DatabaseName AndAlso _
                    existingTableDef.Connection.DatabaseServer = tabledef.Connection.DatabaseServer Then
                Dim removeFlag As Boolean = True
                Dim key As DictionaryEntry
                For Each key In _selectedVFKeys
                    Dim pair As VFKtoPKPair = CType(key.Value, VFKtoPKPair)
                    If InvariantLCase(pair.ParentFieldColumn.TableDef.Connection.DatabaseName) = InvariantLCase(tabledef.Connection.DatabaseName) AndAlso _
                        InvariantLCase(pair.ParentFieldColumn.TableDef.Connection.DatabaseServer) = InvariantLCase(tabledef.Connection.DatabaseServer) AndAlso _
                        InvariantLCase(pair.ParentFieldColumn.TableDef.TableName) = InvariantLCase(tabledef.TableName) Then
                        removeFlag = False
                    End If
                Next

                If removeFlag = True Then
                    Dim colDef As ColumnDefinition
                    Dim addednode As DictionaryEntry
                    For Each addednode In _selectedVPKeys
                        colDef = DirectCast(addednode.Value, ColumnDefinition)
                        If InvariantLCase(colDef.TableDef.Connection.DatabaseName) = InvariantLCase(tabledef.Connection.DatabaseName) AndAlso _
                            InvariantLCase(colDef.TableDef.Connection.DatabaseServer) = InvariantLCase(tabledef.Connection.DatabaseServer) AndAlso _
                            InvariantLCase(colDef.TableDef.TableName) = InvariantLCase(tabledef.TableName) Then
                            removeFlag = False
                        End If
                    Next
                End If
                If removeFlag = True Then
                    _uniqueTables.Remove(tabledef.TableName)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Gives "Table[.]DisplayName", such as "Orders[.]CustomerID"; Nothing gives an empty
        ''' string.
        ''' </summary>
        Friend Shared Function GetColumnDefinitionHashkey(ByVal coldef As ColumnDefinition) As String
            If coldef Is Nothing Then Return ""
            Dim key As String = coldef.TableDef.TableName & SEPERATOR & coldef.DisplayName
            Return key
        End Function

        ''' <summary>
        ''' An explicit tableName takes precedence over the definition; both missing gives an empty
        ''' string.
        ''' </summary>
        Friend Shared Function GetTableDefinitionHashkey(ByVal tabledef As XmlTableDefinition, Optional ByVal tableName As String = "") As String
            If tabledef Is Nothing AndAlso tableName = "" Then Return ""
            If tableName = "" Then
                Return tabledef.TableName
            Else
                Return tableName
            End If
        End Function

        ''' <summary>
        ''' Uses the same plain table name as the definition overload, so keys built from either one
        ''' line up in the shared maps.
        ''' </summary>
        Friend Shared Function GetTableDefinitionHashkey(ByVal tableToManage As TableToManage) As String
            If tableToManage Is Nothing Then Return ""
            Dim key As String = tableToManage.TableName
            Return key
        End Function

        ''' <summary>
        ''' Counts the checked siblings: two or more give every checked one the COMPOSITE suffix,
        ''' exactly one loses it, and none changes nothing. Checking ID and then LineNo tags both;
        ''' unchecking LineNo leaves ID alone and unsuffixed.
        ''' </summary>
        Private Sub ModifyTrailingCompositeKeyWord(ByVal nodes As TreeNodeCollection)
            Dim addedlist As New ArrayList
            For Each pknode As TreeNode In nodes
                If pknode.Checked Then addedlist.Add(pknode)
            Next
            Dim addednode As TreeNode
            If addedlist.Count > 1 Then
                For Each addednode In addedlist
                    If Not addednode.Text.Contains(COMPOSITE) Then
                        addednode.Text &= " " & COMPOSITE
                    End If
                Next
            ElseIf addedlist.Count = 1 Then
                addednode = CType(addedlist(0), TreeNode)
                addednode.Text = addednode.Text.Replace(" " & COMPOSITE, "")
            End If
        End Sub

#Region "VPK TreeView"

        ''' <summary>
        ''' Uses the same guard as trvVFK_BeforeCheck, so only nodes with both a parent and a Tag
        ''' can change their checked state.
        ''' </summary>
        Private Sub trvVPK_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trvVPK.BeforeCheck
            Dim vpkTreeNode As TreeNode = e.Node
            ' if clicking to expand parent node (a connection to a database)
            If vpkTreeNode.Parent Is Nothing OrElse vpkTreeNode.Tag Is Nothing Then
                e.Cancel = True
                Exit Sub
            End If

        End Sub
        ''' <summary>
        ''' Checking a key already in _selectedVPKeys does nothing. If the link check fails, setting
        ''' Checked to False re-enters this handler. That call clears flags that were never set and
        ''' lets RemoveTableDefFromUniqueList drop the _uniqueTables entry added just before, unless
        ''' something else still needs it.
        ''' </summary>
        Private Sub trvVPK_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvVPK.AfterCheck
            Dim tree As TreeView = DirectCast(sender, TreeView)
            Dim node As TreeNode = e.Node
            If node.Parent Is Nothing Then Exit Sub
            If node.Tag Is Nothing Then Exit Sub

            Dim coldef As ColumnDefinition = DirectCast(node.Tag, ColumnDefinition)
            Dim hashKey As String = DatabaseTuningStep.GetColumnDefinitionHashkey(coldef)
            If node.Checked Then
                Dim parent As TreeNode = node.Parent
                If _selectedVPKeys(hashKey) Is Nothing Then
                    'Each entry represent an key added by the user.
                    Dim errormessage As String
                    Dim tabledef As XmlTableDefinition = DirectCast(_uniqueTables(coldef.TableDef.TableName), XmlTableDefinition)
                    ' The table is registered before the link check, so the _uniqueTables test
                    ' inside CheckIfAbleToLinkTable finds this same definition and passes; the
                    ' conflict checks against other sources still apply.
                    If tabledef Is Nothing Then _uniqueTables.Add(coldef.TableDef.TableName, coldef.TableDef)
                    errormessage = CheckIfAbleToLinkTable(coldef.TableDef)
                    If errormessage IsNot Nothing Then
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errormessage)
                        MessageBox.Show(errormessage, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        node.Checked = False
                        Exit Sub
                    End If

                    _selectedVPKeys.Add(hashKey, coldef)
                    coldef.PrimaryKey = True
                    ' Marks the column as a user-sourced virtual primary key in addition to
                    ' setting PrimaryKey; unchecking clears both flags.
                    coldef.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
                    ModifyTrailingCompositeKeyWord(node.Parent.Nodes)
                End If
            Else
                coldef.PrimaryKey = False
                coldef.VirtualPrimayKey(XmlDefinition.DataSources.User) = False
                _selectedVPKeys.Remove(hashKey)
                ' The node being unchecked loses its own suffix here, because
                ' ModifyTrailingCompositeKeyWord only changes checked nodes.
                node.Text = node.Text.Replace(" " & COMPOSITE, "")
                ModifyTrailingCompositeKeyWord(node.Parent.Nodes)
                RemoveTableDefFromUniqueList(coldef.TableDef)
            End If
            appwiz.Step7.ForceInitialize = True 'force table to be refreshed in step7
        End Sub

#End Region

        ''' <summary>
        ''' Logs the back navigation before the base class moves the wizard.
        ''' </summary>
        Protected Overrides Sub OnBack()
            SaveTrack(myLocation, TrackItem.UserAction.Back, "")
            MyBase.OnBack()
        End Sub

        ' ********************************************************************************************************
        ' **     Logging the number of virtual keys
        ' ********************************************************************************************************
        Protected Overrides Sub OnNext()
            ' The base step runs first; the entries are then counted only when tracking is active,
            ' and logged as, for example, "PrimaryKeys: 2, ForeignKeys: 1".
            MyBase.OnNext()

            If Tracking.IsTrackingActive Then
                Dim count As Integer = 0
                For Each key As String In SelectedVPKeys.Keys
                    count += 1
                Next
                Dim countForeignKey As Integer = 0
                For Each key As String In SelectedVFKeys.Keys
                    countForeignKey += 1
                Next
                Dim info As String = "PrimaryKeys: " & count & ", ForeignKeys: " & countForeignKey
                SaveTrack(myLocation, TrackItem.UserAction.Next, info)
            End If

        End Sub

        ''' <summary>
        ''' Adds no checks of its own, so leaving this step never fails for missing keys.
        ''' </summary>
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnValidateStep(e)
        End Sub

#Region "To refresh tree step"

        ''' <summary>
        ''' Rebuilds only when Step3's table count differs from the tables already processed, or
        ''' some Step3 table has not been processed. For each table that left the selection, the
        ''' rebuild removes its tree nodes and its VPK and VFK keys. It then fills the trees for any
        ''' new tables through InitializeTreeViews.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            Dim needToRefresh As Boolean
            MyBase.OnShowStep(e)

            Me.Wizard.Cursor = Cursors.WaitCursor
            appwiz = DirectCast(Me.Wizard, AppWizard)


            ' Equal counts with different members are caught by the loop below, because some Step3
            ' table is then missing from _selectedTableToSuggest.
            If appwiz.Step3.GetTableProcessList().Count <> _selectedTableToSuggest.Count Then
                _needToRefresh = True
            Else
                For Each tableItem As TableToManage In DirectCast(Wizard, AppWizard).Step3.GetTableProcessList()
                    If _selectedTableToSuggest(tableItem.TableName) Is Nothing Then
                        _needToRefresh = True
                    End If
                Next
            End If


            If _needToRefresh Then
                ' BeginUpdate stops both trees from repainting during the removals and the
                ' rebuild; the matching EndUpdate calls follow InitializeTreeViews.
                trvVFK.BeginUpdate()
                trvVPK.BeginUpdate()
                Dim oldTablesToManageMap As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

                For Each tableItem As TableToManage In appwiz.Step3.GetTableProcessList()
                    oldTablesToManageMap.Add(GetTableDefinitionHashkey(tableItem), tableItem)
                Next

                Dim tablesToRemove As New ArrayList

                For Each key As DictionaryEntry In _selectedTableToSuggest
                    Dim keyString As String = key.Key.ToString()
                    Dim tableItem As TableToManage = DirectCast(key.Value, TableToManage)
                    Dim hashKey As String = GetTableDefinitionHashkey(tableItem)

                    ' tableUniqueName is not in the list of table selected.  Remove from the treeview
                    If oldTablesToManageMap(hashKey) Is Nothing Then

                        tablesToRemove.Add(key.Value)

                        ' Remove virtual primary keys from treeview
                        Dim VPKNode As TreeNode = FindNodeByTableUniqueName(trvVPK, DirectCast(key.Value, TableToManage).TableName)
                        If VPKNode IsNot Nothing Then
                            ' RemoveTableNode also removes a connection node left empty; the
                            ' detached table node keeps its children, so their checked states can
                            ' still be read just after.
                            RemoveTableNode(VPKNode)
                            For Each columnNode As TreeNode In VPKNode.Nodes
                                ' This local flag is never reset inside the loop, so once one
                                ' removed table had a checked column, every later removed table
                                ' also loses its cached definition and its
                                ' tablesNeedToReplaceVirtualKeys entry.
                                If Not needToRefresh AndAlso columnNode.Checked Then
                                    needToRefresh = True
                                    Exit For
                                End If
                            Next

                            Dim keysToRemove As New ArrayList
                            Dim vpkKey As DictionaryEntry
                            For Each vpkKey In _selectedVPKeys
                                Dim vpkString As String = CStr(vpkKey.Key)
                                ' Keys are dropped when they begin with the table's hash key
                                ' and the separator. VFK keys hold both table names, so such a key goes
                                ' when either side's table is removed.
                                If vpkString.StartsWith(hashKey & SEPERATOR, StringComparison.InvariantCultureIgnoreCase) Then
                                    keysToRemove.Add(vpkString)
                                End If
                            Next

                            Dim keyName As String
                            For Each keyName In keysToRemove
                                _selectedVPKeys.Remove(keyName)
                            Next
                        End If

                        ' Remove virtual foreign keys from treeview
                        Dim VFKNode As TreeNode = FindNodeByTableUniqueName(trvVFK, DirectCast(key.Value, TableToManage).TableName)
                        If VFKNode IsNot Nothing Then
                            RemoveTableNode(VFKNode)
                            For Each columnNode As TreeNode In VFKNode.Nodes
                                If Not needToRefresh AndAlso columnNode.Checked Then
                                    needToRefresh = True
                                    Exit For
                                End If
                            Next

                            Dim keysToRemove As New ArrayList
                            Dim vfkKey As DictionaryEntry
                            For Each vfkKey In _selectedVFKeys
                                Dim vfkString As String = CStr(vfkKey.Key)
                                ' A VFK key is removed when the table is its own side, at the
                                ' start of the key, or its referenced side, right after "->".
                                If vfkString.StartsWith(hashKey & SEPERATOR, StringComparison.InvariantCultureIgnoreCase) OrElse vfkString.IndexOf("->" & hashKey & SEPERATOR, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                                    keysToRemove.Add(vfkString)
                                End If
                            Next

                            Dim keyName As String
                            For Each keyName In keysToRemove
                                _selectedVFKeys.Remove(keyName)
                            Next
                        End If

                        If needToRefresh Then
                            _tableDefinitionMap.Remove(hashKey)
                            tablesNeedToReplaceVirtualKeys.Remove(hashKey)
                        End If

                    End If

                Next

                ' Tables are removed from _selectedTableToSuggest after the loop, because a
                ' Hashtable cannot change while it is being enumerated.
                For Each tbl As TableToManage In tablesToRemove
                    _selectedTableToSuggest.Remove(tbl.TableName)
                Next

                InitializeTreeViews()
                trvVFK.EndUpdate()
                trvVPK.EndUpdate()
            End If
            _needToRefresh = False
            Me.Wizard.Cursor = Cursors.Default
        End Sub

#End Region

        ''' <summary>
        ''' Adds the placeholder root to an empty tree and resets the matching found flag. It
        ''' registers each Step3 table in _selectedTableToSuggest and refreshes the text of tables
        ''' already shown. It gathers definitions for tables that are in neither tree and starts one
        ''' worker thread to build their nodes.
        ''' </summary>
        Private Sub InitializeTreeViews()
            Dim node As TreeNode
            If trvVFK.Nodes.Count = 0 Then
                node = DatabaseTableSelection.AddNode(trvVFK.Nodes, NO_SUGGESTION_STR)
                HideTreeNodeCheckBox(trvVFK, node)
                foundVFK = False
            End If
            If trvVPK.Nodes.Count = 0 Then
                node = DatabaseTableSelection.AddNode(trvVPK.Nodes, NO_SUGGESTION_STR)
                HideTreeNodeCheckBox(trvVPK, node)
                foundVPK = False
            End If

            ' The full Step3 list goes to the worker as an array, separately from the list of
            ' definitions that still need nodes.
            Dim tableNames() As TableToManage = CType(appwiz.Step3.GetTableProcessList.ToArray(GetType(TableToManage)), TableToManage())

            Dim list As New List(Of XmlTableDefinition)
            For Each tableItem As TableToManage In appwiz.Step3.GetTableProcessList()
                If _selectedTableToSuggest(tableItem.TableName) Is Nothing Then
                    _selectedTableToSuggest.Add(tableItem.TableName, tableItem)
                End If

                Dim selectedNodeVPK As TreeNode = FindNodeByTableUniqueName(trvVPK, tableItem.TableName)
                If selectedNodeVPK IsNot Nothing Then
                    Dim node_with_new_unique_name As TreeNode = FindNodeByTableUniqueName(trvVPK, tableItem.TableName)
                    node_with_new_unique_name.Text = TableNamingManager.GetSchemaAndTableDisplayText(tableItem.TableName, False)
                End If
                Dim selectedNodeVFK As TreeNode = FindNodeByTableUniqueName(trvVFK, tableItem.TableName)
                If selectedNodeVFK IsNot Nothing Then
                    Dim node_with_new_unique_name As TreeNode = FindNodeByTableUniqueName(trvVFK, tableItem.TableName)
                    node_with_new_unique_name.Text = TableNamingManager.GetSchemaAndTableDisplayText(tableItem.TableName, False)
                End If

                Dim vpkNode As TreeNode = FindNodeByTableUniqueName(trvVPK, tableItem.TableName)

                ' A table already in the VPK tree is skipped even if it has no node in the VFK
                ' tree.
                If vpkNode IsNot Nothing Then
                    ' if the table has already been added into the tree
                    Continue For
                Else
                    Dim hashKey As String = GetTableDefinitionHashkey(tableItem)
                    ' Definition lookup order: Step3's linked map, then this step's cache, then
                    ' Step3's unlinked map, whose hits are copied into the cache; a table with no
                    ' definition anywhere is left out of the build.
                    Dim tableDef As XmlTableDefinition = DirectCast(appwiz.Step3.LinkedTableDefinitionMap(hashKey), XmlTableDefinition)
                    If tableDef Is Nothing Then
                        ' The cache is locked here because the same map object is passed to
                        ' DatabaseTuningThread.
                        SyncLock _tableDefinitionMap
                            tableDef = DirectCast(_tableDefinitionMap(hashKey), XmlTableDefinition)
                            If tableDef Is Nothing Then
                                tableDef = DirectCast(appwiz.Step3.UnlinkedTableDefinitionMap(hashKey), XmlTableDefinition)
                                If tableDef IsNot Nothing Then
                                    _tableDefinitionMap.Add(hashKey, tableDef)
                                End If
                            End If
                        End SyncLock
                    End If
                    Dim vfknode As TreeNode = FindNodeByTableUniqueName(trvVFK, tableItem.TableName)
                    If vfknode IsNot Nothing Then
                        Continue For
                    Else
                        If Not tableDef Is Nothing Then list.Add(tableDef)
                    End If
                End If
            Next


            If list.Count > 0 Then
                ' One thread builds nodes for all gathered tables; nothing starts when every table
                ' is already shown or lacks a definition.
                Dim tuningThread As New DatabaseTuningThread(list, _tableDefinitionMap, Me.appwiz, Me.trvVFK, Me.trvVPK, tableNames)
                Thread = tuningThread.WorkerThread
                tuningThread.Start()
            End If
        End Sub

        ''' <summary>
        ''' Removes every node, including the placeholders; InitializeTreeViews adds the
        ''' placeholders back when it finds a tree empty.
        ''' </summary>
        Friend Sub clearTrees()
            trvVFK.Nodes.Clear()
            trvVPK.Nodes.Clear()
        End Sub

        ''' <summary>
        ''' Resets all selection and cache state of the step but leaves the tree nodes alone;
        ''' clearTrees clears those.
        ''' </summary>
        Friend Sub clearKeysList()
            _selectedTableToSuggest.Clear()
            _newlyAddedVFK.Clear()
            _newlyAddedVPK.Clear()
            _selectedVFKeys.Clear()
            _selectedVPKeys.Clear()
            _tableDefinitionMap.Clear()
            _uniqueTables.Clear()
            tablesNeedToReplaceVirtualKeys.Clear()

        End Sub


        ''' <summary>
        ''' A String tag is matched case-insensitively against each Tag's text; any other tag is
        ''' matched by reference identity. Only the direct children of nodeList are searched, and
        ''' tag must not be Nothing because its type is read.
        ''' </summary>
        Friend Shared Function FindNodeByTag(ByRef nodeList As TreeNodeCollection, ByVal tag As Object) As TreeNode
            Dim node As TreeNode
            If tag.GetType() Is GetType(String) Then
                For Each node In nodeList
                    If Not (node.Tag Is Nothing) AndAlso InvariantUCase(node.Tag.ToString()) = InvariantUCase(tag.ToString()) Then
                        Return node
                    End If
                Next
            Else
                For Each node In nodeList
                    If Not (node.Tag Is Nothing) AndAlso node.Tag Is tag Then
                        Return node
                    End If
                Next
            End If
            Return Nothing
        End Function

        ' If node doesn't exist, create one
        Friend Shared Function GetConnectionNode(ByVal tree As TreeView, ByVal connection As DatabaseConnection, ByVal tableUniqueName As String) As TreeNode
            ' The node is found by display text built from the server and database parts of the
            ' unique name, so tables from the same server and database share one node; connection
            ' is stored as the Tag only when the node is created.
            Dim connectionName As String = TableNamingManager.GetConnectionNameFromTableUniqueName(tableUniqueName)
            Dim databaseName As String = TableNamingManager.GetDatabaseNameFromTableUniqueName(tableUniqueName)
            Dim serverName As String = TableNamingManager.GetServerNameFromTableUniqueName(tableUniqueName)
            Dim nodeText As String = TableNamingManager.GetDatabaseAndServerDisplayText(serverName, databaseName)
            Dim node As TreeNode = FindNodeByText(tree.Nodes, nodeText)

            If node Is Nothing Then
                node = New TreeNode(nodeText)
                node.Tag = connection
                ' Connection nodes are appended unsorted and have their check box hidden, which
                ' HideTreeNodeCheckBox can do only after the node is in the tree.
                tree.Nodes.Add(node)
                node.ExpandAll()
                HideTreeNodeCheckBox(tree, node)
            End If

            Return node
        End Function

        ''' <summary>
        ''' Searches only the connection-and-table levels and compares the table node's Tag with a
        ''' case-sensitive equals, unlike the case-insensitive maps; the first match wins.
        ''' </summary>
        Friend Shared Function FindNodeByTableUniqueName(ByRef tree As TreeView, ByVal tableUniqueName As String) As TreeNode
            For Each connectionNode As TreeNode In tree.Nodes
                For Each tableNode As TreeNode In connectionNode.Nodes
                    If tableNode.Tag IsNot Nothing AndAlso tableNode.Tag.ToString() = tableUniqueName Then
                        Return tableNode
                    End If
                Next
            Next
            Return Nothing
        End Function

        Friend Shared Function RemoveTableNode(ByVal node As TreeNode) As TreeNode
            ' Root nodes are left alone; the connection node is removed together with its last
            ' table.
            If node.Parent IsNot Nothing Then
                Dim parentNode As TreeNode = node.Parent
                parentNode.Nodes.Remove(node)
                If parentNode.Nodes.Count = 0 Then
                    parentNode.TreeView.Nodes.Remove(parentNode)
                End If
            End If

        End Function

        ''' <summary>
        ''' Case-insensitive match on Text over the direct children only.
        ''' </summary>
        Friend Shared Function FindNodeByText(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
            Dim node As TreeNode
            For Each node In nodeList
                If InvariantUCase(node.Text) = InvariantUCase(nodeText) Then
                    Return node
                End If
            Next
            Return Nothing
        End Function

        Private Function InsertNodeToTreeView(ByVal nodes As TreeNodeCollection, ByVal nodeDisplayText As String, Optional ByVal treeview As TreeView = Nothing, Optional ByVal hideCheckBox As Boolean = False) As TreeNode

            ' Reuses a child whose Tag text equals the display text; a new node gets no Tag here,
            ' so callers must set it.
            Dim node As TreeNode = FindNodeByTag(nodes, nodeDisplayText)
            If IsNothing(node) Then
                node = New TreeNode(nodeDisplayText)

                'binary search on the sorted arrylist
                Dim list As New ArrayList()
                list.AddRange(nodes)
                ' BinarySearch returns the bitwise complement of the insertion point on a miss.
                ' For siblings [A, C], inserting B gives -2, and Not -2 = 1 puts B between them.
                ' This assumes the siblings are already in NodeComparer order.
                Dim ind As Integer = list.BinarySearch(node, New NodeComparer())
                If ind < 0 Then
                    ind = Not (ind)
                End If
                nodes.Insert(ind, node)
                ' The check box is hidden after Insert, because the node's Handle belongs to the
                ' tree control only once the node is in it.
                If Not treeview Is Nothing AndAlso hideCheckBox Then HideTreeNodeCheckBox(treeview, node)
            End If

            Return node
        End Function

        ''' <summary>
        ''' Tries namePrefix_1 up to namePrefix_99999, matching case-sensitively through
        ''' IsKeyNameInUse; with FK_1 taken it returns FK_2. If all are taken it returns the last
        ''' candidate tried, namePrefix_99999.
        ''' </summary>
        Friend Shared Function GenerateUniqueForeignKeyName(ByVal keysList As ArrayList, ByVal namePrefix As String) As String
            Dim definedKeys() As FKInfo = CType(keysList.ToArray(GetType(FKInfo)), FKInfo())
            Dim newName As String = ""
            Dim inUse As Boolean = False
            Dim index As Integer = 1
            While index <= 99999
                newName = namePrefix & "_" & index.ToString
                inUse = IsKeyNameInUse(definedKeys, newName)
                If Not inUse Then
                    Return newName
                End If
                index += 1
            End While
            Return newName
        End Function

        ''' <summary>
        ''' For each tree, the placeholder is removed once another root node exists, and the found
        ''' flag keeps later calls from searching again. Both the removal and the scroll to the top
        ''' go through Invoke, so they run on the thread that owns the tree.
        ''' </summary>
        Friend Sub HandleBuildTreeThreadDoneEvent(ByVal args As BaseProcessingThreadEventArgs)
            SyncLock trvVPK.Nodes
                Dim node As TreeNode
                If Not foundVPK Then
                    node = FindNodeByText(trvVPK.Nodes, DatabaseTuningStep.NO_SUGGESTION_STR)
                    If Not node Is Nothing AndAlso trvVPK.Nodes.Count > 1 Then
                        trvVPK.Invoke(New RemoveNodeDelegate(AddressOf RemoveNode), New Object() {trvVPK.Nodes, node})
                        foundVPK = True
                    End If
                End If
                trvVPK.Invoke(New ExpandAllNodeDelegate(AddressOf ExpandAllNode), New Object() {trvVPK})

            End SyncLock

            SyncLock trvVFK.Nodes
                Dim node As TreeNode
                If Not foundVFK Then
                    node = FindNodeByText(trvVFK.Nodes, DatabaseTuningStep.NO_SUGGESTION_STR)
                    If Not node Is Nothing AndAlso trvVFK.Nodes.Count > 1 Then
                        trvVFK.Invoke(New RemoveNodeDelegate(AddressOf RemoveNode), New Object() {trvVFK.Nodes, node})
                        foundVFK = True
                    End If
                End If
                trvVFK.Invoke(New ExpandAllNodeDelegate(AddressOf ExpandAllNode), New Object() {trvVFK})

            End SyncLock

        End Sub

        Private Delegate Sub RemoveNodeDelegate(ByVal nodes As TreeNodeCollection, ByVal nodeToRemove As TreeNode)
        ''' <summary>
        ''' Invoke target that removes one node on the tree's own thread.
        ''' </summary>
        Private Sub RemoveNode(ByVal nodes As TreeNodeCollection, ByVal nodeToRemove As TreeNode)
            nodes.Remove(nodeToRemove)
        End Sub

        Private Delegate Sub ExpandAllNodeDelegate(ByVal treeview As TreeView)
        ''' <summary>
        ''' Scrolls so the first root node is at the top; it does nothing for an empty tree.
        ''' </summary>
        Private Sub ExpandAllNode(ByVal treeview As TreeView)
            If treeview Is Nothing OrElse treeview.Nodes Is Nothing OrElse treeview.Nodes.Count <= 0 Then Exit Sub
            treeview.TopNode = treeview.Nodes(0)
        End Sub

        ''' <summary>
        ''' Sends TVM_SETITEM with the state image bits set to zero, which removes only this item's
        ''' check box image. The TVITEM is copied into unmanaged memory, and that memory is freed
        ''' after SendMessage returns, because SendMessage is synchronous. The node must already
        ''' belong to a tree whose handle exists.
        ''' </summary>
        Private Shared Sub HideTreeNodeCheckBox(ByVal treeview As TreeView, ByVal objTreeNode As TreeNode)
            Dim item As New TVITEM
            item.hItem = objTreeNode.Handle
            item.mask = TVIF_STATE
            item.stateMask = TVIS_STATEIMAGEMASK
            item.state = 0
            Dim lPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(item))
            Marshal.StructureToPtr(item, lPtr, False)
            SendMessage(treeview.Handle, TVM_SETITEM, IntPtr.Zero.ToInt32, lPtr)
            Marshal.FreeHGlobal(lPtr)
        End Sub

        ''' <summary>
        ''' Lets each description box wrap to its tree's width, then places the tree 3 pixels below
        ''' the box and sizes it to end 3 pixels above its Add button. With TextBox1.Bottom at 40
        ''' and BtnAddVPK.Top at 300, trvVPK moves to y = 43 with height 300 - 43 - 3 = 254.
        ''' </summary>
        Private Sub SplitContainer1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplitContainer1.Resize
            TextBox1.AutoSize = True
            TextBox1.MaximumSize = New System.Drawing.Size(trvVPK.Width, 0)
            trvVPK.Location = New System.Drawing.Point(trvVPK.Left, TextBox1.Bottom + 3)
            trvVPK.Size = New System.Drawing.Size(trvVPK.Width, BtnAddVPK.Top - trvVPK.Top - 3)
            TextBox2.AutoSize = True
            TextBox2.MaximumSize = New System.Drawing.Size(trvVFK.Width, 0)
            trvVFK.Location = New System.Drawing.Point(trvVFK.Left, TextBox2.Bottom + 3)
            trvVFK.Size = New System.Drawing.Size(trvVFK.Width, BtnAddVFK.Top - trvVFK.Top - 3)
        End Sub
    End Class

End Namespace
