Imports System.Text
Imports System.Xml

Namespace Data

''' <summary>
''' The columns of a SELECT list, each with the operation applied to it (SqlBuilderColumnOperation),
''' and whether the list is selected DISTINCT. The adapters build their select clauses from it.
''' </summary>
<Serializable()>
Public Class SqlBuilderColumnSelection
    Inherits BaseSqlBuilder
    Implements ICloneable

    Public Const IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS As String = "ExpFKCols"
    Public Const IML_TAG_IS_DISTINCT As String = "IsDist"

    ''' <summary>
    ''' Name of the extra column that carries the row checksum; RDbAdapterUtils.MakeObjects reads
    ''' it from the last column of the result.
    ''' </summary>
    Public Const CHECKSUM_COLUMN_ALIAS As String = "IS_CHECKSUM_COL"

    Public Sub New(ByVal bExpandForeignKeyColums As Boolean, ByVal bIsDistinct As Boolean)
        Me.ExpandForeignKeyColums = bExpandForeignKeyColums
        Me.IsDistinct = bIsDistinct
    End Sub

    Public Property ExpandForeignKeyColums() As Boolean
    Public Property IsDistinct() As Boolean

    ''' <summary>
    ''' A new array each call; the items in it are the selection's own.
    ''' </summary>
    Public ReadOnly Property Items() As SqlBuilderColumnOperation()
        Get
            Return CType(Me.columnOps.ToArray(GetType(SqlBuilderColumnOperation)), SqlBuilderColumnOperation())
        End Get
    End Property

    Public Sub AddColumn(ByVal col As BaseColumn)
        Me.AddColumn(col, Nothing, SqlBuilderColumnOperation.OperationType.None)
    End Sub

    Public Sub Add(ByVal col As BaseColumn)
        Me.AddColumn(col)
    End Sub

    Public Sub AddColumn(ByVal col As BaseColumn, ByVal oper As SqlBuilderColumnOperation.OperationType)
        Me.AddColumn(col, Nothing, oper)
    End Sub

    Public Sub AddColumn(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal oper As SqlBuilderColumnOperation.OperationType)
        Me.columnOps.Add(New SqlBuilderColumnOperation(col, aliasInfo, oper))
    End Sub

    ''' <summary>
    ''' The first item for the column, whatever its alias and operation; Nothing when absent.
    ''' </summary>
    Public Function GetColumn(ByVal col As BaseColumn) As SqlBuilderColumnOperation
        If col Is Nothing Then Return Nothing
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            If BaseColumn.Equals(op.Column, col) Then Return op
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes every item for the column.
    ''' </summary>
    Public Sub RemoveColumn(ByVal col As BaseColumn)
        For i As Integer = Me.columnOps.Count - 1 To 0 Step -1
            If BaseColumn.Equals(CType(Me.columnOps(i), SqlBuilderColumnOperation).Column, col) Then
                Me.columnOps.RemoveAt(i)
            End If
        Next
    End Sub

    Public Function IsHasStatisticsOperations() As Boolean
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            If op.IsStatisticsOperation() Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when there are items and every one is a statistics operation.
    ''' </summary>
    Public Function IsAllStatisticsOperations() As Boolean
        If Me.columnOps.Count = 0 Then Return False
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            If Not op.IsStatisticsOperation() Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Replaces the operation of every statistics item (Sum, Count, Average, Min, Max) with oper.
    ''' </summary>
    Public Sub SetAllStatisticsOperations(ByVal oper As SqlBuilderColumnOperation.OperationType)
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            If op.IsStatisticsOperation() Then op.Operation = oper
        Next
    End Sub

    ''' <summary>
    ''' A row checksum can be selected when all columns are plain columns of one table that has a
    ''' CheckSum.
    ''' </summary>
    Public ReadOnly Property CheckSumApplicable() As Boolean
        Get
            If Me.columnOps.Count = 0 Then Return False
            Dim td As TableDefinition = CType(Me.columnOps(0), SqlBuilderColumnOperation).Column.TableDefinition
            If td Is Nothing OrElse td.CheckSum Is Nothing Then Return False
            For Each op As SqlBuilderColumnOperation In Me.columnOps
                If op.IsStatisticsOperation() OrElse Not TableDefinition.Equals(op.Column.TableDefinition, td) Then Return False
            Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The select list: each item encoded with its alias and operation, separated by ", ". With
    ''' GenerateCheckSum the checksum column follows: computed on the table (Internal) or read
    ''' from the inner query by its alias.
    ''' </summary>
    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As String
        Dim sb As New StringBuilder()
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            If sb.Length > 0 Then sb.Append(", ")
            sb.Append(generationArgs.Encoder.Encode(op.Column, op.AliasInfo, op.Operation, generationArgs.Adapter))
        Next
        If generationArgs.GenerateCheckSum AndAlso Me.CheckSumApplicable Then
            Dim checkSumSql As String = Me.ToCheckSumSql(generationArgs)
            If Not String.IsNullOrEmpty(checkSumSql) Then
                sb.Append(", ")
                sb.Append(checkSumSql)
            End If
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' BINARY_CHECKSUM and CHECKSUM are SQL Server functions; other engines and methods get no
    ''' checksum column.
    ''' </summary>
    Private Function ToCheckSumSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs) As String
        Dim adapterType As SqlProvider.AdapterMetaData.SQLAdapterType = generationArgs.Adapter.AdapterMetaData.AdapterType
        If adapterType <> SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer Then Return Nothing
        Dim first As SqlBuilderColumnOperation = CType(Me.columnOps(0), SqlBuilderColumnOperation)
        Dim expression As String
        If generationArgs.Internal Then
            Select Case first.Column.TableDefinition.CheckSum.CheckSumMethod
                Case CheckSum.CheckSumMethods.BinaryChecksum
                    expression = "BINARY_CHECKSUM(*)"
                Case CheckSum.CheckSumMethods.Checksum
                    expression = "CHECKSUM(*)"
                Case Else
                    Return Nothing
            End Select
        Else
            expression = SqlProvider.RDbAdapterUtils.EncodeIdentifier(CHECKSUM_COLUMN_ALIAS, adapterType)
            If first.AliasInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(first.AliasInfo.CurrentTableAlias) Then
                expression = SqlProvider.RDbAdapterUtils.EncodeIdentifier(first.AliasInfo.CurrentTableAlias, adapterType) & "." & expression
            End If
        End If
        Return String.Format("{0} AS {1}", expression, SqlProvider.RDbAdapterUtils.EncodeIdentifier(CHECKSUM_COLUMN_ALIAS, adapterType))
    End Function

    ''' <summary>
    ''' Without ExpandForeignKeyColums the selection itself is returned. Otherwise a copy, with
    ''' expansion off, in which each foreign key column shown by its display columns keeps its
    ''' place and is followed by those display columns, read through a left outer join to the
    ''' parent table added to joinList.
    ''' </summary>
    Protected Friend Overrides Function Resolve(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As BaseSqlBuilder
        If Not Me.ExpandForeignKeyColums Then Return Me

        Dim result As New SqlBuilderColumnSelection(False, Me.IsDistinct)
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            result.columnOps.Add(op)
            Dim bc As BaseColumn = op.Column
            If joinList Is Nothing OrElse Not bc.IsApplyDisplayAs OrElse Not bc.TableDefinition.IsExpandableNonCompositeForeignKey(bc) Then
                Continue For
            End If
            Dim fk As ForeignKey = bc.TableDefinition.GetExpandableNonCompositeForeignKey(bc)
            Dim parentAlias As String = BaseTable.GetUniqueTableAlias(bc)
            Dim joinAlias As New IdentifierAliasInfo()
            joinAlias.CurrentTableAlias = parentAlias
            Dim joinFilter As New ColumnJoinFilter(bc, Nothing, fk.GetParentColumn(bc), joinAlias, BaseFilter.ComparisonOperator.EqualsTo, True)
            joinFilter.JoinMode = BaseFilter.JoinType.LeftOuter
            ' Called to add the join to joinList; the expression it returns is not needed.
            joinFilter.ToSql(generationArgs, joinList)
            For Each displayCol As BaseColumn In fk.GetPrimaryKeyDisplayColumns()
                Dim displayAlias As New IdentifierAliasInfo()
                displayAlias.CurrentTableAlias = parentAlias
                result.AddColumn(displayCol, displayAlias, op.Operation)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' A copy with new items and cloned alias info, so aliases and operations set on the copy
    ''' leave this selection unchanged.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim result As New SqlBuilderColumnSelection(Me.ExpandForeignKeyColums, Me.IsDistinct)
        For Each op As SqlBuilderColumnOperation In Me.columnOps
            Dim aliasInfo As IdentifierAliasInfo = Nothing
            If op.AliasInfo IsNot Nothing Then aliasInfo = CType(op.AliasInfo.Clone(), IdentifierAliasInfo)
            result.AddColumn(op.Column, aliasInfo, op.Operation)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Columns and operations are written; alias info is not.
    ''' </summary>
    Public Overrides Function SerializeToXml(ByVal name As String) As XmlElement
        Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
        myElement.SetAttribute(BaseSqlBuilder.IML_ATTRIBUTE_SELECT_TYPE, BaseSqlBuilder.SELECT_TYPE_SELECT_COLUMNS)
        myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS, CStr(Me.ExpandForeignKeyColums)))
        myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_IS_DISTINCT, CStr(Me.IsDistinct)))
        myElement.AppendChild(XmlDataObjectDefinition.SerializeSqlColumnOperationsToXmlElement(Me.Items))
        Return myElement
    End Function

    Public Shared Shadows Function DeSerializeFromXml(ByVal myElementStr As String) As SqlBuilderColumnSelection
        Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
        Dim result As New SqlBuilderColumnSelection( _
            CBool(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS)), _
            CBool(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_IS_DISTINCT)))
        For Each op As SqlBuilderColumnOperation In XmlDataObjectDefinition.DeserializeSqlColumnOperationsFromXmlElement(myElement(XmlDataObjectDefinition.IML_TAG_COLUMNS))
            result.columnOps.Add(op)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Holds only SqlBuilderColumnOperation items, in select-list order.
    ''' </summary>
    Private columnOps As New ArrayList

End Class

''' <summary>
''' The joins a query needs, keyed by the join text ("LEFT OUTER JOIN Orders T2") in the order they
''' were first added, each with its list of ON conditions.
''' </summary>
<Serializable()>
Public Class TableJoinList

    Private _Keys As New ArrayList
    Private _Statements As New Hashtable

    Public ReadOnly Property Count() As Integer
        Get
            Return Me._Keys.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a condition to the join; the same join text and condition are kept once.
    ''' </summary>
    Public Sub AddJoinStatment(ByVal tableAliasKey As String, ByVal statment As String)
        Dim list As ArrayList = CType(Me._Statements(tableAliasKey), ArrayList)
        If list Is Nothing Then
            list = New ArrayList
            Me._Keys.Add(tableAliasKey)
            Me._Statements(tableAliasKey) = list
        End If
        If Not list.Contains(statment) Then list.Add(statment)
    End Sub

    Public Function GetTableAliasStatmentKeys() As ArrayList
        Return Me._Keys
    End Function

    Public Function GetJoinStatmentsList(ByVal tableAliasKey As String) As ArrayList
        Return CType(Me._Statements(tableAliasKey), ArrayList)
    End Function

End Class

End Namespace
