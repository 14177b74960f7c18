Imports System.Collections

''' <summary> class DataRowList </summary>
''' <remarks>
''' The class implements the list that we are going to put to a hash node
''' The key of the hash node is the update column name of the data column
''' associate with the current control.  For example, if the control is a Text,
''' then the value of the hash key will be the value of the data source column
''' name of the data model.  The value of the hash node is a DataRowList.
''' </remarks>

Friend Class DataRowList
    ''' <summary>
    ''' These are the indexes into the two-item list returned by elementAt.
    ''' </summary>
    Friend Const DATA_COLUMN_NAME As Integer = 0
    Friend Const DATA_COLUMN_VALUE As Integer = 1

    Dim updateColumnName As String
    Dim updateColumnValue As String
    ''' <summary>
    ''' Parallel lists. addElement always adds to both, so index i in each refers to the same
    ''' column.
    ''' </summary>
    Dim columnNameList As ArrayList = New ArrayList
    Dim columnValueList As ArrayList = New ArrayList

    Friend Sub New(ByVal updateColumnName As String, ByVal updateColumnValue As String)
        Me.updateColumnName = updateColumnName
        Me.updateColumnValue = updateColumnValue
    End Sub

    Friend Sub addElement(ByVal columnName As String, ByVal columnValue As String)
        columnNameList.Add(columnName)
        columnValueList.Add(columnValue)
    End Sub

    ''' <summary>
    ''' Counts column name and value pairs, not including the update column.
    ''' </summary>
    Friend Function size() As Integer
        Return columnNameList.Count
    End Function

    Friend Function getUpdateColumnName() As String
        Return Me.updateColumnName
    End Function

    Friend Function getUpdateColumnValue() As String
        Return Me.updateColumnValue
    End Function

    'Returns the column name and value at the given index
    Friend Function elementAt(ByVal idx As Integer) As ArrayList
        ' A new list is built on each call, so changing it does not affect this object. An
        ' out-of-range idx throws ArgumentOutOfRangeException.
        Dim returnArray As ArrayList = New ArrayList
        returnArray.Add(columnNameList(idx))
        returnArray.Add(columnValueList(idx))
        Return returnArray
    End Function

End Class
