' Runs a modal dialog that creates or edits one virtual foreign key from a source field to a field
' of a target table or view, and writes the accepted key back into a shared VFKDialogInfo. The
' first constructor takes an existing VFKDialogInfo, locks the source server, database, table and
' field combos, and fills the target lists through InitializeControls. The second constructor
' starts from connections and a table-definition map: the user picks the source in the DBFTGroup
' combos, and OnFKCmbFieldIndexChanged builds a fresh VFKDialogInfo and calls
' InitializeControlsFromDBConnection. Both paths end in PopulateFieldList and PopulateKeyNameList.
' btnOk_Click then validates the selections, the key name and the data types before it changes
' _dlgInfo.Fk, Fki and KeysInfo. _startingUp, isAppDirExist and _TableDefMap are shared state that
' decide when the field list refreshes and where table definitions are read from.
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Designer.SchemaLookup
Imports GalvaVik.Designer.TableNamingManager
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.DesignerUI.TableProperties.TabUtils
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Wizards.GenerateAppWizard

Namespace DesignerUI.Dialogs
''' <summary>
''' Dialog state lives in _dlgInfo plus the flags below. A caller reads the result from the
''' VFKDialogInfo it passed in, or built here, once DialogResult is OK.
''' </summary>
Friend Class VirtualForeignKeyDialog
    ''' <summary>
    ''' btnOk_Click writes the accepted key into this object's Fk, Fki and KeysInfo. The second
    ''' constructor path replaces it each time a new source field is chosen.
    ''' </summary>
    Private _dlgInfo As VFKDialogInfo
    ''' <summary>
    ''' True when the dialog created Fk itself. It picks the window title, leaves the key-name combo
    ''' editable, and makes btnOk_Click discard any prior Fki so a new field pair is appended.
    ''' </summary>
    Private _new As Boolean
    ''' <summary>
    ''' The key name as it stood when the dialog opened. btnOk_Click skips the name-collision checks
    ''' when the name is unchanged, and ForeignKeyNameChanged compares the composite label against
    ''' it.
    ''' </summary>
    Private _originalKeyName As String
    ''' <summary>
    ''' While True, cmbTableName_SelectedIndexChanged does not repopulate the field list.
    ''' Preselecting the target table during InitializeControls therefore does not call
    ''' PopulateFieldList before InitializeControls calls it explicitly with the saved field.
    ''' </summary>
    Private _startingUp As Boolean = False
    ''' <summary>
    ''' A table entry equal to this text is treated as no table, both in PopulateFieldList and in
    ''' the OK validation.
    ''' </summary>
    Private Const divider As String = "--------------"
    ''' <summary>
    ''' Location tag passed to every Tracking.SaveTrack call in this dialog.
    ''' </summary>
    Private Shared myLocation As String = "VirtualForeignKeyDialog"
    ''' <summary>
    ''' Shared across instances: the Load handler restores size and location through InitializeForm,
    ''' and FormClosed stores them through SetValues.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    ''' <summary>
    ''' Linear scan that returns the first entry whose KeyName equals name, or Nothing if none does.
    ''' Composite keys can share a name across several entries, and then only the first of them is
    ''' returned.
    ''' </summary>
    Private Function FindKey(ByVal keysArray As FKInfo(), ByVal name As String) As FKInfo
        Dim fkInfo As FKInfo
        For Each fkInfo In keysArray
            If fkInfo.KeyName = name Then
                Return fkInfo
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True when FindKey finds any entry with this name, whether it is virtual or physical.
    ''' </summary>
    Private Function IsKeyNameInUse(ByVal keysArray As FKInfo(), ByVal name As String) As Boolean
        Dim fkInfo As FKInfo = FindKey(keysArray, name)
        If IsNothing(fkInfo) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Decides on the first entry with a matching name only: it returns True when that entry is not
    ''' Virtual. It returns False for a virtual match and False when the name is absent.
    ''' </summary>
    Private Function IsKeyNameForAPhysicalKey(ByVal keysArray As FKInfo(), ByVal name As String) As Boolean
        Dim fkInfo As FKInfo
        For Each fkInfo In keysArray
            If fkInfo.KeyName = name Then
                If fkInfo.Virtual Then
                    Return False
                End If
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Appends _1, _2 and so on to the prefix until IsKeyNameInUse reports a free name. For
    ''' example, with prefix VFK_Orders_CustomerID and VFK_Orders_CustomerID_1 already in keysList,
    ''' the loop returns VFK_Orders_CustomerID_2. The loop is bounded at 99999 attempts.
    ''' </summary>
    Private Function GenerateUniqueForeignKeyName(ByVal keysList As ArrayList, ByVal namePrefix As String) As String
        ' ToArray with an element type requires every item in keysList to be an FKInfo; any other
        ' element type makes the conversion throw.
        Dim keysArray As FKInfo() = CType(keysList.ToArray(GetType(TabUtils.FKInfo)), FKInfo())
        Dim inUse As Boolean = False
        Dim index As Integer = 1
        Dim keyName As String
        Do
            keyName = namePrefix & "_" & index.ToString()
            inUse = IsKeyNameInUse(keysArray, keyName)
            If Not inUse Then
                Return keyName
            End If
            index = index + 1
        Loop While index <= 99999
        Return keyName
    End Function

    ''' <summary>
    ''' Edit path, or create-from-known-source path. info is held by reference in _dlgInfo, so the
    ''' caller sees the changes that btnOk_Click makes. When info.Fk is Nothing, a new key is
    ''' created here.
    ''' </summary>
    Friend Sub New(ByRef info As VFKDialogInfo)
        MyBase.New()
        ' Set before InitializeControls so that target-table preselection does not trigger a
        ' field-list refresh.
        Me._startingUp = True

        _dlgInfo = info
        If IsNothing(_dlgInfo.Fk) Then
            _new = True
            ' A new key starts as virtual, on the source table, with the source owner and
            ' connection. The target table stays blank until OK fills it from the selected table.
            _dlgInfo.Fk = New TabUtils.FKInfo
            _dlgInfo.Fk.Virtual = True
            _dlgInfo.Fk.TableName = _dlgInfo.TableName
            _dlgInfo.Fk.TargetTableName = ""
            _dlgInfo.Fk.TargetTableOwner = _dlgInfo.TableOwner
            _dlgInfo.Fk.ConnectionName = _dlgInfo.ConnectionName
            ' The default name is VFK_<table display name>_<unique field name>_N, numbered past
            ' names already in KeysInfo.
            _dlgInfo.Fk.KeyName = GenerateUniqueForeignKeyName(_dlgInfo.KeysInfo, "VFK_" + _dlgInfo.TableDisplayName + "_" + _dlgInfo.UniqueFieldName)
        Else
            _new = False
        End If
        ' Captured after a possible generated name, so a new key's default name also counts as
        ' unchanged in btnOk_Click.
        _originalKeyName = _dlgInfo.Fk.KeyName

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        If _new Then
            Text = "Create Virtual Foreign Key"
        Else
            Text = "Edit Virtual Foreign Key"
        End If

        ' Must follow InitializeComponent, because the controls must exist. It also needs
        ' _dlgInfo.Fk to be set, because it reads Fk.TargetTableName and Fk.KeyName.
        InitializeControls()

        Dim schemaManager As New SchemaManagement.SchemaManager

        Dim tblDef As XmlTableDefinition

        ' Prefers the schema definition for this connection and falls back to the currently linked
        ' definition. The source combos are filled only when one of them is found.
        tblDef = schemaManager.GetTableDefinitionAccordingToSchema(_dlgInfo.ConnectionName, _dlgInfo.TableName)
        If tblDef Is Nothing Then
            tblDef = schemaManager.GetCurrentlyLinkedTableDefinition(_dlgInfo.TableName)
        End If

        If Not tblDef Is Nothing Then
            ' Each source combo gets exactly one item built from the table definition and is then
            ' disabled, so only the target side can change in this path. Each item's Info is
            ' Nothing, which cmbTableName_SelectedIndexChanged relies on to keep reading fields
            ' through the schema manager.
            DBFTGroup.tblDBGroup.cmbServers.Items.Add(New RichListItem(tblDef.Connection.DatabaseServer, tblDef.Connection.DatabaseServer, Nothing))
            DBFTGroup.tblDBGroup.cmbDatabase.Items.Add(New RichListItem(tblDef.Connection.DatabaseName, tblDef.Connection.DatabaseName, Nothing))
            DBFTGroup.tblDBGroup.cmbTable.Items.Add(New RichListItem(_dlgInfo.TableName, _dlgInfo.TableName, Nothing))
            DBFTGroup.cmbField.Items.Add(New RichListItem(_dlgInfo.FieldName, _dlgInfo.TableName, Nothing))

            ' The OnFKCmb*IndexChanged handlers are attached only by the other constructor, so
            ' these selections do not clear the target lists.
            DBFTGroup.tblDBGroup.cmbDatabase.SelectedIndex = 0
            DBFTGroup.tblDBGroup.cmbServers.SelectedIndex = 0
            DBFTGroup.tblDBGroup.cmbTable.SelectedIndex = 0
            DBFTGroup.cmbField.SelectedIndex = 0

            DBFTGroup.tblDBGroup.cmbDatabase.Enabled = False
            DBFTGroup.tblDBGroup.cmbServers.Enabled = False
            DBFTGroup.tblDBGroup.cmbTable.Enabled = False
            DBFTGroup.cmbField.Enabled = False

            DBFTGroup.tblDBGroup.btnMore.Enabled = False
            DBFTGroup.tblDBGroup.btnMore.Visible = False
            setToolTips()
            ' Field-list refresh on target-table changes is enabled only from here on.
            Me._startingUp = False
            ' Lets the form's KeyDown see F1 before the focused control does.
            KeyPreview = True
        End If
    End Sub

    ''' <summary>
    ''' Free-selection path. No VFKDialogInfo exists yet: the user chooses server, database, table
    ''' and field in DBFTGroup, and OnFKCmbFieldIndexChanged creates _dlgInfo.
    ''' </summary>
    Friend Sub New(ByVal schemaManager As SchemaManager, ByRef DBConns() As BaseClasses.Configuration.DatabaseConnection, ByRef dbServersMap As Hashtable)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Kept for FindConnection, which btnOk_Click calls.
        DBConnections = DBConns
        DBFTGroup.tblDBGroup.btnMore.Enabled = False
        DBFTGroup.tblDBGroup.btnMore.Visible = False
        DBFTGroup.StartPopulatingDBTblFldGrp(schemaManager, DBConns, dbServersMap)
        ' The target combos stay disabled until a real source field is chosen.
        ' OnFKCmbFieldIndexChanged and the ClearPointingToDropdown handlers toggle them.
        cmbTableName.Enabled = False 'turn off until they select a db and field
        cmbFieldName.Enabled = False
        lblWarning.Text = ""
        ' With this False, btnOk_Click reads table definitions from _TableDefMap or directly from
        ' the database instead of through Common.SchemaMgr.
        isAppDirExist = False
        ' _dlgInfo has not been assigned in this constructor, so this collapses the advanced panel
        ' (a Nothing sender makes btnAdvanced_Click hide it).
        If _dlgInfo Is Nothing Then
            btnAdvanced_Click(Nothing, Nothing)
        End If
        ' The caller's hashtable is used as is, so the definitions that OnFKCmbFieldIndexChanged
        ' adds to it also appear in the caller's map.
        _TableDefMap = dbServersMap
        ' The four selection handlers are wired only in this constructor. Each database, server or
        ' table change back to the placeholder clears the target lists.
        AddHandler DBFTGroup.cmbField.SelectedIndexChanged, AddressOf OnFKCmbFieldIndexChanged
        AddHandler DBFTGroup.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf OnFKCmbTableIndexChanged
        AddHandler DBFTGroup.tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf OnFKCmbServerIndexChanged
        AddHandler DBFTGroup.tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf OnFKCmbDatabaseIndexChanged
        setToolTips()
    End Sub
    ''' <summary>
    ''' Defaults to True for the first constructor path, where definitions come from the schema
    ''' manager.
    ''' </summary>
    Private isAppDirExist As Boolean = True
    ''' <summary>
    ''' Table definitions cached by table name, or by the hash key from GetTableDefinitionHashkey.
    ''' btnOk_Click looks the target and source tables up by name before it queries the database.
    ''' </summary>
    Private _TableDefMap As Hashtable

    ''' <summary>
    ''' Returns the Value of the selected ListItem, which the initializers set to the raw TABLE_NAME
    ''' while the Text shows the schema-qualified display text. Returns an empty string when nothing
    ''' is selected.
    ''' </summary>
    Private ReadOnly Property SelectedTableUniqueName() As String
        Get
            If cmbTableName.SelectedItem Is Nothing Then
                Return ""
            Else
                Return CType(cmbTableName.SelectedItem, ListItem).Value
            End If
        End Get
    End Property
    ''' <summary>
    ''' Sets the info-tip texts and aligns the DBFTGroup tips and combo widths with the target field
    ''' combo, so the source and target columns line up.
    ''' </summary>
    Private Sub setToolTips()
        DBFTGroup.tblDBGroup.InfoTipTable.InfoText = "Select a table"
        DBFTGroup.tblDBGroup.InfoTipTable.Location = New System.Drawing.Point(InfoTipPointToField.Location.X, DBFTGroup.tblDBGroup.InfoTipTable.Location.Y)
        DBFTGroup.InfoTipField.InfoText = "Select a field"
        DBFTGroup.InfoTipField.Location = New System.Drawing.Point(InfoTipPointToField.Location.X, DBFTGroup.InfoTipField.Location.Y)
        InfoTipPointToTable.InfoText = "Select the Base Table or a View containing the Primary Unique Key.  Views must have a Virtual Primary Key defined.  Queries are not supported, use a Database View instead."
        InfoTipPointToField.InfoText = "Select the Primary Unique Key field from the Base Table or View.  This field must be a Primary Key or a Virtual Primary Key in the Table or View."
        DBFTGroup.tblDBGroup.cmbDatabase.Width = cmbFieldName.Width
        DBFTGroup.tblDBGroup.cmbServers.Width = cmbFieldName.Width
        DBFTGroup.tblDBGroup.cmbTable.Width = cmbFieldName.Width
        DBFTGroup.cmbField.Width = cmbFieldName.Width
    End Sub

    ''' <summary>
    ''' Index 0 is the placeholder entry and -1 means no selection. Either one empties and disables
    ''' the target lists, because they depend on a chosen source.
    ''' </summary>
    Friend Sub OnFKCmbTableIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DBFTGroup.tblDBGroup.cmbTable.SelectedIndex < 1 Then
            ClearPointingToDropdown()
        End If
    End Sub

    Friend Sub OnFKCmbDatabaseIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DBFTGroup.tblDBGroup.cmbDatabase.SelectedIndex < 1 Then
            ClearPointingToDropdown()
        End If
    End Sub

    Friend Sub OnFKCmbServerIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DBFTGroup.tblDBGroup.cmbServers.SelectedIndex < 1 Then
            ClearPointingToDropdown()
        End If
    End Sub
    ''' <summary>
    ''' Empties both target combos and disables them until a source field is picked again.
    ''' </summary>
    Private Sub ClearPointingToDropdown()
        cmbTableName.Items.Clear()
        cmbFieldName.Items.Clear()

        cmbFieldName.Enabled = False
        cmbTableName.Enabled = False
    End Sub
    ''' <summary>
    ''' Runs when a source field is picked in the free-selection path. It resolves the source table
    ''' definition, collects that column's keys into FKInfo entries, builds a new VFKDialogInfo
    ''' around them, and refills the target lists.
    ''' </summary>
    Friend Sub OnFKCmbFieldIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dblKeyName As ComboBox = sender
        Dim ltcolDef As ColumnDefinition
        If dblKeyName.SelectedIndex > 0 Then 'selection the Please select from the Database drop down
            ' The database item's Info carries the DatabaseConnection that is used for every
            ' schema lookup below.
            Dim conn As BaseClasses.Configuration.DatabaseConnection = CType(DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info
            Dim ltTableName As String = CType(DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
            Dim ltFieldName As String = CType(DBFTGroup.cmbField.SelectedItem, RichListItem).Text
            Dim ltDatabaseServer As String = CType(DBFTGroup.tblDBGroup.cmbServers.SelectedItem, RichListItem).Text
            Dim ltDatabaseName As String = CType(DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Text
            Dim tblDef As XmlTableDefinition = Nothing
            ' Tries the cache by table name first. When no map exists yet, it creates one with
            ' case-insensitive keys.
            If Not _TableDefMap Is Nothing Then
                tblDef = CType(_TableDefMap(ltTableName), XmlTableDefinition)
            Else
                _TableDefMap = New Hashtable(New CaseInsensitiveHashCodeProvider(), New CaseInsensitiveComparer())
            End If

            ' When an application directory is set, the schema manager's definitions replace
            ' whatever the map returned. The currently linked definition is preferred over the
            ' schema one.
            If (Not (SharedUtils.GetApplicationDirectory() = "")) Then 'if the directory exists user does not need to access the db to get the data
                Dim schemaManager As SchemaManagement.SchemaManager = Common.SchemaMgr

                Dim tableSchemaManager As TableSchemaManager = schemaManager.GetTableSchemaManager(conn.DatabaseServer, conn.DatabaseName, ltTableName, conn)
                tblDef = tableSchemaManager.CurrentlyLinkedTableDefintion
                If tblDef Is Nothing Then
                    tblDef = tableSchemaManager.TableDefintionAccordingToSchema
                End If
            End If
            ' Last resort: read the definition straight from the database.
            If (tblDef Is Nothing) Then 'if can't get the table definistion from the schema manager the get it from the db
                tblDef = ApplicationFunctions.GetTableDefinition(ltTableName, conn, False)
            End If
            ' The definition is cached under its hash key, but only when that key is absent, so
            ' the first definition stored under a key is kept.
            Dim hkey As String = DatabaseTuningStep.GetTableDefinitionHashkey(tblDef, "")
            If (_TableDefMap(hkey) Is Nothing) Then
                _TableDefMap.Add(hkey, tblDef)
            End If
            ltcolDef = tblDef.GetColumnByAnyName(ltFieldName)

            Dim fklist As New ArrayList

            'for this column get all of the explicit fks and add them to the controls
            For Each fk As ForeignKey In ltcolDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                If fk.Type = ForeignKey.ForeignKeyType.Implicit Then

                    ' Each kept key becomes a virtual FKInfo on this connection, with one
                    ' FKFieldInfo per column that pairs the child column name with its parent
                    ' column name.
                    Dim fkey As New TabUtils.FKInfo()
                    fkey.ConnectionName = conn.ConnectionName
                    fkey.DisplayAs = ""
                    fkey.KeyName = fk.Name
                    fkey.TableName = fk.ChildTable.TableName
                    fkey.TargetTableName = fk.ParentTable
                    fkey.TargetTableOwner = fk.ParentTableOwner

                    For Each col As ForeignKeyColumn In fk.Columns
                        Dim ffki As New TabUtils.FKFieldInfo(col.Name, col.ParentName, True)
                        fkey.TargetUniqueFieldNames.Add(ffki)
                    Next col
                    fkey.Virtual = True
                    fklist.Add(fkey)
                End If
            Next
            ' Replaces any earlier _dlgInfo, so switching the source field discards the keys and
            ' target choices gathered for the previous field. The field name is passed both as the
            ' field name and as the unique field name.
            _dlgInfo = New VFKDialogInfo(fklist, Nothing, Nothing, ltDatabaseServer, ltTableName, "", ltFieldName, ltFieldName) 'this is business logic

            ' Same new-key defaults as the first constructor, including a generated VFK_ name
            ' numbered past the keys collected above.
            _new = False
            If IsNothing(_dlgInfo.Fk) Then
                _new = True
                _dlgInfo.Fk = New TabUtils.FKInfo
                _dlgInfo.Fk.Virtual = True
                _dlgInfo.Fk.TableName = _dlgInfo.TableName
                _dlgInfo.Fk.TargetTableName = ""
                _dlgInfo.Fk.TargetTableOwner = _dlgInfo.TableOwner
                _dlgInfo.Fk.ConnectionName = _dlgInfo.ConnectionName
                _dlgInfo.Fk.KeyName = GenerateUniqueForeignKeyName(_dlgInfo.KeysInfo, "VFK_" + _dlgInfo.TableDisplayName + "_" + _dlgInfo.UniqueFieldName)
            End If
            _originalKeyName = _dlgInfo.Fk.KeyName
            If _new Then
                Text = "Create Virtual Foreign Key"
            Else
                Text = "Edit Virtual Foreign Key"
            End If
            ' Refills the target table and field lists from the chosen database connection.
            InitializeControlsFromDBConnection()
        End If
        ' Enables the target combos for a real source field. The placeholder or no selection
        ' empties and disables them.
        If DBFTGroup.cmbField.SelectedIndex > 0 Then
            cmbFieldName.Enabled = True
            cmbTableName.Enabled = True

        Else
            cmbTableName.Items.Clear()
            cmbFieldName.Items.Clear()
            cmbFieldName.Enabled = False
            cmbTableName.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Connections from the second constructor. FindConnection iterates over them.
    ''' </summary>
    Private DBConnections As BaseClasses.Configuration.DatabaseConnection()

    Private _multipleDatabase As Boolean = False
    ''' <summary>
    ''' Maps a raw TABLE_TYPE to a category; for example, USERVIEW becomes Views and USER becomes
    ''' Tables. Unknown types return an empty string. Callers keep only Tables and Views, so VIRTUAL
    ''' entries and unknown types never reach the target list.
    ''' </summary>
    Private Function StandardizeTableType(ByVal tableType As String) As String
        Select Case tableType
            Case "GENERIC", "TABLE", "USER"
                Return "Tables"
            Case "VIEW", "USERVIEW"
                Return "Views"
            Case "VIRTUAL"
                Return "Custom Queries"
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Fills the target table list for _dlgInfo.ConnectionName, preselects the current target, then
    ''' fills the field and key-name lists and sets the advanced panel and name-combo state.
    ''' </summary>
    Private Sub InitializeControls()
        Dim tables As DataTable
        Dim tableUniqueName As String
        Dim item As ListItem
        Dim schemaManager As SchemaManagement.SchemaManager
        Dim artTblDefList As List(Of XmlTableDefinition)
        Dim tblDefn As XmlTableDefinition
        Dim tableType As String

        Dim tableName As String = ""
        Dim dbConnectionName As String = ""

        cmbTableName.Items.Clear()
        Dim row As DataRow = Nothing

        ' Layout is suspended while items are added and resumed after the selection is settled.
        cmbTableName.SuspendLayout()
        cmbTableName.Items.Clear()

        Dim connectionName As String = _dlgInfo.ConnectionName

        Dim errorMessage As String = Nothing
        Dim serverIsDown As Boolean = False
        Dim isOdbc As Boolean = False

        ' A reachable connection lists tables live from the database. Otherwise the linked table
        ' definitions on the same connection name are used.
        Dim isConnectionOK As Boolean = VerifyConnection(connectionName, errorMessage, serverIsDown, isOdbc)

        If isConnectionOK Then
            tables = GetTables(_dlgInfo.ConnectionName)
            For Each row In tables.Rows
                If row.RowState <> DataRowState.Deleted Then
                    tableType = StandardizeTableType(CType(row("TABLE_TYPE"), String))
                    If (tableType = "Views" Or tableType = "Tables") Then
                        tableName = CType(row("TABLE_NAME"), String)
                        tableUniqueName = GetSchemaAndTableDisplayText(tableName, False)
                        item = New ListItem(tableUniqueName, tableName)
                        cmbTableName.Items.Add(item)
                        ' Case-insensitive match against the current target table. When several
                        ' rows match, the last one added stays selected.
                        If (BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.Fk.TargetTableName) Then
                            cmbTableName.SelectedItem = item
                        End If
                    End If
                End If
            Next
        Else 'app still not genearted use table list this is business logic
            artTblDefList = ApplicationFunctions.GetLinkedTables(True, True)

            Dim i As Integer = 0
            Dim schemaName As String = ""
            schemaManager = Common.SchemaMgr
            For i = 0 To artTblDefList.Count - 1
                tblDefn = artTblDefList(i)
                tableName = tblDefn.TableName
                dbConnectionName = tblDefn.ConnectionName

                If dbConnectionName = _dlgInfo.ConnectionName Then
                    ' The type comes from the currently linked definition of each table, because
                    ' no TABLE_TYPE row exists in this branch.
                    tableType = StandardizeTableType(schemaManager.GetCurrentlyLinkedTableDefinition(tableName, dbConnectionName, Nothing).GetTableType().ToString())
                    If (tableType = "Views" Or tableType = "Tables") Then
                        tableUniqueName = GetSchemaAndTableDisplayText(tableName, False)

                        item = New ListItem(tableUniqueName, tableName)
                        cmbTableName.Items.Add(item)
                        If (BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.Fk.TargetTableName) Then
                            cmbTableName.SelectedItem = item
                        End If
                    End If
                End If
            Next
        End If

        ' With no target matched, the table is guessed from the unique field name. For example,
        ' UniqueFieldName Orders_CustomerID with FieldName CustomerID gives a length of 17 - 10 -
        ' 1 = 6, so part1 is Orders.
        If cmbTableName.SelectedIndex < 0 And cmbTableName.Items.Count > 0 Then
            Dim selectedIndex As Integer = 0
            If _dlgInfo.FieldName <> _dlgInfo.UniqueFieldName Then
                ' Assumes UniqueFieldName is at least FieldName.Length + 1 characters long, that
                ' is, a prefix plus a separator plus the field name.
                Dim part1 As String = _dlgInfo.UniqueFieldName.Substring(0, _dlgInfo.UniqueFieldName.Length - _dlgInfo.FieldName.Length - 1)
                selectedIndex = cmbTableName.FindStringExact(part1)
            End If
            ' FindStringExact returns -1 when there is no match, and then the first table is used.
            If selectedIndex < 0 Then selectedIndex = 0
            cmbTableName.SelectedIndex = selectedIndex
        End If

        cmbTableName.ResumeLayout(False)
        ' With no existing field pair there is no saved target field to restore. PopulateFieldList
        ' then falls back to its own defaults.
        If IsNothing(_dlgInfo.Fki) Then
            PopulateFieldList(SelectedTableUniqueName, "")
        Else
            PopulateFieldList(SelectedTableUniqueName, _dlgInfo.Fki.TargetUniqueFieldName)
        End If
        PopulateKeyNameList()

        cmbForeignKeyName.Text = _dlgInfo.Fk.KeyName
        ' Keys with at most one target field open with the advanced panel collapsed, so composite
        ' keys open with it expanded.
        If _dlgInfo.Fk.TargetUniqueFieldNames.Count <= 1 Then
            btnAdvanced_Click(Nothing, Nothing)
        End If
        AddInfotip("This is the name of the virtual foreign key that you can refer to in your generated code.<br>" _
                    & "The name must not conflict with the names of any physical foreign keys.<br>" _
                    & "However, you can share the name with other virtual foreign keys to create a composite foreign key.", pnlAdvanced, InfoTipPointToField.Location.X, 9)
        ' An existing key's name cannot be changed here. Only new keys can pick or type a name.
        If Not _new Then
            cmbForeignKeyName.Enabled = False
            lblForeignKeyName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors InitializeControls, but lists tables from the connection selected in DBFTGroup. It
    ''' also passes that connection to PopulateFieldList, so fields are read from the database
    ''' instead of the schema manager.
    ''' </summary>
    Private Sub InitializeControlsFromDBConnection()
        Dim tables As DataTable
        Dim tableUniqueName As String
        Dim item As ListItem
        Dim schemaManager As SchemaManagement.SchemaManager
        Dim tblDefn As XmlTableDefinition
        Dim tableType As String
        Dim row As DataRow = Nothing

        Dim tableName As String = ""
        Dim dbConnectionName As String = ""

        cmbTableName.Items.Clear()

        cmbTableName.SuspendLayout()
        cmbTableName.Items.Clear()
        Dim rlistItem As RichListItem
        rlistItem = DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem
        Dim dbconnection As BaseClasses.Configuration.DatabaseConnection = rlistItem.Info
        ' Here a connection counts as usable when the selected database item carries one; there is
        ' no VerifyConnection round trip.
        Dim isConnectionOK As Boolean = Not IsNothing(dbconnection)
        Dim artTblDefList As List(Of XmlTableDefinition)

        If isConnectionOK Then
            tables = GetTables(dbconnection, False)
            For Each row In tables.Rows
                If row.RowState <> DataRowState.Deleted Then
                    tableType = StandardizeTableType(CType(row("TABLE_TYPE"), String))
                    If (tableType = "Views" Or tableType = "Tables") Then
                        tableName = CType(row("TABLE_NAME"), String)
                        tableUniqueName = GetSchemaAndTableDisplayText(tableName, False)

                        item = New ListItem(tableUniqueName, tableName)
                        cmbTableName.Items.Add(item)
                        ' Case-insensitive preselection of the target table. When several rows
                        ' match, the last one wins.
                        If (BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.Fk.TargetTableName) Then
                            cmbTableName.SelectedItem = item
                        End If
                    End If
                End If
            Next
        Else 'app still not genearted use table list
            artTblDefList = ApplicationFunctions.GetLinkedTables(True, True)

            Dim i As Integer = 0
            Dim dbName As String = ""
            schemaManager = Common.SchemaMgr
            For i = 0 To artTblDefList.Count - 1
                tblDefn = artTblDefList(i)
                tableName = tblDefn.TableName
                dbConnectionName = tblDefn.ConnectionName

                If dbConnectionName = _dlgInfo.ConnectionName Then
                    tableType = StandardizeTableType(schemaManager.GetCurrentlyLinkedTableDefinition(tableName, dbConnectionName, Nothing).GetTableType().ToString())
                    If (tableType = "Views" Or tableType = "Tables") Then
                        tableUniqueName = GetSchemaAndTableDisplayText(tableName, False)

                        item = New ListItem(tableUniqueName, tableName)
                        cmbTableName.Items.Add(item)
                        If (BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.Fk.TargetTableName) Then
                            cmbTableName.SelectedItem = item
                        End If
                    End If
                End If
            Next
        End If

        ' Same fallback as in InitializeControls: take the table-name prefix of UniqueFieldName,
        ' or else the first table.
        If cmbTableName.SelectedIndex < 0 And cmbTableName.Items.Count > 0 Then
            Dim selectedIndex As Integer = 0
            If _dlgInfo.FieldName <> _dlgInfo.UniqueFieldName Then
                Dim part1 As String = _dlgInfo.UniqueFieldName.Substring(0, _dlgInfo.UniqueFieldName.Length - _dlgInfo.FieldName.Length - 1)
                selectedIndex = cmbTableName.FindStringExact(part1)
            End If
            If selectedIndex < 0 Then selectedIndex = 0
            cmbTableName.SelectedIndex = selectedIndex
        End If

        cmbTableName.ResumeLayout(False)
        If IsNothing(_dlgInfo.Fki) Then
            ' The connection is passed on so the field list comes from the same database as the
            ' table list.
            PopulateFieldList(SelectedTableUniqueName, "", dbconnection)
        Else
            PopulateFieldList(SelectedTableUniqueName, _dlgInfo.Fki.TargetUniqueFieldName, dbconnection)
        End If
        PopulateKeyNameList()

        cmbForeignKeyName.Text = _dlgInfo.Fk.KeyName
        ' Collapses the advanced panel unless the key already has several target fields.
        If _dlgInfo.Fk.TargetUniqueFieldNames.Count <= 1 Then
            btnAdvanced_Click(Nothing, Nothing)
        End If
        AddInfotip("This is the name of the virtual foreign key that you can refer to in your generated code.<br>" _
                    & "The name must not conflict with the names of any physical foreign keys.<br>" _
                    & "However, you can share the name with other virtual foreign keys to create a composite foreign key.", pnlAdvanced, InfoTipPointToField.Location.X, 9)
        If Not _new Then
            cmbForeignKeyName.Enabled = False
            lblForeignKeyName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs when a key name is picked. When the name belongs to an existing key, the composite
    ''' notice is updated and the target table text is set to that key's target.
    ''' </summary>
    Private Sub ForeignKeyNameChanged()
        Dim fkInfo As FKInfo

        Dim keysArray As FKInfo() = CType(_dlgInfo.KeysInfo.ToArray(GetType(TabUtils.FKInfo)), FKInfo())

        fkInfo = FindKey(keysArray, cmbForeignKeyName.Text)

        If Not (IsNothing(fkInfo)) Then
            ' When the label is empty or equals the original name, a multi-field key gets the
            ' notice that it is already composite. Otherwise it gets the warning that reuse will
            ' make it composite. A key with at most one field clears the label in both cases.
            If (lblCompositeForeignKey.Text = "") Or (lblCompositeForeignKey.Text = _originalKeyName) Then
                If fkInfo.TargetUniqueFieldNames.Count <= 1 Then
                    lblCompositeForeignKey.Text = ""
                Else
                    lblCompositeForeignKey.Text = "This key is a composite foreign key."
                End If
            Else
                If fkInfo.TargetUniqueFieldNames.Count <= 1 Then
                    lblCompositeForeignKey.Text = ""
                Else
                    lblCompositeForeignKey.Text = "Using this key name will convert it to a composite foreign key."
                End If
            End If
            cmbTableName.Text = fkInfo.TargetTableName
        End If
    End Sub
    ''' <summary>
    ''' Offers only virtual key names, so a user can reuse a virtual name to build a composite key.
    ''' Physical names do not appear; btnOk_Click still checks a typed name against them.
    ''' </summary>
    Private Sub PopulateKeyNameList()
        Dim fkInfo As FKInfo

        Dim keysArray As FKInfo() = CType(_dlgInfo.KeysInfo.ToArray(GetType(TabUtils.FKInfo)), FKInfo())

        cmbForeignKeyName.SuspendLayout()
        cmbForeignKeyName.Items.Clear()
        For Each fkInfo In keysArray
            If fkInfo.Virtual Then
                cmbForeignKeyName.Items.Add(New ListItem(fkInfo.KeyName, fkInfo.KeyName))
            End If
        Next
        cmbForeignKeyName.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Toggles the advanced panel. A Nothing sender forces the collapsed state, which the
    ''' initializers and the second constructor rely on.
    ''' </summary>
    Private Sub btnAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        Dim frm As MainForm = MainForm.Instance

        If IsNothing(sender) Or pnlAdvanced.Visible Then
            pnlAdvanced.Visible = False
            btnAdvanced.Image = MainForm.LoadImageResource("navigate_down2.png")
            ' The collapsed height is the basic panel plus the button panel. The expanded height
            ' is the basic panel plus the advanced panel.
            Me.ClientSize = New System.Drawing.Size(ClientSize.Width, pnlBasic.Size.Height + pnlButtons.Size.Height)
        Else
            pnlAdvanced.Visible = True
            btnAdvanced.Image = MainForm.LoadImageResource("navigate_up2.png")
            Me.ClientSize = New System.Drawing.Size(ClientSize.Width, pnlBasic.Size.Height + pnlAdvanced.Size.Height)
        End If
    End Sub

    ''' <summary>
    ''' btnOk carries no DialogResult (a modal dialog closes as soon as its result is set): the
    ''' handler sets OK where it accepts, and every check that must keep the dialog open leaves it
    ''' at None.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The checks run in a fixed order: source selections first, then the target table, its
        ' primary key, the field and key names, the field type, name collisions and data types.
        ' Only after all of them pass is _dlgInfo changed.
        Dim errorMessage As String
        Dim sTableName As String
        Try
            ' The Finally block restores the cursor on every exit, including each early Exit Sub
            ' and Return.
            Me.Cursor = Cursors.WaitCursor
            errorMessage = ""

            ' A first validity check on the stored table name that does not collect detail. The
            ' later check at the end of this block reports the error text from IsValidTableName.
            If Not TableSchemaManager.IsValidTableName(SelectedTableUniqueName) Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Unable to save changes because table name is not valid for GalvaVik Designer."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            If DBFTGroup.tblDBGroup.cmbDatabase.Text = "" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a database server name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Database Server Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            ' These placeholder texts are compared literally, so they must match the entries
            ' DBFTGroup inserts.
            If DBFTGroup.tblDBGroup.cmbDatabase.Text = "<Please select a database>" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a database name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Database Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            If DBFTGroup.tblDBGroup.cmbTable.Text = "<Please select a table>" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a table name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            If DBFTGroup.cmbField.Text = "<Please select a field>" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a foreign key field name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Field Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            ' Rejects an empty target table and the divider entry.
            If cmbTableName.Text = "" Or cmbTableName.Text = divider Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a table name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            errorMessage = ""
            If Not TableSchemaManager.IsValidTableName(SelectedTableUniqueName, errorMessage) Then
                DialogResult = System.Windows.Forms.DialogResult.None
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            ' The stored (raw) table name and the displayed field text are kept for the lookups
            ' below.
            sTableName = SelectedTableUniqueName
            Dim saveFieldName1 As String = cmbFieldName.Text
            Dim mytbl As XmlTableDefinition = Nothing

            ' With an application directory, the target definition comes from the schema manager.
            ' Otherwise it comes from the cached map, and from the database when it is not cached.
            If isAppDirExist Then
                Dim schemaManager As SchemaManagement.SchemaManager = Common.SchemaMgr
                Dim tableSchemaManager As TableSchemaManager = schemaManager.GetTableSchemaManager(sTableName, _dlgInfo.ConnectionName)
                mytbl = tableSchemaManager.TableDefintionAccordingToSchema(True)
            Else
                Dim rlistItem As RichListItem
                rlistItem = DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem
                Dim dbconnection As BaseClasses.Configuration.DatabaseConnection = rlistItem.Info
                If Not _TableDefMap Is Nothing Then
                    mytbl = CType(_TableDefMap(sTableName), XmlTableDefinition)
                End If
                If (mytbl Is Nothing) Then 'if can't get the table definistion from the schema manager the get it from the db
                    mytbl = ApplicationFunctions.GetTableDefinition(sTableName, dbconnection, False)
                End If
            End If
            ' The target table must have a primary key, real or virtual. This check comes before
            ' the field and key-name checks.
            If Not mytbl.HasPrimayKey() Then
                Dim s As String
                DialogResult = System.Windows.Forms.DialogResult.None
                s = TableNamingManager.GetTableNameFromTableUniqueName(sTableName)
                errorMessage = "The " & s & " table or view does not have a primary key.  If you wish to point a virtual foreign key to it, please add a virtual primary key to " & s & "."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                System.Windows.Forms.MessageBox.Show(errorMessage, "Missing Primary Key", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                cmbTableName.Select()
                Return
            ElseIf cmbFieldName.Text.Trim = "" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a field name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                System.Windows.Forms.MessageBox.Show(errorMessage, "Missing Field Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                cmbFieldName.Focus()
                Return
            ElseIf cmbForeignKeyName.Text.Trim = "" Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "Please specify a foreign key name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                System.Windows.Forms.MessageBox.Show(errorMessage, "Missing Foreign Key Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                cmbForeignKeyName.Focus()
                Return
            End If
            ' Finds the chosen target column by UniqueName. Types that cannot hold a foreign key
            ' are refused, and primary-key or unique columns pass silently. Any other column needs
            ' the user to confirm with OK. If no column matches, the loop ends without any check,
            ' and the later GetColumnByAnyName lookup reports the missing field.
            Dim collimnDefs As ColumnDefinition() = mytbl.GetColumns
            Dim collimnDef As ColumnDefinition

            For Each collimnDef In collimnDefs
                If collimnDef.UniqueName = saveFieldName1 Then
                    If Not GalvaVik.Designer.Designer.DoesForeignKeyApply(collimnDef) Then
                        DialogResult = System.Windows.Forms.DialogResult.None
                        errorMessage = "The selected field has a database type that cannot be used as a foreign key."
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                        MessageBox.Show(errorMessage, "Invalid Data Type", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        cmbFieldName.Focus()
                        cmbFieldName.Select()
                        Return
                    End If
                    If collimnDef.PrimaryKey = True Or collimnDef.Unique = True Then
                        Exit For
                    End If
                    ' Set to None before the prompt, so that choosing OK continues the checks with
                    ' the dialog still open until the result is set to OK near the end.
                    DialogResult = System.Windows.Forms.DialogResult.None
                    errorMessage = "The selected 'To' field may not contain unique data.  Consequently, if you use this field as a foreign key and it contains non-unique data, your application users may be unable to see all possible field values in certain contexts where only a single value can be displayed. Press OK to continue anyway, Cancel to select another field."
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                    If MessageBox.Show(errorMessage, "Possible Ambiguous Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Cancel")
                        cmbFieldName.Focus()
                        cmbFieldName.Select()
                        Return
                    Else
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply OK")
                        Exit For
                    End If
                End If
            Next collimnDef

            ' A snapshot of the keys taken before the new key can be appended. The collision
            ' checks and FindKey below use this array.
            Dim keysArray As TabUtils.FKInfo() = CType(_dlgInfo.KeysInfo.ToArray(GetType(TabUtils.FKInfo)), TabUtils.FKInfo())
            ' Collision checks run only when the name differs from the one at open.
            If Me.cmbForeignKeyName.Text <> _originalKeyName Then
                If IsKeyNameInUse(keysArray, Me.cmbForeignKeyName.Text) Then
                    ' A name used by a physical key is refused outright. A virtual name may be
                    ' reused after confirmation, which makes the key composite.
                    If IsKeyNameForAPhysicalKey(keysArray, Me.cmbForeignKeyName.Text) Then
                        errorMessage = "There is already a physical foreign key with the name " & Me.cmbForeignKeyName.Text & " in the database.  Virtual foreign keys cannot share their names with physical foreign keys.  Please enter a different virtual foreign key name."
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                        System.Windows.Forms.MessageBox.Show(errorMessage, "Illegal Virtual Foreign Key Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        DialogResult = System.Windows.Forms.DialogResult.None
                        cmbForeignKeyName.Focus()
                        Return
                    Else
                        errorMessage = "There is already a virtual foreign key with the name " & Me.cmbForeignKeyName.Text & ".  If you reuse that name, you will be creating a composite (multiple column) foreign key.  The Display Foreign Key As feature is " _
                                & "not available for composite foreign keys.  Reuse foreign key name?"
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                        If System.Windows.Forms.MessageBox.Show(errorMessage, "Duplicate Virtual Foreign Key Name", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Exclamation) <> DialogResult.OK Then
                            Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Cancel")
                            DialogResult = System.Windows.Forms.DialogResult.None
                            cmbForeignKeyName.Focus()
                            Return
                        Else
                            Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply OK")
                        End If
                    End If
                End If
            End If
            ' The source table definition is resolved with the same schema-manager, map or
            ' database choice as the target.
            Dim tblSourceDefinitionToCompareTo As XmlTableDefinition = Nothing
            If isAppDirExist Then
                Dim schemaManager As SchemaManagement.SchemaManager = Common.SchemaMgr
                Dim tableSchemaManager As TableSchemaManager = schemaManager.GetTableSchemaManager(_dlgInfo.TableName, _dlgInfo.ConnectionName)
                tblSourceDefinitionToCompareTo = tableSchemaManager.TableDefintionAccordingToSchema(True)
            Else
                Dim rlistItem As RichListItem
                rlistItem = DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem
                Dim dbconnection As BaseClasses.Configuration.DatabaseConnection = rlistItem.Info
                If Not _TableDefMap Is Nothing Then
                    tblSourceDefinitionToCompareTo = CType(_TableDefMap(_dlgInfo.TableName), XmlTableDefinition)
                End If
                If (tblSourceDefinitionToCompareTo Is Nothing) Then 'if can't get the table definistion from the schema manager the get it from the db
                    tblSourceDefinitionToCompareTo = ApplicationFunctions.GetTableDefinition(_dlgInfo.TableName, dbconnection, False)
                End If
            End If
            ' The source column is looked up by its field name and the target by the chosen field
            ' text. Either one missing stops the save.
            Dim columnSource As ColumnDefinition = tblSourceDefinitionToCompareTo.GetColumnByAnyName(_dlgInfo.FieldName)
            Dim columnTarget As ColumnDefinition = mytbl.GetColumnByAnyName(saveFieldName1)

            If columnSource Is Nothing Or columnTarget Is Nothing Then
                DialogResult = System.Windows.Forms.DialogResult.None
                errorMessage = "The selected fields could not be found in their tables.  Please select another field."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbFieldName.Focus()
                Exit Sub
            End If

            errorMessage = "The fields you selected have different data types, and your application may have run-time data conversion errors if you create this virtual foreign key.  " & vbCrLf & columnSource.DisplayName & " is of type " & columnSource.DatabaseType & " and " & columnTarget.DisplayName & " is of type " & columnTarget.DatabaseType & "."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
            ' The database type strings are compared as text. On a mismatch the user must confirm
            ' with OK, or the dialog stays open.
            If columnSource.DatabaseType <> columnTarget.DatabaseType Then
                If MessageBox.Show(errorMessage, "Mismatched Data Types", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Cancel")
                    DialogResult = System.Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply OK")

            ' A name that matches an existing key reuses that entry, and the dialog's own Fk is
            ' dropped. An unmatched name appends the dialog's Fk to KeysInfo. For example, picking
            ' an existing one-column key VFK_X ends with VFK_X holding two field pairs.
            Dim foundFKInfo As FKInfo = FindKey(keysArray, Me.cmbForeignKeyName.Text)
            If IsNothing(foundFKInfo) Then
                _dlgInfo.KeysInfo.Add(_dlgInfo.Fk)
            Else
                _dlgInfo.Fk = foundFKInfo
            End If

            ' For new keys any prior field pair is cleared, so the next step appends a fresh
            ' FKFieldInfo instead of overwriting a pair that belongs to a reused key.
            If _new Then
                _dlgInfo.Fki = Nothing
            End If
            _dlgInfo.Fk.TargetTableName = SelectedTableUniqueName
            _dlgInfo.Fk.TargetTableOwner = mytbl.Owner
            _dlgInfo.Fk.KeyName = Me.cmbForeignKeyName.Text
            ' A new pair maps the source unique field to the chosen target field. For an edit,
            ' only the target field of the existing pair changes.
            If IsNothing(_dlgInfo.Fki) Then
                _dlgInfo.Fki = New TabUtils.FKFieldInfo(_dlgInfo.UniqueFieldName, Me.cmbFieldName.Text, False)
                _dlgInfo.Fk.TargetUniqueFieldNames.Add(_dlgInfo.Fki)
            Else
                _dlgInfo.Fki.TargetUniqueFieldName = Me.cmbFieldName.Text
            End If
            ' The dialog accepts: OK closes it.
            DialogResult = System.Windows.Forms.DialogResult.OK
            ' When multiple databases are not supported and FindConnection returns True, the
            ' result becomes Abort, even though _dlgInfo has already been updated above.
            If Not (WizardUtils.IsMultipleDatabaseSupported()) AndAlso FindConnection(DBFTGroup.tblDBGroup.cmbDatabase.Text) Then
                DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            ' Reached only on the OK path: the build-change status is reset to None.
            StateManager.ChangeType = StateManager.BuildStatus.None
        Catch
            DialogResult = System.Windows.Forms.DialogResult.OK
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Function FindConnection(ByVal dbcon As String) As Boolean
        For Each connection As BaseClasses.Configuration.DatabaseConnection In DBConnections
            If Not connection.DatabaseName = dbcon Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Cancel closes the dialog without touching _dlgInfo.
    ''' </summary>
    Private Sub bntCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Opens the help topic registered under this dialog's name.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "VirtualForeignKeyDialog")
    End Sub
    ''' <summary>
    ''' Fills the target field list and picks a default. The order of preference is an exact
    ''' previousFieldname match, then a field matching UniqueFieldName or FieldName, then the last
    ''' primary or unique column, then the first name ending in ID, then the first field. Passing
    ''' dbconn reads columns from the database instead of the schema manager.
    ''' </summary>
    Private Sub PopulateFieldList(ByVal tableName As String, ByVal previousFieldname As String, Optional ByVal dbconn As BaseClasses.Configuration.DatabaseConnection = Nothing)
        Dim field As ColumnDefinition
        Dim fields As ColumnDefinition()
        Dim tbleDefntion As XmlTableDefinition
        Dim item As ListItem
        Dim prevDefault As ListItem = Nothing
        Dim prevDefaultIndex As Integer = 0
        Dim errorMessage As String
        Dim schemaManager As SchemaManagement.SchemaManager
        Dim tableSchemaManager As TableSchemaManager

        cmbFieldName.Items.Clear()
        ' A blank table or the divider leaves the field list empty.
        If tableName <> "" And Not tableName = divider Then
            Dim saveTblName As String
            saveTblName = ""
            ' All callers pass SelectedTableUniqueName as tableName, so checking the selected name
            ' here checks the same table.
            If Not TableSchemaManager.IsValidTableName(SelectedTableUniqueName, saveTblName) Then
                errorMessage = "Unable to retrieve field information for table " & tableName & " " & saveTblName
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Schema Querying Problem", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If
            ' Without a connection, the definition comes from the schema manager for
            ' _dlgInfo.ConnectionName.
            If (dbconn Is Nothing) Then
                schemaManager = Common.SchemaMgr
                tableSchemaManager = schemaManager.GetTableSchemaManager(tableName, _dlgInfo.ConnectionName)
                tbleDefntion = tableSchemaManager.TableDefintionAccordingToSchema(True)
            Else
                tbleDefntion = ApplicationFunctions.GetTableDefinition(tableName, dbconn, False)
            End If

            If IsNothing(tbleDefntion) Then
                errorMessage = "Unable to retrieve field information for table " & tableName
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                MessageBox.Show(errorMessage, "Schema Querying Problem", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cmbTableName.Focus()
                Exit Sub
            End If

            fields = tbleDefntion.GetColumns()
            prevDefault = Nothing
            prevDefaultIndex = 0
            cmbFieldName.SuspendLayout()
            cmbFieldName.Items.Clear()
            For Each field In fields

                item = New ListItem(field.UniqueName, field.UniqueName)
                cmbFieldName.Items.Add(item)


                ' This test runs on every field, so an exact previousFieldname match replaces an
                ' earlier match on UniqueFieldName or FieldName.
                If BaseClasses.Utils.StringUtils.InvariantUCase(field.UniqueName) = BaseClasses.Utils.StringUtils.InvariantUCase(previousFieldname) Then
                    prevDefault = item
                End If
                ' Only while nothing is chosen yet: match the source's unique name, or match the
                ' source field name against the column display name.
                If IsNothing(prevDefault) Then
                    If BaseClasses.Utils.StringUtils.InvariantUCase(field.UniqueName) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.UniqueFieldName) Then
                        prevDefault = item
                    ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(field.DisplayName) = BaseClasses.Utils.StringUtils.InvariantUCase(_dlgInfo.FieldName) Then
                        prevDefault = item
                    End If
                End If
                prevDefaultIndex = prevDefaultIndex + 1
            Next
            If IsNothing(prevDefault) Then
                For Each field In fields
                    ' No Exit For, so the last primary or unique column in the list becomes the
                    ' default.
                    If field.PrimaryKey Or field.Unique Then 'always pick a primary key if possible
                        prevDefault = CType(cmbFieldName.Items(cmbFieldName.FindStringExact(field.UniqueName)), ListItem)
                    End If
                Next
            End If
            If IsNothing(prevDefault) Then
                Dim lookIt As ListItem
                For Each lookIt In cmbFieldName.Items
                    ' Case-insensitive suffix test, first match wins; for example, OrderId
                    ' qualifies before a later CustomerID.
                    If lookIt.Text.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("ID") Then
                        prevDefault = lookIt
                        Exit For
                    End If
                Next
            End If
            ' The final fallback selects the first field. With no fields, the selection stays
            ' Nothing.
            If IsNothing(prevDefault) And cmbFieldName.Items.Count > 0 Then
                prevDefault = CType(cmbFieldName.Items(0), ListItem)
            End If
            cmbFieldName.SelectedItem = prevDefault
            cmbFieldName.ResumeLayout(False)
        End If
    End Sub
    ''' <summary>
    ''' Shows a reminder that the source and target columns must hold related data. The label is
    ''' cleared while either target combo is empty.
    ''' </summary>
    Private Sub UpdateWarning()
        If cmbTableName.Text = "" Or cmbFieldName.Text = "" Then
            lblWarning.Text = ""
            Exit Sub
        End If
        Dim toTableName As String
        toTableName = GetSchemaAndTableDisplayText(SelectedTableUniqueName, False)
        ' Builds a line such as "Please make sure that the Orders.CustomerID and the
        ' dbo.Customers.ID fields ...", using the source names from _dlgInfo and the target names
        ' from the combos.
        lblWarning.Text = "Please make sure that the " & _dlgInfo.TableDisplayName & "." & _dlgInfo.UniqueFieldName & " and the " & toTableName & "." & cmbFieldName.Text & " fields in the database actually contain related data."
    End Sub
    ''' <summary>
    ''' The connection comes from the database item whenever a server is selected. In the first
    ''' constructor path that item's Info is Nothing, so fields still come from the schema manager.
    ''' </summary>
    Private Sub cmbTableName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTableName.SelectedIndexChanged
        Dim connection As BaseClasses.Configuration.DatabaseConnection = Nothing
        If Not (DBFTGroup.tblDBGroup.cmbServers.SelectedItem Is Nothing) Then
            connection = CType(DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info
        End If
        ' Skipped during construction. InitializeControls fills the field list itself, with the
        ' saved target field.
        If Not _startingUp Then
            PopulateFieldList(SelectedTableUniqueName, cmbFieldName.Text, connection)
        End If
        UpdateWarning()
    End Sub

    ''' <summary>
    ''' A picked key name updates the composite notice and the target table.
    ''' </summary>
    Private Sub cmbForeignKeyName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbForeignKeyName.SelectedIndexChanged
        ForeignKeyNameChanged()
    End Sub


    Private Sub cmbFieldName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFieldName.SelectedIndexChanged
        UpdateWarning()
    End Sub

    ''' <summary>
    ''' Clears the main form's open-dialog flag and stores the window size and location for the next
    ''' open.
    ''' </summary>
    Private Sub VirtualForeignKeyDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub VirtualForeignKeyDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only F1 with no modifier opens help, and only that key is marked handled.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            e.Handled = True
            Me.btnHelp.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Marks a dialog as open on the main form and restores the stored size and location.
    ''' KeyPreview is set again here, because the first constructor sets it only when the source
    ''' table definition was found.
    ''' </summary>
    Private Sub VirtualForeignKeyDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KeyPreview = True
        MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

End Class
End Namespace
