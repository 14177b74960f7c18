' Describes a table as a name plus a list of ReferenceColumn entries, built either by name alone
' or from the live schema through SchemaLookup. ToString gives a readable dump, and ToCode emits
' VB statements that rebuild the same table using variables named colList, tbl and tblList, which
' the surrounding generated code must declare. MatchColumn compares a schema column with the
' stored list, first by display name and then through ReferenceColumn.Match.
#Region " Imports "

Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports System.Collections.Generic

#End Region

Namespace Designer
    Friend Class ReferenceTable
#Region " Class Variables & Instantiation "
        Friend Sub New(ByVal name As String)
            TableName = name
        End Sub

        ''' <summary>
        ''' Each schema column is copied as its display name, database type and LengthSet. A Nothing
        ''' result from GetTableSchema makes GetColumns throw.
        ''' </summary>
        Friend Sub New(ByVal TableName As String, ByVal connection As DatabaseConnection)
            Me.TableName = TableName
            Dim tbl As SchemaManagement.XmlTableDefinition = SchemaLookup.GetTableSchema(TableName, connection, True)
            Dim cols() As SchemaManagement.ColumnDefinition = tbl.GetColumns
            Dim colList As List(Of ReferenceColumn)
            colList = New List(Of ReferenceColumn)()
            Dim refCol As ReferenceColumn
            For Each col As SchemaManagement.ColumnDefinition In cols
                refCol = New ReferenceColumn(col.DisplayName, col.DatabaseType, col.LengthSet)
                colList.Add(refCol)
            Next
            TableColumns = colList
        End Sub


#End Region

#Region " Properties "

        Friend Property TableName() As String
            Get
                Return _tableName
            End Get
            Set(ByVal Value As String)
                _tableName = Value
            End Set
        End Property

        Friend Property TableColumns() As List(Of ReferenceColumn)
            Get
                Return _tableCols
            End Get
            Set(ByVal Value As List(Of ReferenceColumn))
                _tableCols = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts with the quoted table name on its own line, then adds each column's own text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim res As String = "  Table """ & TableName & """" & vbCrLf
            For Each col As ReferenceColumn In TableColumns
                res = res & col.ToString()
            Next
            Return res
        End Function

        ''' <summary>
        ''' For table Orders this emits a blank line, then "colList = New List(Of
        ''' ReferenceColumn)()", then tbl = New ReferenceTable("Orders"). Each column's code
        ''' follows, then "tbl.TableColumns = colList" and "tblList.Add(tbl)". The column code is
        ''' assumed to add to colList.
        ''' </summary>
        Public Function ToCode() As String
            Dim res As String = vbCrLf
            res = res & "  colList = New List(Of ReferenceColumn)()" & vbCrLf
            res = res & "  tbl = New ReferenceTable(""" & TableName & """)" & vbCrLf
            For Each col As ReferenceColumn In TableColumns
                res = res & col.ToCode()
            Next
            res = res & "  tbl.TableColumns = colList" & vbCrLf
            res = res & "  tblList.Add(tbl)" & vbCrLf

            Return res
        End Function

#End Region

#Region " Class Member Variables "

        Private _tableName As String = ""
        ''' <summary>
        ''' Starts empty, so ToString, ToCode and MatchColumn also work on a table built by name
        ''' only.
        ''' </summary>
        Private _tableCols As List(Of ReferenceColumn) = New List(Of ReferenceColumn)()

#End Region

#Region " Methods "

        ''' <summary>
        ''' Only the first column whose name equals DisplayName is checked; later columns with the
        ''' same name are never tried. Returns False when no name matches or Match rejects the
        ''' column.
        ''' </summary>
        Friend Function MatchColumn(ByVal colDef As SchemaManagement.ColumnDefinition) As Boolean
            Dim col As ReferenceColumn = Nothing
            For Each refCol As ReferenceColumn In TableColumns
                If refCol.ColumnName = colDef.DisplayName Then
                    col = refCol
                    Exit For
                End If
            Next

            If IsNothing(col) Then
                Return False
            End If

            If Not col.Match(colDef) Then
                Return False
            End If

            Return True
        End Function


#End Region

    End Class ' ReferenceTable
End Namespace
