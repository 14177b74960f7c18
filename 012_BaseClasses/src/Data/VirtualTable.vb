' Lists the foreign keys that tie a join-based table to its inner tables and resolves which one
' serves a given column. VirtualRecord uses these keys to load, save and delete one inner record
' per key. Deleting by id fetches the virtual record and hands the work to its inner records.
Imports BaseClasses.Data
Imports System.ComponentModel

Namespace Data

    ''' <summary>
    ''' Represents a table that gets implemented as a result of a join on multiple other tables.
    ''' </summary>
    <Serializable()> _
    Public Class VirtualTable
        Inherits PrimaryKeyTable

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Virtual Table-specific methods"

        <EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
        Public Overridable Function GetKeyToInnerTable(ByVal col As BaseColumn) As ForeignKey
            If IsNothing(col) Then
                Throw New ArgumentNullException("col")
            End If

            Dim tableDefinition As TableDefinition = col.InnerTableDefinition
            Dim innerPrimaryKey As PrimaryKey = tableDefinition.PrimaryKey
            Dim foreignKeys As ForeignKey() = Me.GetKeysToInnerTables()
            Dim tableKey As ForeignKey
            For Each tableKey In foreignKeys
                Dim innerCol As BaseColumn = DirectCast(tableKey.Columns(0), BaseColumn)
                ' Only the first key column's alias is compared, so a table joined twice under
                ' different aliases maps to separate keys.
                If col.PhysicalTableAlias = innerCol.PhysicalTableAlias AndAlso tableKey.IsParentKey(innerPrimaryKey) Then
                    Return tableKey
                End If
            Next

            ' A Nothing here makes VirtualRecord.GetInnerRecord return Nothing, and
            ' VirtualRecord.SetValue then throws.
            Return Nothing
        End Function

        <EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
        Public Overridable Function GetKeysToInnerTables() As ForeignKey()

            ' The capacity is an upper bound, since only keys that reference an inner table's
            ' primary key are kept.
            Dim keys As New ArrayList(Me.TableDefinition.ForeignKeys.Count)

            Dim keyToInnerTable As ForeignKey
            For Each keyToInnerTable In Me.TableDefinition.ForeignKeys
                If keyToInnerTable.IsReferenceToInnerTablePrimaryKey Then
                    keys.Add(keyToInnerTable)
                End If
            Next

            Return DirectCast(keys.ToArray(GetType(ForeignKey)), ForeignKey())
        End Function

#End Region

#Region "DeleteRecord"

        Protected Friend Overrides Sub DeleteRecordHelper(ByVal id As KeyValue)
            ' The delete goes only through the inner records, in dependency order.
            Dim rec As VirtualRecord = DirectCast(Me.GetRecordData(id, True), VirtualRecord)
            rec.DeleteInnerRecords()
        End Sub

#End Region

    End Class

End Namespace
