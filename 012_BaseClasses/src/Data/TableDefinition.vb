Imports BaseClasses.Utils
Imports BaseClasses.Data

Namespace Data

	''' <summary>
	''' Class that stores information about a table.
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> _
	Public Class TableDefinition


		''' <summary>
		''' The alias used for the signed in user's user ID.
		''' </summary>
		''' <remarks>If a table's FROM clause is virtualized to handle authorization fully in the database,
		''' using table; a column (whose alias is TableDefinition.SIGNED_IN_USER_ID_ALIAS) that contains 
		''' the signed in user's user ID will be present in the FROM clause.  This value is not persisted,
		''' so this information is not embedded into the generated code or loaded from XML.
		''' </remarks>
		Friend Const SIGNED_IN_USER_ID_ALIAS As String = "SignedInUserID"

#Region "Workflow Configuration Fields"

		Public Shared Function ToTableType(ByVal s As String) As TableTypes
			Try
				' Spaces become underscores and underscores are then removed, and case is ignored.
				' For example "Workflow Journal" and "workflow_journal" both parse to
				' WorkflowJournal. A numeric string parses to its numeric value.
				Return CType([Enum].Parse(GetType(TableDefinition.TableTypes), s.Replace(" ", "_").Replace("_", ""), True), TableTypes)
			Catch e As Exception
				' Any parse failure, including a Nothing argument, surfaces as ArgumentException
				' with the original exception as inner exception.
				Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(TableDefinition.TableTypes)), "s", e)
			End Try
		End Function

#End Region

#Region "Properties that may be made read-only"

		''' <summary>
		''' Determines if this TableDefinition is read-only.
		''' </summary>
		''' <remarks></remarks>
		Private _IsReadOnly As Boolean = False

		''' <summary>
		''' Determines if this TableDefinition is read-only.
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property IsReadOnly() As Boolean
			Get
				Return _IsReadOnly
			End Get
		End Property


		''' <summary>
		''' Protected method that allows this TableDefinition to be set to read-only.
		''' </summary>
		''' <param name="b"></param>
		''' <remarks></remarks>
		Protected Sub SetReadOnly(ByVal b As Boolean)
			' Derived classes can unlock again through this overload. The public overload can only
			' lock.
			_IsReadOnly = b
		End Sub

		''' <summary>
		''' Public method, named "SetReadOnly" that sets the TableDefinition to be read-only
		''' </summary>
		''' <remarks></remarks>
		Public Sub SetReadOnly()
			Me.SetReadOnly(True)
		End Sub

		''' <summary>
		''' The type of table.
		''' </summary>
		''' <remarks></remarks>
		Private _TableType As TableTypes

		''' <summary>
		''' The type of table.
		''' </summary>
		''' <remarks></remarks>
		Public Property TableType() As TableTypes
			Get
				Return _TableType
			End Get
			Set(ByVal Value As TableTypes)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableType = Value
			End Set
		End Property

		''' <summary>
		''' The type of table.
		''' </summary>
		''' <remarks></remarks>
		<Serializable()> _
		Public Enum TableTypes

			''' <summary>
			''' Table of any type.
			''' </summary>
			''' <remarks></remarks>
			Generic = 0

			''' <summary>
			''' A Database View.
			''' </summary>
			''' <remarks></remarks>
			View = 1

			''' <summary>
			''' The User table for security.
			''' </summary>
			''' <remarks></remarks>
			User = 2

			''' <summary>
			''' Has Workflow Columns and manages workflow.
			''' </summary>
			''' <remarks></remarks>
			Workflow = 3

			''' <summary>
			''' Stores the work flow history
			''' </summary>
			''' <remarks></remarks>
			WorkflowJournal = 4

			''' <summary>
			''' A virtual table consisting of a combination of columns from other tables.
			''' </summary>
			''' <remarks>E.g. a table presenting data from a master table and detail table in a side by side relationship.</remarks>
			Virtual = 5

			''' <summary>
			''' A User table viewed through a View.
			''' </summary>
			''' <remarks></remarks>
			UserView = 6

		End Enum

#Region " Provider_gen.vb "

		''' <summary>
		''' The collection of columns
		''' </summary>
		''' <remarks></remarks>
		Private _Columns As New ColumnList

		''' <summary>
		''' The collection of columns
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property ColumnList() As ColumnList
			Get
				' When locked, callers get a read-only wrapper around the list. When unlocked,
				' they get the live list itself.
				If Me.IsReadOnly Then
					Return BaseClasses.Data.ColumnList.ReadOnly(_Columns)
				End If
				Return _Columns
			End Get
		End Property

		''' <summary>
		''' Does the record have workflow.
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property IsHasWorkflow() As Boolean
			Get
				' Always False, whatever TableType is.
				Return False
			End Get
		End Property

		''' <summary>
		''' Does a default key exists for this table
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property IsHasDefaultKey() As Boolean
			Get
				Return Not IsNothing(DefaultKey)
			End Get
		End Property

		''' <summary>
		''' Does a primary key exists for this table
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property IsHasPrimaryKey() As Boolean
			Get
				Return Not IsNothing(PrimaryKey)
			End Get
		End Property

		''' <summary>
		''' An array that contains the columns of this table.
		''' </summary>
		''' <remarks></remarks>
		Public Property Columns() As BaseColumn()
			Get
				Return _Columns.ToColumnArray()
			End Get
			Set(ByVal Value As BaseColumn())
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If

				' The same list instance is refilled, so a reference taken earlier from ColumnList
				' while unlocked sees the new columns.
				_Columns.Clear()
				_Columns.AddRange(Value)
			End Set
		End Property


		''' <summary>
		''' The columns to use as the default key.
		''' </summary>
		''' <remarks></remarks>
		Private _DefaultKey As PrimaryKey

		''' <summary>
		''' The columns to use as the default key.
		''' </summary>
		''' <remarks></remarks>
		Public Property DefaultKey() As PrimaryKey
			Get
				' A non-null PrimaryKey always wins, so a value assigned to DefaultKey has no
				' visible effect while a primary key is set.
				If IsHasPrimaryKey Then
					Return PrimaryKey
				End If
				' The implicit key is computed once and cached directly in the field, even on a
				' read-only instance. When GetImplicitDefaultKey returns Nothing, it is recomputed
				' on every read. Later changes to Columns do not refresh a cached key.
				If IsNothing(_DefaultKey) Then
					_DefaultKey = GetImplicitDefaultKey()
				End If
				Return _DefaultKey
			End Get
			Set(ByVal Value As PrimaryKey)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_DefaultKey = Value
			End Set
		End Property

		''' <summary>
		''' The columns to use as the default sort order.
		''' </summary>
		''' <remarks></remarks>
		Private _DefaultSort As OrderBy

		''' <summary>
		''' The columns to use as the default sort order.
		''' </summary>
		''' <remarks></remarks>
		Public Property DefaultSort() As OrderBy
			Get
				' Computed on first read and cached in the field without the read-only check.
				' Later column changes do not refresh it.
				If IsNothing(_DefaultSort) Then
					_DefaultSort = GetImplicitSortOrder()
				End If
				Return _DefaultSort
			End Get
			Set(ByVal Value As OrderBy)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_DefaultSort = Value
			End Set
		End Property

		''' <summary>
		''' The columns to use as the primary Key.
		''' </summary>
		''' <remarks></remarks>
		Private _PrimaryKey As PrimaryKey

		''' <summary>
		''' The columns to use as the primary Key.
		''' </summary>
		''' <remarks></remarks>
		Public Property PrimaryKey() As PrimaryKey
			Get
				Return _PrimaryKey
			End Get
			Set(ByVal Value As PrimaryKey)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_PrimaryKey = Value
			End Set
		End Property

		''' <summary>
		''' The columns to use as the check sum.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Public Property CheckSum() As CheckSum
			Get
				Return _CheckSum
			End Get
			Set(ByVal value As CheckSum)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_CheckSum = value
			End Set
		End Property
		Private _CheckSum As CheckSum

		''' <summary>
		''' Contains the foreign keys in this table.
		''' </summary>
		''' <remarks></remarks>
		Private _ForeignKeys As New ArrayList

		''' <summary>
		''' Contains the foreign keys in this table.
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property ForeignKeys() As ArrayList
			Get
				' There is no read-only check here. The live list is returned and can be changed
				' even on a locked instance.
				Return _ForeignKeys
			End Get
		End Property

		''' <summary>
		''' The owner of this table.
		''' </summary>
		''' <remarks></remarks>
		Private _Owner As String

		''' <summary>
		''' The owner of this table.
		''' </summary>
		''' <remarks></remarks>
		Public Property Owner() As String
			Get
				Return _Owner
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_Owner = Value
			End Set
		End Property

		''' <summary>
		''' The name of the table.
		''' </summary>
		''' <remarks></remarks>
		Private _Name As String

		''' <summary>
		''' The name of the table.
		''' </summary>
		''' <remarks></remarks>
		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_Name = Value
			End Set
		End Property

		''' <summary>
		''' The name of the connection that is used to access this table.
		''' </summary>
		''' <remarks></remarks>
		Private _ConnectionName As String

		''' <summary>
		''' The name of the connection that is used to access this table.
		''' </summary>
		''' <remarks></remarks>
		Public Property ConnectionName() As String
			Get
				Return _ConnectionName
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_ConnectionName = Value
			End Set
		End Property
#End Region

#Region " Provider.vb "

		''' <summary>
		''' The codeName given to the current table.
		''' </summary>
		''' <remarks></remarks>
		Private _TableCodeName As String

		''' <summary>
		''' The codeName given to the current table.
		''' </summary>
		''' <remarks></remarks>
		Public Property TableCodeName() As String
			Get
				Return _TableCodeName
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableCodeName = Value
			End Set
		End Property

		''' <summary>
		''' The alias name of the current table.
		''' </summary>
		''' <remarks></remarks>
		Private _TableAliasName As String

		''' <summary>
		''' The alias name set for the current table.
		''' </summary>
		''' <remarks></remarks>
		Public Property TableAliasName() As String
			Get
				Return _TableAliasName
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableAliasName = Value
			End Set
		End Property

		''' <summary>
		''' The class name for the current table.
		''' </summary>
		''' <remarks></remarks>
		Private _TableClassName As String

		''' <summary>
		''' The class name for the current table.
		''' </summary>
		''' <remarks></remarks>
		Public Property TableClassName() As String
			Get
				Return _TableClassName
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableClassName = Value
				' The cached BaseTable belongs to the old class name, so it is dropped.
				_BaseTable_Cached = Nothing
			End Set
		End Property

		''' <summary>
		''' The stored proc prefix of the current table.
		''' </summary>
		''' <remarks></remarks>
		Private _TableStoredProcPrefix As String

		''' <summary>
		''' The stored proc prefix set for the current table.
		''' </summary>
		''' <remarks></remarks>
		Public Property TableStoredProcPrefix() As String
			Get
				Return _TableStoredProcPrefix
			End Get
			Set(ByVal Value As String)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableStoredProcPrefix = Value
			End Set
		End Property

		''' <summary>
		''' Creates and configures a BaseTable instance if this is possible.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overridable Function CreateBaseTable() As BaseTable

			' The cached instance is returned before TableClassName is checked.
			If Not IsNothing(_BaseTable_Cached) Then
				Return _BaseTable_Cached
			End If

			' Only Nothing stops creation. An empty string is passed on to CreateInstance.
			If IsNothing(Me.TableClassName) Then
				Return Nothing
			End If

			Dim newTable As BaseTable = BaseTable.CreateInstance(Me.TableClassName)
			' Only singleton tables are cached. Other types get a new instance on every call.
			If TypeOf newTable Is ISingleton Then
				_BaseTable_Cached = newTable
			End If

			Return newTable

		End Function


		''' <summary>
		''' The BaseTable instance associated with this TableDefinition.
		''' </summary>
		''' <remarks></remarks>
		<NonSerialized()> _
		Private _BaseTable_Cached As BaseTable = Nothing

		''' <summary>
		''' Indicates if the user is allowed to create a record.
		''' </summary>
		''' <remarks></remarks>
		Private _IsAllowsRecordCreation As Boolean

		''' <summary>
		''' Indicates if the user is allowed to create a record.
		''' </summary>
		''' <remarks></remarks>
		Public Property IsAllowsRecordCreation() As Boolean
			Get
				Return _IsAllowsRecordCreation
			End Get
			Set(ByVal Value As Boolean)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_IsAllowsRecordCreation = Value
			End Set
		End Property

		''' <summary>
		''' Indicates if the user is allowed to delete a record.
		''' </summary>
		''' <remarks></remarks>
		Private _IsAllowsRecordDeletion As Boolean

		''' <summary>
		''' Indicates if the user is allowed to delete a record.
		''' </summary>
		''' <remarks></remarks>
		Public Property IsAllowsRecordDeletion() As Boolean
			Get
				Return _IsAllowsRecordDeletion
			End Get
			Set(ByVal Value As Boolean)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_IsAllowsRecordDeletion = Value
			End Set
		End Property

		''' <summary>
		''' Indicates if the user is allowed to record modification.
		''' </summary>
		''' <remarks></remarks>
		Private _IsAllowsRecordModification As Boolean

		''' <summary>
		''' Indicates if the user is allowed to record modification.
		''' </summary>
		''' <remarks></remarks>
		Public Property IsAllowsRecordModification() As Boolean
			Get
				Return _IsAllowsRecordModification
			End Get
			Set(ByVal Value As Boolean)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_IsAllowsRecordModification = Value
			End Set
		End Property

		''' <summary>
		''' Indicates if the user is allowed to record viewing.
		''' </summary>
		''' <remarks></remarks>
		Private _IsAllowsRecordViewing As Boolean

		''' <summary>
		''' Indicates if the user is allowed to record viewing.
		''' </summary>
		''' <remarks></remarks>
		Public Property IsAllowsRecordViewing() As Boolean
			Get
				Return _IsAllowsRecordViewing
			End Get
			Set(ByVal Value As Boolean)
				If Me.IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_IsAllowsRecordViewing = Value
			End Set
		End Property

		''' <summary>
		''' The pagination method for the table (Computed or Action).
		''' </summary>
		''' <remarks></remarks>
		Private _PagingMethod As String

		''' <summary>
		''' The pagination method for the table (Computed or Action).
		''' </summary>
		''' <remarks></remarks>
		Public Property PagingMethod() As String
			Get
				Return _PagingMethod
			End Get
			Set(ByVal Value As String)
				' Unlike most setters, this one has no read-only check and stays writable after
				' SetReadOnly. The same holds for InUse, the virtual FROM settings and
				' AdapterMetaData.
				_PagingMethod = Value
			End Set
		End Property

		''' <summary>
		''' Indicates if the table is actively used in the system
		''' </summary>
		''' <remarks></remarks>
		Private _InUse As Boolean

		''' <summary>
		''' Indicates if the table is actively used in the system
		''' </summary>
		''' <remarks></remarks>
		Public Property InUse() As Boolean
			Get
				Return _InUse
			End Get
			Set(ByVal Value As Boolean)
				_InUse = Value
			End Set
		End Property

		''' <summary>
		''' Optional, indicates that given an outer TableDefinition, this 
		''' TableDefinition can substitute for it as long as the different table
		''' name is used in the SQL FROM clause.
		''' </summary>
		''' <remarks>For example, if an outer table called "foo" appears in a SQL statement 
		''' as "FROM foo bar ...", a TableDefinition with the same set of columns and
		''' the "foo" table's name in VirtualFromClauseTable can substitute
		''' "foo" in the FROM clause to generate "FROM foo bar ...". This way, columns
		''' can be referenced simply as "bar.columnName" in the SQL generating 
		''' and parsing functions.  Or, "foo" can be substituted through another table 
		''' with the same set of columns as long as that table's SQL identifier (presumably
		''' a view name) appears.</remarks>
		Private _VirtualFromClauseTable As TableDefinition

		''' <summary>
		''' Optional, indicates that given an outer TableDefinition, this 
		''' TableDefinition can substitute for it as long as the different table
		''' name is used in the SQL FROM clause.
		''' </summary>
		''' <remarks>For example, if an outer table called "foo" appears in a SQL statement 
		''' as "FROM foo bar ...", a TableDefinition with the same set of columns and
		''' the "foo" table's name in VirtualFromClauseTable can substitute
		''' "foo" in the FROM clause to generate "FROM foo bar ...". This way, columns
		''' can be referenced simply as "bar.columnName" in the SQL generating 
		''' and parsing functions.  Or, "foo" can be substituted through another table 
		''' with the same set of columns as long as that table's SQL identifier (presumably
		''' a view name) appears.</remarks>
		Public Property VirtualFromClauseTable() As TableDefinition
			Get
				Return _VirtualFromClauseTable
			End Get
			Set(ByVal Value As TableDefinition)
				_VirtualFromClauseTable = Value
			End Set
		End Property


		''' <summary>
		''' Optional, indicates that the alias for all the columns in this
		''' TableDefinition when tables are joined.
		''' </summary>
		''' <remarks>Each column provides an alias name for themselves via the
		''' BaseColumn.TableAliasName property.  However, what if a join includes two different
		''' copies of the same table?  Then, the columns of each table must be referred to 
		''' using a different alias.  In such a case, this property is used to override 
		''' the expected table alias: one copy of the table is loaded with a TableDefinition
		''' that has an empty VirtualFromClauseTableAlias, while the other table is
		''' loaded with a table that contains a value in VirtualFromClauseTableAlias.
		''' Because of this, during SQL generation, ToSQLForSelectColumns() and RelationalDatabaseAdapater.ToSQLForTableInFromList()
		''' will use "otableDefInstance.VirtualFromClauseTableAlias" as the name of the table instead of 
		''' "colInstance.TableAliasName".</remarks>
		Private _VirtualFromClauseTableAlias As String

		''' <summary>
		''' Optional, indicates that the alias for all the columns in this
		''' TableDefinition when tables are joined.
		''' </summary>
		''' <remarks>Each column provides an alias name for themselves via the
		''' BaseColumn.TableAliasName property.  However, what if a join includes two different
		''' copies of the same table?  Then, the columns of each table must be referred to 
		''' using a different alias.  In such a case, this property is used to override 
		''' the expected table alias: one copy of the table is loaded with a TableDefinition
		''' that has an empty VirtualFromClauseTableAlias, while the other table is
		''' loaded with a table that contains a value in VirtualFromClauseTableAlias.
		''' Because of this, during SQL generation, ToSQLForSelectColumns() and RelationalDatabaseAdapater.ToSQLForTableInFromList()
		''' will use "otableDefInstance.VirtualFromClauseTableAlias" as the name of the table instead of 
		''' "colInstance.TableAliasName".</remarks>
		Public Property VirtualFromClauseTableAlias() As String
			Get
				Return _VirtualFromClauseTableAlias
			End Get
			Set(ByVal Value As String)
				_VirtualFromClauseTableAlias = Value
			End Set
		End Property

		Private _AdapterMetaData As BaseClasses.Data.SqlProvider.AdapterMetaData

		''' <summary>
		''' The database system in use.
		''' </summary>
		''' <remarks>This property is used by IsValueSortable() methods 
		''' that checks this to decide if a column is sortable</remarks>
		Public Property AdapterMetaData() As BaseClasses.Data.SqlProvider.AdapterMetaData
			Get
				Return _AdapterMetaData
			End Get
			Set(ByVal Value As BaseClasses.Data.SqlProvider.AdapterMetaData)
				_AdapterMetaData = Value
			End Set
		End Property
#End Region
#End Region

		''' <summary>
		''' Constructs an instance of TableDefinition
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()

			SetReadOnly(False)

		End Sub 'New

		''' <summary>
		''' Constructs an instance of TableDefinition
		''' </summary>
		''' <remarks></remarks>
		Public Sub New(ByVal tableType As TableTypes, ByVal name As String, ByVal columns As BaseColumn(), ByVal isReadonly As Boolean)

			_TableType = tableType
			Me.Name = name
			Me.Columns = columns
			' Must stay last. The Name and Columns setters above throw once the instance is
			' read-only.
			SetReadOnly(isReadonly)

		End Sub

		''' <summary>
		''' Constructor that copies and optionally makes read-only a 
		''' TableDefinition instance.
		''' </summary>
		''' <param name="table"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal table As TableDefinition, ByVal isReadonly As Boolean)
			' Starts unlocked so the property setters below do not throw, and locks only at the
			' end.
			Me.New()

			Me.TableType = table.TableType
			Me.Name = table.Name
			Me.TableCodeName = table.TableCodeName
			Me.TableAliasName = table.TableAliasName
			Me.Columns = table.Columns
			Me.PrimaryKey = table.PrimaryKey
			' CheckSum, PrimaryKey and the ForeignKeys list are shared by reference with the
			' source, so adding a foreign key to either table shows in both. Owner,
			' TableStoredProcPrefix, DefaultKey, DefaultSort, the
			' virtual FROM settings and AdapterMetaData are not copied and stay Nothing.
			Me.TableClassName = table.TableClassName
			Me.ConnectionName = table.ConnectionName
			Me._CheckSum = table.CheckSum
			Me._ForeignKeys = table.ForeignKeys
			Me.IsAllowsRecordCreation = table.IsAllowsRecordCreation
			Me.IsAllowsRecordDeletion = table.IsAllowsRecordDeletion
			Me.IsAllowsRecordModification = table.IsAllowsRecordModification
			Me.IsAllowsRecordViewing = table.IsAllowsRecordViewing
			Me.PagingMethod = table.PagingMethod
			Me.InUse = table.InUse
			SetReadOnly(isReadonly)

		End Sub 'New

		''' <summary>
		''' Tests this table for equality with another
		''' </summary>
		''' <param name="obj1"></param>
		''' <param name="obj2"></param>
		''' <returns></returns>
		''' <remarks>Right now, just compares Name and TableClassName</remarks>
		Public Overloads Shared Function Equals(ByVal obj1 As TableDefinition, ByVal obj2 As TableDefinition) As Boolean
			' Two Nothing values are equal. A Nothing on only one side is unequal.
			If IsNothing(obj1) AndAlso IsNothing(obj2) Then
				Return True
			End If
			If IsNothing(obj1) Then
				Return False
			End If
			Return obj1.Equals(obj2)
		End Function

		''' <summary>
		''' Tests this table for equality with another
		''' </summary>
		''' <param name="obj"></param>
		''' <returns></returns>
		''' <remarks>Right now, just compares Name and TableClassName</remarks>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			Try
				If IsNothing(obj) Then
					Return False
				End If

				If Me Is obj Then
					Return True
				End If

				' Instances of derived classes also pass this test.
				If Not GetType(TableDefinition).IsInstanceOfType(obj) Then
					Return False
				End If

				Dim o2 As TableDefinition = DirectCast(obj, TableDefinition)

				' The comparison is ordinal and case-sensitive, and two Nothing names count as
				' equal.
				If Not String.Equals(Me.Name, o2.Name) Then
					Return False
				End If

				If Not String.Equals(Me.TableClassName, o2.TableClassName) Then
					Return False
				End If

				Return True
			Catch
				Return False
			End Try

		End Function

		''' <summary>
		''' Returns a hash code for this instance.
		''' </summary>
		''' <returns>The hash code.</returns>
		''' <remarks>Right now, just returns the hash from the Name and the TableClassName</remarks>
		Public Overrides Function GetHashCode() As Integer
			Try

				' & treats Nothing as an empty string. Objects that are equal here share Name and
				' TableClassName, so they get the same hash. Changing either property changes the
				' hash.
				Return (Me.TableClassName & Me.Name).GetHashCode()

			Catch
				Return -1
			End Try
		End Function

		''' <summary>
		''' Returns the name of the object that will be generated by code geneneration
		''' VB.GetVbName() replaces invalid VB identifier characters into "_".
		''' </summary>
		''' <param name="tableName"></param>
		''' <returns>A valid VB.NET Identifier</returns>
		''' <remarks></remarks>
		Public Shared Function GetVbName(ByVal tableName As String) As String
			If IsNothing(tableName) Then
				Throw New ArgumentNullException("tableName")
			End If
			' Every character that is not a letter or digit becomes an underscore. For example "
			' 3rd Qtr-Sales " becomes "3rd_Qtr_Sales" and then "_3rd_Qtr_Sales".
			Dim chars As Char() = tableName.Trim().ToCharArray()
			Dim i As Integer
			For i = 0 To chars.Length - 1
				If Not Char.IsLetterOrDigit(chars(i)) Then
					chars(i) = "_"c
				End If
			Next

			Dim s As String = New String(chars)
			' An empty or whitespace-only name throws IndexOutOfRangeException here.
			If Char.IsDigit(s.Chars(0)) Then
				s = "_" & s
			End If

			' A name made only of underscores after replacement, such as "--" giving "__", is
			' rejected.
			If StringUtils.RemoveCharsFromString("_".ToCharArray(), s).Length < 1 Then
				Throw New ArgumentOutOfRangeException("tableName", tableName, Nothing)
			End If

			Return s
		End Function

		''' <summary>
		''' Is the specified <see cref="column" /> a primary key ?
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>True: yes, it is a primary key, False: no, it isn't.</returns>
		''' <remarks></remarks>
		Public Function IsPrimaryKeyElement(ByVal column As BaseColumn) As Boolean

			If Not IsNothing(Me.PrimaryKey) Then
				If Me.PrimaryKey.Columns.Contains(column) Then
					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Is the specified <see cref="column" /> a foreign key?
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>True: yes, it is a foreign key, False: no, it isn't.</returns>
		''' <remarks></remarks>
		Public Function IsForeignKeyElement(ByVal column As BaseColumn) As Boolean
			Dim fk As ForeignKey = GetForeignKey(column)
			If Not IsNothing(fk) Then
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' Is the specified <see cref="column" /> a compsite foreign key?
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>True: yes, it is a composite foreign key, False: no, it isn't.</returns>
		''' <remarks></remarks>
		Public Function IsCompositeForeignKeyElement(ByVal column As BaseColumn) As Boolean
			Dim key As ForeignKey
			For Each key In Me.ForeignKeys
				If key.IsCompositeKey AndAlso key.Columns.Contains(column) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Is the specified <see cref="column" /> a non-compsite foreign key?
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>True: yes, it is a non-composite foreign key, False: no, it isn't.</returns>
		''' <remarks></remarks>
		Public Function IsNonCompositeForeignKeyElement(ByVal column As BaseColumn) As Boolean
			Dim key As ForeignKey
			For Each key In Me.ForeignKeys
				If Not key.IsCompositeKey AndAlso key.Columns.Contains(column) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Is the specified <see cref="column" /> a foreign key that is able to be expanded into on the UI?
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>True: yes, it is an expandable foreign key, False: no, it isn't.</returns>
		''' <remarks></remarks>
		Public Function IsExpandableNonCompositeForeignKey(ByVal column As BaseColumn) As Boolean
			Return Not IsNothing(GetExpandableNonCompositeForeignKey(column))
		End Function

		''' <summary>
		''' Gets the specified <see cref="column" /> a foreign key that is able to be expanded into on the UI.
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>The <see cref="ForeignKey" /> associated with the column if it is an expandable foreign key, otherwise null. </returns>
		''' <remarks></remarks>
		Public Function GetExpandableNonCompositeForeignKey(ByVal column As BaseColumn) As ForeignKey
			Dim key As ForeignKey

			' The first matching key in ForeignKeys order is returned.
			For Each key In GetForeignKeys(column)
				If Not key.IsCompositeKey AndAlso key.IsExpandsValues Then
					Return key
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Gets the specified <see cref="column" /> a foreign key.
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>The <see cref="ForeignKey" /> associated with the column if it is an expandable foreign key, otherwise null. </returns>
		''' <remarks></remarks>
		Public Function GetNonCompositeForeignKey(ByVal column As BaseColumn) As ForeignKey
			Dim key As ForeignKey
			For Each key In GetForeignKeys(column)
				If Not key.IsCompositeKey Then
					Return key
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Gets the specified <see cref="column" /> a non-compsite foreign key per configured foreign keys.
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>The <see cref="ForeignKey" /> associated with the column if it is contained in a foreign key. </returns>
		''' <remarks></remarks>
		Public Function GetForeignKey(ByVal column As BaseColumn) As ForeignKey
			Dim key As ForeignKey
			For Each key In Me.ForeignKeys
				If key.Columns.Contains(column) Then
					Return key
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Gets all foreign keys that <see cref="column" /> is a member of.
		''' </summary>
		''' <param name="column">Specified column</param>
		''' <returns>Array of foriegn keys.</returns>
		''' <remarks></remarks>
		Public Function GetForeignKeys(ByVal column As BaseColumn) As ForeignKey()

			Dim key As ForeignKey
			Dim list As New ArrayList(ForeignKeys.Count)
			For Each key In ForeignKeys
				If key.Columns.Contains(column) Then
					list.Add(key)
				End If
			Next
			Return DirectCast(list.ToArray(GetType(ForeignKey)), ForeignKey())
		End Function

		''' <summary>
		''' Return the Foreign key based on the column name specified.
		''' </summary>
		''' <param name="columnName">Name of column</param>
		''' <returns>The <see cref="ForeignKey" /> associated with the column if it is contained in a foreign key. </returns>
		''' <remarks></remarks>
		Public Function GetForeignKeyByColumnName(ByVal columnName As String) As ForeignKey

			Dim key As ForeignKey
			For Each key In Me.ForeignKeys
				If key.Contains(columnName) Then
					Return key
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Return the Foreign key based on the key name specified.
		''' </summary>
		''' <param name="keyName">Name of the foreign key to locate</param>
		''' <param name="ignoreCase"></param>
		''' <returns>The <see cref="ForeignKey" /> associated with the column if it is contained in a foreign key. </returns>
		''' <remarks></remarks>
		Public Function GetForeignKeyByKeyName(ByVal keyName As String, Optional ByVal ignoreCase As Boolean = False) As ForeignKey

			Dim key As ForeignKey
			For Each key In Me.ForeignKeys
				If ignoreCase = True Then
					' An empty or Nothing keyName never matches, and neither does a key with an
					' empty name. This branch compares with invariant culture, ignoring case.
					If keyName <> "" AndAlso key.Name <> "" AndAlso keyName.Equals(key.Name, StringComparison.InvariantCultureIgnoreCase) Then
						Return key
					End If
				Else
					If keyName <> "" AndAlso key.Name <> "" AndAlso keyName = key.Name Then
						Return key
					End If
				End If
			Next
			Return Nothing
		End Function


		''' <summary>
		''' Sets the primary key for the table to be used to determine a record.
		''' </summary>
		''' <returns>The primary or default key</returns>
		''' <remarks></remarks>
		Public Overridable Function GetImplicitDefaultKey() As PrimaryKey

			'Algorithm:
			'1) if an isUnique Column exists then use the first one.
			'2) Otherwise, use all sortable columns as the default key.

			Dim defaultKey As New PrimaryKey("defaultPK", Me)

			Select Case Me.TableType
				Case TableDefinition.TableTypes.Virtual
					'This table may be composed of two or more parent tables.
					'We must build a key that includes all the unique columns of all the parent table keys.

					'First, split the ColumnList into chunks of columns that come from individual physical tables.
					Dim parentTableColumns As ColumnList() = Me.ColumnList.SplitByPhysicalTableAlias()

					Dim parentTable As ColumnList
					For Each parentTable In parentTableColumns
						'For each parent table, create a new column list that includes the key columns that appear in this parent table.
						Dim scratch As New ColumnList

						'Find the highest priority key for the parent table
						Dim pk As PrimaryKey = DirectCast(parentTable(0), BaseColumn).InnerTableDefinition.DefaultKey

						'Find all the key columns in this parent table.
						Dim column As BaseColumn
						For Each column In parentTable
							' The virtual column is matched through InnerColumn because the parent
							' key holds the parent table's own column objects.
							If Not IsNothing(pk) AndAlso pk.Columns.Contains(column.InnerColumn) Then
								scratch.Add(column)
							End If
						Next column

						' Equal counts mean the full parent key is present. For example, with a
						' parent key (A, B) and only A in this chunk, the counts are 1 and 2, so
						' the fallback below is used for this chunk.
						If Not IsNothing(pk) AndAlso scratch.Count = pk.Columns.Count Then
							'The whole key was found in this table.  Good.
							For Each column In scratch
								defaultKey.AddColumn(column)
							Next
						Else
							'Parent table didn't have all the key columns.  
							'Use all non-LOB/Long String columns as keys.
							For Each column In parentTable
								If Me.IsUsableInImplicitDefaultKey(column) Then
									defaultKey.AddColumn(column)
								End If
							Next
						End If
					Next
				Case Else
					'First try to locate a unique sortable column
					Dim column As BaseColumn
					For Each column In Me.ColumnList
						' The first unique usable column in column order becomes a single-column
						' key, and no other column is considered.
						If column.IsUnique AndAlso IsUsableInImplicitDefaultKey(column) Then
							defaultKey.AddColumn(column)
							Return defaultKey
						End If
					Next column

					'Otherwise, add all usable columns to the composite key
					For Each column In Me.ColumnList
						If Me.IsUsableInImplicitDefaultKey(column) Then
							defaultKey.AddColumn(column)
						End If
					Next column
			End Select

			' No usable column gives Nothing rather than an empty key, which also makes
			' IsHasDefaultKey False.
			If defaultKey.Columns.Count < 1 Then
				Return Nothing
			End If
			Return defaultKey

		End Function

		''' <summary>
		''' Find a column to sort on and add it to <paramref name="orderBy" />
		''' </summary>
		''' <param name="orderBy">Sort order by record</param>
		''' <param name="fieldName">Field name</param>
		''' <param name="mustBeUnique">Must the column be unique.  Defaults to True</param>
		''' <returns>True: Added the sort column, False: Sort column not found.</returns>
		''' <remarks></remarks>
		Private Function FindSortCol(ByRef orderBy As OrderBy, ByVal fieldName As String, Optional ByVal mustBeUnique As Boolean = True) As Boolean
			' Both the pattern and the column name are upper-cased invariantly, with underscores
			' and spaces removed, and matched as a substring. For example "Last_Name" becomes
			' "LASTNAME" and matches the pattern "LASTNAME", and also matches the pattern "NAME".
			' A Nothing fieldName throws here.
			Dim fieldName_Normalized As String = fieldName.ToUpperInvariant().Replace("_", "").Replace(" ", "")
			Dim column As BaseColumn
			For Each column In Me.ColumnList
				' When mustBeUnique is True the column must be unique; when it is False, unique
				' columns are allowed as well. The column must also be sortable
				' for the current AdapterMetaData, indexed and string-valued.
				If column.IsValuesSortable(Me.AdapterMetaData) AndAlso (column.IsUnique OrElse Not mustBeUnique) AndAlso column.IsIndexed AndAlso column.IsColumnValueTypeString() Then
					' An empty pattern matches any column that passed the test above, so the first
					' such column in column order is taken.
					If fieldName_Normalized = "" OrElse column.Name.ToUpperInvariant().Replace("_", "").Replace(" ", "").Contains(fieldName_Normalized) Then
						orderBy.AddColumn(column, OrderByItem.OrderDir.Asc)
						Return True
					End If
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Get the default order by for a column
		''' </summary>
		''' <returns>Default order by for a column</returns>
		''' <remarks></remarks>
		Public Overridable Function GetImplicitSortOrder() As OrderBy

			'Note: search for column names in order and use the 
			'first one successful step.
			'Search strategy:
			'1) search for indexed string columns named like a surname (then a given name),
			'   otherwise like a name, description or title, otherwise any such column.
			'2) if (1) fails, use the sortable columns of the primary key.
			'3) if (2) fails, use all the sortable columns that are unique.

			Dim orderBy As New OrderBy(False, False)

			Dim mustBeUnique As Boolean = True

			Dim c As BaseClasses.Configuration.DatabaseConnection
			' Only the first configured connection whose name equals ConnectionName decides
			' uniqueness. Two specific database file names, compared case-insensitively, switch to
			' non-unique columns. When no connection matches, mustBeUnique stays True.
			For Each c In BaseClasses.Configuration.ApplicationSettings.Current.GetConnections()
				If c.ConnectionName = Me.ConnectionName Then
					If c.DatabaseName.ToUpperInvariant() = "SOUTHWIND.MDB" OrElse c.DatabaseName.ToUpperInvariant() = "JOBAPPLICATION.MDB" Then
						mustBeUnique = False
					Else
						mustBeUnique = True
					End If
					Exit For
				End If
			Next c

			' The name search is one chain. If a surname-like column is found, a given-name-like
			' column is tried next, and finding both ends the search with two columns. If a
			' surname column is found but no given-name column, the search ends with the surname
			' column alone. AndAlso and
			' OrElse stop at the first successful FindSortCol, so each step adds at most one
			' column.
			If Not FindSortCol(orderBy, "SURNAME", mustBeUnique) AndAlso
					Not FindSortCol(orderBy, "LASTNAME", mustBeUnique) AndAlso
					Not FindSortCol(orderBy, "LNAME", mustBeUnique) Then
				'nothing
			Else
				If FindSortCol(orderBy, "GIVENNAME", mustBeUnique) OrElse
						FindSortCol(orderBy, "FIRSTNAME", mustBeUnique) OrElse
						FindSortCol(orderBy, "FNAME", mustBeUnique) Then
					GoTo DefaultSortOrder_Found
				End If
				GoTo DefaultSortOrder_Found
			End If

			If Not FindSortCol(orderBy, "NAME", mustBeUnique) AndAlso
					Not FindSortCol(orderBy, "DESCRIPTION", mustBeUnique) AndAlso
					Not FindSortCol(orderBy, "DESC", mustBeUnique) AndAlso
					Not FindSortCol(orderBy, "TITLE", mustBeUnique) Then
				' With no name-like column, any indexed, sortable string column that satisfies the
				' uniqueness rule is used.
				FindSortCol(orderBy, "", mustBeUnique)
			Else
			End If

DefaultSortOrder_Found:
			If orderBy.Items.Length > 0 Then
				Return orderBy
			End If

			Dim column As BaseColumn
			'Otherwise, add keys to the sort list
			If Me.IsHasPrimaryKey Then
				' Sortable primary key columns are added in key order, all ascending.
				For Each column In Me.PrimaryKey.Columns
					If column.IsValuesSortable(Me.AdapterMetaData) Then
						orderBy.AddColumn(column, OrderByItem.OrderDir.Asc)
					End If
				Next
			End If
			If orderBy.Items.Length > 0 Then
				Return orderBy
			End If

			For Each column In Me.ColumnList
				' This last step needs neither an index nor a string type, only sortability and
				' uniqueness.
				If column.IsValuesSortable(Me.AdapterMetaData) AndAlso column.IsUnique Then
					orderBy.AddColumn(column, OrderByItem.OrderDir.Asc)
				End If
			Next
			If orderBy.Items.Length > 0 Then
				Return orderBy
			End If

			' GetImplicitSortOrder never returns Nothing, only a possibly empty OrderBy. So
			' DefaultSort caches even an empty result and does not run this method again.
			Return orderBy
		End Function

		''' <summary>
		''' Determines whether a column can be used for an implicit default key.
		''' </summary>
		''' <param name="c">Column to check</param>
		''' <returns>true if <paramref name="c" /> is usable in a default key, false if not.</returns>
		''' <remarks></remarks>
		Protected Overridable Function IsUsableInImplicitDefaultKey(ByVal c As BaseColumn) As Boolean
			' Nothing and columns that are not sortable for the current AdapterMetaData are never
			' usable.
			If IsNothing(c) OrElse Not c.IsValuesSortable(Me.AdapterMetaData) Then
				Return False
			End If
			' These column types are excluded even when their values are sortable.
			If TypeOf c Is CreditCardNumberColumn OrElse
					TypeOf c Is PasswordColumn OrElse
					TypeOf c Is DateColumn OrElse TypeOf c Is CurrencyColumn OrElse TypeOf c Is PercentageColumn Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Generates the valid fully/partially qualified SQL identifier for the 
		''' current table.
		''' </summary>
		''' <param name="generationArgs">Information that specifies how to generate the SQL</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function ToSQLIdentifier(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As String
			Dim sqlIdentifier As String = ""

			' Nothing arguments give an empty string. Otherwise the encoder alone decides the
			' quoting and qualification.
			If Not IsNothing(generationArgs) Then
				Dim adapter As IRelationalDataAdapter = generationArgs.Adapter
				Dim encoder As IAdapterSqlFragmentEncoder = generationArgs.Encoder

				sqlIdentifier = encoder.Encode(Me, adapter)
			End If
			Return sqlIdentifier
		End Function


		''' <summary>
		''' True if the SQL SELECT DISTINCT can be applied to the SELECT columns of this table
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanApplyDistinct() As Boolean
			Dim column As BaseColumn
			For Each column In Me.ColumnList
				' A single non-sortable column blocks DISTINCT. A table with no columns returns
				' True.
				If Not column.IsValuesSortable(Me.AdapterMetaData) Then
					Return False
				End If
			Next
			Return True
		End Function

	End Class

End Namespace
