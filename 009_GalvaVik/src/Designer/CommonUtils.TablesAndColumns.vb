' Provides the designer's helpers for reading a linked table: choosing a repeater index column,
' fetching one page of rows, building column selections, indexing table definitions by name and
' deriving client and server folder paths. GetValuesFromTable looks up the linked definition and
' picks an adapter by server type. It then calls CreateColumnSelections to fill three selection
' objects and adds ordering, a wildcard search filter and paging. Finally it reads records through
' a KeylessVirtualTable inside the current or a new SqlTransaction. Both column lookups try
' UniqueName first and then InternalName.
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Imports read = GalvaVik.Designer.SchemaManagement

Namespace Designer
 Partial Friend Class CommonUtils

    ''' <summary>
    ''' The name is chosen in this order: the first primary column, then the first column that is
    ''' not binary, date-time or time, then the first non-binary column, and otherwise an empty
    ''' string. For example, columns Photo (binary), Created (date-time) and Title give Title.
    ''' </summary>
    Public Shared Function GetIndexFieldForRepeater(ByVal td As GalvaVik.Designer.SchemaManagement.XmlTableDefinition) As String
        ' A missing definition yields an empty string instead of an exception.
        If td Is Nothing Then
            Return ""
        ElseIf td.HasPrimayKey() Then
            ' With a composite key only the first primary column is used, and DirectCast requires
            ' that entry to be a String.
            Return DirectCast(td.GetPrimaryColumns()(0), String)
        End If

        For Each col As GalvaVik.Designer.SchemaManagement.ColumnDefinition In td.GetColumns()
            If col.IsDatabaseTypeBinary = False AndAlso col.IsDatabaseTypeDateTime = False AndAlso col.IsDatabaseTypeTime = False Then
                Return col.UniqueName
            End If
        Next
        ' This second pass runs only when every column is binary, date-time or time, so date and
        ' time columns are accepted as a last resort.
        For Each col As GalvaVik.Designer.SchemaManagement.ColumnDefinition In td.GetColumns()
            If col.IsDatabaseTypeBinary = False Then
                Return col.UniqueName
            End If
        Next
        ' Reached when there are no columns or all of them are binary.
        Return ""
    End Function

    ''' <summary>
    ''' Returns one page of records as an ArrayList. It returns Nothing when the table is not
    ''' linked, no requested field matches a column, no named connection matches, no transaction is
    ''' available, or any exception is raised.
    ''' </summary>
    Public Shared Function GetValuesFromTable(ByVal tableName As String, ByVal fieldNamesList As List(Of String), ByVal pageSize As Integer, ByVal colNameToOrderBy As String, ByVal isAscending As Boolean, ByVal pageNumber0Based As Integer, ByVal searchString As String, ByVal searchFields As List(Of String)) As ArrayList
        Try
            ' The table must be linked in the current schema; otherwise the user gets a message
            ' box and the result is Nothing.
            Dim tdf As read.XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tdf Is Nothing Then
                MessageBox.Show("Security Wizard is unable to show roles because User or Role table you selected is not linked yet. To link them complete Security Wizard by clicking Finish and open it again. ", "GalvaVik Designer", MessageBoxButtons.OK)
                Return Nothing
            End If

            Dim bcTableDef As New TableDefinition
            Dim tdfl As New TableDefinitionLoaderForBaseClasses()
            ' The base-class definition is loaded by table name and replaces the empty instance
            ' created on the line above.
            bcTableDef = tdfl.GetTableDefinition(tableName)

            Dim strConn As String
            Dim sqlAdapterType As AdapterMetaData.SQLAdapterType
            Dim adapter As IRelationalDataAdapter
            Dim column_alias_prefix As String
            ' Only these server families get an adapter. Any other type leaves adapter unset, so
            ' reading adapter.AdapterMetaData below raises an exception, and the Catch turns that
            ' into a Nothing result.
            Select Case tdf.Connection.TypeOfServer
                Case DatabaseConnection.ServerType.MS_ACCESS
                    strConn = tdf.Connection.ToOleDBConnectionString
                    sqlAdapterType = AdapterMetaData.SQLAdapterType.Access
                    column_alias_prefix = " AS "
                    adapter = New BaseClasses.Data.SqlProvider.DynamicAccessAdapter(tdf.Connection.ConnectionName)
                Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE, DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                    strConn = tdf.Connection.ToOleDBConnectionString
                    sqlAdapterType = AdapterMetaData.SQLAdapterType.SQLServer
                    column_alias_prefix = " AS "
                    adapter = New BaseClasses.Data.SqlProvider.DynamicSQLServerAdapter(tdf.Connection.ConnectionName)
                Case DatabaseConnection.ServerType.Oracle
                    strConn = tdf.Connection.ToOleDBConnectionString
                    sqlAdapterType = AdapterMetaData.SQLAdapterType.Oracle
                    column_alias_prefix = " AS "
                    adapter = New BaseClasses.Data.SqlProvider.Oracle9DynamicSQLAdapter(tdf.Connection.ConnectionName)
                Case DatabaseConnection.ServerType.MySql
                    strConn = tdf.Connection.ToConnectionString(DatabaseConnection.ConnectionType.MYSQLCLIENT, False, False)
                    sqlAdapterType = AdapterMetaData.SQLAdapterType.MySQL
                    column_alias_prefix = " AS "
                    adapter = New BaseClasses.Data.SqlProvider.DynamicMySqlAdapter(tdf.Connection.ConnectionName)
            End Select
            Dim selectCols As SqlBuilderColumnSelection
            Dim workingCols As SqlBuilderColumnSelection
            Dim distinctCols As SqlBuilderColumnSelection
            Dim orderBy As OrderBy

            ' The definition receives the chosen adapter's metadata, so SQL is generated for that
            ' server.
            bcTableDef.AdapterMetaData = adapter.AdapterMetaData
            Dim vTable As New KeylessVirtualTable(bcTableDef, adapter)

            vTable.DataAdapter = adapter

            ' Define the select, working and distinct column selections.
            selectCols = New SqlBuilderColumnSelection(True, True)
            workingCols = New SqlBuilderColumnSelection(True, True)
            distinctCols = New SqlBuilderColumnSelection(True, True)

            orderBy = New OrderBy(True, False)

            ' Create the select columns
            Dim columns As List(Of BaseColumn) = CreateColumnSelections(bcTableDef, adapter, fieldNamesList, selectCols, workingCols, distinctCols)
            If columns Is Nothing OrElse columns.Count = 0 Then
                Return Nothing
            End If

            ' Find the column to order by.
            Dim bFound As Boolean = False
            ' At most one ordering column is added, and the names are compared case-insensitively.
            ' If neither pass finds colNameToOrderBy, the query has no explicit order.
            For Each column As BaseColumn In columns
                Dim orderDirection As OrderByItem.OrderDir = OrderByItem.OrderDir.Asc
                If isAscending = False Then
                    orderDirection = OrderByItem.OrderDir.Desc
                End If
                If String.Equals(column.UniqueName, colNameToOrderBy, StringComparison.InvariantCultureIgnoreCase) Then
                    orderBy.Add(column, orderDirection)
                    bFound = True
                    Exit For
                End If
            Next
            If bFound = False Then

                For Each column As BaseColumn In columns
                    Dim orderDirection As OrderByItem.OrderDir = OrderByItem.OrderDir.Asc
                    If isAscending = False Then
                        orderDirection = OrderByItem.OrderDir.Desc
                    End If
                    If String.Equals(column.InternalName, colNameToOrderBy, StringComparison.InvariantCultureIgnoreCase) Then
                        orderBy.Add(column, orderDirection)
                        bFound = True
                        Exit For
                    End If
                Next
            End If

            Dim whereClause As New WhereClause()
            whereClause.IgnoreGlobalWhereClause = True
            ' Asterisks are stripped everywhere in the value, but their meaning comes from the
            ' first and last characters of the original string. For example, "*son" gives
            ' Ends_With "son", "An*" gives Starts_With "An", "*x*" gives Contains "x" and "Bob"
            ' gives EqualsTo "Bob". A search of "*" alone becomes empty and adds no filter. A
            ' Nothing searchString raises an exception, so the result is Nothing.
            Dim modifiedSearchString As String = searchString.Replace("*", "")
            If Not String.IsNullOrEmpty(modifiedSearchString) Then
                Dim desiredColumns As New List(Of BaseColumn)
                For Each column As BaseColumn In columns
                    ' A column is added once for each matching search field, so listing both its
                    ' unique and internal names adds the same condition twice.
                    For Each searchField As String In searchFields
                        If String.Equals(searchField, column.UniqueName, StringComparison.InvariantCultureIgnoreCase) OrElse String.Equals(searchField, column.InternalName, StringComparison.InvariantCultureIgnoreCase) Then
                            desiredColumns.Add(column)
                        End If
                    Next
                Next

                ' The Integer count converts to Boolean, so any non-zero count is True.
                If desiredColumns.Count Then
                    For Each vtc As BaseColumn In desiredColumns
                        If searchString.StartsWith("*", StringComparison.InvariantCulture) Then
                            If searchString.EndsWith("*", StringComparison.InvariantCulture) Then
                                ' Conditions are joined with iOR, so a row is kept when any one
                                ' search column matches.
                                whereClause.iOR(vtc, BaseFilter.ComparisonOperator.Contains, modifiedSearchString)
                            Else
                                whereClause.iOR(vtc, BaseFilter.ComparisonOperator.Ends_With, modifiedSearchString)
                            End If
                        ElseIf searchString.EndsWith("*", StringComparison.InvariantCulture) Then
                            whereClause.iOR(vtc, BaseFilter.ComparisonOperator.Starts_With, modifiedSearchString)
                        Else
                            whereClause.iOR(vtc, BaseFilter.ComparisonOperator.EqualsTo, modifiedSearchString)
                        End If
                    Next
                End If
            End If

            Dim groupBy As New GroupBy(True, True)

            Dim pageSkipped As Boolean = False
            If pageNumber0Based > 0 OrElse pageSize < 1073741824 Then
                pageSkipped = True
            End If

            ' The page size is capped at 1073741824 (2^30).
            If pageSize > 1073741824 Then
                pageSize = 1073741824
            End If

            ' Append current record to skip count to the final total if we are not starting with the
            ' the first record.
            Dim requestedTotal As Integer = pageNumber0Based + 1
            ' For pageSize 20, page 3 gives Max(20, 60) = 60 and page 0 gives 20. A page size of 0
            ' or less keeps requestedTotal at pageNumber0Based + 1.
            If pageSize > 0 Then
                ' Set the requested count to be page size times the current page number
                ' if the page size was specified.
                requestedTotal = System.Math.Max(pageSize, (pageNumber0Based * pageSize))
            End If

            Dim dbconn As DatabaseConnection = Nothing
            Dim dbconnlist As New DatabaseConnectionList()
            ' The connection name is matched case-insensitively against the configured list. A new
            ' DatabaseConnection is built from the matched entry, and its ConnectionString is set
            ' from ToConnectionString.
            For Each dbconn1 As DatabaseConnection In dbconnlist.GetArrayList()
                If String.Equals(dbconn1.ConnectionName, tdf.Connection.ConnectionName, StringComparison.InvariantCultureIgnoreCase) Then
                    dbconn = New DatabaseConnection(dbconn1)
                    dbconn.ConnectionString = dbconn.ToConnectionString()
                    Exit For
                End If
            Next

            If dbconn Is Nothing Then
                Return Nothing
            End If

            Dim tx As BaseClasses.Data.SqlProvider.SqlTransaction = BaseClasses.Data.SqlProvider.SqlTransaction.GetExistingTransaction()
            If tx Is Nothing Then
                tx = BaseClasses.Data.SqlProvider.SqlTransaction.GetOrCreateTransaction()
            End If
            ' The key is checked first, so each connection name is registered in the transaction
            ' only once across repeated calls.
            If tx IsNot Nothing AndAlso (Not tx.NameStringTable.ContainsKey(dbconn.ConnectionName)) Then
                tx.NameStringTable.Add(dbconn.ConnectionName, dbconn)
            End If

            If (tx Is Nothing) Then
                Return Nothing
            Else
                ' The filter, grouping, ordering, page number, page size and requested total built
                ' above all feed this single read.
                Dim vRecordList As ArrayList = vTable.GetRecordList(selectCols, workingCols, distinctCols, Nothing, whereClause.GetFilter(), groupBy, orderBy, pageNumber0Based, pageSize, requestedTotal, True)
                Return vRecordList
            End If

        Catch ex As Exception
            ' Every exception is swallowed, so callers cannot tell a failure from the other
            ' Nothing cases.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Columns come back in the order of columnNameList, and names that match no column are skipped
    ''' silently. An exception ends the loop and is passed on to the caller.
    ''' </summary>
    Public Shared Function CreateColumnSelections(ByVal tableDef As TableDefinition, ByVal adapter As IRelationalDataAdapter, ByVal columnNameList As List(Of String), ByRef selectCols As SqlBuilderColumnSelection, ByRef workingCols As SqlBuilderColumnSelection, ByRef distinctCols As SqlBuilderColumnSelection) As List(Of BaseColumn)
        Dim toRet As New List(Of BaseColumn)
        Try
            ' Each requested name is resolved independently, so a name repeated in columnNameList
            ' adds the same column to the selections again.
            For Each colName As String In columnNameList
                Dim aliasinfo As New IdentifierAliasInfo
                Dim bcColumn As BaseColumn = Nothing

                For Each column As BaseColumn In tableDef.ColumnList
                    If column.UniqueName = colName Then
                        ' Virtual tables select the inner column, which is given this adapter's
                        ' metadata so SQL is built for the same server.
                        If tableDef.TableType = TableDefinition.TableTypes.Virtual Then
                            bcColumn = column.InnerColumn
                            bcColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Else
                            bcColumn = column
                        End If
                        Exit For
                    End If
                Next

                ' This fallback lets callers pass either the unique name or the internal name of a
                ' column.
                If bcColumn Is Nothing Then
                    For Each column As BaseColumn In tableDef.ColumnList
                        If column.InternalName = colName Then
                            If tableDef.TableType = TableDefinition.TableTypes.Virtual Then
                                bcColumn = column.InnerColumn
                                bcColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                            Else
                                bcColumn = column
                            End If
                            Exit For
                        End If
                    Next
                End If


                If bcColumn IsNot Nothing Then

                    ' A blank CodeName is filled from the naming policy's identifiers for the
                    ' whole definition. The lookup goes through the outer definition's column with
                    ' the same internal name, so for virtual tables the inner column gets the name
                    ' of its outer counterpart.
                    If String.IsNullOrEmpty(bcColumn.CodeName) Then
                        Dim identifiers As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)
                        Dim col As BaseColumn = tableDef.ColumnList.GetByInternalName(bcColumn.InternalName)
                        bcColumn.CodeName = identifiers(col).ToString()
                    End If

                    ' Add this column to the column selection object.
                    ' The column selection object is used by the SQL builder and populates
                    ' the data object datasource.
                    workingCols.AddColumn(bcColumn, aliasinfo, SqlBuilderColumnOperation.OperationType.None)
                    ' selectCols and distinctCols each get their own clone of the alias info,
                    ' while workingCols keeps the original instance.
                    selectCols.AddColumn(bcColumn, CType(aliasinfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                    distinctCols.AddColumn(bcColumn, CType(aliasinfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                    toRet.Add(bcColumn)
                End If
            Next
            Return toRet
        Catch e As Exception
            ' The exception is rethrown unchanged, so the caller sees the original stack trace.
            Throw
        End Try
        Return toRet
    End Function

    ''' <summary>
    ''' Maps each definition by TableName using the dictionary's default case-sensitive comparer. A
    ''' Nothing list gives an empty dictionary, and two definitions with the same TableName make Add
    ''' throw an ArgumentException.
    ''' </summary>
    Friend Shared Function GetTableDefinitionHashTable(ByVal tbfs As List(Of read.XmlTableDefinition)) As Dictionary(Of String, read.XmlTableDefinition)
        Dim ManyToOneTableDefinitionArrayList As New Dictionary(Of String, read.XmlTableDefinition)

        If tbfs Is Nothing Then
            Return ManyToOneTableDefinitionArrayList
        End If

        Dim td As read.XmlTableDefinition
        For Each td In tbfs
            ManyToOneTableDefinitionArrayList.Add(td.TableName, td)
        Next

        Return ManyToOneTableDefinitionArrayList
    End Function

    ''' <summary>
    ''' This is an instance method, unlike the other members here, so it needs a CommonUtils object
    ''' to call. Both folder paths are returned through the ByRef parameters.
    ''' </summary>
    Public Sub GetClientAndServerAppDir(ByRef clientAppDir As String, ByRef serverAppDir As String)
        Dim intermediateDir As String = SharedUtils.GetApplicationDirectory()

        Dim appName As String = ApplicationFunctions.GetApplicationName()
        ' Only the last occurrence of the application name in the path is removed.
        ' Example: "C:\Work\Shop" with name "Shop" gives base "C:\Work\" and client folder
        ' "C:\Work\Shop_Client".
        Dim appBaseName As String = intermediateDir
        ' The match is ordinal and case-sensitive. When the name is absent, the index is -1 and
        ' the whole path is kept, so "C:\Work\App" with name "Shop" gives
        ' "C:\Work\AppShop_Client".
        Dim appNameIndex As Integer = intermediateDir.LastIndexOf(appName, StringComparison.Ordinal)
        If appNameIndex >= 0 Then
            appBaseName = intermediateDir.Remove(appNameIndex, appName.Length)
        End If

        Dim clientSubDirName As String = appName & "_Client"
        Dim serverSubDirName As String = appName & "_Server"

        ' No separator is inserted, so a correct result relies on the name being removed from the
        ' end of the path, where its preceding backslash remains.
        clientAppDir = appBaseName & clientSubDirName
        serverAppDir = appBaseName & serverSubDirName
    End Sub

End Class
End Namespace
