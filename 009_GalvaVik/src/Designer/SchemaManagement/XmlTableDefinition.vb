' Keeps one designer table definition as an XML Definition document, with in-memory lists of its
' column and foreign-key objects and the database connection held beside it. Scalar table settings
' are read and written straight through the document. Columns and foreign keys are loaded from the
' document once, when a file is read. After that, AddColumn, DeleteColumn, SetForeignKey and
' RemoveColumnForeignKey change both the document and the lists together. Foreign keys are stored
' per column in the document and grouped by key name into ForeignKey objects on load. Shared
' helpers work over lists of tables: they find tables by name, build a parent-to-children key map
' and spread the in-use mark along explicit keys.
Imports System.IO
Imports System.Xml
Imports GalvaVik.Designer

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' A table as the designer keeps it: its definition file (a Definition document), the columns
    ''' read from it, the foreign keys stored under those columns and the database connection the
    ''' table comes from. Column and key changes are written into the definition document; SaveXML
    ''' writes the document to disk.
    ''' </summary>
    Friend Class XmlTableDefinition

        ''' <summary>
        ''' The document every property reads and writes. The column and key lists below mirror
        ''' parts of it and must be kept in step with it.
        ''' </summary>
        Private _Definition As Definition
        ''' <summary>
        ''' ColumnDefinition objects in the order they were loaded or added. Lookups return the
        ''' first match in this order.
        ''' </summary>
        Private _Columns As New ArrayList
        ''' <summary>
        ''' ForeignKey objects, one per key name. A key spanning several columns holds one
        ''' ForeignKeyColumn per column.
        ''' </summary>
        Private _ForeignKeys As New ArrayList
        ''' <summary>
        ''' Held only in memory. The document stores just the connection name, so setting this does
        ''' not change ConnectionName.
        ''' </summary>
        Private _Connection As BaseClasses.Configuration.DatabaseConnection
        ''' <summary>
        ''' Empty until a file is read or SaveXML succeeds.
        ''' </summary>
        Private _FilePath As String = ""

#Region " Constructors "

        ''' <summary>
        ''' Starts an empty document typed as a table, with no columns or keys.
        ''' </summary>
        Friend Sub New()
            _Definition = New Definition()
            _Definition.SetDocType(XmlDefinition.DocTypes.Table)
        End Sub

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            Me.New()
            Me.Connection = connection
            ' Copies the connection's name into the document, so a saved file can find the
            ' connection again when reloaded through the file constructor.
            If connection IsNot Nothing Then Me.ConnectionName = connection.ConnectionName
        End Sub

        ''' <summary>
        ''' Reads a table definition file. The connection is looked up by the file's connection
        ''' name in connections, when a list is given.
        ''' </summary>
        Friend Sub New(ByVal fileInfo As FileInfo, ByVal connections As DatabaseConnectionList)
            _Definition = New Definition(fileInfo)
            _FilePath = fileInfo.FullName
            ' Columns must be loaded before foreign keys. LoadForeignKeys looks each key's column
            ' up in _Columns to take its unique name, and uses the bare internal name when no
            ' column is found.
            LoadColumns()
            LoadForeignKeys()
            ' Without a list, or when the file stores no connection name, Connection stays Nothing
            ' while ConnectionName still reads from the document.
            If connections IsNot Nothing AndAlso Me.ConnectionName <> "" Then
                _Connection = connections.Item(Me.ConnectionName)
            End If
        End Sub

#End Region

#Region " Definition document "

        ''' <summary>
        ''' Definition, aw, TableDefinition, User and cdf all hand back the same document object. A
        ''' change made through any of them is seen through all the others and through every
        ''' property of this class.
        ''' </summary>
        Friend ReadOnly Property Definition() As Definition
            Get
                Return _Definition
            End Get
        End Property

        Friend ReadOnly Property aw() As Definition
            Get
                Return _Definition
            End Get
        End Property

        Friend ReadOnly Property TableDefinition() As Definition
            Get
                Return _Definition
            End Get
        End Property

        Friend ReadOnly Property User() As Definition
            Get
                Return _Definition
            End Get
        End Property

        Friend Function cdf() As Definition
            Return _Definition
        End Function

        ''' <summary>
        ''' Set by the file constructor and by a successful SaveXML. Setting it by hand neither
        ''' saves nor reloads anything.
        ''' </summary>
        Friend Property FilePath() As String
            Get
                Return _FilePath
            End Get
            Set(ByVal value As String)
                _FilePath = value
            End Set
        End Property

        Friend Function GetXml() As String
            Return _Definition.GetXml()
        End Function

        ''' <summary>
        ''' The path is remembered only when the document's save reports success, so a failed save
        ''' leaves FilePath at the last good location.
        ''' </summary>
        Friend Function SaveXML(ByVal filename As String) As Boolean
            Dim saved As Boolean = _Definition.SaveXml(filename)
            If saved Then _FilePath = filename
            Return saved
        End Function

        Friend Function GetQueryDefinition() As String
            Return _Definition.GetQueryDefinition()
        End Function

        Friend Sub SetQueryDefinition(ByVal queryDefinitionStr As String)
            _Definition.SetQueryDefinition(queryDefinitionStr)
        End Sub

#End Region

#Region " Table properties "

        Friend Property Connection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return _Connection
            End Get
            Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
                _Connection = value
            End Set
        End Property

        ''' <summary>
        ''' The name stored in the document, which the file constructor uses to look the connection
        ''' up. Changing it leaves the Connection object as it was.
        ''' </summary>
        Friend Property ConnectionName() As String
            Get
                Return _Definition.GetConnectionName()
            End Get
            Set(ByVal value As String)
                _Definition.SetConnectionName(value)
            End Set
        End Property

        Friend Property TableName() As String
            Get
                Return _Definition.GetTableName()
            End Get
            Set(ByVal value As String)
                _Definition.SetTableName(value)
            End Set
        End Property

        Friend Property Owner() As String
            Get
                Return _Definition.GetOwner()
            End Get
            Set(ByVal value As String)
                _Definition.SetOwner(value)
            End Set
        End Property

        Friend Property TableCodeName() As String
            Get
                Return _Definition.GetTableCodeName()
            End Get
            Set(ByVal value As String)
                _Definition.SetTableCodeName(value)
            End Set
        End Property

        Friend Property TableAliasName() As String
            Get
                Return _Definition.GetTableAliasName()
            End Get
            Set(ByVal value As String)
                _Definition.SetTableAliasName(value)
            End Set
        End Property

        Friend Property TableStoredProcPrefix() As String
            Get
                Return _Definition.GetTableStoredProcPrefix()
            End Get
            Set(ByVal value As String)
                _Definition.SetTableStoredProcPrefix(value)
            End Set
        End Property

        Friend Property ConcurrencyMethod() As String
            Get
                Return _Definition.GetConcurrencyMethod()
            End Get
            Set(ByVal value As String)
                _Definition.SetConcurrencyMethod(value)
            End Set
        End Property

        Friend Property PagingMethod() As String
            Get
                Return _Definition.GetPagingMethod()
            End Get
            Set(ByVal value As String)
                _Definition.SetPagingMethod(value)
            End Set
        End Property

        Friend Property FolderName() As String
            Get
                Return _Definition.GetFolderName()
            End Get
            Set(ByVal value As String)
                _Definition.SetFolderName(value)
            End Set
        End Property

        Friend Property MenuName() As String
            Get
                Return _Definition.GetMenuName()
            End Get
            Set(ByVal value As String)
                _Definition.SetMenuName(value)
            End Set
        End Property

        Friend Property QSPath() As String
            Get
                Return _Definition.GetQSPath()
            End Get
            Set(ByVal value As String)
                _Definition.SetQSPath(value)
            End Set
        End Property

        Friend Property Version() As String
            Get
                Return _Definition.GetVersion()
            End Get
            Set(ByVal value As String)
                _Definition.SetVersion(value)
            End Set
        End Property

        ''' <summary>"", "NORMAL" or "TO_BE_UNLINKED".</summary>
        Friend Property Status() As String
            Get
                Return _Definition.GetTableStatus()
            End Get
            Set(ByVal value As String)
                _Definition.SetTableStatus(value)
            End Set
        End Property

        ''' <summary>
        ''' Stored in the document, so SetInUse and CreateVirtualTable change what is saved.
        ''' </summary>
        Friend Property InUse() As Boolean
            Get
                Return _Definition.GetInUse()
            End Get
            Set(ByVal value As Boolean)
                _Definition.SetInUse(value)
            End Set
        End Property

        Friend ReadOnly Property IsRoleTable() As Boolean
            Get
                Return _Definition.GetIsRoleTable()
            End Get
        End Property

        Friend ReadOnly Property RoleRoleId() As String
            Get
                Return _Definition.GetRoleRoleIDField()
            End Get
        End Property

        ''' <summary>
        ''' The table type; a file without one, or with another value in the Type attribute (the
        ''' table function type shares it), reads as GENERIC.
        ''' </summary>
        Friend Property Type() As Definition.TABLETYPES
            Get
                ' Matching runs over the enum's names with an invariant, case-insensitive
                ' comparison, then parses the matched name itself. So stored text "virtual" yields
                ' VIRTUAL, even though the exact-case Enum.Parse is used.
                Dim t As String = _Definition.GetTableType()
                For Each name As String In [Enum].GetNames(GetType(Definition.TABLETYPES))
                    If String.Equals(name, t, StringComparison.InvariantCultureIgnoreCase) Then
                        Return CType([Enum].Parse(GetType(Definition.TABLETYPES), name), Definition.TABLETYPES)
                    End If
                Next
                Return Definition.TABLETYPES.GENERIC
            End Get
            Set(ByVal value As Definition.TABLETYPES)
                _Definition.SetTableType(value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the raw stored text, unlike Type, which maps unknown values to GENERIC.
        ''' </summary>
        Friend Function GetTableType() As String
            Return _Definition.GetTableType()
        End Function

        Friend Function GetTableName() As String
            Return _Definition.GetTableName()
        End Function

        Friend Function GetOwner() As String
            Return _Definition.GetOwner()
        End Function

        Friend Function GetConnectionName() As String
            Return _Definition.GetConnectionName()
        End Function

        Friend Function GetIsRoleTable() As Boolean
            Return _Definition.GetIsRoleTable()
        End Function

        ''' <summary>
        ''' Both overloads only forward to the document class, for callers that hold either an enum
        ''' value or its text.
        ''' </summary>
        Friend Shared Function IsUserType(ByVal type As Definition.TABLETYPES) As Boolean
            Return Definition.isUserType(type)
        End Function

        Friend Shared Function IsUserType(ByVal type As String) As Boolean
            Return Definition.isUserType(type)
        End Function

#End Region

#Region " Record permissions "

        ' Each permission is read plainly; the overload taking a source also stamps where the
        ' value came from (the database scan or the user).

        Friend Property CanCreateRecords() As Boolean
            Get
                Return _Definition.GetCanCreateRecords()
            End Get
            Set(ByVal value As Boolean)
                _Definition.SetCanCreateRecords(value)
            End Set
        End Property

        Friend WriteOnly Property CanCreateRecords(ByVal source As XmlDefinition.DataSources) As Boolean
            Set(ByVal value As Boolean)
                _Definition.SetCanCreateRecords(value)
                _Definition.SetCanCreateRecordsDataSource(source)
            End Set
        End Property

        ''' <summary>Whether new records can be added to the table.</summary>
        Friend WriteOnly Property CanUse(ByVal source As XmlDefinition.DataSources) As Boolean
            Set(ByVal value As Boolean)
                ' Forwards to the create permission with the same source. Edit, delete and view
                ' are left as they are.
                Me.CanCreateRecords(source) = value
            End Set
        End Property

        Friend Property CanEditRecords() As Boolean
            Get
                Return _Definition.GetCanEditRecords()
            End Get
            Set(ByVal value As Boolean)
                _Definition.SetCanEditRecords(value)
            End Set
        End Property

        Friend WriteOnly Property CanEditRecords(ByVal source As XmlDefinition.DataSources) As Boolean
            Set(ByVal value As Boolean)
                _Definition.SetCanEditRecords(value)
                _Definition.SetCanEditRecordsDataSource(source)
            End Set
        End Property

        Friend Property CanDeleteRecords() As Boolean
            Get
                Return _Definition.GetCanDeleteRecords()
            End Get
            Set(ByVal value As Boolean)
                _Definition.SetCanDeleteRecords(value)
            End Set
        End Property

        Friend WriteOnly Property CanDeleteRecords(ByVal source As XmlDefinition.DataSources) As Boolean
            Set(ByVal value As Boolean)
                _Definition.SetCanDeleteRecords(value)
                _Definition.SetCanDeleteRecordsDataSource(source)
            End Set
        End Property

        Friend Property CanViewRecords() As Boolean
            Get
                Return _Definition.GetCanViewRecords()
            End Get
            Set(ByVal value As Boolean)
                _Definition.SetCanViewRecords(value)
            End Set
        End Property

        Friend WriteOnly Property CanViewRecords(ByVal source As XmlDefinition.DataSources) As Boolean
            Set(ByVal value As Boolean)
                _Definition.SetCanViewRecords(value)
                _Definition.SetCanViewRecordsDataSource(source)
            End Set
        End Property

        ''' <summary>The user's choice: a read-only table takes no inserts, updates or deletes.</summary>
        Friend Sub SetReadOnlyInformation(ByVal isReadOnly As Boolean)
            ' Viewing is left untouched. With isReadOnly True, the three calls store False for
            ' create, edit and delete, each stamped as set by the user.
            Me.CanCreateRecords(XmlDefinition.DataSources.User) = Not isReadOnly
            Me.CanEditRecords(XmlDefinition.DataSources.User) = Not isReadOnly
            Me.CanDeleteRecords(XmlDefinition.DataSources.User) = Not isReadOnly
        End Sub

        ''' <summary>
        ''' Called when the user changes the key of the table: records can be edited and deleted
        ''' only while the table has a primary key, real or virtual.
        ''' </summary>
        Friend Sub SetModifyInformation()
            ' Counts virtual key columns as well as real ones, through GetPrimaryColumns. Viewing
            ' is tied to the key here too, so a table whose last key column is cleared can no
            ' longer be viewed, edited or deleted.
            Dim hasKey As Boolean = HasPrimayKey()
            Me.CanEditRecords(XmlDefinition.DataSources.User) = hasKey
            Me.CanDeleteRecords(XmlDefinition.DataSources.User) = hasKey
            Me.CanViewRecords(XmlDefinition.DataSources.User) = hasKey
        End Sub

#End Region

#Region " Columns "

        ''' <summary>
        ''' The tags AddColumn writes for a new column, in this order. ColumnValue supplies the text
        ''' for each, and tags left out of this list are not written by AddColumn.
        ''' </summary>
        Private Shared ReadOnly _columnTagsWritten() As Definition.columnTags = { _
            Definition.columnTags.DISPLAY_NAME, Definition.columnTags.DEFAULT_UI_NAME, Definition.columnTags.TYPE, _
            Definition.columnTags.DB_TYPE, Definition.columnTags.LENGTH_SET, Definition.columnTags.DEFAULT_, _
            Definition.columnTags.DB_DEFAULT, Definition.columnTags.CONSTRAINT, Definition.columnTags.INDEX, _
            Definition.columnTags.UNIQUE, Definition.columnTags.FUNCTION_, Definition.columnTags.FORMAT, _
            Definition.columnTags.DB_FORMAT, Definition.columnTags.PK, Definition.columnTags.PERMANENT, _
            Definition.columnTags.COMPUTED_IN_DB, Definition.columnTags.IDENTITY, Definition.columnTags.READ_ONLY, _
            Definition.columnTags.NOT_NULL, Definition.columnTags.CASE_SENSITIVE, _
            Definition.columnTags.COLLATION, Definition.columnTags.FULL_TEXT, Definition.columnTags.VISIBLE_WIDTH, _
            Definition.columnTags.TABLE_ALIAS_NAME, Definition.columnTags.TABLE_CLASS_NAME, Definition.columnTags.PK_VIRTUAL, _
            Definition.columnTags.EXCLUDE_FROM_PAGE, Definition.columnTags.APPLY_LABELTEXT, Definition.columnTags.APPLY_DEFAULTVALUE, _
            Definition.columnTags.APPLY_DFKA}

        ''' <summary>
        ''' Booleans are stored as "Y" or "N", and IsYes reads them back.
        ''' </summary>
        Private Shared Function YN(ByVal value As Boolean) As String
            If value Then Return "Y"
            Return "N"
        End Function

        ''' <summary>
        ''' Trims and upper-cases first. " y ", "Yes", "true" and "1" are all True, while Nothing,
        ''' "", "N" and any other text give False.
        ''' </summary>
        Private Shared Function IsYes(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Select Case value.Trim().ToUpperInvariant()
                Case "Y", "YES", "TRUE", "1"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Turns one tag into the column's value as document text, with booleans going through YN.
        ''' A tag with no case here gives "".
        ''' </summary>
        Private Shared Function ColumnValue(ByVal col As ColumnDefinition, ByVal tag As Definition.columnTags) As String
            Select Case tag
                Case Definition.columnTags.DISPLAY_NAME : Return col.DisplayName
                Case Definition.columnTags.DEFAULT_UI_NAME : Return col.DefaultUiName
                Case Definition.columnTags.TYPE : Return col.Type
                Case Definition.columnTags.DB_TYPE : Return col.DatabaseType
                Case Definition.columnTags.LENGTH_SET : Return col.LengthSet
                Case Definition.columnTags.DEFAULT_ : Return col.DefaultValue
                Case Definition.columnTags.DB_DEFAULT : Return col.DBDefaultValue
                Case Definition.columnTags.CONSTRAINT : Return col.Constraint
                Case Definition.columnTags.INDEX : Return YN(col.Index)
                Case Definition.columnTags.UNIQUE : Return YN(col.Unique)
                Case Definition.columnTags.FUNCTION_ : Return col.ColumnFunction
                Case Definition.columnTags.FORMAT : Return col.Format
                Case Definition.columnTags.DB_FORMAT : Return col.DBFormat
                Case Definition.columnTags.PK : Return YN(col.PrimaryKey)
                Case Definition.columnTags.PERMANENT : Return YN(col.Permanent)
                Case Definition.columnTags.COMPUTED_IN_DB : Return YN(col.ComputedInDataBase)
                Case Definition.columnTags.IDENTITY : Return YN(col.Identity)
                Case Definition.columnTags.READ_ONLY : Return YN(col.ReadOnlyColumn)
                Case Definition.columnTags.NOT_NULL : Return YN(col.NotNull)
                Case Definition.columnTags.CASE_SENSITIVE : Return YN(col.CaseSensitive)
                Case Definition.columnTags.COLLATION : Return col.Collation
                Case Definition.columnTags.FULL_TEXT : Return YN(col.FullText)
                Case Definition.columnTags.VISIBLE_WIDTH : Return col.VisibleWidth
                Case Definition.columnTags.TABLE_ALIAS_NAME : Return col.TableAliasName
                Case Definition.columnTags.TABLE_CLASS_NAME : Return col.TableClassName
                Case Definition.columnTags.PK_VIRTUAL : Return YN(col.VirtualPrimayKey)
                Case Definition.columnTags.EXCLUDE_FROM_PAGE : Return col.ExcludeFromPage
                Case Definition.columnTags.APPLY_LABELTEXT : Return YN(col.ApplyLabelText)
                Case Definition.columnTags.APPLY_DEFAULTVALUE : Return YN(col.ApplyDefaultValue)
                Case Definition.columnTags.APPLY_DFKA : Return YN(col.ApplyDFKA)
            End Select
            Return ""
        End Function

        ''' <summary>Builds the column objects from the Column elements, in priority order.</summary>
        Private Sub LoadColumns()
            ' Clears first so a reload does not duplicate columns. A document with no column
            ' section leaves the list empty.
            _Columns.Clear()
            If _Definition.ColumnDefinition Is Nothing Then Return
            For Each el As XmlElement In _Definition.GetElementByPriority(_Definition.ColumnDefinition)
                ' Elements with no internal-name attribute are skipped, because every value is
                ' looked up by that name.
                Dim n As String = el.GetAttribute(XmlDefinition._DATA_INTERNAL_NAME)
                If n Is Nothing OrElse n = "" Then Continue For
                _Columns.Add(ReadColumn(n))
            Next
        End Sub

        ''' <summary>Builds the column object of one Column element, by internal name.</summary>
        Private Function ReadColumn(ByVal n As String) As ColumnDefinition
            ' Each value is fetched from the document by internal name and tag. Boolean tags go
            ' through IsYes, so a missing tag reads as False, except CASE_SENSITIVE, where an
            ' empty value counts as True. Required comes from IsRequired rather than a tag, and Me
            ' is passed so the column belongs to this table.
            Dim d As Definition = _Definition
            Return New ColumnDefinition(n, _
                    d.GetValue(n, Definition.columnTags.DISPLAY_NAME), d.GetValue(n, Definition.columnTags.DEFAULT_UI_NAME), _
                    d.GetValue(n, Definition.columnTags.TYPE), d.GetValue(n, Definition.columnTags.DB_TYPE), _
                    d.GetValue(n, Definition.columnTags.LENGTH_SET), d.GetValue(n, Definition.columnTags.DEFAULT_), _
                    d.GetValue(n, Definition.columnTags.DB_DEFAULT), d.GetValue(n, Definition.columnTags.CONSTRAINT), _
                    IsYes(d.GetValue(n, Definition.columnTags.INDEX)), IsYes(d.GetValue(n, Definition.columnTags.UNIQUE)), _
                    d.GetValue(n, Definition.columnTags.FUNCTION_), d.GetValue(n, Definition.columnTags.FORMAT), _
                    d.GetValue(n, Definition.columnTags.DB_FORMAT), IsYes(d.GetValue(n, Definition.columnTags.PK)), _
                    IsYes(d.GetValue(n, Definition.columnTags.PERMANENT)), IsYes(d.GetValue(n, Definition.columnTags.COMPUTED_IN_DB)), _
                    IsYes(d.GetValue(n, Definition.columnTags.IDENTITY)), IsYes(d.GetValue(n, Definition.columnTags.READ_ONLY)), _
                    d.IsRequired(n), IsYes(d.GetValue(n, Definition.columnTags.NOT_NULL)), _
                    d.GetValue(n, Definition.columnTags.CASE_SENSITIVE) = "" OrElse IsYes(d.GetValue(n, Definition.columnTags.CASE_SENSITIVE)), _
                    d.GetValue(n, Definition.columnTags.COLLATION), IsYes(d.GetValue(n, Definition.columnTags.FULL_TEXT)), _
                    d.GetValue(n, Definition.columnTags.VISIBLE_WIDTH), d.GetValue(n, Definition.columnTags.TABLE_ALIAS_NAME), _
                    d.GetValue(n, Definition.columnTags.TABLE_CLASS_NAME), IsYes(d.GetValue(n, Definition.columnTags.PK_VIRTUAL)), Me, _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_INITIALIZE_READING_RECORD)), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_INITIALIZE_INSERTING_RECORD)), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_INITIALIZE_UPDATING_RECORD)), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_VALIDATE_INSERTING_RECORD)), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_VALIDATE_UPDATING_RECORD)), _
                    d.GetValue(n, Definition.columnTags.READING_RECORD_FORMULA), d.GetValue(n, Definition.columnTags.INSERTING_RECORD_FORMULA), _
                    d.GetValue(n, Definition.columnTags.UPDATING_RECORD_FORMULA), d.GetValue(n, Definition.columnTags.INSERTING_FORMULA), _
                    d.GetValue(n, Definition.columnTags.UPDATING_FORMULA), d.GetValue(n, Definition.columnTags.EXCLUDE_FROM_PAGE), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_LABELTEXT)), IsYes(d.GetValue(n, Definition.columnTags.APPLY_DEFAULTVALUE)), _
                    IsYes(d.GetValue(n, Definition.columnTags.APPLY_DFKA)))
        End Function

        ''' <summary>
        ''' Adds a column built outside the table (as a schema scan does): its values are written
        ''' into the definition under its internal name and the column is attached to this table.
        ''' A column with no internal name gets the next free number.
        ''' </summary>
        Friend Sub AddColumn(ByVal columnDef As ColumnDefinition)
            ' Nothing, "" and non-numeric names such as "Amount" are all replaced, because the
            ' document addresses column elements by number. Integer.Parse below relies on this.
            If columnDef.InternalName Is Nothing OrElse columnDef.InternalName = "" OrElse Not IsNumeric(columnDef.InternalName) Then
                columnDef.InternalName = NextInternalName()
            End If
            Dim count As Integer = Integer.Parse(columnDef.InternalName)
            ' Writes each listed tag under that number. Values for tags outside
            ' _columnTagsWritten, such as the initialize and validate settings, are not taken from
            ' columnDef.
            For Each tag As Definition.columnTags In _columnTagsWritten
                _Definition.CreateOrUpdateColumn(tag, count, ColumnValue(columnDef, tag))
            Next
            ' The column kept in the list is a fresh one read back from the document and bound to
            ' this table, not columnDef itself. Only DataSource is copied over, since ReadColumn
            ' does not read it.
            Dim attached As ColumnDefinition = ReadColumn(columnDef.InternalName)
            attached.DataSource = columnDef.DataSource
            _Columns.Add(attached)
        End Sub

        ''' <summary>
        ''' Returns one more than the highest numeric internal name: for columns "0", "1" and "4"
        ''' the result is "5", and for an empty table "0". Non-numeric names are ignored.
        ''' </summary>
        Private Function NextInternalName() As String
            Dim max As Integer = -1
            For Each c As ColumnDefinition In _Columns
                If IsNumeric(c.InternalName) AndAlso CInt(c.InternalName) > max Then max = CInt(c.InternalName)
            Next
            Return CStr(max + 1)
        End Function

        ''' <summary>
        ''' Adds to a virtual (query) table a copy of a column of one of its source tables, marked
        ''' with the alias and name of that table, and returns the copy.
        ''' </summary>
        Friend Function AddColumnAsVirtual(ByVal tableAlias As String, ByVal tableName As String, ByVal sourceColumn As ColumnDefinition) As ColumnDefinition
            ' The copy keeps every setting of the source column but takes a new number, the given
            ' alias and table name, and no owning table. AddColumn then binds a re-read copy to
            ' this one.
            Dim col As New ColumnDefinition(NextInternalName(), sourceColumn.DisplayName, sourceColumn.DefaultUiName, sourceColumn.Type, _
                sourceColumn.DatabaseType, sourceColumn.LengthSet, sourceColumn.DefaultValue, sourceColumn.DBDefaultValue, _
                sourceColumn.Constraint, sourceColumn.Index, sourceColumn.Unique, sourceColumn.ColumnFunction, sourceColumn.Format, _
                sourceColumn.DBFormat, sourceColumn.PrimaryKey, sourceColumn.Permanent, sourceColumn.ComputedInDataBase, _
                sourceColumn.Identity, sourceColumn.ReadOnlyColumn, sourceColumn.Required, sourceColumn.NotNull, _
                sourceColumn.CaseSensitive, sourceColumn.Collation, sourceColumn.FullText, sourceColumn.VisibleWidth, _
                tableAlias, tableName, sourceColumn.VirtualPrimayKey, Nothing, _
                sourceColumn.ApplyInitializeReadingRecord, sourceColumn.ApplyInitializeInsertingRecord, sourceColumn.ApplyInitializeUpdatingRecord, _
                sourceColumn.ApplyValidateInsertingRecord, sourceColumn.ApplyValidateUpdatingRecord, _
                sourceColumn.InitializeReadingRecordFormula, sourceColumn.InitializeInsertingRecordFormula, sourceColumn.InitializeUpdatingRecordFormula, _
                sourceColumn.ValidateInsertingRecordFormula, sourceColumn.ValidateUpdatingRecordFormula, sourceColumn.ExcludeFromPage, _
                sourceColumn.ApplyLabelText, sourceColumn.ApplyDefaultValue, sourceColumn.ApplyDFKA)
            AddColumn(col)
            ' AddColumn appends the attached column last. So the last list entry is the copy as
            ' stored in this table, not the col object built above.
            Return CType(_Columns(_Columns.Count - 1), ColumnDefinition)
        End Function

        ''' <summary>Removes a column, and the foreign keys it is part of, by internal name.</summary>
        Friend Sub DeleteColumn(ByVal internalName As String)
            ' When several columns share the internal name, the last one found is the one removed.
            Dim col As ColumnDefinition = Nothing
            For Each c As ColumnDefinition In _Columns
                If c.InternalName = internalName Then col = c
            Next
            If col Is Nothing Then Return
            ' Every key the column takes part in is dropped from the in-memory list as a whole,
            ' even a key that also spans other columns. Explicit is passed with getByType False,
            ' so it does not filter.
            For Each fk As ForeignKey In GetForeignKeys(col, False, ForeignKey.ForeignKeyType.Explicit)
                _ForeignKeys.Remove(fk)
            Next
            ' A name with no matching column has already returned, changing nothing. Otherwise the
            ' column element leaves the document before the object is taken from the list and
            ' disposed.
            _Definition.RemoveElement(_Definition.ColumnDefinition, internalName)
            _Columns.Remove(col)
            col.Dispose()
        End Sub

        Friend Sub DeleteColumn(ByVal col As ColumnDefinition)
            ' Looks up by internal name only. Passing a column of another table removes this
            ' table's column with the same number, if there is one.
            DeleteColumn(col.InternalName)
        End Sub

        Friend Function GetColumns() As ColumnDefinition()
            ' Returns a new array, so callers may change it without touching the list, though the
            ' column objects themselves are shared.
            Return CType(_Columns.ToArray(GetType(ColumnDefinition)), ColumnDefinition())
        End Function

        ''' <summary>Display names of the columns; only numeric ones when numericOnly is set.</summary>
        Friend Function GetFields(ByVal numericOnly As Boolean) As List(Of String)
            Dim fields As New List(Of String)
            For Each c As ColumnDefinition In _Columns
                ' With numericOnly set and no connection held, every column is skipped and the
                ' list comes back empty.
                If numericOnly AndAlso (_Connection Is Nothing OrElse Not c.IsDatabaseTypeNumeric) Then Continue For
                fields.Add(c.DisplayName)
            Next
            Return fields
        End Function

        Private Shared Function SameName(ByVal a As String, ByVal b As String) As Boolean
            ' Nothing on either side never matches. Otherwise the comparison ignores case under
            ' the invariant culture.
            Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso String.Equals(a, b, StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Returns the first column whose display name matches, ignoring case.
        ''' </summary>
        Friend Function GetColumnByDisplayName(ByVal displayName As String) As ColumnDefinition
            For Each c As ColumnDefinition In _Columns
                If SameName(c.DisplayName, displayName) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds a column by unique name (alias.name), display name, internal name or label, in
        ''' that order.
        ''' </summary>
        Friend Function GetColumnByAnyName(ByVal name As String) As ColumnDefinition
            ' Each pass scans all columns before the next kind of name is tried. A unique-name
            ' match therefore wins over a display-name match on an earlier column.
            If name Is Nothing Then Return Nothing
            For Each c As ColumnDefinition In _Columns
                If SameName(c.UniqueName, name) Then Return c
            Next
            Dim col As ColumnDefinition = GetColumnByDisplayName(name)
            If col IsNot Nothing Then Return col
            For Each c As ColumnDefinition In _Columns
                ' The label compared here is DefaultUiName, checked in the same pass as the
                ' internal name.
                If SameName(c.InternalName, name) OrElse SameName(c.DefaultUiName, name) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>The column with this display name that comes from the given table alias.</summary>
        Friend Function GetColumn(ByVal displayName As String, ByVal tableAlias As String) As ColumnDefinition
            For Each c As ColumnDefinition In _Columns
                ' An empty or Nothing alias matches any source, so the first column with that
                ' display name is returned. Otherwise the alias may equal either the column's
                ' table alias or its table class name.
                If SameName(c.DisplayName, displayName) AndAlso _
                   ((tableAlias Is Nothing OrElse tableAlias = "") OrElse SameName(c.TableAliasName, tableAlias) OrElse SameName(c.TableClassName, tableAlias)) Then
                    Return c
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The table aliases its columns come from, alias to table name.</summary>
        Friend Function GetAllTableAlias() As IDictionary
            Dim aliases As New Hashtable
            For Each c As ColumnDefinition In _Columns
                ' Blank aliases are skipped, and the first column seen for each alias decides its
                ' table name. Keys are compared with case, so "o" and "O" become two entries.
                If c.TableAliasName IsNot Nothing AndAlso c.TableAliasName.Trim() <> "" AndAlso Not aliases.ContainsKey(c.TableAliasName) Then
                    aliases.Add(c.TableAliasName, c.TableClassName)
                End If
            Next
            Return aliases
        End Function

#End Region

#Region " Primary keys "

        Friend Function GetPrimaryColumns() As ArrayList
            Dim keys As New ArrayList
            For Each c As ColumnDefinition In _Columns
                ' Returns display names, not column objects, in column order. Real and virtual key
                ' columns count alike.
                If c.PrimaryKey OrElse c.VirtualPrimayKey Then keys.Add(c.DisplayName)
            Next
            Return keys
        End Function

        Friend Function HasPrimayKey() As Boolean
            ' True when at least one real or virtual key column exists.
            Return GetPrimaryColumns().Count > 0
        End Function

        ''' <summary>True when the key is one the user set (virtual) and the database has none.</summary>
        Friend Function IsPrimaryKeyVirtual() As Boolean
            ' Any real key column decides at once. One real key column plus one virtual gives
            ' False; virtual key columns only give True; no key at all gives False.
            Dim anyVirtual As Boolean = False
            For Each c As ColumnDefinition In _Columns
                If c.PrimaryKey Then Return False
                If c.VirtualPrimayKey Then anyVirtual = True
            Next
            Return anyVirtual
        End Function

#End Region

#Region " Foreign keys "

        ''' <summary>Groups the foreign-key elements stored under the columns into ForeignKey objects.</summary>
        Private Sub LoadForeignKeys()
            ' Keys are grouped by name in byName. Every column element carrying the same key name
            ' adds a column to one shared ForeignKey, so a two-column key stored under columns 3
            ' and 5 becomes one object with two columns.
            _ForeignKeys.Clear()
            Dim byName As New Hashtable
            For Each entry As KeyValuePair(Of String, XmlNodeList) In _Definition.GetColumnFks()
                Dim col As ColumnDefinition = Nothing
                ' Finds the column object for this entry by internal name, only to take its unique
                ' name.
                For Each c As ColumnDefinition In _Columns
                    If c.InternalName = entry.Key Then col = c
                Next
                For Each fkEl As XmlElement In entry.Value
                    ' An element with no name child reads as "", so all such elements join one key
                    ' named "".
                    Dim fkName As String = FkValue(fkEl, Definition.columnTags.FKNAME)
                    Dim fk As ForeignKey = CType(byName(fkName), ForeignKey)
                    If fk Is Nothing Then
                        Dim fkType As ForeignKey.ForeignKeyType = ForeignKey.ForeignKeyType.Explicit
                        ' "Implicit" in any case, or "1", reads as implicit; anything else,
                        ' including a missing value, is explicit. SetForeignKey writes the enum
                        ' name, which this check reads back.
                        If FkValue(fkEl, Definition.columnTags.FK_TYPE).ToUpperInvariant() = "IMPLICIT" OrElse FkValue(fkEl, Definition.columnTags.FK_TYPE) = "1" Then
                            fkType = ForeignKey.ForeignKeyType.Implicit
                        End If
                        fk = New ForeignKey(fkName, Me, FkValue(fkEl, Definition.columnTags.FKTABLE), FkValue(fkEl, Definition.columnTags.FKOWNER), fkType)
                        byName(fkName) = fk
                        _ForeignKeys.Add(fk)
                    End If
                    Dim uniqueName As String = entry.Key
                    ' Without a matching column, the internal name is used as the unique name.
                    If col IsNot Nothing Then uniqueName = col.UniqueName
                    fk.AddColumn(New ForeignKeyColumn(entry.Key, uniqueName, FkValue(fkEl, Definition.columnTags.FKCOLUMN), FkValue(fkEl, Definition.columnTags.FKCOLUMN_DISPLAY)))
                Next
            Next
        End Sub

        Private Shared Function FkValue(ByVal fkEl As XmlElement, ByVal tag As Definition.columnTags) As String
            ' A missing child element gives "". Stored text is HTML-decoded, so entity-encoded
            ' names come back in plain form.
            Dim node As XmlElement = fkEl.Item(Definition.GetTag(tag))
            If node Is Nothing Then Return ""
            Return System.Web.HttpUtility.HtmlDecode(node.InnerText)
        End Function

        Private Shared Function IsWanted(ByVal fk As ForeignKey, ByVal getByType As Boolean, ByVal fkType As ForeignKey.ForeignKeyType) As Boolean
            ' With getByType False, every key passes and fkType is ignored.
            Return Not getByType OrElse fk.Type = fkType
        End Function

        Private Shared Function HasColumn(ByVal fk As ForeignKey, ByVal col As ColumnDefinition) As Boolean
            For Each fkc As ForeignKeyColumn In fk.Columns
                If fkc.InternalName = col.InternalName Then Return True
            Next
            Return False
        End Function

        ''' <summary>All foreign keys of the table; only those of fkType when getByType is set.</summary>
        Friend Function GetForeignKeys(ByVal getByType As Boolean, ByVal fkType As ForeignKey.ForeignKeyType) As ArrayList
            Dim keys As New ArrayList
            For Each fk As ForeignKey In _ForeignKeys
                If IsWanted(fk, getByType, fkType) Then keys.Add(fk)
            Next
            Return keys
        End Function

        Friend Function GetForeignKeys() As ArrayList
            ' Returns every key, whatever its type.
            Return GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
        End Function

        ''' <summary>The foreign keys the column takes part in.</summary>
        Friend Function GetForeignKeys(ByVal col As ColumnDefinition, ByVal getByType As Boolean, ByVal fkType As ForeignKey.ForeignKeyType) As ArrayList
            Dim keys As New ArrayList
            For Each fk As ForeignKey In _ForeignKeys
                ' A key is returned when any of its columns carries the column's internal name.
                If IsWanted(fk, getByType, fkType) AndAlso HasColumn(fk, col) Then keys.Add(fk)
            Next
            Return keys
        End Function

        ''' <summary>
        ''' Matches by name ignoring case; a Nothing name finds nothing.
        ''' </summary>
        Friend Function GetForeignKey(ByVal fkName As String) As ForeignKey
            If fkName Is Nothing Then Return Nothing
            For Each fk As ForeignKey In _ForeignKeys
                If SameName(fk.Name, fkName) Then Return fk
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The column's foreign keys whose parent table is linked into the application and in use.
        ''' </summary>
        Friend Function GetInUsedFKs(ByVal schemaMgr As SchemaManager, ByVal col As ColumnDefinition, ByVal getByType As Boolean, ByVal fkType As ForeignKey.ForeignKeyType) As ArrayList
            Dim keys As New ArrayList
            For Each fk As ForeignKey In GetForeignKeys(col, getByType, fkType)
                ' Keeps only keys whose parent table is currently linked and marked in use. A
                ' Nothing schema manager keeps none.
                If IsParentInUse(schemaMgr, fk) Then keys.Add(fk)
            Next
            Return keys
        End Function

        Friend Function GetInUsedFKs(ByVal schemaMgr As SchemaManager, ByVal getByType As Boolean, ByVal fkType As ForeignKey.ForeignKeyType) As ArrayList
            ' Same filter as the overload above, but over all the table's keys instead of one
            ' column's.
            Dim keys As New ArrayList
            For Each fk As ForeignKey In GetForeignKeys(getByType, fkType)
                If IsParentInUse(schemaMgr, fk) Then keys.Add(fk)
            Next
            Return keys
        End Function

        Friend Function GetInUsedFK(ByVal schemaMgr As SchemaManager, ByVal fkName As String) As ForeignKey
            ' Searches every in-use key of the table, of either type, by name ignoring case. A
            ' Nothing name finds none.
            For Each fk As ForeignKey In GetInUsedFKs(schemaMgr, False, ForeignKey.ForeignKeyType.Explicit)
                If SameName(fk.Name, fkName) Then Return fk
            Next
            Return Nothing
        End Function

        Private Function IsParentInUse(ByVal schemaMgr As SchemaManager, ByVal fk As ForeignKey) As Boolean
            If schemaMgr Is Nothing Then Return False
            ' The parent is looked up by the table name stored in the key.
            Dim parentDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(fk.ParentTable)
            Return parentDef IsNot Nothing AndAlso parentDef.InUse
        End Function

        ''' <summary>
        ''' Stores a foreign key: any key of that name is replaced, in memory and under each of its
        ''' columns in the definition.
        ''' </summary>
        Friend Sub SetForeignKey(ByVal fk As ForeignKey)
            ' Lookup is by name ignoring case, so a new key "FK_A" replaces a stored "fk_a". The
            ' old key's elements are removed under each of its own columns, which may differ from
            ' the new key's columns.
            Dim old As ForeignKey = GetForeignKey(fk.Name)
            If old IsNot Nothing Then
                For Each fkc As ForeignKeyColumn In old.Columns
                    _Definition.RemoveColumnFK(Integer.Parse(fkc.InternalName), old.Name)
                Next
                _ForeignKeys.Remove(old)
            End If
            ' The key is bound to this table as its child before it is stored.
            fk.ChildTable = Me
            For Each fkc As ForeignKeyColumn In fk.Columns
                ' Internal names must be numeric here, as AddColumn makes them.
                Dim count As Integer = Integer.Parse(fkc.InternalName)
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FKNAME, count, fk.Name, fk.Name)
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FKTABLE, count, fk.Name, fk.ParentTable)
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FKOWNER, count, fk.Name, fk.ParentTableOwner)
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FKCOLUMN, count, fk.Name, fkc.ParentName)
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FKCOLUMN_DISPLAY, count, fk.Name, fkc.DisplayAs)
                ' The type is written as the enum name. LoadForeignKeys reads it back, recognising
                ' Implicit by its upper-cased text.
                _Definition.CreateOrUpdateColumnFK(Definition.columnTags.FK_TYPE, count, fk.Name, fk.Type.ToString())
            Next
            ' The stored key goes to the end of the list, so replacing a key moves it within
            ' GetForeignKeys results.
            _ForeignKeys.Add(fk)
        End Sub

        ''' <summary>Takes the column out of the named foreign key; a key left with no column goes.</summary>
        Friend Sub RemoveColumnForeignKey(ByVal col As ColumnDefinition, ByVal fkName As String)
            ' The document element is removed even when no key of that name is held in memory.
            _Definition.RemoveColumnFK(Integer.Parse(col.InternalName), fkName)
            Dim fk As ForeignKey = GetForeignKey(fkName)
            If fk Is Nothing Then Return
            ' Iterates over a copy so entries can be removed from the key's own column list during
            ' the loop.
            For Each fkc As ForeignKeyColumn In New ArrayList(fk.Columns)
                If fkc.InternalName = col.InternalName Then fk.Columns.Remove(fkc)
            Next
            ' A key whose last column was removed is dropped, so no key with zero columns stays in
            ' the list.
            If fk.Columns.Count = 0 Then _ForeignKeys.Remove(fk)
        End Sub

        ''' <summary>Name of a foreign key as seen through a table alias of a query.</summary>
        Friend Shared Function GenerateNamedQueryFkName(ByVal tableAliasName As String, ByVal fkName As String) As String
            ' With alias "o" and key "FK_X" the result is "o_FK_X". Without an alias, the key name
            ' is returned unchanged.
            If tableAliasName Is Nothing OrElse tableAliasName = "" Then Return fkName
            Return tableAliasName & "_" & fkName
        End Function

#End Region

#Region " Virtual tables "

        ''' <summary>Makes this definition a virtual (query) table of the application.</summary>
        Friend Sub CreateVirtualTable(ByVal queryName As String, ByVal version As String, ByVal connectionName As String, ByVal appShortName As String)
            ' The query is marked in use at once. Its permissions are stamped as coming from the
            ' database: it can be viewed but not created into, edited or deleted.
            Me.Type = Definition.TABLETYPES.VIRTUAL
            Me.TableName = queryName
            Me.Version = version
            Me.ConnectionName = connectionName
            _Definition.SetAppShortName(appShortName)
            Me.InUse = True
            Me.CanViewRecords(XmlDefinition.DataSources.Database) = True
            Me.CanCreateRecords(XmlDefinition.DataSources.Database) = False
            Me.CanEditRecords(XmlDefinition.DataSources.Database) = False
            Me.CanDeleteRecords(XmlDefinition.DataSources.Database) = False
            ' As a table linked for the first time, the query takes its quick selector path from the naming policy.
            Me.QSPath = TableNamingManager.GetQSPathFromTableUniqueName(TableNamingManager.GetTableUniqueName(connectionName, "", queryName))
        End Sub

#End Region

#Region " Table lists "

        ''' <summary>The table of that name in the list, or Nothing.</summary>
        Friend Shared Function GetTbf(ByVal tables As IEnumerable(Of XmlTableDefinition), ByVal tableName As String) As XmlTableDefinition
            ' Returns the first match by name, ignoring case, or Nothing when the list has no such
            ' table.
            For Each t As XmlTableDefinition In tables
                If SameName(t.TableName, tableName) Then Return t
            Next
            Return Nothing
        End Function

        Friend Shared Function GetInUsedCount(ByVal tables As IEnumerable(Of XmlTableDefinition)) As Integer
            Dim count As Integer = 0
            For Each t As XmlTableDefinition In tables
                ' Counts across the whole list, not only the tables marked by one call.
                If t.InUse Then count += 1
            Next
            Return count
        End Function

        ''' <summary>Parent table name to the names of the tables whose explicit keys point at it.</summary>
        Friend Shared Function GetForeignKeyLookUpTable(ByVal tables As ArrayList) As Dictionary(Of String, List(Of String))
            ' Parent names ignore case, so "Customers" and "customers" share one entry. Child
            ' names are added once per parent, though that Contains check is case-sensitive.
            Dim lookUp As New Dictionary(Of String, List(Of String))(StringComparer.InvariantCultureIgnoreCase)
            For Each t As XmlTableDefinition In tables
                ' Only explicit keys are mapped; implicit keys are left out.
                For Each fk As ForeignKey In t.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                    If Not lookUp.ContainsKey(fk.ParentTable) Then lookUp.Add(fk.ParentTable, New List(Of String))
                    If Not lookUp(fk.ParentTable).Contains(t.TableName) Then lookUp(fk.ParentTable).Add(t.TableName)
                Next
            Next
            Return lookUp
        End Function

        ''' <summary>
        ''' Marks the table in use; with followParents also the tables its explicit keys point at,
        ''' each once (visited holds the names already marked, "|" separated). Returns the number
        ''' of tables in use afterwards.
        ''' </summary>
        Friend Shared Function SetInUse(ByVal table As XmlTableDefinition, ByVal tables As IEnumerable(Of XmlTableDefinition), ByVal visited As String, ByVal followParents As Boolean) As Integer
            ' Callers that hold no list (TableHandler.AddNewVirtualForeignKey) mean the application's linked tables.
            If tables Is Nothing Then tables = Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            ' visited is wrapped in bars so whole names are matched: with visited "|A", the test
            ' string "||A|" contains "|A|" but not "|AB|". A Nothing table, as GetTbf gives for a
            ' parent not in the list, is skipped.
            If table IsNot Nothing AndAlso Not ("|" & visited & "|").Contains("|" & table.TableName & "|") Then
                table.InUse = True
                If followParents Then
                    ' visited is passed by value, so each branch carries only its own chain of
                    ' names. For A pointing at B and B pointing back at A, the call for B sees
                    ' "|A|B" and stops at A. Sibling branches may walk a shared parent again.
                    visited = visited & "|" & table.TableName
                    For Each fk As ForeignKey In table.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                        SetInUse(GetTbf(tables, fk.ParentTable), tables, visited, True)
                    Next
                End If
            End If
            ' The result is the in-use count of the whole list after marking, including tables
            ' that were already in use.
            Return GetInUsedCount(tables)
        End Function

#End Region

    End Class

End Namespace
