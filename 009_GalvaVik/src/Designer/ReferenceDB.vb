' Captures a database's table and column layout as a reference snapshot, renders it as text or as
' constructor code, and checks whether a live connection still matches it. MatchDB walks the live
' tables and hands each to MatchTable, which looks in DBMore for differences that are tolerated.
' DBMore entries read "Table.Column" or "Table.N", where N is the column-count difference.
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer
Friend Class ReferenceDB
    Private _dbName As String = ""
    Private _dbTables As List(Of ReferenceTable) = New List(Of ReferenceTable)()
    ''' <summary>
    ''' Lists tolerated mismatches; MatchTable accepts a difference only if its exact string is
    ''' listed here, so with the list empty any deviation fails.
    ''' </summary>
    Private _dbMore As List(Of String) = New List(Of String)()

    Friend Sub New(ByVal name As String)

        DBName = name

    End Sub

    ''' <summary>
    ''' Builds one ReferenceTable per table the schema utilities report, loading each table's
    ''' columns through the same connection.
    ''' </summary>
    Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)

        DBName = connection.DatabaseName
        Dim tableList As List(Of ReferenceTable)
        Dim tables As TableItem() = AppWizardUtils.GetTables(connection, True)
        tableList = New List(Of ReferenceTable)()
        Dim refTable As ReferenceTable
        For Each table As TableItem In tables
            refTable = New ReferenceTable(table.Name, connection)
            tableList.Add(refTable)
        Next
        DBTables = tableList
    End Sub

    Friend Property DBName() As String
        Get
            Return _dbName
        End Get
        Set(ByVal value As String)
            _dbName = value
        End Set
    End Property

    Friend Property DBTables() As List(Of ReferenceTable)
        Get
            Return _dbTables
        End Get
        Set(ByVal value As List(Of ReferenceTable))
            _dbTables = value
        End Set
    End Property

    Friend Property DBMore() As List(Of String)
        Get
            Return _dbMore
        End Get
        Set(ByVal value As List(Of String))
            _dbMore = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim str As String
        str = "Database """ + DBName + """" + vbCrLf
        For Each t As ReferenceTable In DBTables
            str = str + t.ToString()
        Next
        str = str + "End Database """ + DBName + """" + vbCrLf
        Return str
    End Function

    Public Function ToCode() As String
        Dim str As String
        ' Starts with a base-constructor call and then appends each table's own code, so the
        ' result is a constructor body that passes the database name to the base class.
        str = "MyBase.New(""" + DBName + """)" + vbCrLf
        For Each t As ReferenceTable In DBTables
            str = str + t.ToCode()
        Next
        str = str + "' End Database """ + DBName + """" + vbCrLf
        Return str
    End Function

    Friend Function MatchDB(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
        Dim tables() As TableItem = AppWizardUtils.GetTables(connection, False)
        ' A different table count fails at once, before any per-table schema lookup; two empty
        ' sets count as matching.
        If tables.Length <> DBTables.Count Then
            Return False
        End If
        For Each table As TableItem In tables
            If Not MatchTable(table.Name, connection) Then
                Return False
            End If
        Next
        Return True
    End Function

    Friend Function MatchTable(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
        Dim rt As ReferenceTable = Nothing
        ' Reference tables are keyed by display name, so the unique name is converted first; a
        ' table that is not found fails.
        Dim tableDisplayName As String = TableNamingManager.GetTableNameFromTableUniqueName(tableName)
        For Each r As ReferenceTable In DBTables
            If r.TableName = tableDisplayName Then
                rt = r
                Exit For
            End If
        Next
        If IsNothing(rt) Then
            Return False
        End If
        Dim t As XmlTableDefinition = SchemaLookup.GetTableSchema(tableName, connection, True)
        Dim columns() As ColumnDefinition = t.GetColumns
        ' This is the live count minus the stored count: 12 live columns against 10 stored gives
        ' 2, which passes only if "Orders.2" is in DBMore; fewer live columns give a value such as
        ' "Orders.-2".
        Dim numMore As Integer = columns.Length - rt.TableColumns.Count
        Dim moreString As String
        If numMore <> 0 Then
            moreString = tableDisplayName + "." + numMore.ToString()
            If Not DBMore.Contains(moreString) Then
                Return False
            End If
        End If
        Dim fullColumnName As String
        ' Each live column that MatchColumn rejects must be excused as "Table.ColumnDisplayName";
        ' stored columns missing from the live table are caught only by the count check above.
        For Each cd As ColumnDefinition In columns
            If Not rt.MatchColumn(cd) Then
                fullColumnName = tableDisplayName + "." + cd.DisplayName
                If Not DBMore.Contains(fullColumnName) Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    Public Sub SaveText(ByVal path As String)
        ' Comparing first means an unchanged file is not rewritten; the same trailing line break
        ' is used in both the comparison and the write.
        If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(path, ToString() + vbCrLf) Then
            SharedUtils.WriteTextFile(path, ToString() + vbCrLf, False, True, "UTF8")
        End If
    End Sub

    Public Sub SaveCode(ByVal path As String)
        If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(path, ToCode() + vbCrLf) Then
            SharedUtils.WriteTextFile(path, ToCode() + vbCrLf, False, True, "UTF8")
        End If
    End Sub
End Class
End Namespace
