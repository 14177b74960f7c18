' Base for the table-access classes: it builds queries from a TableDefinition, sends them to an
' IRelationalDataAdapter (or to NetUtils when the application runs RESTful), and wraps the
' returned RecordValue rows into record objects. The many GetRecordList, GetColumnValues,
' GetColumnStatistics and GetRecordListCount overloads fill in defaults and forward to
' full-parameter versions. Those versions AND the AddGlobalWhereClause filter with the caller's
' filter, then AND in InnerFilter through PrepareFinalFilter. The query methods get or create a
' SqlTransaction and release it in a Finally. Lists and drill-down values are cached in a
' transaction that was already open before the call, so repeated reads in it return the same
' instances. Records are made by reflection from RecordClassName, and tables from a type name
' through their static Instance member.
Option Explicit On
Option Strict On

Imports BaseClasses.Resources
Imports BaseClasses.Utils
Imports System.Web.UI
Imports BaseClasses.Data.SqlProvider
Imports System.Reflection
Imports System.ComponentModel

Namespace Data

    ' BaseTable class
    '
	<Serializable()> Public MustInherit Class BaseTable
		Implements ITable
		''' <summary>
		''' Format for the alias GetUniqueTableAlias gives columns of virtual tables; {0} receives
		''' the column's position in its table's column list.
		''' </summary>
		Private Const UniqueTableAlias As String = "LANRODEX_UNIQUE_TABLE_ALIAS_{0}"
		
		#Region " Constants "
		
		''' <summary>
		''' Largest pageSize that GetRecordList and GetColumnValues accept. ExportRecordData,
		''' DeleteRecordList and the obsolete three-argument GetColumnValues pass it as the page
		''' size to mean every matching row.
		''' </summary>
		Public Const MAX_BATCH_SIZE As Integer = 1073741824
		Public Const MIN_BATCH_SIZE As Integer = 1
		''' <summary>
		''' Pages count from 0, so a page's first row offset is pageIndex * pageSize. Page index 2
		''' with page size 25 starts at row 50.
		''' </summary>
		Public Const MIN_PAGE_NUMBER As Integer = 0
		Public Const MIN_VERTICAL_COL_GALLERY As Integer = 3
		Public Const MIN_VERTICAL_COL_GALLERYWITHOVERLAIDTEXT As Integer = 4
		
		#End Region ' Constants
		
		
		#Region " Constructor "
		
		
		' Protected constructor to prevent instantiation except from derived classes.
		'
        ' Normally, you should instantiate the (derived) class like this:
        '
        ' Dim tbl As OrderTable = OrderTable.Instance()
        '
		Protected Sub New()
			MyBase.New()
		End Sub
		
		
		#End Region 'Constructor
		
		
		#Region " Factory "
		
		
        ''' <summary>
        ''' Resolves a table object from a type name. It prefers the singleton that the type exposes
        ''' through a public static Instance field or property, and falls back to a new instance
        ''' from the parameterless constructor. The name is first normalized by GetCorrectTypeName,
        ''' and the type is loaded case-insensitively with throwOnError, so an unknown name raises
        ''' instead of returning Nothing.
        ''' </summary>
        Public Shared  Function CreateInstance(typeName As String) As BaseTable
            Try
                typeName = MiscUtils.GetCorrectTypeName( typeName )                
                Dim type As System.Type = System.Type.GetType(typeName, True, True)
                ' DeclaredOnly limits the lookup to an Instance member declared on the type
                ' itself, not one inherited from a base class. If there is no such member,
                ' reflection throws, and control goes to the Catch below rather than to the
                ' constructor fallback.
                Dim o As [Object] = type.InvokeMember("Instance",  BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.Static Or BindingFlags.GetField Or  BindingFlags.GetProperty, Nothing, type, New [Object] (-1) {})
                If (Not IsNothing(o)) AndAlso (TypeOf (o) Is BaseTable) Then
                    Return CType(o,BaseTable)
                Else
                    ' Reached only when Instance exists but yields Nothing or a non-BaseTable. A
                    ' type without a parameterless constructor makes GetConstructor return
                    ' Nothing, and the Invoke then throws into the general Catch.
                    o = type.GetConstructor(Type.EmptyTypes).Invoke(Nothing)
                    If (Not IsNothing(o)) AndAlso (TypeOf (o) Is BaseTable) Then
                        Return CType(o,BaseTable)
                    End If
                End If
            Catch typeLoadEx As System.TypeLoadException
                ' A type that cannot be loaded is reported at once, wrapped with the type name,
                ' without trying the alternate name.
                Throw New TypeLoadException( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName), typeLoadEx)
            Catch ex As System.Exception
                Try
                    ' Any other failure gets one retry under the name from
                    ' GetCorrectTypeNameAlternate. The retry goes through the two-argument
                    ' overload, which does not retry again, so there are at most two attempts.
                    typeName = BaseClasses.Utils.MiscUtils.GetCorrectTypeNameAlternate(typeName)
                    Return BaseTable.CreateInstance(typeName,True)
                Catch eex As System.Exception
                    Throw New Exception( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName), eex)
                End Try
            End Try
            ' Reached when neither the Instance member nor the constructor produced a BaseTable.
            Throw New Exception( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName))
        End Function
            
         ''' <summary>
         ''' Takes the type name exactly as given, without GetCorrectTypeName, and wraps every
         ''' failure instead of retrying. The Boolean argument only selects this overload.
         ''' </summary>
         Public Shared  Function CreateInstance(typeName As String, alternate As Boolean) As BaseTable
            Try
                Dim type As System.Type = System.Type.GetType(typeName, True, True)
                Dim o As [Object] = type.InvokeMember("Instance",  BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.Static Or BindingFlags.GetField Or  BindingFlags.GetProperty, Nothing, type, New [Object] (-1) {})
                If (Not IsNothing(o)) AndAlso (TypeOf (o) Is BaseTable) Then
                    Return CType(o,BaseTable)
                Else
                    o = type.GetConstructor(Type.EmptyTypes).Invoke(Nothing)
                    If (Not IsNothing(o)) AndAlso (TypeOf (o) Is BaseTable) Then
                        Return CType(o,BaseTable)
                    End If
                End If
            Catch typeLoadEx As System.TypeLoadException
                Throw New TypeLoadException( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName), typeLoadEx)
            Catch ex As System.Exception
                Throw New Exception( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName), ex)
            End Try
            Throw New Exception( String.Format("Unable to create BaseTable instance of Type '{0}'.",typeName))
        End Function
        
        ''' <summary>
        ''' Only the assembly-qualified type name is written. Nothing of the instance's own state
        ''' goes into the string.
        ''' </summary>
        Public shared function SerializeToXml(ByVal t As Basetable) As String
            Return t.GetType().AssemblyQualifiedName
        End function
        
        ''' <summary>
        ''' Rebuilds the table from the type name through CreateInstance. The result is the type's
        ''' Instance singleton when it has one, so settings such as InnerFilter or RecordClassName
        ''' come from that object, not from the serialized one.
        ''' </summary>
        Public shared function DeserializeFromXml(ByVal s As string) As BaseTable
            Return BaseTable.CreateInstance(s)
        End function
        
		#End Region ' Factory
		
		#Region " Properties "

		''' <summary>
		''' Equals, GetHashCode and every query and DataTable method read this. When it is Nothing,
		''' Equals returns False and GetHashCode returns -1.
		''' </summary>
		Public Property TableDefinition() As TableDefinition Implements ITable.TableDefinition
			Get
				Return _TableDefinition
			End Get
			Set(ByVal value As TableDefinition)
				_TableDefinition = value
			End Set
		End Property
		Private _TableDefinition As TableDefinition = Nothing

		''' <summary>
		''' Back end for the non-RESTful calls. Even in RESTful mode, its AdapterMetaData decides
		''' whether selections may be DISTINCT, and its DisableStoredProcedures flag is forwarded to
		''' NetUtils, so it must be set either way.
		''' </summary>
		Public Property DataAdapter() As IRelationalDataAdapter
			Get
				Return _DataAdapter
			End Get
			Set(ByVal value As IRelationalDataAdapter)
				_DataAdapter = value
			End Set
		End Property
		Private _DataAdapter As IRelationalDataAdapter = Nothing

		''' <summary>
		''' Guards the lazy build of SelectedColumns, so concurrent first reads create a single
		''' shared list.
		''' </summary>
		Public lockObj as Object = new Object()
		
		''' <summary>
		''' The name of the class that this table accesses record data via.
		''' </summary>
		Public Property RecordClassName() As String
			Get
				Return _RecordClassName
			End Get
			Set(ByVal value As String)
				_RecordClassName = value
				' Setting a new name clears the cached Type and constructor, so the next
				' CreateRecord resolves the new class instead of reusing the old one.
				_RecordClassType = Nothing
				_RecordClassDefaultConstructor = Nothing
			End Set
		End Property
		Private _RecordClassName As String

		''' <summary>
		''' The type of the class that this table accesses record data via.
		''' </summary>
		Friend ReadOnly Property  RecordClassType() As Type 
			Get
				' Resolved lazily and case-insensitively with throwOnError, so a wrong
				' RecordClassName surfaces on first use, not when it is assigned.
				If IsNothing( _RecordClassType ) AndAlso (Not IsNothing( RecordClassName )) Then
					_RecordClassType = Type.GetType( RecordClassName, True, True )
				End If
				Return _RecordClassType
			End Get
		End Property
		''' <summary>
		''' Not serialized: after deserialization this is Nothing and is rebuilt from
		''' RecordClassName on the next access. The same holds for the cached constructor below.
		''' </summary>
		<NonSerialized> _
		Private _RecordClassType As Type

		
		''' <summary>
		''' On first read, filled with every column of TableDefinition. The list itself is returned,
		''' not a copy, so callers that remove or add columns change what later GetRecordList and
		''' GetRecordListCount calls select.
		''' </summary>
		Public ReadOnly Property SelectedColumns() As ColumnList
			Get
				SyncLock Me.lockObj
					If Me._SelectedColumns Is Nothing Then
						Me._SelectedColumns = New ColumnList
						For Each col as BaseColumn In Me.TableDefinition.Columns
							Me._SelectedColumns.Add(col)
						Next
					End If
					Return Me._SelectedColumns
				End SyncLock
			End Get
		End Property
		''' <summary>
		''' Drops the current selection; the next SelectedColumns read rebuilds it with all columns
		''' of TableDefinition.
		''' </summary>
		Public Sub ResetSelectedColumns()
			Me._SelectedColumns = Nothing
		End Sub
		Private _SelectedColumns As ColumnList

		''' <summary>
		''' The default constructor for the class that this table accesses record data via.
		''' </summary>
		Private ReadOnly Property  RecordClassDefaultConstructor() As ConstructorInfo
			Get
				' Cached once RecordClassType is known. CreateRecordInstance invokes it without
				' checking, so a class with no parameterless constructor leaves this Nothing and
				' record creation fails.
				If IsNothing( _RecordClassDefaultConstructor ) AndAlso (Not IsNothing( RecordClassType )) Then
					_RecordClassDefaultConstructor = GetDefaultConstructor( RecordClassType )
				End If
				Return _RecordClassDefaultConstructor
			End Get
		End Property
		<NonSerialized> _
		Private _RecordClassDefaultConstructor As ConstructorInfo

		''' <summary>
        ''' The name of the connection in the Web.config that the data associated with this table resides in.
		''' </summary>
		Public Property ConnectionName() As String
			Get
				Return _ConnectionName
			End Get
			Set(ByVal value As String)
				_ConnectionName = value
			End Set
		End Property
		Private _ConnectionName As String

		''' <summary>
		''' The Application name of this table.
		''' </summary>
        Public Property ApplicationName() As String 
            Get
                Return _ApplicationName
            End Get
            Set(ByVal value As String)
                _ApplicationName = value
            End Set
        End Property
        Private  _ApplicationName As String

		''' <summary>
		''' The Application name of this table.
		''' </summary>
        <Obsolete("This member will be removed from future versions. Use the ApplicationName member.", False)> _
        Public Property NameSpaceName() As String
            Get
                Return ApplicationName
            End Get
            Set(ByVal value As String)
                ApplicationName = value
            End Set
        End Property
        

        ''' <summary>
        ''' ANDed into the filter of every query, count, export and delete through
        ''' PrepareFinalFilter, so it narrows all data access of this table instance.
        ''' </summary>
        Public Overridable Property InnerFilter() As BaseFilter
            Get
                Return Me._InnerFilter
            End Get
            Set(ByVal Value As BaseFilter)
                Me._InnerFilter = Value
            End Set
        End Property
        Private _InnerFilter As BaseFilter

		#End Region 'Properties
		
		#Region " Comparison and DataTable Methods "

		''' <summary>
		''' Two Nothing tables count as equal, and Nothing against a table as unequal. Otherwise the
		''' instance Equals decides.
		''' </summary>
		Public Overloads Shared Function Equals(ByVal obj1 As BaseTable, ByVal obj2 As BaseTable) As Boolean
			If IsNothing(obj1) AndAlso IsNothing(obj2) Then
				Return True
			End If
			If IsNothing(obj1) Then
				Return False
			End If
			Return obj1.Equals(obj2)
		End Function

		''' <summary>
		''' Tables are equal when their TableDefinitions are. Any exception maps to False instead of
		''' propagating: a non-BaseTable argument fails the cast, and Nothing or a missing
		''' TableDefinition fails the member access.
		''' </summary>
		Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
			Try
				If Me Is obj Then
					Return True
				End If
				Return Me.TableDefinition.Equals(CType(obj, BaseTable).TableDefinition)
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Kept consistent with Equals by hashing the same TableDefinition. The -1 covers a missing
		''' definition.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Try
				Return Me.TableDefinition.GetHashCode()
			Catch ex As Exception
				Return -1
			End Try
		End Function

		''' <summary>
		''' Copies records into a typed DataTable. Columns are named by UniqueName and typed from
		''' each column's value type code. The table is named by tableName, or by the definition's
		''' name when tableName is Nothing.
		''' </summary>
		Public Function CreateDataTable(ByVal records() As BaseRecord, ByVal tableName As String) As System.Data.DataTable
			Dim dt As System.Data.DataTable = New System.Data.DataTable(CStr(IIf(IsNothing(tableName), Me.TableDefinition.Name, tableName)))
			Dim values As ArrayList = New ArrayList(Me.TableDefinition.Columns.Length)
			Dim pkCount As Integer = 0
			If Me.TableDefinition.IsHasPrimaryKey Then
				pkCount = Me.TableDefinition.PrimaryKey.Columns.Count
			End If
			Dim pkCols(pkCount) As System.Data.DataColumn
			Dim pkIndex As Integer = 0
			For Each col As BaseColumn In Me.TableDefinition.Columns
				Dim colName As String = col.UniqueName
				Dim colType As System.Type = DataTypes.TypeCodeToType(col.ColumnValueType)
				Dim dc As System.Data.DataColumn = New System.Data.DataColumn(colName, colType)
				dt.Columns.Add(dc)
				' Primary-key columns are collected in table-column order so they can become the
				' DataTable's key once all rows are in.
				If col.IsPrimaryKeyElement() Then
					pkCols(pkIndex) = dc
					pkIndex += 1
				End If
			Next
			For Each rec As BaseRecord In records
				values.Clear()
				For Each col As BaseColumn In Me.TableDefinition.Columns
					Try
						' Values are gathered in the same column order as the DataColumns were
						' added, which is what makes ItemArray line up. A column whose value
						' cannot be read leaves Nothing in that cell instead of aborting the row.
						values.Add(rec.GetValue(col).Value)
					Catch ex As Exception
						values.Add(Nothing)
					End Try
				Next
				Dim row As System.Data.DataRow = dt.NewRow()
				row.ItemArray = values.ToArray()
				dt.Rows.Add(row)
			Next
			Try
				' Assigning the key after the rows are loaded makes the DataTable check the key
				' over all rows. A failure, for example duplicate key values, is rethrown with the
				' localized message in front.
				dt.PrimaryKey = pkCols
			Catch ex As Exception
				Throw New Exception(RU.GetErrMsg(RU.ErrRes.PKColumnsAssignment) & vbCrLf & ex.Message)
			End Try
			Return dt
		End Function

		Public Function CreateDataTable(ByVal records() As BaseRecord) As System.Data.DataTable
			Return CreateDataTable(records, Nothing)
		End Function

		''' <summary>
		''' String-only variant: every column is a String column named by InternalName, each cell
		''' holds the record's formatted GetString text, and no primary key is set.
		''' </summary>
		Public Function CreateStringDataTable(ByVal records() As BaseRecord, ByVal tableName As String) As System.Data.DataTable
			Dim dt As System.Data.DataTable = New System.Data.DataTable(CStr(IIf(IsNothing(tableName), Me.TableDefinition.Name, tableName)))
			Dim values As ArrayList = New ArrayList(Me.TableDefinition.Columns.Length)
			For Each col As BaseColumn In Me.TableDefinition.Columns
				dt.Columns.Add(New System.Data.DataColumn(col.InternalName, GetType(String)))
			Next
			For Each rec As BaseRecord In records
				values.Clear()
				For Each col As BaseColumn In Me.TableDefinition.Columns
					Try
						values.Add(rec.GetString(col))
					Catch ex As Exception
						values.Add(Nothing)
					End Try
				Next
				Dim row As System.Data.DataRow = dt.NewRow()
				row.ItemArray = values.ToArray()
				dt.Rows.Add(row)
			Next
			Return dt
		End Function

		Public Function CreateStringDataTable(ByVal records() As BaseRecord) As System.Data.DataTable
			Return CreateStringDataTable(records, Nothing)
		End Function

		#End Region
		
        #Region "Bulk Record Data Access Methods"

		''' <summary>
		''' Multi-key lookup. A single key goes through the single-key overload, which can use the
		''' cache shortcuts. Several keys become an OR of per-key equality filters ANDed with the
		''' caller's filter. Example: ids (7) and (9) with filter F give (pk = 7 OR pk = 9) AND F.
		''' </summary>
		Public Overridable Function GetRecordList(ByVal ids() As KeyValue, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList Implements ITable.GetRecordList
			Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetRecordList(KeyValue(),...) on " & Me.TableDefinition.Name )

				If IsNothing(ids) Then Throw New ArgumentNullException("ids")
				' An empty array is rejected, so the OR filter below always has at least two
				' members.
				If ids.Length < 1 Then Throw New ArgumentException("ids.length = 0", "ids")

				If ids.Length = 1 Then
					Return Me.GetRecordList(ids(0), join, filter, groupBy, orderBy, pageIndex, pageSize, totalItems)
				End If

				Dim orFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.Or_Operator)
				For Each id As KeyValue In ids
					' A Nothing element is rejected before any query runs, so no partial OR filter
					' is ever sent.
					If IsNothing(id) Then
						Throw New ArgumentException("One or more KeyValue items in the ids array is Nothing.", "ids")
					End If
					orFilter.AddFilter(Me.CreateSubFilterForPrimaryKeyValue(id))
				Next

				Dim filter1 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator)
				filter1.AddFilter(orFilter)
				If Not IsNothing(filter) Then
					filter1.AddFilter(filter)
				End If
				Return Me.GetRecordList(join, filter1, groupBy, orderBy, pageIndex, pageSize, totalItems)
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetRecordList(KeyValue(),...) on " & Me.TableDefinition.Name )
			End Try
		End Function

		Public Overridable Function GetRecordList(ByVal ids() As KeyValue, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
	   ' Passing Nothing to the ByRef count hands a temporary to the callee, so the total is
	   ' computed and then discarded.
	   Return Me.GetRecordList (ids, join, filter, groupBy, orderBy, pageIndex, pageSize, Nothing)
		End Function

		Public Overridable Function GetRecordList(ByVal id As KeyValue, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
	   Return Me.GetRecordList (id, join, filter, groupBy, orderBy, pageIndex, pageSize, Nothing)
		End Function
		''' <summary>
		''' Single-key lookup. It first tries the shortcuts for a plain single-record fetch, then
		''' falls back to a filtered query.
		''' </summary>
		Public Overridable Function GetRecordList(ByVal id As KeyValue, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList Implements ITable.GetRecordList
    		Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetRecordList(KeyValue,...) on " & Me.TableDefinition.Name )
    
				If IsNothing(id) Then Throw New ArgumentNullException("id")
				
				' The shortcuts apply only to a request for exactly the first row with no filter
				' and no sort. The join and groupBy arguments do not block them.
				If (pageIndex = 0 AndAlso pageSize = 1 AndAlso IsNothing(filter) AndAlso IsNothing(orderBy)) Then
					' The id must be a valid value of the primary key for the PrimaryKey path.
					' Otherwise the default-key path below is tried.
					If (Me.TableDefinition.IsHasPrimaryKey AndAlso Me.TableDefinition.PrimaryKey.IsValidValue(id)) Then
                        ' For primary-key tables a found record is final. GetRecordData throws
                        ' both when nothing is found and on an error, so either falls through to
                        ' the query below, which gives an empty list or passes the error on.
                        If TypeOf Me Is IPrimaryKeyTable Then
                            Try
								Dim rec As IRecord = CType(Me, IPrimaryKeyTable).GetRecordData(id, False)
								If Not IsNothing(rec) Then
									' A found record short-circuits the query with a one-item list
									' and a total of 1.
									totalItems = 1
									Dim records As ArrayList = New ArrayList(1) 
									records.Add(rec)
									Return records
								End If
                                totalItems = 0
                                Return New ArrayList(0)
                            Catch ex As Exception
                            End Try
                        End If
    				ElseIf (Me.TableDefinition.IsHasDefaultKey AndAlso Me.TableDefinition.DefaultKey.IsValidValue(id)) Then
    					Try
                        ' check the transaction cache first!
                            Dim tran As SqlTransaction = SqlTransaction.GetExistingTransaction()
                            If Not IsNothing(tran) Then
                                ' For tables with a default key, only the open transaction's
                                ' record cache is consulted. On a miss the code falls through to
                                ' the filtered query below.
                                Dim data As IRecord = tran.GetCachedRecord(BaseRecord.CreateHashKey(Me, id, False))
                                If Not IsNothing(data) Then
                                    If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess(True, "BaseTable.GetRecordList(KeyValue, ...) on " & Me.TableDefinition.Name)
                                    totalItems = 1
                                    Dim records As ArrayList = New ArrayList(1)
									records.Add(data)
									Return records
                                Else
                                    If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess(False, "BaseTable.GetRecordList(KeyValue, ...) on " & Me.TableDefinition.Name)
                                End If
                            End If
                        Finally
                        End Try
                    End If
					
                End If
            
				' General path: the key's equality filter ANDed with the caller's filter, run
				' through the join/filter overload, which adds the global WHERE clause and
				' InnerFilter.
				Dim filter1 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator)
                filter1.AddFilter(Me.CreateSubFilterForPrimaryKeyValue(id))
                If Not IsNothing(filter) Then
					filter1.AddFilter(filter)
				End If
				Return Me.GetRecordList(join, filter1, groupBy, orderBy, pageIndex, pageSize, totalItems)
			
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetRecordList(KeyValue,...) on " & Me.TableDefinition.Name )
			End Try
		End Function
		
		''' <summary>
		''' Builds an equality filter per key column. Column names are looked up by any of the
		''' column's names. An unknown name throws ArgumentOutOfRangeException carrying the whole
		''' key.
		''' </summary>
		Private Function CreateSubFilterForPrimaryKeyValue(id As KeyValue) As BaseFilter
			If IsNothing(id) Then
				Throw New ArgumentNullException("id")
			End If
			' A one-column key yields a bare ColumnValueFilter rather than a one-member compound.
			If id.Count = 1 Then
				Dim col As BaseColumn = Me.TableDefinition.ColumnList.GetByAnyName(id.ColumnName(0))
				Dim val As String = id.ColumnValue(0)
				
				If IsNothing(col) Then
					Throw New ArgumentOutOfRangeException("id", id, Nothing)
				End If
				Return new ColumnValueFilter(col, val, BaseFilter.ComparisonOperator.EqualsTo, False)
			Else 
				Dim critPK As CompoundFilter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator)

			
				Dim i As Integer = 0
				
				' Composite keys AND one equality filter per column. Example: a key of OrderId = 5
				' and LineNo = 2 gives OrderId = 5 AND LineNo = 2. A key with no columns yields an
				' empty CompoundFilter.
				While i <= (id.Count - 1)
					Dim col As BaseColumn = Me.TableDefinition.ColumnList.GetByAnyName(id.ColumnName(i))
					Dim val As String = id.ColumnValue(i)
					
					If IsNothing(col) Then
						Throw New ArgumentOutOfRangeException("id", id, Nothing)
					End If
					Dim critCol As ColumnValueFilter =  new ColumnValueFilter(col, val, BaseFilter.ComparisonOperator.EqualsTo, False)
					critPK.AddFilter(critCol)
					i += 1
				End While
				Return CType(critPK, BaseFilter)
			End If
		End Function
		
		Public Overridable Function GetRecordList(ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList Implements ITable.GetRecordList
	   ' Integer.MinValue is copied into a temporary for the ByRef count, so it is the initial
	   ' value the callee sees; whatever total comes back is discarded.
	   Return GetRecordList (join, filter, groupBy, orderBy, pageIndex, pageSize, Integer.MinValue)
		End Function
		
		Public Overridable Function GetRecordList(ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRows As Integer) As ArrayList Implements ITable.GetRecordList
			
			' Selects SelectedColumns as plain columns, with no operation applied, and derives the
			' working and DISTINCT selections from that list.
			Dim query As New SqlBuilderColumnSelection(False, False)
			Dim canAddDistinct As Boolean = True
			For Each col As BaseColumn in SelectedColumns
				query.AddColumn (col, SqlBuilderColumnOperation.OperationType.None)
                ' Once one column is not sortable under the adapter's metadata, DISTINCT is off
                ' for the whole selection, and the remaining columns are not checked.
                If canAddDistinct Then canAddDistinct = col.IsValuesSortable( Me.DataAdapter.AdapterMetaData )
			Next col
			' Clones keep the three selections independent, so turning on IsDistinct for the third
			' leaves the other two as they are.
			Dim requestedColumns As SqlBuilderColumnSelection = CType(query.Clone(), SqlBuilderColumnSelection)
			Dim distinctSelect As SqlBuilderColumnSelection = CType(query.Clone(), SqlBuilderColumnSelection)
			distinctSelect.IsDistinct = canAddDistinct
			Return GetRecordList(query, requestedColumns, distinctSelect, join, filter, groupBy, orderBy, pageIndex, pageSize, totalRows, False, "")
		
		End Function
		
		''' <summary>
		''' Full list query; the other GetRecordList overloads end here. Steps, in order: merge the
		''' global WHERE clause, validate arguments, look up the transaction list cache, prepare the
		''' final filter, fetch from REST or the adapter, wrap each row as a record and reconcile it
		''' with the record cache, then cache the list.
		''' </summary>
		Public Overridable Function GetRecordList(ByVal requestedCols As SqlBuilderColumnSelection, ByVal workingSelCols As SqlBuilderColumnSelection, ByVal distinctSelCols As SqlBuilderColumnSelection, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRows As Integer, Optional ByVal isVirtualDataSource As Boolean = False, Optional ByVal jsonString As String = "") As ArrayList
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetRecordList on " & Me.TableDefinition.Name )
    
				'Make sure we want the values and not the deleted items.
				If filter Is Nothing OrElse Not filter.IgnoreGlobalWhereClause Then
					' Skipped only when the caller's filter sets IgnoreGlobalWhereClause. A
					' Nothing filter always gets the global clause.
					Dim gWhereClause As WhereClause = Me.AddGlobalWhereClause()
					If gWhereClause IsNot Nothing Then
						filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, gWhereClause.GetFilter())
					End If
				End If
				
				Dim tran As SqlTransaction = Nothing
				Try
				
					If (requestedCols Is Nothing) Then
						Throw New ArgumentNullException("selectCol", "You need to pass a valid SqlBuilderColumnSelection.")
					End If
					If (workingSelCols Is Nothing) Then
						' Missing working or DISTINCT selections default to clones of the
						' requested selection, so callers may pass only the first.
						workingSelCols = CType(requestedCols.Clone, SqlBuilderColumnSelection)
					End If
					If (distinctSelCols Is Nothing) Then
						distinctSelCols = CType(requestedCols.Clone, SqlBuilderColumnSelection)
					End If
					If (pageIndex < MIN_PAGE_NUMBER) Then
                		Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBeNonNegative).Replace("{Parameter}", "Page Index").Replace("{Value}", pageIndex.ToString()))
					End If
					' A page size of 0 passes this check here, while GetColumnValues rejects it.
					If (pageSize < 0) Then
                		Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBePositive).Replace("{Parameter}", "Page Size").Replace("{Value}", pageSize.ToString()))
					End If
					If (pageSize > MAX_BATCH_SIZE) Then
                		Throw New ArgumentOutOfRangeException("pageSize", pageSize, "pageSize > BaseTable.MAX_BATCH_SIZE")
					End If
					
					Dim cacheKey as String = ""
                    ' Without a TableClassName the cache key stays empty, which turns off both the
                    ' cache lookup and the cache store below.
                    If (Not String.IsNullOrEmpty(Me.TableDefinition.TableClassName)) Then
    					cacheKey = SqlTransaction.GetListCacheHashKey(Me.GetType(), "GL", requestedCols, workingSelCols, distinctSelCols, join, filter, orderBy, pageIndex, pageSize)
					End If
					
					Dim tranx As SqlTransaction  = SqlTransaction.GetExistingTransaction()
                    If (tranx IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(cacheKey)) Then
                        Dim obj As Pair = tranx.GetCachedList(cacheKey)
                        ' A hit needs both the list and its total. A clone is returned, so callers
                        ' that add or remove items do not change the cached list; the record
                        ' objects inside are still the shared cached ones.
                        If (Not IsNothing(obj)) AndAlso (Not obj.First Is Nothing) AndAlso (Not obj.Second Is Nothing) Then
							Dim cacheList As ArrayList = CType(obj.First, ArrayList)
							Dim cachedTotalItems As Integer   = CType(obj.Second, Integer)
                            If (TraceUtils.IsTraceEnabled()) Then
                            	TraceUtils.Trace_TransactionCacheAccess(True, "BaseTable.GetRecordList(...) on " & Me.TableDefinition.Name)
                            End If
                            totalRows = cachedTotalItems
                            Return CType(cacheList.Clone(), ArrayList)
						End If
					End If
					
                    If (TraceUtils.IsTraceEnabled()) Then
                    	TraceUtils.Trace_TransactionCacheAccess(False, "BaseTable.GetRecordList(...) on " & Me.TableDefinition.Name)
                    End If
                    
                    ' InnerFilter is merged here, after the global clause, and the result is
                    ' resolved before it reaches the back end.
                    Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
                    tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetRecordList")
                    
                    ' check for overflow
                    Dim offset As Integer = MIN_PAGE_NUMBER
                    ' Integer multiplication raises on overflow, and the Catch turns that into the
                    ' cap. Example: page 5 of 20 gives offset 100. Page 40000 of 30000 gives
                    ' 1200000000, which is capped to 999999999. Page 50000 of 50000 overflows and
                    ' is also capped.
                    Try
	                    offset = pageIndex * pageSize
                    Catch ex As Exception
                        offset = 999999999
                    End Try
                    If offset > 999999999 Then offset = 999999999
                    
                    Dim list As ArrayList 
                    ' In RESTful mode the query is posted through NetUtils, which also receives
                    ' the adapter's stored-procedure setting. Otherwise the adapter runs it
                    ' directly.
                    If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                        list = NetUtils.PostGetList(Me.TableDefinition, requestedCols, workingSelCols, distinctSelCols, join, filter1, groupBy, orderBy, offset, pageSize, totalRows, isVirtualDataSource, DataAdapter.DisableStoredProcedures, jsonString, False)
                    Else
                        list = Me.DataAdapter.GetRecordValues( Me.TableDefinition, requestedCols, workingSelCols, distinctSelCols, join, filter1, groupBy, orderBy, offset, pageSize, totalRows, isVirtualDataSource )
                    End If
                    
                    If Not IsNothing( tran ) Then
                        ' Released as soon as the rows are fetched and set to Nothing, so the
                        ' Finally below does not release it a second time.
                        tran.Release()
                        tran = Nothing
                    End If
                    
                    ' Looked up again after the release. Records are reconciled with the record
                    ' cache only if a transaction is still present at this point.
                    Dim adoTran As SqlTransaction = SqlTransaction.GetExistingTransaction()
                    
                    Dim records As ArrayList
                    If list IsNot Nothing Then
                        If BaseClasses.Configuration.ApplicationSettings.Current.RRFNIApp Then
                            ' In this application mode the raw RecordValue rows are returned: no
                            ' record objects, no record caching and no list caching.
                            Return list
                        End If

                        records = New ArrayList(list.Count)
                        For Each v As RecordValue In list
                            If Not isVirtualDataSource Then
                                If v IsNot Nothing Then
                                    ' Each row becomes a new record of RecordClassName that points
                                    ' back to this table. The CancelEventArgs is new, so
                                    ' OnReadRecord always runs.
                                    Dim r As ICacheableRecord = CType(Me.CreateRecord, ICacheableRecord)
                                    Dim e As CancelEventArgs = New CancelEventArgs
                                    r.RecordValue = v
                                    r.TableAccess = Me
                                    If Not e.Cancel Then
	                                    CType(r, BaseRecord).OnReadRecord(e)
    	                            End If
                                    ' Rows read from the database are marked saved, existing and
                                    ' valid, but read-only.
                                    r.IsSaved = True
                                    r.IsExistsInDatabase = True
                                    r.IsWritable = False
                                    r.IsValid = True

                                    If Not IsNothing(adoTran) Then
                                        ' When the cache already holds a record with the same key,
                                        ' the cached instance is returned in place of the new one,
                                        ' so every reader in the transaction shares one object per
                                        ' row. The new record is blanked so it cannot pass for a
                                        ' real one.
                                        If Not adoTran.CacheRecord(r, False, True, Me) Then
                                            Dim inCache As ICacheableRecord = CType(adoTran.GetCachedRecord(r.GetCacheHashKey), ICacheableRecord)
                                            ' reset r to an invalid value.
                                            r.RecordValue = Nothing
                                            r.IsSaved = False
                                            r.IsExistsInDatabase = False
                                            r.IsWritable = False
                                            r.IsValid = False
                                            'Make sure we return the instance that is in the cache
                                            r = inCache
                                        End If
                                    End If
                                    records.Add( r )
                                End If
                            Else
                                If v IsNot Nothing Then
                                    ' For virtual data sources the table must be a
                                    ' KeylessVirtualTable, or this cast throws. Such records are
                                    ' not put in the record cache.
                                    Dim vr As ICacheableRecord = New KeylessVirtualRecord(CType(Me, KeylessVirtualTable))
                                    If vr IsNot Nothing Then
                                        Dim e As CancelEventArgs = New CancelEventArgs
                                        vr.RecordValue = v
                                        If Not e.Cancel Then
                                            CType(vr, BaseRecord).OnReadRecord(e)
                                        End If
                                        vr.IsSaved = True
                                        ' Virtual rows are not marked as existing in the database,
                                        ' unlike the table rows above.
                                        vr.IsExistsInDatabase = False
                                        vr.IsWritable = False
                                        vr.IsValid = True
                                        records.Add( vr )
                                    End If
                                End If
                            End If
                        Next
                    Else
                        If BaseClasses.Configuration.ApplicationSettings.Current.RRFNIApp Then
                            Return New ArrayList()
                        End If
                        
                        ' A Nothing result from the back end becomes an empty list, so callers
                        ' never get Nothing here.
                        records = New ArrayList(0)
                    End If
                    
                    ' The list is cached only in a transaction that was open before the call. The
                    ' records and the total are stored as a Pair, which the lookup above reads
                    ' back.
                    If tranx IsNot Nothing AndAlso Not String.IsNullOrEmpty(cacheKey) Then
					  records.TrimToSize()                     
					  Dim cacheValue As Pair = New Pair(records, totalRows)
					  tranx.CacheList(cacheKey, cacheValue, False)
					End If
					
                    Return records
                    
				Catch ex As Exception
				    Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetRecordList on " & Me.TableDefinition.Name )
			End Try
		End Function
		
		''' <summary>
		''' Hook for derived tables, by default none. Its filter is ANDed into list, count,
		''' drill-down and statistics queries unless the caller's filter sets
		''' IgnoreGlobalWhereClause.
		''' </summary>
		Public Overridable Function AddGlobalWhereClause() As WhereClause
		    Return Nothing
		End Function

		''' <summary>
		''' The value of a formula of the generated data access (a global WHERE clause's, a field's
		''' initialization or validation formula), by the rule the generated pages evaluate theirs:
		''' the text after a leading "=", and a text in double quotes without them.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String) As String
			' Example: "= ""Open""" is trimmed, loses the "=", and then its surrounding quotes,
			' giving Open, and a doubled quote inside becomes one quote. A text without
			' surrounding quotes, such as =Status, comes back as Status.
			formula = formula.Trim()
			If formula.StartsWith("=") Then formula = formula.Substring(1).Trim()
			If formula.Length > 1 AndAlso formula.StartsWith("""") AndAlso formula.EndsWith("""") Then Return formula.Substring(1, formula.Length - 2).Replace("""""", """")
			Return formula
		End Function

		
		''' <summary>
		''' Counts matching rows over the same column selection a list query would use, with
		''' DISTINCT when every column is sortable, so the count matches the listed rows.
		''' </summary>
		Public Overridable Function GetRecordListCount(ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy) As Long Implements ITable.GetRecordListCount
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetCount on " & Me.TableDefinition.Name )
    
				Dim query As New SqlBuilderColumnSelection(False, False)
                Dim canAddDistinct As Boolean = True
                ' SelectedColumns is built on first read and is not Nothing, so the ColumnList
                ' branch runs only when the selection has no columns.
                If (Not IsNothing (Me.SelectedColumns)) AndAlso Me.SelectedColumns.Count > 0 Then
                    For Each col As BaseColumn in Me.SelectedColumns
                        query.AddColumn (col, SqlBuilderColumnOperation.OperationType.None)
                        If canAddDistinct Then canAddDistinct = col.IsValuesSortable( Me.DataAdapter.AdapterMetaData )
                    Next col
                Else
                    For Each col As BaseColumn in Me.TableDefinition.ColumnList
                        query.AddColumn (col, SqlBuilderColumnOperation.OperationType.None)
                        If canAddDistinct Then canAddDistinct = col.IsValuesSortable( Me.DataAdapter.AdapterMetaData )
                    Next col
                End If
				query.IsDistinct = canAddDistinct        
                
                'Make sure we want the values and not the deleted items.
				If filter Is Nothing OrElse Not filter.IgnoreGlobalWhereClause Then
					Dim gWhereClause As WhereClause = Me.AddGlobalWhereClause()
					If gWhereClause IsNot Nothing Then
						filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, gWhereClause.GetFilter())
					End If
				End If
                ' As in GetRecordList: the global WHERE clause is merged first, then InnerFilter.
                Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
                
				Dim tran As SqlTransaction = Nothing
				Try
					tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetCount")
					If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
						Return NetUtils.PostGetCount(Me.TableDefinition, query, join, filter1)
					Else
						Return Me.DataAdapter.GetCount( Me.TableDefinition, query, join, filter1 )
                    End If
				Catch ex As Exception
					Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetCount on " & Me.TableDefinition.Name )
			End Try
		    
		End Function
		
		''' <summary>
		''' Runs the count directly against the adapter, with no global WHERE clause and no
		''' InnerFilter; the filter reaches the adapter as given.
		''' </summary>
		Public Overridable Function GetCountResponseForPost(ByVal table As TableDefinition, ByVal selectCols As SqlBuilderColumnSelection, ByVal join as BaseFilter, ByVal finalFilter As BaseFilter) As Long Implements ITable.GetCountResponseForPost
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetCountResponseForPost on " & Me.TableDefinition.Name )
    
				Dim tran As SqlTransaction = Nothing
				Try
					tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetCountResponseForPost")
					Return Me.DataAdapter.GetCount( Me.TableDefinition, selectCols, join, finalFilter)
                Catch ex As Exception
					Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetCountResponseForPost on " & Me.TableDefinition.Name )
			End Try
		End Function
		
		''' <summary>
		''' Returns raw RecordValue rows from the adapter, with no record wrapping and no caching.
		''' startIndex is a row offset, not a page number. IsGetColumnValues chooses between the
		''' adapter's column-value query and its record query.
		''' </summary>
		Public Overridable Function GetRecordListResponseForPost(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, ByVal IsGetColumnValues As Boolean) As ArrayList Implements ITable.GetRecordListResponseForPost
			Dim result As ArrayList = New ArrayList
			
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess( false, "BaseTable.GetRecordListResponseForPost(...) on " & Me.TableDefinition.Name )
    
				Dim tran As SqlTransaction = Nothing
				Try
                    tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetRecordListResponseForPost")
                    If IsGetColumnValues Then
                        result = Me.DataAdapter.GetColumnValues( Me.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount )
                    Else
                        result = Me.DataAdapter.GetRecordValues( Me.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource )
                    End If
				Catch ex As Exception
					Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetRecordListResponseForPost on " & Me.TableDefinition.Name )
			End Try
			
			Return result
			
		End Function
		
		''' <summary>
		''' Same as the record branch of GetRecordListResponseForPost: raw rows for a data-source
		''' request, fetched inside its own transaction.
		''' </summary>
		Public Overridable Function GetDataSourceResponseForPost(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList Implements ITable.GetDataSourceResponseForPost
			Dim result As ArrayList = New ArrayList
			
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess( false, "BaseTable.GetDataSourceResponseForPost(...) on " & Me.TableDefinition.Name )
    
				Dim tran As SqlTransaction = Nothing
				Try
					tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetDataSourceResponseForPost")
                    result = Me.DataAdapter.GetRecordValues( Me.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource )
				Catch ex As Exception
					Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() then TraceUtils.Trace_DataAccess( false, "BaseTable.GetDataSourceResponseForPost on " & Me.TableDefinition.Name )
			End Try
			
			Return result
			
		End Function
		
		<Obsolete("This function will be removed from future versions. Use the overloaded version that supports pagination.", False)> _
        Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal orderBy As OrderBy) As String() Implements ITable.GetColumnValues
			' Returns every value at once: page 0 with MAX_BATCH_SIZE rows, no join and no
			' grouping.
			Return GetColumnValues(selectCol, Nothing, filter, Nothing, orderBy, MIN_PAGE_NUMBER, MAX_BATCH_SIZE, Nothing)
		End Function
		
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String() Implements ITable.GetColumnValues
		   	Return GetColumnValues(selectCol, join, filter, groupBy, orderBy, pageIndex, pageSize, Nothing)
		End Function
		''' <summary>
		''' Drill-down: the formatted values of exactly one column, paged and optionally DISTINCT,
		''' cached per transaction under the "DD" cache key.
		''' </summary>
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As String() Implements ITable.GetColumnValues
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetColumnValues on " & Me.TableDefinition.Name )
    
				'Make sure we want the values and not the deleted items.
				If filter Is Nothing OrElse Not filter.IgnoreGlobalWhereClause Then
					Dim gWhereClause As WhereClause = Me.AddGlobalWhereClause()
					If gWhereClause IsNot Nothing Then
						filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, gWhereClause.GetFilter())
					End If
				End If
				
				If IsNothing(selectCol) Then
					Throw New ArgumentNullException("selectCol")
				End If
				' Exactly one selected column is required, because each row's first ColumnValue is
				' the one formatted below.
				If selectCol.Items.Length <> 1 Then
					Throw New ArgumentException("selectCol.Items.Length <> 1", "selectCol")
				End If

				Dim tColumn As BaseColumn = selectCol.Items(0).Column
				Dim expandableForeignKey as ForeignKey = Nothing
				' Foreign-key expansion is considered when either the selection or the sort asks
				' for it. Expanded values need exactly one display column on the referenced key.
				If selectCol.ExpandForeignKeyColums OrElse (Not IsNothing(orderBy) AndAlso orderBy.ExpandForeignKeyColums) Then
					expandableForeignKey = tColumn.TableDefinition.GetExpandableNonCompositeForeignKey(tColumn)
				End If
				If Not IsNothing(expandableForeignKey) AndAlso selectCol.ExpandForeignKeyColums AndAlso (expandableForeignKey.GetPrimaryKeyDisplayColumns().Length <> 1) Then
					Throw New ArgumentException("Can't return expanded values for a column with multiple 'display as' columns.", "selectCol") 
				End If
				' A DISTINCT list may be sorted only by the selected column itself.
				If Not IsNothing(orderBy) AndAlso selectCol.IsDistinct Then 
					If orderBy.Items.Length <> 1 Then
						Throw New ArgumentException("orderBy.Items.Length <> 1", "orderBy")
					End If
					If Not BaseColumn.Equals(orderBy.Items(0).Column, tColumn) Then
						Throw New ArgumentException("Must sort by the same column that is being SELECTed.", "orderBy")
					End If
				End If
				If (pageIndex < MIN_PAGE_NUMBER) Then
            		Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBeNonNegative).Replace("{Parameter}", "Page Index").Replace("{Value}", pageIndex.ToString()))
				End If
				' Unlike GetRecordList, a page size of 0 is rejected here.
				If (pageSize <= 0) Then
            		Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBeNonNegative).Replace("{Parameter}", "Page Size").Replace("{Value}", pageSize.ToString()))
				End If
				If (pageSize > MAX_BATCH_SIZE) Then
        			Throw New ArgumentOutOfRangeException("pageSize", pageSize, "pageSize > BaseTable.MAX_BATCH_SIZE")
				End If          
			
				Dim cacheKey As String = SqlTransaction.GetListCacheHashKey(Me.GetType(), "DD", selectCol, Nothing, Nothing, join, filter, orderBy, pageIndex, pageSize)
				
				Dim tran As SqlTransaction  = SqlTransaction.GetExistingTransaction()
				If Not IsNothing(tran) Then
					' Only a transaction that exists before the call is searched or, further down,
					' stored into; it is kept apart from localTran.
					Dim obj As Pair = tran.GetCachedDrillDown(cacheKey)
					If (Not IsNothing(obj)) AndAlso (Not obj.First Is Nothing) AndAlso (Not obj.Second Is Nothing) Then
						Dim cacheList As String() = CType(obj.First, String())
						Dim cachedTotalItems As Integer  = CType(obj.Second, Integer)
						If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess( True, "BaseTable.GetColumnValues(...) on " & Me.TableDefinition.Name )
						totalItems = cachedTotalItems
						Return CType(cacheList.Clone, String()) 
					End If
				End If
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_TransactionCacheAccess( False, "BaseTable.GetColumnValues(...) on " & Me.TableDefinition.Name )
            
				' Works on a clone so the caller's selection keeps its operations. String columns
				' get EmptyStrToNull on the working copy.
				Dim selectCol1 As SqlBuilderColumnSelection = CType(selectCol.Clone(), SqlBuilderColumnSelection)
				If selectCol1.Items(0).Column.IsColumnValueTypeString() Then
					selectCol1.Items(0).Operation = SqlBuilderColumnOperation.OperationType.EmptyStrToNull
				End If
			
				Dim workingSelCols As SqlBuilderColumnSelection = CType(selectCol1.Clone(), SqlBuilderColumnSelection)
				' The working copy takes its DISTINCT setting from the caller's selection.
				workingSelCols.IsDistinct = selectCol.IsDistinct
				
                Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
               
				Dim localTran As SqlTransaction = Nothing
				Try
					localTran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetColumnValues")
					Dim list As ArrayList 
					If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
						list = NetUtils.PostGetList(Me.TableDefinition, selectCol, selectCol1, workingSelCols, join, filter1, groupBy, orderBy, pageIndex * pageSize, pageSize, totalItems, False, Me.DataAdapter.DisableStoredProcedures, "", True)
					Else
						list = Me.DataAdapter.GetColumnValues( Me.TableDefinition, selectCol, selectCol1, workingSelCols, join, filter1, groupBy, orderBy, pageIndex * pageSize, pageSize, totalItems )
					End If
					
					' Each row contributes its first column value, formatted by the selected
					' column's FormatValue, so the strings follow that column's display format.
					Dim vals() As String = CType( Array.CreateInstance( GetType( System.String ), list.Count ), String())
					Dim i As Integer
					For i = 0 To list.Count - 1
						Dim x As RecordValue = CType( list(i), RecordValue)
						Dim c As ColumnValue = x.ColumnValues(0)		
						vals(i) = tColumn.FormatValue(c)
					Next i
					
					' The drill-down result is cached only when a transaction existed before the
					' call. localTran, created here, is not used for caching.
					If Not IsNothing(tran) Then
						Dim cacheValue As Pair = New Pair(vals, totalItems)
						tran.CacheDrillDown(cacheKey, cacheValue, False, False)
					End If
					
					Return vals
					
				Catch ex As Exception
					Throw ex
				Finally    
					If Not localTran Is Nothing Then
						localTran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetColumnValues on " & Me.TableDefinition.Name )
			End Try
		End Function
		
		''' <summary>
		''' Returns one statistic as text: the first value of the first row the back end returns.
		''' The statistics query selects every table column, with DISTINCT only when all of them are
		''' sortable.
		''' </summary>
		Public Overridable Function GetColumnStatistics(ByVal selectCol As SqlBuilderColumnSelection, ByVal join as BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String Implements ITable.GetColumnStatistics
            Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.GetStats on " & Me.TableDefinition.Name )
				
				'Make sure we want the values and not the deleted items.
				If filter Is Nothing OrElse Not filter.IgnoreGlobalWhereClause Then
					Dim gWhereClause As WhereClause = Me.AddGlobalWhereClause()
					If gWhereClause IsNot Nothing Then
						filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, gWhereClause.GetFilter())
					End If
				End If
			
				Dim query As SqlBuilderColumnSelection
				Dim canDistinct As Boolean = True
				query = New SqlBuilderColumnSelection(False, False)
	
				For Each col As BaseColumn In Me.TableDefinition.ColumnList
					query.AddColumn (col, SqlBuilderColumnOperation.OperationType.None)
					If canDistinct Then canDistinct = col.IsValuesSortable( Me.DataAdapter.AdapterMetaData )
				Next col
				
				' This is the same object as query, not a clone, so IsDistinct is set on both the
				' working and the DISTINCT selection.
				Dim distinctSelect As SqlBuilderColumnSelection = query
				distinctSelect.IsDistinct = canDistinct
				
                Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
				
				Dim tran As SqlTransaction = Nothing
				Try
					tran = SqlTransaction.GetOrCreateTransaction("BaseTable.GetStats")
					Dim colval As ColumnValue
					Dim recval As RecordValue
					Dim tStats As String
					Dim total As Integer = 0
				
					If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
						Dim list As ArrayList = (NetUtils.PostGetList(Me.TableDefinition, selectCol, query, distinctSelect, join, filter1, groupBy, orderBy, pageIndex * pageSize, pageSize, total, False, Me.DataAdapter.DisableStoredProcedures, "", True))
						' An empty REST result is padded with one row holding a Nothing value, so
						' the method still returns that value's text instead of failing on an
						' empty list.
						If list.Count = 0 Then
							Dim columnValues() As ColumnValue = { New ColumnValue(Nothing)} 
							list.Add( New RecordValue(columnValues, Nothing))
						End If
						recval = CType( list(0), RecordValue )
					Else
						recval = (Me.DataAdapter.GetStatistic( Me.TableDefinition, selectCol, query, distinctSelect, join, filter1, groupBy, orderBy, pageIndex * pageSize, pageSize, total))
					End If		
					colval = recval.ColumnValues(0)
					tStats = colval.ToString()			
				
					Return tStats
				
				Catch ex As Exception
					Throw ex
				Finally    
					If Not tran Is Nothing Then
						tran.Release()
					End If
				End Try
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.GetStats on " & Me.TableDefinition.Name )
			End Try
		End Function
		
		''' <summary>
		''' Exports matching rows as CSV text: a title line generated from the selected columns,
		''' then the adapter's output. Only InnerFilter and the given filter apply; no global WHERE
		''' clause is added here.
		''' </summary>
		Public Overridable Function ExportRecordData(ByVal filter As BaseFilter) As String Implements ITable.ExportRecordData
			Try
			
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.Export on " & Me.TableDefinition.Name )
			
				Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
                
                Dim tran As SqlTransaction = Nothing
                Try
                    tran = SqlTransaction.GetOrCreateTransaction("BaseTable.Export")
                    
                    Dim query As SqlBuilderColumnSelection
                    Dim canDistinct As Boolean = True
                    query = New SqlBuilderColumnSelection(True, True)

                    For Each col As BaseColumn In Me.TableDefinition.ColumnList
                        ' Only columns the adapter can export are selected. DISTINCT depends on
                        ' those columns alone.
                        If col.IsValuesExportable(Me.DataAdapter.AdapterMetaData) Then
                            query.AddColumn(col, SqlBuilderColumnOperation.OperationType.None)
                            If canDistinct Then canDistinct = col.IsValuesSortable(Me.DataAdapter.AdapterMetaData)
                        End If
                    Next col

                    Dim distinctSelect As SqlBuilderColumnSelection = Nothing

                    Dim workingSelCols As SqlBuilderColumnSelection = CType(query.Clone(), SqlBuilderColumnSelection)
                    workingSelCols.IsDistinct = canDistinct

                    Dim total As Integer = 0
                    Dim contents As String
                    ' In RESTful mode nothing is fetched, so the result is the title line alone.
                    If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                        contents = ""
                    Else
                        contents = Me.DataAdapter.ExportRecordData(Me.TableDefinition, query, distinctSelect, workingSelCols, Nothing, filter1, Nothing, Nothing, 0, BaseTable.MAX_BATCH_SIZE, total, "CSV")
					End If
					
                    Dim sqlGenerationArgsWithoutJoin As SqlGenerationArgs = New SqlGenerationArgs
                    sqlGenerationArgsWithoutJoin.Adapter = Me.DataAdapter
                    sqlGenerationArgsWithoutJoin.Encoder = New SqlFragmentEncoder
                    
					Dim tableJoinList As TableJoinList = New TableJoinList()
                    ' The title is generated without joins, from the same selection the data used,
                    ' so its columns line up with the CSV fields.
                    Dim title As String = RDbAdapterUtils.GenerateExportTitle(query, tableJoinList, sqlGenerationArgsWithoutJoin)
                    Return title & vbCrLf & contents
				
                Catch ex As Exception
                    Throw ex
                Finally
                    If Not tran Is Nothing Then
                        tran.Release()
                    End If
                End Try
            Finally
                If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess(False, "BaseTable.Export on " & Me.TableDefinition.Name)
            End Try
        
		End Function
		
		#End Region 'Bulk Access
		
		
		#Region "Other Public Methods"
		
		''' <summary>
		''' Creates an empty record of RecordClassName through its cached parameterless constructor.
		''' Any failure, including an unset class name, is wrapped in the localized CreateRecord
		''' error.
		''' </summary>
		Public Overridable Function CreateRecord() As IRecord  Implements ITable.CreateRecord
			Return Me.CreateRecordInstance()
		End Function
		
		Private Function CreateRecordInstance() As IRecord		
			Try
				Dim constructor As ConstructorInfo = Me.RecordClassDefaultConstructor
				Dim o As [Object] = constructor.Invoke(Nothing) 
				Return CType(o, IRecord)
			Catch ex As Exception
				Throw New Exception(RU.GetErrMsg(RU.ErrRes.CreateRecord), ex)
			End Try
		End Function
		
		Private Function GetDefaultConstructor( t As Type ) As ConstructorInfo		
			Return (t.GetConstructor(Type.EmptyTypes))
		End Function
		
		''' <summary>
		''' Creates a new writable record identified by tempId; a Nothing tempId gets a fresh GUID.
		''' Inside a transaction, the same tempId returns the already cached record, so repeated
		''' calls share one instance.
		''' </summary>
		Public Overridable Function CreateRecord(ByVal tempId As String) As IRecord Implements ITable.CreateRecord
		    If IsNothing( tempId ) Then
		    	tempId = System.Guid.NewGuid().ToString() 
			End If
			Dim tran As SqlTransaction = SqlTransaction.GetExistingTransaction()
			Dim key As RecordCacheHashKey = Nothing
			If Not IsNothing(tran) Then
				' The key for a new record with this temp id, built before any record exists, so a
				' cache hit avoids creating one. The record type is resolved without throwing
				' here.
				key = new RecordCacheHashKey(True, not TypeOf Me is IPrimaryKeyTable, Type.GetType(Me.RecordClassName, False, True), Nothing, tempId)
				Dim cachedRecord As IRecord = tran.GetCachedRecord( key )
				If Not IsNothing(cachedRecord) Then
                    Return cachedRecord
				End If
			End If

            Dim rec As IRecord = Me.CreateRecord()			
			' Records that are not ICacheableRecord skip the VirtualID and caching steps and are
			' returned as created.
			If TypeOf (rec) Is ICacheableRecord Then
				Dim r As ICacheableRecord = CType(rec, ICacheableRecord)

				' We only want to try to cache this new record if the transaction is open.
				r.VirtualID = tempId
				r.IsWritable = True
				If Not IsNothing(tran) Then
					' Try to cache the new record via its VirtualID, only
					' because it has a non-nill TempId.
					' If it fails, then check the cache to see if the record
					' is already in the Cache.
					If Not key.Equals(r.GetCacheHashKey()) Then
						key = r.GetCacheHashKey()
						' The new record's own key can differ from the precomputed one; if a
						' record is cached under it, that one is returned and the new one is
						' marked invalid.
						If Not IsNothing(tran.GetCachedRecord(key)) Then
							r.IsValid = False
							r = CType(tran.GetCachedRecord(key), BaseRecord)
							Return r
						End If
					End If
					
					If Not tran.CacheRecord( r, False, True, Me ) Then
						' We still run into a caching conflict, because a write/writable
						' record with identical data values.
						Try
							Return CType(tran.GetCachedRecord(key), ICacheableRecord)
						Finally
							' reset TempRecord r to an invalid record.
							r.RecordValue = Nothing
							r.IsSaved = False
							r.IsExistsInDatabase = False
							r.IsWritable = False
							r.IsValid = False
						End Try
					End If
				End If
			End If
			Return rec
 		End Function
		
		''' <summary>
		''' Deletes every row matching the final filter. It needs the table to allow deletion and an
		''' already open SqlTransaction; it never creates one, so the delete belongs to the caller's
		''' transaction.
		''' </summary>
		Public Overridable Sub DeleteRecordList(ByVal filter As BaseFilter) Implements ITable.DeleteRecordList
			
			If Not Me.TableDefinition.IsAllowsRecordDeletion Then
				Throw New InvalidOperationException(RU.GetErrMsg_TableDoesNotAllowRecordDeletion(Me.TableDefinition))
			End If			
			
			If IsNothing( SqlTransaction.GetExistingTransaction() ) Then
				Throw New InvalidOperationException("DeleteRecordList() called with no surrounding SqlTransaction boundary.")
			End If
		
			Dim filter1 As BaseFilter = PrepareFinalFilter(filter)
			
			Try
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( true, "BaseTable.DeleteRecordList on " & Me.TableDefinition.Name )
				Dim total As Integer = 0 
                ' In RESTful mode the call returns without deleting anything.
                If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                    Return
                End If
                ' Uses the full batch size so one call covers every matching row.
                Me.DataAdapter.DeleteRecords( Me.TableDefinition, filter1, Nothing, 0, BaseTable.MAX_BATCH_SIZE, total )			
			Finally
				If TraceUtils.IsTraceEnabled() Then TraceUtils.Trace_DataAccess( false, "BaseTable.DeleteRecordList on " & Me.TableDefinition.Name )
			End Try
		End Sub
		
		Public Function GetConnection() As System.Data.IDbConnection
			' The connection comes from the current transaction, or from a new one, and is looked
			' up by this table's ConnectionName.
			Return SqlTransaction.GetOrCreateTransaction().GetADOConnection( Me.ConnectionName )
		End Function
		
		''' <summary>
		''' ANDs InnerFilter with the given filter and resolves the result. When both are Nothing,
		''' the result is Nothing, so callers may pass it on as "no filter".
		''' </summary>
		Public Function PrepareFinalFilter( ByVal filter As BaseFilter) As BaseFilter
			Dim combinedFilter As BaseFilter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator ,Me.InnerFilter ,filter )
			If Not IsNothing(combinedFilter) Then
				Return combinedFilter.Resolve()
			End If
			Return Nothing
		End Function
		
		''' <summary>
		''' Virtual tables get an index-based alias instead of the internal name. Example: the
		''' column at index 2 gives "LANRODEX_UNIQUE_TABLE_ALIAS_2". A column missing from the list gives
		''' index -1.
		''' </summary>
		Public Shared Function GetUniqueTableAlias( ByVal col As BaseColumn ) As String 
			Dim [alias] As String = col.InternalName
			If col.TableDefinition.TableType  = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
				' The index is the column's position in its own table's list, so columns at the
				' same position in two different virtual tables get the same alias.
				[alias] = String.Format( UniqueTableAlias, col.TableDefinition.ColumnList.IndexOf( col ))
			End If
			Return [alias]
		End Function

		Public Overridable Function GetRecordList(ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
			' Nothing goes in as the ByRef total, so the count is computed and dropped.
			Return GetRecordList(filter, Nothing, orderBy, pageIndex, pageSize, Nothing)
		End Function
		Public Overridable Function GetRecordList(ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRows As Integer) As ArrayList
			Return GetRecordList(filter, Nothing, orderBy, pageIndex, pageSize, totalRows)
		End Function
        
		Public Overridable Function GetRecordList(ByVal id As KeyValue, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
			Return GetRecordList(id, filter, orderBy, pageIndex, pageSize, Nothing)
		End Function
		Public Overridable Function GetRecordList(ByVal id As KeyValue, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList
			' Adds no join and no grouping before going to the single-key lookup, so its cache
			' shortcuts still apply.
			Return GetRecordList(id, filter, Nothing, orderBy, pageIndex, pageSize, totalItems)
		End Function
		Public Overridable Function GetRecordList(ByVal ids() As KeyValue , ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList Implements ITable.GetRecordList
			' Goes to the multi-key lookup with no join.
			Return GetRecordList(ids, Nothing, filter, groupBy, orderBy, pageIndex, pageSize, totalItems)
		End Function
		Public Overridable Function GetRecordList(ByVal id As KeyValue, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList Implements ITable.GetRecordList
			Return GetRecordList(id, Nothing, filter, groupBy, orderBy, pageIndex, pageSize, totalItems)
		End Function
		
		Public Overridable Function GetRecordList(ByVal ids() As KeyValue, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
			Return GetRecordList(ids, filter, orderBy, pageIndex, pageSize, Nothing)	
		End Function
		Public Overridable Function GetRecordList(ByVal ids() As KeyValue, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As ArrayList
			Return GetRecordList(ids, filter, Nothing, orderBy, pageIndex, pageSize, totalItems)	
		End Function
				
		Public Overridable Function GetRecordList(ByVal requestedCols As SqlBuilderColumnSelection, ByVal workingSelCols As SqlBuilderColumnSelection, ByVal distinctSelCols As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRows As Integer) As ArrayList
			Return GetRecordList(requestedCols, workingSelCols, distinctSelCols, Nothing, filter, Nothing, orderBy, pageIndex, pageSize, totalRows, False, "")			
		End Function
		
		Public Overridable Function GetRecordList( ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRows As Integer) As ArrayList Implements ITable.GetRecordList
			' The typed Nothing picks the overload whose first parameter is the join, so filter
			' lands in the filter position.
			Return GetRecordList( CType(Nothing, BaseFilter), filter, groupBy, orderBy, pageIndex, pageSize, totalRows)			
		End Function
		Public Overridable Function GetRecordList( ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList Implements ITable.GetRecordList
			Return GetRecordList( CType(Nothing, BaseFilter), filter, groupBy, orderBy, pageIndex, pageSize)			
		End Function
		
		Public Overridable Function GetRecordListCount(ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy) As Long Implements ITable.GetRecordListCount
			' No join; the count still gets the global WHERE clause and InnerFilter.
			Return GetRecordListCount( Nothing, filter, groupBy, orderBy)
		End Function
	
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As String() Implements ITable.GetColumnValues
		   	Return GetColumnValues(selectCol, Nothing, filter, groupBy, orderBy, pageIndex, pageSize, totalItems)
		End Function
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String() Implements ITable.GetColumnValues
		   	Return GetColumnValues(selectCol, Nothing, filter, groupBy, orderBy, pageIndex, pageSize)
		End Function
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String()
			' No grouping; the ByRef total is a discarded temporary.
			Return GetColumnValues(selectCol, filter, Nothing, orderBy, pageIndex, pageSize, Nothing)
		End Function
		Public Overridable Function GetColumnValues(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalItems As Integer) As String()
			Return GetColumnValues(selectCol, filter, Nothing, orderBy, pageIndex, pageSize, totalItems)
		End Function

	
		Public Overridable Function GetColumnStatistics(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
			' No grouping and no join, through the overload below.
			Return GetColumnStatistics(selectCol, filter, Nothing, orderBy, pageIndex, pageSize) 	
		End Function
		Public Overridable Function GetColumnStatistics(ByVal selectCol As SqlBuilderColumnSelection, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String Implements ITable.GetColumnStatistics
			Return GetColumnStatistics(selectCol, Nothing, filter, groupBy, orderBy, pageIndex, pageSize)
		End Function

		Public Overridable Function GetRecordListCount(ByVal filter As BaseFilter, ByVal orderBy As OrderBy) As Long
			' No grouping; like every count overload, it ends in the join/filter version.
			Return GetRecordListCount(filter, Nothing, orderBy)
		End Function
		#End Region
		
	End Class ' BaseTable
	
End Namespace ' BaseClasses.Data
