' Builds a BaseClasses data source that pairs one grouping (index) column with one aggregate
' column. It can bucket the index column into date clusters, join along two chains of tables and
' filter on a single value. Table definitions come from both SchemaMgr (connection and virtual
' type) and TableDefinitionLoaderForBaseClasses (columns). One adapter, chosen from the index
' table's server type, is shared by every keyless table, and its AdapterMetaData is stamped onto
' each definition and inner column it touches. Join columns are resolved twice: a first pass
' checks them and gathers table code names before the data source exists, and a second pass adds
' the joins. Any column that cannot be resolved, or any exception, makes the function return
' Nothing instead of a partial data source.
Imports System.Data.OleDb
Imports System.Data.Odbc

Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common

Namespace Designer
    Partial Class CommonUtils

#Region "Create Datasource using Cluster Type or SelectItemIndex"
        ''' <summary>
        ''' Returns a DataSource selecting the index (or cluster) column plus one aggregate. A
        ''' non-Nothing cluster overrides selectItemIndex. The joinsList1 and joinsList2 chains
        ''' become joins, and the forTable/forField/selectedValue filter is applied only when all
        ''' three are non-empty. Nothing is returned when a referenced field cannot be found or when
        ''' anything throws.
        ''' </summary>
        Public Shared Function CreateDataSource(ByVal dataSourceName As String, ByVal selectItemAggregate As SelectType, ByVal selectItemIndex As SelectType, ByVal cluster As ClusterType, ByVal joinsList1 As List(Of DesignerUI.BlockEditor.Join), ByVal totalRecords As Integer, ByVal generateReminder As Boolean, Optional ByVal orderBy As BaseClasses.Data.OrderByItem.OrderDir = BaseClasses.Data.OrderByItem.OrderDir.Asc, Optional ByVal joinsList2 As List(Of DesignerUI.BlockEditor.Join) = Nothing, Optional ByVal forTable As String = "", Optional ByVal forField As String = "", Optional ByVal selectedValue As String = "") As BaseClasses.Data.DataSource
            Try

                ' In cluster mode a fresh SelectType is built from the cluster's field, alias,
                ' table and table alias, replacing the passed selectItemIndex. A caller in cluster
                ' mode may therefore pass Nothing for selectItemIndex.
                If Not cluster Is Nothing Then
                    selectItemIndex = New SelectType()
                    selectItemIndex.Field = cluster.Field
                    selectItemIndex.SelectAs = cluster.SelectAs
                    selectItemIndex.Table = cluster.Table
                    selectItemIndex.TableAlias = cluster.TableAlias
                End If

                ' The SchemaMgr definitions supply the connection and the VIRTUAL table type used
                ' further down. The loader definitions below supply the column lists used for
                ' every lookup.
                Dim cTableDefinition As SchemaManagement.XmlTableDefinition = (SchemaMgr.GetCurrentlyLinkedTableDefinition(selectItemIndex.Table))
                Dim aTableDefinition As SchemaManagement.XmlTableDefinition = (SchemaMgr.GetCurrentlyLinkedTableDefinition(selectItemAggregate.Table))

                Dim baseClassesTableDefinition As New BaseClasses.Data.TableDefinition
                Dim tableDefinitionLoader As New TableDefinitionLoaderForBaseClasses
                baseClassesTableDefinition = tableDefinitionLoader.GetTableDefinition(selectItemIndex.Table)

                Dim aBaseClassesTableDefinition As New BaseClasses.Data.TableDefinition
                aBaseClassesTableDefinition = tableDefinitionLoader.GetTableDefinition(selectItemAggregate.Table)

                Dim connectionString As String
                Dim adapter As BaseClasses.IRelationalDataAdapter
                Dim adapterType As BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType
                Dim TableAliasText As String

                ' Only the index table's connection decides the adapter, so the aggregate and join
                ' tables are built with the same adapter and dialect. A server type matching none
                ' of these cases leaves adapter as Nothing, and the next use of it throws into the
                ' catch, which returns Nothing.
                Select Case cTableDefinition.Connection.TypeOfServer
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
                        connectionString = cTableDefinition.Connection.ToOleDBConnectionString()
                        adapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Access
                        TableAliasText = " AS "
                        adapter = New BaseClasses.Data.SqlProvider.DynamicAccessAdapter(cTableDefinition.Connection.ConnectionName)
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                        connectionString = cTableDefinition.Connection.ToOleDBConnectionString()
                        adapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer
                        TableAliasText = " AS "
                        adapter = New BaseClasses.Data.SqlProvider.DynamicSQLServerAdapter(cTableDefinition.Connection.ConnectionName)
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.ORACLE
                        connectionString = cTableDefinition.Connection.ToOleDBConnectionString()
                        adapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Oracle
                        ' Oracle gets a bare space as the table alias separator, while the other
                        ' servers use " AS ".
                        TableAliasText = " "
                        adapter = New BaseClasses.Data.SqlProvider.Oracle9DynamicSQLAdapter(cTableDefinition.Connection.ConnectionName)
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MYSQL
                        connectionString = cTableDefinition.Connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.MYSQLCLIENT, False, False)
                        adapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.MySQL
                        TableAliasText = " AS "
                        adapter = New BaseClasses.Data.SqlProvider.DynamicMySqlAdapter(cTableDefinition.Connection.ConnectionName)
                End Select

                'We will use the baseTableDefinitions.AdapterMetadata for our joins
                baseClassesTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                ' Like the index definition above, the aggregate definition takes the chosen
                ' adapter's metadata, so SQL built for either table follows the same dialect.
                aBaseClassesTableDefinition.AdapterMetaData = adapter.AdapterMetaData

                ' Both keyless tables take the same adapter through the constructor and the
                ' DataAdapter property. The index table feeds the select item and, for non-virtual
                ' tables, the data source itself, while the aggregate table feeds the aggregate
                ' item.
                Dim keylessTable As New BaseClasses.Data.KeylessVirtualTable(baseClassesTableDefinition, adapter)
                keylessTable.DataAdapter = adapter

                Dim aKeylessTable As New BaseClasses.Data.KeylessVirtualTable(aBaseClassesTableDefinition, adapter)
                aKeylessTable.DataAdapter = adapter

                Dim selIndexItem As BaseClasses.Data.SelectItem = Nothing
                Dim selIndexItemColumn As BaseClasses.Data.BaseColumn = Nothing
                Dim ds As BaseClasses.Data.DataSource = Nothing
                ' tables collects TableCodeNames along both join chains and is passed to
                ' AddJoinFromCustomQueryToDataSource. counter makes only the first join of a chain
                ' add its From table, so joins A→B and B→C yield [A, B, C].
                Dim tables As New List(Of String)
                Dim counter As Integer = 0

                ' This first pass only checks that both ends of each join resolve and records
                ' their table code names. The joins themselves are added after ds exists, with the
                ' columns looked up again. An unresolved end here returns Nothing before any data
                ' source is built.
                If Not joinsList1 Is Nothing AndAlso joinsList1.Count > 0 Then
                    For Each join1 As DesignerUI.BlockEditor.Join In joinsList1
                        Dim bTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(join1.FromTable.TableName)
                        Dim bKeylessTable As New BaseClasses.Data.KeylessVirtualTable(bTableDefinition, adapter)
                        Dim bColumn As BaseClasses.Data.BaseColumn = Nothing
                        ' Columns are matched by UniqueName first. The loop below retries with
                        ' InternalName only when no UniqueName matched, and the same two-step
                        ' lookup is used for every column in this function.
                        For Each c As BaseClasses.Data.BaseColumn In bKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = join1.FromField Then
                                bColumn = c
                                Exit For
                            End If
                        Next

                        If bColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In bKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = join1.FromField Then
                                    bColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If bColumn Is Nothing Then
                            Return Nothing
                        End If

                        ' For a view the view column is replaced by its InnerColumn. The code name
                        ' recorded at the end of the loop then comes from the inner column's own
                        ' table definition, not from the view.
                        If bTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            bColumn = bColumn.InnerColumn
                        End If
                        Dim aBTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(join1.ToTable.TableName)
                        Dim aBKeylessTable As New BaseClasses.Data.KeylessVirtualTable(aBTableDefinition, adapter)
                        Dim aBColumn As BaseClasses.Data.BaseColumn = Nothing

                        For Each c As BaseClasses.Data.BaseColumn In aBKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = join1.ToField Then
                                aBColumn = c
                                Exit For
                            End If
                        Next

                        If aBColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In aBKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = join1.ToField Then
                                    aBColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If aBColumn Is Nothing Then
                            Return Nothing
                        End If

                        If aBTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            aBColumn = aBColumn.InnerColumn
                        End If

                        ' Only the first join adds its From table. Each join adds its To table,
                        ' which is the next join's From table in a chain.
                        If counter = 0 Then
                            tables.Add(bColumn.TableDefinition.TableCodeName)
                        End If
                        counter += 1
                        tables.Add(aBColumn.TableDefinition.TableCodeName)
                    Next

                End If

                ' counter is reset so the first From table of the second chain is recorded too.
                ' tables is not cleared, so it ends up holding both chains, e.g. [A, B, C, R, S].
                counter = 0
                If Not joinsList2 Is Nothing AndAlso joinsList2.Count > 0 Then
                    For Each join2 As DesignerUI.BlockEditor.Join In joinsList2
                        ' Same check-and-record pass as for joinsList1, for the second chain.
                        Dim rTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(join2.FromTable.TableName)
                        Dim rKeylessTable As New BaseClasses.Data.KeylessVirtualTable(rTableDefinition, adapter)
                        Dim rColumn As BaseClasses.Data.BaseColumn = Nothing
                        For Each c As BaseClasses.Data.BaseColumn In rKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = join2.FromField Then
                                rColumn = c
                                Exit For
                            End If
                        Next

                        If rColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In rKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = join2.FromField Then
                                    rColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If rColumn Is Nothing Then
                            Return Nothing
                        End If

                        If rTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            rColumn = rColumn.InnerColumn
                        End If

                        Dim aRTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(join2.ToTable.TableName)
                        Dim aRKeylessTable As New BaseClasses.Data.KeylessVirtualTable(aRTableDefinition, adapter)
                        Dim aRColumn As BaseClasses.Data.BaseColumn = Nothing
                        For Each c As BaseClasses.Data.BaseColumn In aRKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = join2.ToField Then
                                aRColumn = c
                                Exit For
                            End If
                        Next

                        If aRColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In aRKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = join2.ToField Then
                                    aRColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If aRColumn Is Nothing Then
                            Return Nothing
                        End If

                        If aRTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            aRColumn = aRColumn.InnerColumn
                        End If
                        If counter = 0 Then
                            tables.Add(rColumn.TableDefinition.TableCodeName)
                        End If
                        counter += 1
                        tables.Add(aRColumn.TableDefinition.TableCodeName)

                    Next
                End If

                ' The index field is resolved in the index table. For a view the inner column is
                ' used, and its table definition takes the adapter metadata so it generates SQL in
                ' the chosen dialect.
                For Each c As BaseClasses.Data.BaseColumn In keylessTable.TableDefinition.ColumnList
                    If c.UniqueName = selectItemIndex.Field Then
                        If keylessTable.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            selIndexItemColumn = c.InnerColumn
                            selIndexItemColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Else
                            selIndexItemColumn = c
                        End If
                        Exit For
                    End If
                Next

                If selIndexItemColumn Is Nothing Then
                    For Each c As BaseClasses.Data.BaseColumn In keylessTable.TableDefinition.ColumnList
                        If c.InternalName = selectItemIndex.Field Then
                            If keylessTable.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                                selIndexItemColumn = c.InnerColumn
                                selIndexItemColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                            Else
                                selIndexItemColumn = c
                            End If
                            Exit For
                        End If
                    Next
                End If


                ' A missing index field ends the build with Nothing.
                If selIndexItemColumn Is Nothing Then
                    Return Nothing
                End If

                Dim cAlias As String
                ' The alias is SelectAs when given, otherwise NamingPolicy.GetColumnName of the
                ' field. For a virtual (custom query) index table, the data source is initialised
                ' over the physical table behind the selected column rather than over
                ' keylessTable.
                If cTableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                    cAlias = selectItemIndex.Field
                    If Not String.IsNullOrEmpty(selectItemIndex.SelectAs) Then
                        cAlias = selectItemIndex.SelectAs
                    Else
                        cAlias = NamingPolicy.GetColumnName(cAlias)
                    End If
                    ' The select item still refers to keylessTable and the caller's table alias,
                    ' even though the data source below is built on the physical table.
                    selIndexItem = New BaseClasses.Data.SelectItem(selIndexItemColumn, keylessTable, False, cAlias, selectItemIndex.TableAlias)

                    'We need to let table's data adapter know of physical tables insode custom query tables
                    'So that newer join info can be applied
                    Dim aTable As New BaseClasses.Data.KeylessVirtualTable(selIndexItemColumn.PhysicalTableDefinition, adapter)
                    aTable.DataAdapter = adapter
                    aTable.TableDefinition.AdapterMetaData = adapter.AdapterMetaData

                    ds = New BaseClasses.Data.DataSource
                    ' The data source starts from the physical table, so the custom query's own
                    ' joins must be added right after through AddJoinFromCustomQueryToDataSource.
                    ds.Initialize(dataSourceName, aTable, totalRecords, 0, generateReminder)

                    'We need to let whereclause know of physical tables insode custom query tables
                    'So that newer join info can be applied
                    AddJoinFromCustomQueryToDataSource(cTableDefinition, keylessTable.TableDefinition, selIndexItemColumn, tables, ds)
                Else
                    ' Same alias rule as the virtual branch. A field "OrderDate" with an empty
                    ' SelectAs becomes NamingPolicy.GetColumnName("OrderDate"), while a SelectAs
                    ' of "Period" is used as is.
                    Dim [alias] As String = selectItemIndex.Field
                    If Not String.IsNullOrEmpty(selectItemIndex.SelectAs) Then
                        [alias] = selectItemIndex.SelectAs
                    Else
                        [alias] = NamingPolicy.GetColumnName([alias])
                    End If

                    selIndexItem = New BaseClasses.Data.SelectItem(selIndexItemColumn, keylessTable, False, [alias], selectItemIndex.TableAlias)

                    ds = New BaseClasses.Data.DataSource
                    ' A non-virtual index table is itself the data source's main table.
                    ds.Initialize(dataSourceName, keylessTable, totalRecords, 0, generateReminder)
                End If

                Dim aggSelectItem As BaseClasses.Data.SelectItem = Nothing
                ' CountOf with an empty field becomes COUNT over an all-columns item of the
                ' aggregate table. No column lookup happens in this case, so this path never
                ' returns Nothing for a missing aggregate column.
                If selectItemAggregate.SQLOperation = SQLOperationType.CountOf AndAlso String.IsNullOrEmpty(selectItemAggregate.Field) Then
                    aggSelectItem = New BaseClasses.Data.SelectItem(BaseClasses.Data.SelectItem.Operation.COUNT, New BaseClasses.Data.SelectItem(BaseClasses.Data.SelectItem.ItemType.AllColumns, aKeylessTable, selectItemAggregate.SelectAs, selectItemAggregate.TableAlias), selectItemAggregate.SelectAs)
                Else
                    Dim aggSelectItemColumn As BaseClasses.Data.BaseColumn = Nothing
                    ' Otherwise the aggregate field is resolved like the index field, by
                    ' UniqueName and then InternalName, with views replaced by their inner column.
                    For Each c As BaseClasses.Data.BaseColumn In aKeylessTable.TableDefinition.ColumnList
                        If c.UniqueName = selectItemAggregate.Field Then
                            If aKeylessTable.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                                aggSelectItemColumn = c.InnerColumn
                                aggSelectItemColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                            Else
                                aggSelectItemColumn = c
                            End If
                            Exit For
                        End If
                    Next

                    If aggSelectItemColumn Is Nothing Then
                        For Each c As BaseClasses.Data.BaseColumn In aKeylessTable.TableDefinition.ColumnList
                            If c.InternalName = selectItemAggregate.Field Then
                                If aKeylessTable.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                                    aggSelectItemColumn = c.InnerColumn
                                    aggSelectItemColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                                Else
                                    aggSelectItemColumn = c
                                End If
                                Exit For
                            End If
                        Next
                    End If

                    ' A missing aggregate field ends the build with Nothing.
                    If aggSelectItemColumn Is Nothing Then
                        Return Nothing
                    End If

                    ' Same alias rule as the index item: SelectAs if present, else the
                    ' NamingPolicy name of the field.
                    Dim aAlias As String = selectItemAggregate.Field
                    If Not String.IsNullOrEmpty(selectItemAggregate.SelectAs) Then
                        aAlias = selectItemAggregate.SelectAs
                    Else
                        aAlias = NamingPolicy.GetColumnName(aAlias)
                    End If

                    ' BaseClasses names the operations Count, Avg, Max and Min.
                    Dim aggOperation As String = selectItemAggregate.SQLOperation.ToString().Replace("CountOf", "Count").Replace("Average", "Avg").Replace("Maximum", "Max").Replace("Minimum", "Min")
                    ' aggOperation maps enum names to BaseClasses names, so CountOf becomes
                    ' "Count", Average becomes "Avg", Maximum becomes "Max" and Minimum becomes
                    ' "Min". A name matching none of the four passes through unchanged. Both
                    ' branches build the same nested item; only the virtual branch also adds the
                    ' custom query's joins to ds, using the shared tables list.
                    If aTableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                        aggSelectItem = New BaseClasses.Data.SelectItem(aggOperation, New BaseClasses.Data.SelectItem(aggSelectItemColumn, aKeylessTable, False, aAlias, selectItemAggregate.TableAlias), aAlias)
                        'We need to let whereclause know of physical tables insode custom query tables
                        'So that newer join info can be applied
                        AddJoinFromCustomQueryToDataSource(aTableDefinition, aKeylessTable.TableDefinition, selIndexItemColumn, tables, ds)
                    Else
                        aggSelectItem = New BaseClasses.Data.SelectItem(aggOperation, New BaseClasses.Data.SelectItem(aggSelectItemColumn, aKeylessTable, False, aAlias, selectItemAggregate.TableAlias), aAlias)
                    End If
                End If


                ' Without a cluster the index item is a plain select column. With a cluster, its
                ' column first gets a CodeName from ApplicationFunctions.GetColumnCodeName, and
                ' SetClusters receives PeriodsShown through CInt, FirstStartDate and Interval.
                ' Either way the index or cluster item is registered before the aggregate, so it
                ' precedes it in the select list.
                If cluster Is Nothing Then
                    ds.AddSelectItem(selIndexItem)
                Else
                    selIndexItem.Column.CodeName = ApplicationFunctions.GetColumnCodeName(selIndexItem.Column.TableDefinition, selIndexItem.Column.Name)
                    ds.SetClusters(selIndexItem, CInt(cluster.PeriodsShown), cluster.FirstStartDate, cluster.Interval)
                End If

                ds.AddSelectItem(aggSelectItem)

                ' The second pass over joinsList1 resolves each end again. This time it stamps
                ' adapter metadata on every definition and view inner column before calling
                ' AddJoin, and its Nothing checks repeat those of the first pass.
                If Not joinsList1 Is Nothing AndAlso joinsList1.Count > 0 Then

                    For iter As Integer = 0 To joinsList1.Count - 1
                        ' Each join end gets its own freshly loaded definition and keyless table,
                        ' built with the shared adapter.
                        Dim bTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(joinsList1(iter).FromTable.TableName)
                        bTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Dim bKeylessTable As New BaseClasses.Data.KeylessVirtualTable(bTableDefinition, adapter)
                        bKeylessTable.DataAdapter = adapter
                        Dim bColumn As BaseClasses.Data.BaseColumn = Nothing
                        For Each c As BaseClasses.Data.BaseColumn In bKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = joinsList1(iter).FromField Then
                                bColumn = c
                                Exit For
                            End If
                        Next

                        If bColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In bKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = joinsList1(iter).FromField Then
                                    bColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If bColumn Is Nothing Then
                            Return Nothing
                        End If

                        If bTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            bColumn = bColumn.InnerColumn
                            bColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        End If

                        Dim aBTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(joinsList1(iter).ToTable.TableName)
                        aBTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Dim aBKeylessTable As New BaseClasses.Data.KeylessVirtualTable(aBTableDefinition, adapter)
                        aBKeylessTable.DataAdapter = adapter
                        Dim aBColumn As BaseClasses.Data.BaseColumn = Nothing

                        For Each c As BaseClasses.Data.BaseColumn In aBKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = joinsList1(iter).ToField Then
                                aBColumn = c
                                Exit For
                            End If
                        Next

                        If aBColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In aBKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = joinsList1(iter).ToField Then
                                    aBColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If aBColumn Is Nothing Then
                            Return Nothing
                        End If

                        If aBTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            aBColumn = aBColumn.InnerColumn
                            aBColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData

                        End If

                        ' The two Nothing arguments are passed as is. Only the resolved columns
                        ' and the join's From and To table aliases carry information into ds.
                        ds.AddJoin(bColumn, Nothing, joinsList1(iter).FromTableAlias, aBColumn, Nothing, joinsList1(iter).ToTableAlias)

                        ' When a join lands on a view and the next join starts from a virtual
                        ' table, that custom query's physical tables are joined into ds. With
                        ' three joins only iterations 0 and 1 can trigger this; the iter < Count -
                        ' 1 test also keeps joinsList1(iter + 1) in range.
                        If aBTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View AndAlso iter < joinsList1.Count - 1 Then
                            If joinsList1(iter + 1).FromTable.Type = Definition.TABLETYPES.VIRTUAL Then
                                'We need to let whereclause know of physical tables insode custom query tables
                                'So that newer join info can be applied
                                AddJoinFromCustomQueryToDataSource(joinsList1(iter).ToTable, aBTableDefinition, aBColumn, tables, ds)
                            End If
                        End If
                    Next

                End If

                ' Same second pass for joinsList2. Its joins are added after all of joinsList1's,
                ' in list order.
                If Not joinsList2 Is Nothing AndAlso joinsList2.Count > 0 Then

                    For iter As Integer = 0 To joinsList2.Count - 1
                        Dim rTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(joinsList2(iter).FromTable.TableName)
                        rTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Dim rKeylessTable As New BaseClasses.Data.KeylessVirtualTable(rTableDefinition, adapter)
                        rKeylessTable.DataAdapter = adapter
                        Dim rColumn As BaseClasses.Data.BaseColumn = Nothing
                        For Each c As BaseClasses.Data.BaseColumn In rKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = joinsList2(iter).FromField Then
                                rColumn = c
                                Exit For
                            End If
                        Next

                        If rColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In rKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = joinsList2(iter).FromField Then
                                    rColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If rColumn Is Nothing Then
                            Return Nothing
                        End If

                        If rTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            rColumn = rColumn.InnerColumn
                            rColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        End If

                        Dim aRTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(joinsList2(iter).ToTable.TableName)
                        aRTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        Dim aRKeylessTable As New BaseClasses.Data.KeylessVirtualTable(aRTableDefinition, adapter)
                        aRKeylessTable.DataAdapter = adapter
                        Dim aRColumn As BaseClasses.Data.BaseColumn = Nothing
                        For Each c As BaseClasses.Data.BaseColumn In aRKeylessTable.TableDefinition.ColumnList
                            If c.UniqueName = joinsList2(iter).ToField Then
                                aRColumn = c
                                Exit For
                            End If
                        Next

                        If aRColumn Is Nothing Then
                            For Each c As BaseClasses.Data.BaseColumn In aRKeylessTable.TableDefinition.ColumnList
                                If c.InternalName = joinsList2(iter).ToField Then
                                    aRColumn = c
                                    Exit For
                                End If
                            Next
                        End If

                        If aRColumn Is Nothing Then
                            Return Nothing
                        End If

                        If aRTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                            aRColumn = aRColumn.InnerColumn
                            aRColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                        End If


                        ' Adds the second chain's join with its own From and To table aliases.
                        ds.AddJoin(rColumn, Nothing, joinsList2(iter).FromTableAlias, aRColumn, Nothing, joinsList2(iter).ToTableAlias)

                        ' Same view-followed-by-virtual rule as for joinsList1, bounded by the
                        ' last index of joinsList2.
                        If aRTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View AndAlso iter < joinsList2.Count - 1 Then
                            If joinsList2(iter + 1).FromTable.Type = Definition.TABLETYPES.VIRTUAL Then
                                'We need to let whereclause know of physical tables insode custom query tables
                                'So that newer join info can be applied
                                AddJoinFromCustomQueryToDataSource(joinsList2(iter).ToTable, aRTableDefinition, aRColumn, tables, ds)
                            End If
                        End If
                    Next

                End If

                ' The filter is applied only when table, field and value are all non-empty; if any
                ' one of them is empty, no filter is added. The field is resolved with the usual
                ' UniqueName-then-InternalName lookup and view unwrapping, then ANDed as an
                ' equality against selectedValue passed as a string.
                If Not String.IsNullOrEmpty(forTable) AndAlso Not String.IsNullOrEmpty(forField) AndAlso Not String.IsNullOrEmpty(selectedValue) Then
                    Dim fTableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(forTable)
                    fTableDefinition.AdapterMetaData = adapter.AdapterMetaData
                    Dim fKeylessTable As New BaseClasses.Data.KeylessVirtualTable(fTableDefinition, adapter)
                    fKeylessTable.DataAdapter = adapter
                    Dim fColumn As BaseClasses.Data.BaseColumn = Nothing
                    For Each c As BaseClasses.Data.BaseColumn In fKeylessTable.TableDefinition.ColumnList
                        If c.UniqueName = forField Then
                            fColumn = c
                            Exit For
                        End If
                    Next

                    If fColumn Is Nothing Then
                        For Each c As BaseClasses.Data.BaseColumn In fKeylessTable.TableDefinition.ColumnList
                            If c.InternalName = forField Then
                                fColumn = c
                                Exit For
                            End If
                        Next
                    End If

                    ' An unresolvable filter field discards the whole data source, not just the
                    ' filter.
                    If fColumn Is Nothing Then
                        Return Nothing
                    End If

                    If fTableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.View Then
                        fColumn = fColumn.InnerColumn
                        fColumn.TableDefinition.AdapterMetaData = adapter.AdapterMetaData
                    End If
                    ds.WhereClause.iAND(fColumn, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, selectedValue)
                End If

                ' Ordering by the aggregate is added only without a cluster. It is keyed on
                ' selectItemAggregate.SelectAs and uses orderBy, which defaults to ascending.
                If cluster Is Nothing Then
                    ds.AddAggregateOrderBy(selectItemAggregate.SelectAs, orderBy)
                End If

                Return ds
            Catch ex As Exception
                ' Every exception returns Nothing, just as a missing column does. Callers see a
                ' single failure value and must check for Nothing before using the result.
                Return Nothing
            End Try
        End Function
#End Region


    End Class
End Namespace
