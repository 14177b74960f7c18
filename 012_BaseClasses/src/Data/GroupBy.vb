' Builds the GROUP BY column list of a select query from an ordered list of column items, each
' optionally tied to a table alias. Callers add columns, and query generation then calls Resolve
' and ToSql. Resolve may replace foreign key columns with display columns of the referenced table
' and register the needed joins. ToSql renders the list with duplicates removed. Two flags,
' foreign key expansion and case-insensitive grouping, travel with the list through cloning,
' comparison and the XML round trip. GroupByItem pairs a column with its alias info, and
' IdentifierAliasInfo holds the table, column and output alias strings.
Imports System.Text
Imports System.Xml

Namespace Data

''' <summary>
''' This class represents a group by clause for a select query.
''' </summary>
<Serializable()>
Public Class GroupBy
    Inherits BaseSqlBuilder
    Implements ICloneable
#Region "Constructors"

    Shared Sub New()
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The flags take effect only later: expansion in Resolve, and upper-casing of string columns
    ''' in ToSql.
    ''' </summary>
    Public Sub New(ByVal bExpandForeignKeyColums As Boolean, bIsCaseInSensitive As Boolean)
        ExpandForeignKeyColums = bExpandForeignKeyColums
        IsCaseInSensitive = bIsCaseInSensitive
    End Sub

#End Region

#Region "Generating Sql query "
    Public Property ExpandForeignKeyColums() As Boolean
        Get
            Return bExpandForeignKeyColums
        End Get
        Set
            bExpandForeignKeyColums = value
        End Set
    End Property
    Dim bExpandForeignKeyColums As Boolean

    Public Property IsCaseInSensitive() As Boolean
        Get
            Return bIsCaseInSensitive
        End Get
        Set
            bIsCaseInSensitive = value
        End Set
    End Property
    Dim bIsCaseInSensitive As Boolean

    ''' <summary>
    ''' Returns a new array in insertion order; changing the array does not change the group list.
    ''' </summary>
    Public ReadOnly Property Items() As GroupByItem()
        Get
            Return CType(groupColumns.ToArray(GetType(GroupByItem)), GroupByItem())
        End Get
    End Property


    ''' <summary>
    ''' AddColumn and Add are equivalent. Duplicates are accepted here and dropped only when SQL is
    ''' generated.
    ''' </summary>
    Public Sub AddColumn(col As BaseColumn)
        Dim groupingColumn As New GroupByItem(col)
        groupColumns.Add(groupingColumn)
    End Sub

    Public Sub Add(col As BaseColumn)
        Dim groupingColumn As New GroupByItem(col)
        groupColumns.Add(groupingColumn)
    End Sub

    Public Sub AddColumn(col As BaseColumn, aliasInfo As IdentifierAliasInfo)
        Dim groupingColumn As New GroupByItem(col, aliasInfo)
        groupColumns.Add(groupingColumn)
    End Sub

    Public Sub Add(col As BaseColumn, aliasInfo As IdentifierAliasInfo)
        Dim groupingColumn As New GroupByItem(col, aliasInfo)
        groupColumns.Add(groupingColumn)
    End Sub

    ''' <summary>
    ''' An empty tableAlias matches an item with no alias object or an empty table alias; otherwise
    ''' the item's table alias must equal tableAlias. The first match in insertion order is
    ''' returned, and Nothing is returned when there is no match.
    ''' </summary>
    Public Function GetColumn(col As BaseColumn, tableAlias As String) As GroupByItem
        Dim agColumn As GroupByItem
        If (col Is Nothing) Then
            Return Nothing
        End If

        For Each agColumn In groupColumns
            If (BaseColumn.Equals(agColumn.Column, col)) Then
                If (String.IsNullOrEmpty(tableAlias)) Then
                    If ((agColumn.AliasInfo Is Nothing OrElse String.IsNullOrEmpty(agColumn.AliasInfo.CurrentTableAlias))) Then
                        Return agColumn
                    End If
                End If
                If (agColumn.AliasInfo IsNot Nothing AndAlso agColumn.AliasInfo.CurrentTableAlias = tableAlias) Then
                    Return agColumn
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Ignores aliases and returns the first item whose column matches; Find does the same.
    ''' </summary>
    Public Function GetColumn(col As BaseColumn) As GroupByItem
        Dim agColumn As GroupByItem
        If (col Is Nothing) Then
            Return Nothing
        End If
        For Each agColumn In groupColumns
            If (BaseColumn.Equals(agColumn.Column, col)) Then
                Return agColumn
            End If
        Next
        Return Nothing
    End Function

    Public Function Find(col As BaseColumn) As GroupByItem
        Dim agColumn As GroupByItem

        If (col Is Nothing) Then
            Return Nothing
        End If

        For Each agColumn In groupColumns
            If (BaseColumn.Equals(agColumn.Column, col)) Then
                Return agColumn
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The other list's GroupByItem objects are added as they are, so both lists share the same
    ''' item instances.
    ''' </summary>
    Public Sub AddColumns(cols As GroupBy)
        Dim agColumn As GroupByItem
        For Each agColumn In cols.groupColumns
            groupColumns.Add(agColumn)
        Next
    End Sub

    ''' <summary>
    ''' RemoveAllColumns and Reset both empty the list and leave the two flags unchanged.
    ''' </summary>
    Public Sub RemoveAllColumns()
        groupColumns.Clear()
    End Sub

    Public Sub Reset()
        groupColumns.Clear()
    End Sub


    ''' <summary>
    ''' ToSql does not expand foreign keys itself; only a GroupBy returned by Resolve has them
    ''' expanded.
    ''' </summary>
    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As String
        Return GenSql(generationArgs, joinList, groupColumns, bExpandForeignKeyColums, bIsCaseInSensitive)
    End Function

    Protected Friend Overrides Function Resolve(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As BaseSqlBuilder
        ' Without expansion the same instance is returned. Otherwise a new list is built with its
        ' expansion flag off, so resolving that list again returns it unchanged.
        If (ExpandForeignKeyColums = False) Then
            Return Me
        Else
            Dim resolvedGroupBy As New GroupBy(False, IsCaseInSensitive)
            For Each groupItem As GroupByItem In groupColumns
                Dim currentColumn As BaseColumn = groupItem.Column
                Dim needsExpansion As Boolean
                ' A column is expanded only when its table reports an expandable non-composite
                ' foreign key for it, IsApplyDisplayAs is true, and joinList is not Nothing.
                needsExpansion = currentColumn.TableDefinition.IsExpandableNonCompositeForeignKey(currentColumn)
                If (currentColumn.IsApplyDisplayAs = False) Then
                    needsExpansion = False
                End If
                If (Me.ExpandForeignKeyColums AndAlso needsExpansion AndAlso Not joinList Is Nothing) Then
                    ' get the lookup table
                    ' create a reference to the lookup table
                    Dim fkc As ForeignKey = currentColumn.TableDefinition.GetExpandableNonCompositeForeignKey(currentColumn)
                    Dim referencedColumn As BaseColumn = fkc.GetParentColumn(currentColumn)
                    Dim uniqueTableAlias As String = BaseTable.GetUniqueTableAlias(currentColumn)
                    Dim aliasInfo As New IdentifierAliasInfo()
                    aliasInfo.CurrentTableAlias = uniqueTableAlias
                    ' Joins the referenced table under an alias unique to this column. The join is
                    ' left outer, so rows without a matching parent are still grouped.
                    Dim referenceFilter As ColumnJoinFilter = New ColumnJoinFilter(currentColumn, Nothing, referencedColumn, aliasInfo, BaseFilter.ComparisonOperator.EqualsTo, True)
                    referenceFilter.JoinMode = BaseFilter.JoinType.LeftOuter
                    ' The returned expression is discarded; the call matters only for what it does
                    ' to joinList.
                    referenceFilter.ToSql(generationArgs, joinList)

                    ' Each display column of the parent gets its own alias object carrying the
                    ' same table alias. Columns the adapter cannot sort are left out, so an
                    ' expansion may add no columns at all.
                    For Each col As BaseColumn In fkc.GetPrimaryKeyDisplayColumns()
                        If (col.IsValuesSortable(generationArgs.Adapter.AdapterMetaData)) Then
                            aliasInfo = New IdentifierAliasInfo()
                            aliasInfo.CurrentTableAlias = uniqueTableAlias
                            resolvedGroupBy.AddColumn(col, aliasInfo)
                        End If
                    Next
                Else
                    ' Items that are not expanded keep their original alias info.
                    resolvedGroupBy.AddColumn(groupItem.Column, groupItem.AliasInfo)
                End If
            Next
            Return resolvedGroupBy
        End If
    End Function


    ''' <summary>
    ''' Builds a comma-separated list in insertion order, skipping any item whose pair of column and
    ''' table alias has already been written.
    ''' </summary>
    Private Shared Function GenSql(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, ByVal joinLIst As TableJoinList, ByRef columns As ArrayList, ByRef bExpandForeignKeyColums As Boolean, ByRef bIsCaseInSensitive As Boolean) As String
        Dim sqlCols As New StringBuilder("")
        Dim groupItem As GroupByItem

        ' Iterate over the selected columns and append the sql statement for each column.
        ' These columns are delimited by the columns seperator
        Dim distinctCols = New System.Collections.ArrayList(columns.Count)
        Dim col As BaseColumn
        For Each groupItem In columns
            col = groupItem.Column
            ' Check for duplicate columns under the same table alias.
            Dim tableAlias As String = If(groupItem.AliasInfo Is Nothing, "", If(groupItem.AliasInfo.CurrentTableAlias, ""))
            Dim colKey As Tuple(Of BaseColumn, String) = Tuple.Create(col, tableAlias)
            Dim result As Boolean = distinctCols.Contains(colKey)
            If Not result Then

                distinctCols.Add(colKey)
                If (sqlCols.Length > 0) Then
                    sqlCols.Append(", ")
                End If
                Dim colName As String
                ' In case-insensitive mode only string columns are wrapped in the Upper operation;
                ' columns of other types are encoded unchanged.
                If (bIsCaseInSensitive AndAlso TypeOf col Is StringColumn) Then
                    colName = generationArgs.Encoder.Encode(col, groupItem.AliasInfo, SqlBuilderColumnOperation.OperationType.Upper, generationArgs.Adapter)
                Else
                    colName = generationArgs.Encoder.Encode(col, groupItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None, generationArgs.Adapter)
                End If
                sqlCols.Append(String.Format("{0}", colName))
            End If
        Next
        Return sqlCols.ToString
    End Function

#End Region


#Region "Helpers"
    ''' <summary>
    ''' Alias information is not restored: each item is re-added by its column only, and null items
    ''' are skipped.
    ''' </summary>
    Public Shared Shadows Function DeSerializeFromXml(ByVal myElementStr As String) As GroupBy
        Dim myElement As XmlElement
        Dim bExpandForeignKeyColums As Boolean
        Dim bIsCaseInSensitive As Boolean
        myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
        ' The CaseSens tag holds the IsCaseInSensitive value as written by SerializeToXml.
        bExpandForeignKeyColums = CBool(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS))
        bIsCaseInSensitive = CBool(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_IS_CASE_SENSITIVE))

        Dim groupByResult As New GroupBy(bExpandForeignKeyColums, bIsCaseInSensitive)
        Dim agColumn As GroupByItem
        Dim aggColumns As GroupByItem()
        aggColumns = CType(XmlDataObjectDefinition.DeserializeGroupByColumnsFromXmlElement(myElement("GrpCols")), GroupByItem())
        For Each agColumn In aggColumns
            If (Not IsNothing(agColumn)) Then
                groupByResult.AddColumn(agColumn.Column)
            End If
        Next
        Return groupByResult
    End Function

    Public Shared Function FromXmlString(ByVal myElementStr As String) As GroupBy
        Return DeSerializeFromXml(myElementStr)
    End Function
    Public Const IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS As String = "ExpFKCols"
    Public Const IML_TAG_IS_CASE_SENSITIVE As String = "CaseSens"

    ''' <summary>
    ''' Writes the two flags and then the item columns. Equals compares the resulting OuterXml, so
    ''' two lists with the same columns in a different order compare unequal.
    ''' </summary>
    Public Overrides Function SerializeToXml(name As String) As XmlElement
        Dim cols As XmlElement
        Dim expandkeyColum As XmlElement
        Dim isCaseInsensitive As XmlElement
        Dim myNode As XmlElement
        myNode = XmlDataObjectDefinition.MakeXmlElementNode(name)
        myNode.SetAttribute(BaseSqlBuilder.IML_ATTRIBUTE_SELECT_TYPE, BaseSqlBuilder.SELECT_TYPE_GROUP_BY_COLUMNS)
        expandkeyColum = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS, CStr(bExpandForeignKeyColums))
        isCaseInsensitive = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_IS_CASE_SENSITIVE, CStr(bIsCaseInSensitive))
        cols = XmlDataObjectDefinition.SerializeGroupByColumnsToXmlElement(CType(groupColumns.ToArray(GetType(GroupByItem)), GroupByItem()))

        myNode.AppendChild(expandkeyColum)
        myNode.AppendChild(isCaseInsensitive)
        myNode.AppendChild(cols)
        Return myNode
    End Function
    ''' <summary>
    ''' The element name is fixed, and FromXmlString reads the result back through
    ''' DeSerializeFromXml.
    ''' </summary>
    Public Function ToXmlString() As String
        Return Me.SerializeToXml("Name").OuterXml
    End Function
    ''' <summary>
    ''' Items are rebuilt from their columns, so the clone has the same columns and flags but no
    ''' alias information.
    ''' </summary>
    Public Function Clone() As System.Object Implements System.ICloneable.Clone
        Dim clonedGroupBy As GroupBy
        Dim agColumn As GroupByItem

        clonedGroupBy = New GroupBy(ExpandForeignKeyColums, IsCaseInSensitive)
        For Each agColumn In groupColumns
            clonedGroupBy.AddColumn(agColumn.Column)
        Next
        Return clonedGroupBy
    End Function

    ''' <summary>
    ''' Two Nothing values are equal. Nothing compared with an instance is unequal in either order.
    ''' </summary>
    Public Overloads Shared Function Equals(obj1 As GroupBy, obj2 As GroupBy) As Boolean
        If IsNothing(obj1) AndAlso IsNothing(obj2) Then Return True
        If IsNothing(obj1) Then Return False
        Return obj1.Equals(obj2)
    End Function

    ''' <summary>
    ''' Compares the flags and the hash first, then the full XML of both lists under the same
    ''' element name. Any exception counts as unequal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Try
            If IsNothing(obj) Then Return False
            If Object.ReferenceEquals(Me, obj) Then Return True
            If Me.GetType().IsInstanceOfType(obj) = False Then Return False
            Dim other As GroupBy = CType(obj, GroupBy)
            If Me.IsCaseInSensitive <> other.IsCaseInSensitive Then Return False
            If Me.ExpandForeignKeyColums <> other.ExpandForeignKeyColums Then Return False
            If Me.GetHashCode() <> other.GetHashCode() Then Return False
            Dim selfSerializedXML As XmlElement = Me.SerializeToXml("abc")
            Dim otherSerializedXML As XmlElement = other.SerializeToXml("abc")
            If selfSerializedXML.OuterXml <> otherSerializedXML.OuterXml Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Built only from the two flags and the column count. Lists of the same count with different
    ''' columns therefore share a hash and are told apart by the XML comparison in Equals.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Try
            Dim sHash As String = ""
            sHash &= Me.IsCaseInSensitive
            sHash &= Me.ExpandForeignKeyColums
            sHash &= groupColumns.Count
            Return sHash.GetHashCode
        Catch
            Return -1
        End Try
    End Function

#End Region

#Region "Members"
    ''' <summary>
    ''' Holds GroupByItem objects, and insertion order is the order of the SQL output.
    ''' </summary>
    Dim groupColumns As New ArrayList
#End Region
End Class

''' <summary>
''' This class represents a column in the group by clause of a query.
''' </summary>
<Serializable()>
Public Class GroupByItem
#Region "Constructors"

    Public Sub New(ByVal col As BaseColumn)
        Me.New(col, Nothing)
    End Sub

    Public Sub New(ByVal col As BaseColumn, aliasInfo As IdentifierAliasInfo)
        Me.Column = col
        Me.AliasInfo = aliasInfo
    End Sub

#End Region

#Region "Properties"
    Public Property Column() As BaseColumn
        Get
            Return _col
        End Get
        Set
            _col = value
        End Set
    End Property
    Dim _col As BaseColumn

    Public Property AliasInfo() As IdentifierAliasInfo
        Get
            Return _AliasInfo
        End Get
        Set
            _AliasInfo = value
        End Set
    End Property
    Dim _AliasInfo As IdentifierAliasInfo
#End Region


#Region "Helpers"
    ''' <summary>
    ''' Reads only the column, so the returned item never carries alias information.
    ''' </summary>
    Public Shared Function DeSerializeFromXml(ByVal myElementStr As String) As GroupByItem
        Dim myElement As XmlElement
        Dim col As BaseColumn
        myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
        col = XmlDataObjectDefinition.DeserializeColumnFromXmlElement(myElement("Col"))

        Return New GroupByItem(col)
    End Function

    ''' <summary>
    ''' Writes only the column, so the alias info is lost on an XML round trip.
    ''' </summary>
    Public Function SerializeToXml(name As String) As XmlElement
        Dim col As XmlElement
        Dim myNode As XmlElement
        myNode = XmlDataObjectDefinition.MakeXmlElementNode(name)
        col = XmlDataObjectDefinition.SerializeColumnToXmlElement(_col)
        myNode.AppendChild(col)
        Return myNode
    End Function

#End Region
End Class

''' <summary>
''' This class represents column properties
''' 
'''  e.g Select (Employee_Name AS ENM)
''' </summary>
Public Class IdentifierAliasInfo
    Implements ICloneable
#Region "Properties"
    ''' <summary>
    ''' The column alias (e.g. In the select clause: "SELECT FirstName As FNM") 
    ''' The column alias is "FNM". This applies only to select queries
    ''' </summary>
    ''' 
    Public Property CurrentColumnAlias() As String
        Get
            Return _CurrentColumnAlias
        End Get
        Set
            _CurrentColumnAlias = value
        End Set
    End Property

    ''' <summary>
    ''' The table Alias (This applies to both select, and bulk table update queries)
    ''' </summary>
    Public Property CurrentTableAlias() As String
        Get
            Return _CurrentTableAlias
        End Get
        Set
            _CurrentTableAlias = value
        End Set
    End Property


    ''' <summary>
    ''' The column output alias: Example: Group By MonthName(OrderDate) as M (This property applies to select queries)
    ''' </summary>
    Public Property ColumnOutputAlias() As String
        Get
            Return _ColumnOutputAlias
        End Get
        Set
            _ColumnOutputAlias = value
        End Set
    End Property
#End Region

    Dim _CurrentColumnAlias As String
    Dim _CurrentTableAlias As String
    Dim _ColumnOutputAlias As String

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal currentTableAlias As String, ByVal currentColumnAlias As String)
        Me.New()
        Me.CurrentTableAlias = currentTableAlias
        Me.CurrentColumnAlias = currentColumnAlias
    End Sub
#End Region


#Region "Helpers"
    ''' <summary>
    ''' Each of the three aliases is compared only when at least one side has it. VB string
    ''' comparison treats Nothing and an empty string as equal, so those two also match.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Try
            If IsNothing(obj) Then Return False
            If Me.GetType().IsInstanceOfType(obj) = False Then Return False
            Dim other As IdentifierAliasInfo = CType(obj, IdentifierAliasInfo)
            If Not IsNothing(Me.CurrentTableAlias) OrElse Not IsNothing(other.CurrentTableAlias) Then
                If Me.CurrentTableAlias <> other.CurrentTableAlias Then
                    Return False
                End If
            End If
            If Not IsNothing(Me.CurrentColumnAlias) OrElse Not IsNothing(other.CurrentColumnAlias) Then
                If Me.CurrentColumnAlias <> other.CurrentColumnAlias Then
                    Return False
                End If
            End If
            If Not IsNothing(Me.ColumnOutputAlias) OrElse Not IsNothing(other.ColumnOutputAlias) Then
                If Me.ColumnOutputAlias <> other.ColumnOutputAlias Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function GetHashCode() As Integer
        Try
            ' Concatenation treats Nothing as empty, which keeps the hash consistent with Equals
            ' when comparing Nothing with empty aliases.
            Dim sHash As String = (Me.CurrentTableAlias & Me.CurrentColumnAlias & Me.ColumnOutputAlias)
            Return sHash.GetHashCode
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Strings are immutable, so copying the three references gives a fully independent copy.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim ret As New IdentifierAliasInfo
        ret.CurrentTableAlias = Me.CurrentTableAlias
        ret.CurrentColumnAlias = Me.CurrentColumnAlias
        ret.ColumnOutputAlias = Me.ColumnOutputAlias
        Return ret
    End Function
#End Region
End Class
End Namespace
