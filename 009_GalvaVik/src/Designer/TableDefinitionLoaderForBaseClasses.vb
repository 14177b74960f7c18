#Region "Imports statements"

Imports System
Imports System.Xml
Imports System.Web.Configuration
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

#End Region

Namespace Designer

    ''' <summary>
    ''' Loads table definitions from XML and keeps one cached definition per table for the loader's
    ''' lifetime, so chained queries resolve their underlying tables through the same instances.
    ''' </summary>
    Friend Class TableDefinitionLoaderForBaseClasses

        Friend Sub New()
			' even though the Loader is initialized once per project...we cache information here
            ' to support chained queries in a query.
            ' For instance...a query on a table likes Products will inturn need a reference to the Inventory
            ' table which is the underlying table for the ProductInventory query. So it needs its table definition.
			' when Inventory is being queried if needed.
            _TableDefCache = New Hashtable()


		End Sub
        '---------------------------------------------------------------------
        Private Function CreateCacheKey(ByVal tableName As String) As String

            ' we cache the Table Definition here based on the tableName ONLY...the table DEF
            ' should never be different for that table even if it is accessed in different ways
            ' via SQLInstead Connections, or Accss Links etc
            Dim dataPath As String = CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName))
            ' Keyed by the upper-cased data path of the table's file, so names differing only in
            ' case, or mapping to the same file, share one entry.
            Return "TableDefinition:" + StringUtils.InvariantUCase(dataPath)
        End Function

        '---------------------------------------------------------------------
        Private Sub CacheTableDefinition(ByVal tableName As String, ByVal tableDef As BaseClasses.Data.TableDefinition)

            ' Cache the table defn of the table on the session. Later throughout the
            '  session.  This is to support chained queries in the UnderlyingQuery -
			'    FromTable/Query selection by the user.
            ' This is NOT used to store table definitions for lookups.  That is done on a
			'   different mechanism.

            Dim cacheKey As String = CreateCacheKey(tableName)
            ' Hashtable.Add throws ArgumentException when the key already exists, so a table may
            ' only be cached after a lookup miss.
            _TableDefCache.Add(cacheKey, tableDef)
        End Sub

        '---------------------------------------------------------------------
        Private Function GetCachedTableDefinition(ByVal tableName As String) As BaseClasses.Data.TableDefinition

            Dim cacheKey As String = CreateCacheKey(tableName)
            ' The Hashtable indexer yields Nothing for a missing key, which callers treat as a
            ' cache miss.
            Return CType(_TableDefCache(cacheKey), BaseClasses.Data.TableDefinition)
        End Function

		' ---------------------------------------------------------------------
        Friend Function GetTableDefinition(ByVal tableUniqueName As String) As BaseClasses.Data.TableDefinition

            ' Misses load the XML and cache the new definition; hits return the same instance
            ' every time.
            Dim result As BaseClasses.Data.TableDefinition = GetCachedTableDefinition(tableUniqueName)
            If IsNothing(result) Then
                Dim tableDefinitionString As String = CommonUtils.GetTableDefinition(tableUniqueName)

                ' Note that here we pass in the tableUniqueName for tableDef caching, even though
                ' internally later the tableUniqueName is used to get the tableName 

                result = CreateTableDefinition(tableDefinitionString, True, tableUniqueName)
            End If
            Return result
        End Function

        '---------------------------------------------------------------------
        Friend Function CreateTableDefinition(ByVal tableDefinitionString As String, ByVal isCacheDefinition As Boolean, ByVal tableUniqueName As String) As BaseClasses.Data.TableDefinition

            ' The DOM reports this plain table name through GetTableName, while the cache stays
            ' keyed by the unique name.
            Dim tableName As String = TableNamingManager.GetTableNameFromTableUniqueName(tableUniqueName)

            Dim tableDom As New TableDefinitionLoaderForBaseClasses.TableDom(tableDefinitionString, Me, tableName)
            Dim tableDef As New BaseClasses.Data.TableDefinition()

            If isCacheDefinition Then
                ' Cached before initialization on purpose: initializing a query table looks up its
                ' source table through this loader, and a chain that leads back to this table then
                ' finds the entry instead of recursing again or hitting a duplicate key in Add.
                CacheTableDefinition(tableUniqueName, tableDef)
            End If

            tableDom.InitializeTableDefinition(tableDef)

            Return tableDef
        End Function

        '---------------------------------------------------------------------
        Private Class TableDom
            Inherits BaseClasses.Data.XmlTableDefinition

            Friend Sub New(ByVal tableDefinitionString As String, ByVal loader As TableDefinitionLoaderForBaseClasses, ByVal tableName As String)
                MyBase.New(tableDefinitionString)
                _Loader = loader
                _TableName = tableName
            End Sub

            '------------------------------------------------------------------------------------------
            Overloads Overrides Sub InitializeTableDefinition(ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal initializeForeignKeys As Boolean)

                ' Base initialization runs first so Columns and TableType are filled in before
                ' they are adjusted below.
                MyBase.InitializeTableDefinition(tableDef, initializeForeignKeys)

                tableDef.TableStoredProcPrefix = GetTableStoredProcPrefix()


                '---------------------------------------------------
                'Adjust Column Names
                '---------------------------------------------------
                Dim col As BaseClasses.Data.BaseColumn
                ' Each column's Name is replaced with a display name; InternalName is kept as is.
                For Each col In tableDef.Columns
                    col.Name = CommonUtils.ConvertFieldNameToDisplayName( _
                        col.InternalName, _
                        col.Name, _
                        col.PhysicalTableAlias, _
                        CStr(tableDef.TableType))

                Next col

                'If the table definition is for a Query (from the FromTable menu of UnqueryDef)
                '   then the first Column has the VirtualTable for the From Clause
                '2004-01-02  This code block is copied from the concrete table DOM XmlTableDefinition.vb
                '   InitializationTableDefinition() method.  This code block in that class is invoked during
                '   the Macro processing of the DataForm.  So, this code block here in this DOM
                '   which is invoked at designTime, at the Start of The UnderlyingQuery Processing
                '   is not needed.  
                ' We need to get the Virtual Table and Alias and set it on the Defn object
                '  so that we can list the columns of the complex Queries (Chained Queries
                '  and Left Outer Join Queries)

                ' It is required for now to generate the Sortable Column List.  We may need
                '   this later for other code generation too.

                If tableDef.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then

                    Dim xmlDef As System.Xml.XmlElement = Me.GetXMLQueryDefinition()

                    If Not xmlDef Is Nothing Then

                        Dim queryDefinitionString As String = xmlDef.OuterXml

                        Dim queryDef As QueryDefinition
                        queryDef = GalvaVik.Designer.Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(queryDefinitionString)
                        If Not queryDef Is Nothing AndAlso queryDef.whereClauses.Count > 0 Then

                            Dim tablesSortedList As SortedList
                            Dim column As String
                            Dim dictionary As Hashtable

                            dictionary = queryDef.GetWhereClause(1)
                            column = dictionary.Item("Field")
                            ' The field is expected as "[alias].[column]"; e.g. "[U1].[Qty]" gives
                            ' IndexOf 3 and the alias "U1". A field without "].[" makes Substring
                            ' throw.
                            Dim sourceTableAlias As String = column.Substring(1, column.IndexOf("].[") - 1)
                            tablesSortedList = queryDef.GetAllTableAliases()
                            If Not tablesSortedList Is Nothing Then
                                ' "UserInvTable" in sample scenario e.g. tablesSortedList.Item ("U1") = UserInvTable
                                Dim virtualTable As String = tablesSortedList.Item(sourceTableAlias)

                                ' The source table is resolved through the loader, so it is read
                                ' from the cache or loaded and cached there.
                                tableDef.VirtualFromClauseTable = Me.GetForeignTableDefinition(tableDef, virtualTable)
                                tableDef.VirtualFromClauseTableAlias = sourceTableAlias
                            End If
                        ElseIf Not queryDef Is Nothing AndAlso queryDef.whereClauses.Count = 0 Then
                            '2004-01-16  When there are no Where Clauses in the query definition, there is
                            '   a possibility that this is a link query.  A Link Query has no Where lause
                            '   in the Queyr XML do def.  We still need to provide the SourceTableDef so 
                            '   we can display the columns of the target table.

                            Dim firstColDef As BaseClasses.Data.BaseColumn = tableDef.Columns(0)

                            Dim tablesSortedList As SortedList

                            ' With no where clause the alias comes from the first column, so a
                            ' query table here needs at least one column.
                            Dim sourceTableAlias As String = firstColDef.PhysicalTableAlias
                            tablesSortedList = queryDef.GetAllTableAliases()
                            If Not tablesSortedList Is Nothing Then
                                ' "UserInvTable" in sample scenario e.g. tablesSortedList.Item ("U1") = UserInvTable
                                Dim virtualTable As String = tablesSortedList.Item(sourceTableAlias)

                                tableDef.VirtualFromClauseTable = Me.GetForeignTableDefinition(tableDef, virtualTable)
                                tableDef.VirtualFromClauseTableAlias = sourceTableAlias
                            End If
                        End If

                    End If  ' End If on currentQueryDef Nothing Test
                End If  'End the FROM Clause Test

            End Sub

            '------------------------------------------------------------------------------------------
            Public Overloads Overrides Function GetTableName() As String
                Return _TableName
            End Function

            '------------------------------------------------------------------------------------------
            Protected Overrides Function GetForeignTableDefinition(ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal foreignTableName As String) As BaseClasses.Data.TableDefinition
                ' Foreign tables go through the loader's cache rather than being parsed again.
                Return _Loader.GetTableDefinition(foreignTableName)

            End Function


            Private _Loader As TableDefinitionLoaderForBaseClasses


            Private _TableName As String
        End Class


        ''' <summary>
        ''' Maps cache keys to TableDefinition objects; no entry is ever removed.
        ''' </summary>
        Private _TableDefCache As Hashtable

    End Class

End Namespace
