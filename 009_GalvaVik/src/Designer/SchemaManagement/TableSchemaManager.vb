Namespace Designer.SchemaManagement

    ''' <summary>
    ''' One table under the schema manager: the definition the application has linked (its file
    ''' in the data access folder), the definition read from the database now, and what differs
    ''' between them: the table action and the per-column changes.
    ''' </summary>
    Friend Class TableSchemaManager

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum MigrationAction
            None
            Automatic
            Link
            UnLink
            ReLink
            Invalid
            NotSupported
        End Enum

        Private _TableName As String
        Private _Connection As BaseClasses.Configuration.DatabaseConnection
        Private _Linked As XmlTableDefinition
        Private _InDatabase As XmlTableDefinition
        Private _Action As MigrationAction = MigrationAction.None
        Private _ColumnChanges As New ArrayList
        Private _FKChanges As New ArrayList
        Private _Scanned As Boolean = False
        Private _Renamed As New Hashtable

        Friend Sub New(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal linkedTableDefinition As XmlTableDefinition)
            _TableName = tableName
            _Connection = connection
            _Linked = linkedTableDefinition
        End Sub

#Region " Properties "

        Friend ReadOnly Property TableName() As String
            Get
                Return _TableName
            End Get
        End Property

        Friend ReadOnly Property Connection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return _Connection
            End Get
        End Property

        Friend ReadOnly Property ConnectionName() As String
            Get
                If _Connection IsNot Nothing Then Return _Connection.ConnectionName
                If _Linked IsNot Nothing Then Return _Linked.ConnectionName
                Return ""
            End Get
        End Property

        Friend ReadOnly Property DatabaseName() As String
            Get
                If _Connection Is Nothing Then Return ""
                Return _Connection.DatabaseName
            End Get
        End Property

        ''' <summary>The definition the application has linked; Nothing for a table not linked.</summary>
        Friend Property CurrentlyLinkedTableDefintion() As XmlTableDefinition
            Get
                Return _Linked
            End Get
            Set(ByVal value As XmlTableDefinition)
                _Linked = value
            End Set
        End Property

        ''' <summary>
        ''' The definition read from the database by the last scan; Nothing when the table is gone.
        ''' With scanIfNeeded a table not scanned yet is scanned first.
        ''' </summary>
        Friend ReadOnly Property TableDefintionAccordingToSchema(Optional ByVal scanIfNeeded As Boolean = False) As XmlTableDefinition
            Get
                If scanIfNeeded AndAlso Not _Scanned Then ScanForChanges()
                Return _InDatabase
            End Get
        End Property

        ''' <summary>manager(scanIfNeeded) reads TableDefintionAccordingToSchema.</summary>
        Default Friend ReadOnly Property Item(ByVal scanIfNeeded As Boolean) As XmlTableDefinition
            Get
                Return TableDefintionAccordingToSchema(scanIfNeeded)
            End Get
        End Property

        Friend ReadOnly Property TableDefinitionInDatabase() As XmlTableDefinition
            Get
                Return _InDatabase
            End Get
        End Property

        ''' <summary>The linked definition when there is one, else the one from the database.</summary>
        Friend ReadOnly Property TableDefinition() As XmlTableDefinition
            Get
                If _Linked IsNot Nothing Then Return _Linked
                Return _InDatabase
            End Get
        End Property

        Friend ReadOnly Property MyTableDef() As XmlTableDefinition
            Get
                Return TableDefinition
            End Get
        End Property

        Friend Function GetCurrentlyLinkedTableDefinition() As XmlTableDefinition
            Return _Linked
        End Function

        Friend Property TableMigrationAction() As MigrationAction
            Get
                Return _Action
            End Get
            Set(ByVal value As MigrationAction)
                _Action = value
            End Set
        End Property

        ''' <summary>ColumnSchemaChanges of the columns that differ, from the last scan.</summary>
        Friend ReadOnly Property ColumnChanges() As ArrayList
            Get
                Return _ColumnChanges
            End Get
        End Property

        ''' <summary>ForeignKeyChange entries of the last scan.</summary>
        Friend ReadOnly Property FKChanges() As ArrayList
            Get
                Return _FKChanges
            End Get
        End Property

        Friend Function GetColumns() As ColumnDefinition()
            If TableDefinition Is Nothing Then Return New ColumnDefinition() {}
            Return TableDefinition.GetColumns()
        End Function

#End Region

#Region " Scanning "

        ''' <summary>
        ''' Reads the table from the database and compares it with the linked definition: a table
        ''' only in the database is to be linked, one only linked is to be unlinked, and one in
        ''' both is relinked when a column or an explicit foreign key was added, dropped or changed.
        ''' </summary>
        Friend Sub ScanForChanges()
            _Scanned = True
            _ColumnChanges.Clear()
            _FKChanges.Clear()
            _Renamed.Clear()
            If _Connection Is Nothing Then
                _InDatabase = Nothing
            Else
                _InDatabase = SchemaLookup.GetTableSchema(_TableName, _Connection, False)
            End If

            If _InDatabase Is Nothing AndAlso _Linked Is Nothing Then
                _Action = MigrationAction.Invalid
            ElseIf _InDatabase Is Nothing Then
                _Action = MigrationAction.UnLink
            ElseIf _Linked Is Nothing Then
                _Action = MigrationAction.Link
                ' A table linked for the first time takes its names from the naming policy.
                Dim uniqueName As String = TableNamingManager.GetTableUniqueName(_Connection.DatabaseServer, _Connection.DatabaseName, _InDatabase.Owner, _TableName)
                _InDatabase.TableCodeName = TableNamingManager.GetTableCodeNameFromTableUniqueName(uniqueName)
                _InDatabase.FolderName = TableNamingManager.GetFolderNameFromTableUniqueName(uniqueName)
                _InDatabase.MenuName = TableNamingManager.GetMenuNameFromTableUniqueName(uniqueName)
                _InDatabase.QSPath = TableNamingManager.GetQSPathFromTableUniqueName(uniqueName)
            Else
                ' A linked table keeps the names the application has for it.
                _InDatabase.TableCodeName = _Linked.TableCodeName
                _InDatabase.FolderName = _Linked.FolderName
                _InDatabase.MenuName = _Linked.MenuName
                _InDatabase.QSPath = _Linked.QSPath
                CompareColumns()
                CompareForeignKeys()
                If _ColumnChanges.Count > 0 OrElse _FKChanges.Count > 0 Then
                    _Action = MigrationAction.ReLink
                Else
                    _Action = MigrationAction.None
                End If
            End If
        End Sub

        Private Sub CompareColumns()
            For Each linkedCol As ColumnDefinition In _Linked.GetColumns()
                If linkedCol.TableAliasName IsNot Nothing AndAlso linkedCol.TableAliasName <> "" Then Continue For
                Dim dbCol As ColumnDefinition = _InDatabase.GetColumnByDisplayName(linkedCol.DisplayName)
                Dim change As New ColumnSchemaChanges(linkedCol.DisplayName)
                If dbCol Is Nothing Then
                    change.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete
                    _ColumnChanges.Add(change)
                    Continue For
                End If
                ' Each setting the database changed is kept as its linked and its database value.
                If linkedCol.DatabaseType <> dbCol.DatabaseType Then change.DatabaseType = New SchemaChange(linkedCol.DatabaseType, dbCol.DatabaseType, "")
                If linkedCol.LengthSet <> dbCol.LengthSet Then change.Length = New SchemaChange(linkedCol.LengthSet, dbCol.LengthSet, "")
                If linkedCol.PrimaryKey <> dbCol.PrimaryKey Then change.PrimaryKey = New SchemaChange(CStr(linkedCol.PrimaryKey), CStr(dbCol.PrimaryKey), "")
                If linkedCol.NotNull <> dbCol.NotNull Then change.NotNull = New SchemaChange(CStr(linkedCol.NotNull), CStr(dbCol.NotNull), "")
                If linkedCol.Identity <> dbCol.Identity Then change.Identity = New SchemaChange(CStr(linkedCol.Identity), CStr(dbCol.Identity), "")
                If linkedCol.DBDefaultValue <> dbCol.DBDefaultValue Then change.DatabaseDefaultValue = New SchemaChange(linkedCol.DBDefaultValue, dbCol.DBDefaultValue, "")
                If change.DatabaseType IsNot Nothing OrElse change.Length IsNot Nothing OrElse change.PrimaryKey IsNot Nothing _
                    OrElse change.NotNull IsNot Nothing OrElse change.Identity IsNot Nothing OrElse change.DatabaseDefaultValue IsNot Nothing Then
                    change.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Change
                    _ColumnChanges.Add(change)
                End If
            Next
            For Each dbCol As ColumnDefinition In _InDatabase.GetColumns()
                If _Linked.GetColumnByDisplayName(dbCol.DisplayName) Is Nothing Then
                    Dim change As New ColumnSchemaChanges(dbCol.DisplayName)
                    change.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Add
                    _ColumnChanges.Add(change)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The database's explicit keys against the linked ones: a key of the same name with other
        ''' columns or parent changed, a key gone under its name but found under another renamed,
        ''' otherwise deleted; a key only in the database added.
        ''' </summary>
        Private Sub CompareForeignKeys()
            Dim dbKeys As ArrayList = _InDatabase.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
            Dim matched As New ArrayList
            For Each linkedKey As ForeignKey In _Linked.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                Dim sameName As ForeignKey = _InDatabase.GetForeignKey(linkedKey.Name)
                If sameName IsNot Nothing Then
                    matched.Add(sameName)
                    If Not SameKey(linkedKey, sameName) Then
                        _FKChanges.Add(New ForeignKeyChange(linkedKey.Name, ForeignKeyChange.Action.Change, linkedKey, sameName))
                    End If
                    Continue For
                End If
                Dim renamed As ForeignKey = Nothing
                For Each dbKey As ForeignKey In dbKeys
                    If Not matched.Contains(dbKey) AndAlso _Linked.GetForeignKey(dbKey.Name) Is Nothing AndAlso SameKey(linkedKey, dbKey) Then
                        renamed = dbKey
                        Exit For
                    End If
                Next
                If renamed IsNot Nothing Then
                    matched.Add(renamed)
                    _FKChanges.Add(New ForeignKeyChange(linkedKey.Name, ForeignKeyChange.Action.Rename, linkedKey, renamed))
                Else
                    _FKChanges.Add(New ForeignKeyChange(linkedKey.Name, ForeignKeyChange.Action.Delete, linkedKey, Nothing))
                End If
            Next
            For Each dbKey As ForeignKey In dbKeys
                If Not matched.Contains(dbKey) Then _FKChanges.Add(New ForeignKeyChange(dbKey.Name, ForeignKeyChange.Action.Add, Nothing, dbKey))
            Next
        End Sub

        Private Shared Function SameKey(ByVal a As ForeignKey, ByVal b As ForeignKey) As Boolean
            Return String.Equals(a.ParentTable, b.ParentTable, StringComparison.InvariantCultureIgnoreCase) AndAlso a.ColumnsEqual(b)
        End Function

        Friend Function GetColumnSchemaChanges(ByVal columnName As String) As ColumnSchemaChanges
            For Each change As ColumnSchemaChanges In _ColumnChanges
                If String.Equals(change.ColumnName, columnName, StringComparison.InvariantCultureIgnoreCase) Then Return change
            Next
            Return Nothing
        End Function

        Friend Function GetColumnSchemaChanges(ByVal col As ColumnDefinition) As ColumnSchemaChanges
            Return GetColumnSchemaChanges(col.DisplayName)
        End Function

        ''' <summary>What the last scan found for the column; None when it is unchanged.</summary>
        Friend Function GetColumnAction(ByVal columnName As String) As ColumnSchemaChanges.MigrationAction
            Dim change As ColumnSchemaChanges = GetColumnSchemaChanges(columnName)
            If change Is Nothing Then Return ColumnSchemaChanges.MigrationAction.None
            Return change.ColumnMigrationAction
        End Function

        Friend Function GetColumnAction(ByVal col As ColumnDefinition) As ColumnSchemaChanges.MigrationAction
            Return GetColumnAction(col.DisplayName)
        End Function

        ''' <summary>
        ''' Records that the new column newName is the dropped column oldName renamed: the new
        ''' column's change becomes a rename from oldName, and the drop of oldName is withdrawn.
        ''' </summary>
        Friend Sub RenameColumn(ByVal oldName As String, ByVal newName As String)
            Dim added As ColumnSchemaChanges = GetColumnSchemaChanges(newName)
            Dim dropped As ColumnSchemaChanges = GetColumnSchemaChanges(oldName)
            If added Is Nothing OrElse dropped Is Nothing Then Return
            added.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename
            added.IsColumnRenamed = True
            added.DisplayName = New SchemaChange(oldName, newName, "")
            _ColumnChanges.Remove(dropped)
            _Renamed(newName) = dropped
        End Sub

        ''' <summary>Turns a recorded rename back into an added column and a dropped one.</summary>
        Friend Sub UndoColumnRename(ByVal newName As String)
            Dim renamed As ColumnSchemaChanges = GetColumnSchemaChanges(newName)
            Dim dropped As ColumnSchemaChanges = CType(_Renamed(newName), ColumnSchemaChanges)
            If renamed Is Nothing OrElse dropped Is Nothing Then Return
            renamed.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Add
            renamed.IsColumnRenamed = False
            renamed.DisplayName = Nothing
            _ColumnChanges.Add(dropped)
            _Renamed.Remove(newName)
        End Sub

        ''' <summary>The old name of a column renamed with RenameColumn, or Nothing.</summary>
        Friend Function GetRenamedFrom(ByVal newName As String) As String
            Dim dropped As ColumnSchemaChanges = CType(_Renamed(newName), ColumnSchemaChanges)
            If dropped Is Nothing Then Return Nothing
            Return dropped.ColumnName
        End Function

        ''' <summary>
        ''' Gives the column's foreign key to parentTable a display column (DFKA): the first text
        ''' column of the parent outside its key, as the parent's columns are ordered.
        ''' </summary>
        Friend Sub UpdateColumnDisplayForeignKeyAs(ByVal col As ColumnDefinition, ByVal parentTable As String, ByVal parentOwner As String)
            Dim parentDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(parentTable)
            If parentDef Is Nothing Then Return
            For Each parentCol As ColumnDefinition In parentDef.GetColumns()
                If parentCol.Type = "String" AndAlso Not parentCol.PrimaryKey Then
                    For Each fk As ForeignKey In col.GetForeignKeys()
                        For Each fkc As ForeignKeyColumn In fk.Columns
                            If fkc.InternalName = col.InternalName Then fkc.DisplayAs = parentCol.DisplayName
                        Next
                    Next
                    col.ForeignKeyColumnDisplay = parentCol.DisplayName
                    col.ForeignKeyTableOwner = parentOwner
                    Return
                End If
            Next
        End Sub

        ''' <summary>Every column with a foreign key but no display formula gets one.</summary>
        Friend Sub UpdateTableDisplayForeignKeyAs()
            If _Linked Is Nothing Then Return
            For Each col As ColumnDefinition In _Linked.GetColumns()
                Dim fk As ForeignKey = col.ForeignKey
                If fk Is Nothing Then Continue For
                Dim display As String = col.ForeignKeyColumnDisplay
                If display Is Nothing OrElse display.Trim() = "" Then UpdateColumnDisplayForeignKeyAs(col, fk.ParentTable, fk.ParentTableOwner)
            Next
        End Sub

        ''' <summary>
        ''' The display name of the first column whose name equals searchString, ignoring case;
        ''' with contains, the first whose name contains it. "" when none does.
        ''' </summary>
        Friend Shared Function FindColumnMatch(ByVal columns() As ColumnDefinition, ByVal searchString As String, Optional ByVal contains As Boolean = False) As String
            If columns Is Nothing OrElse searchString Is Nothing Then Return ""
            Dim search As String = searchString.ToUpperInvariant()
            For Each col As ColumnDefinition In columns
                Dim name As String = col.DisplayName.ToUpperInvariant()
                If name = search OrElse (contains AndAlso name.Contains(search)) Then Return col.DisplayName
            Next
            Return ""
        End Function

#End Region

#Region " Name checks "

        Private Const InvalidNameChars As String = "[]""'`;"

        ''' <summary>A table name is usable when it is not blank and holds no quote, bracket or semicolon.</summary>
        Friend Shared Function IsValidTableName(ByVal tableName As String, Optional ByRef errorMessage As String = Nothing) As Boolean
            If tableName Is Nothing OrElse tableName.Trim() = "" Then
                errorMessage = "The table name cannot be blank."
                Return False
            End If
            If tableName.IndexOfAny(InvalidNameChars.ToCharArray()) >= 0 Then
                errorMessage = "The table name " & tableName & " contains one of the characters " & InvalidNameChars & " which are not supported."
                Return False
            End If
            errorMessage = ""
            Return True
        End Function

        Friend Shared Function IsValidColumnName(ByVal columnName As String) As Boolean
            Return columnName IsNot Nothing AndAlso columnName.Trim() <> "" AndAlso columnName.IndexOfAny(InvalidNameChars.ToCharArray()) < 0
        End Function

        Friend Shared Function IsValidDatabaseName(ByVal databaseName As String) As Boolean
            Return databaseName Is Nothing OrElse databaseName.IndexOfAny(InvalidNameChars.ToCharArray()) < 0
        End Function

        ''' <summary>A database file path (Access, SQL CE) must name an existing file.</summary>
        Friend Shared Function IsValidDatabasePath(ByVal path As String) As Boolean
            Return path IsNot Nothing AndAlso path.Trim() <> "" AndAlso System.IO.File.Exists(path)
        End Function

#End Region

    End Class

End Namespace
