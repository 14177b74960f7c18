' Filters rows by drilling through an ordered list of columns, where each stored value pins the
' column at the same position. The number of values is the current depth, and the column count is
' the maximum depth. Values can only be added for columns that already exist, and
' SetDrilldownDepth truncates values to move back up. For SQL the filter is always resolved into
' an AND CompoundFilter of one ColumnValueFilter per value, which then produces the expression,
' and columns and values go to and from XML in order.
Imports BaseClasses.Data.SqlProvider
Imports System.Xml
Imports BaseClasses.Utils

Namespace Data

  <Serializable()> Public Class DrillDownFilter

    Inherits BaseFilter

    Public Const IML_TAG_COLUMN_VALUES As String = "ColVals"
    Public Const IML_TAG_COLUMN_VALUE As String = "ColVal"

    Private ColumnValueFilters As ArrayList
    ''' <summary>
    ''' Drill levels in order; _columnValues holds values for the leading columns, value i belonging
    ''' to column i, and never outnumbers them.
    ''' </summary>
    Private _columns As ArrayList
    Private _columnValues As ArrayList

    ''' <summary>
    ''' Columns are added before values because AddColumnValue rejects a value once every column has
    ''' one; two columns with three values throws on the third.
    ''' </summary>
    Public Sub New(ByVal columns() As BaseColumn, ByVal values() As String)

      Me.New()

      If Not IsNothing(columns) Then AddColumns(columns)
      If Not IsNothing(values) Then
        Dim ColumnValue As String
        For Each ColumnValue In values
          AddColumnValue(ColumnValue)
        Next
      End If
    End Sub

    Public Sub New()
      ColumnValueFilters = New ArrayList()
      _columns = New ArrayList()
      _columnValues = New ArrayList()
    End Sub

    Public Sub AddColumn(col As BaseColumn)
      _columns.Add(col)
      RaiseFilterChanged()
    End Sub

    Public Sub AddColumns(cols() As BaseColumn)
      _columns.AddRange(cols)
      RaiseFilterChanged()
    End Sub

    Public Function GetColumns() As BaseColumn()
      Return _columns.ToArray(GetType(BaseColumn))
    End Function

    Public Sub AddColumnValue(val As String)
      If _columnValues.Count >= _columns.Count Then
        Throw New InvalidOperationException("All columns already have values.")
      End If
      _columnValues.Add(val)
      RaiseFilterChanged()
    End Sub

    Public Function GetColumnValues() As String()
      Return _columnValues.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Each raw value is parsed and formatted by its own column; with no values an empty array is
    ''' returned.
    ''' </summary>
    Public Function GetColumnDisplayValues() As String()
      If _columnValues.Count > 0 Then
        Dim DisplayValues() As String = Array.CreateInstance(GetType(String), _columnValues.Count)
        For i As Integer = 0 To DisplayValues.Length - 1
          Dim theColumn As BaseColumn = CType(_columns(i), BaseColumn)
          Dim value As String = CType(_columnValues(i), String)
          DisplayValues(i) = theColumn.ToDisplayString(theColumn.ParseValue(value))
        Next
        Return DisplayValues
      End If
      Return New String() {}
    End Function

    Public Function GetLastColumnValue() As String
      If _columnValues.Count > 0 Then
        Return CType(_columnValues(_columnValues.Count - 1), String)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' The next level is the column just after the last valued one; with three columns and one
    ''' value it is column index 1, and it is Nothing once every column has a value.
    ''' </summary>
    Public Function GetNextColumn() As BaseColumn
      If _columnValues.Count >= _columns.Count Then Return Nothing
      Return CType(_columns(_columnValues.Count), BaseColumn)
    End Function

    Public Function GetDrilldownMaxDepth() As Integer
      Return _columns.Count
    End Function

    Public Function GetDrilldownDepth() As Integer
      Return _columnValues.Count
    End Function

    ''' <summary>
    ''' Keeps only the first depth values, so depth 1 from three values keeps the first. A depth
    ''' above the current count throws, and a depth equal to it leaves the values alone but still
    ''' raises FilterChanged.
    ''' </summary>
    Public Sub SetDrilldownDepth(ByVal depth As Short)
      If _columnValues.Count < depth Then
        Throw New ArgumentOutOfRangeException()
      End If

      _columnValues.RemoveRange(depth, _columnValues.Count - depth)
      RaiseFilterChanged()
    End Sub

    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlGenerationArgs, ByRef joinList As TableJoinList  _
                                              ) As FilterExpression
      If (Not Enabled) Then
        Return New FilterExpression()
      End If

      ' Builds a fresh resolved filter on every call and hands SQL generation to it.
      Dim filter As BaseFilter = Resolve()

      Return filter.ToSql(generationArgs, joinList)
    End Function

    Protected Friend Overrides Function Resolve() As BaseFilter
      If (Not Enabled) Then
        Return Me
      End If

      ' Pairs value i with column i under ids "0", "1" and so on; with no values the compound
      ' stays empty and yields an empty expression.
      Dim resultFilter As New CompoundFilter()
      resultFilter.CompoundingOperator = CompoundFilter.CompoundingOperators.And_Operator

      Dim valueFilter As ColumnValueFilter
      For i As Integer = 0 To _columnValues.Count - 1
        valueFilter = New ColumnValueFilter(CType(_columns(i), BaseColumn), CType(_columnValues(i), String), False)
        resultFilter.AddFilter(CType(i, String), valueFilter)
      Next

      Return resultFilter.Resolve()
    End Function

    ''' <summary>
    ''' Always False, so an enclosing CompoundFilter's Resolve always calls Resolve on this filter.
    ''' </summary>
    Protected Friend Overrides Function IsResolved() As Boolean
      ' A drilldown filter is by definition unresolved
      Return False
    End Function

    ''' <summary>
    ''' Table names are compared case-insensitively through invariant upper case; every column must
    ''' belong to the table, and with no columns the result is True.
    ''' </summary>
    Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
      If (table Is Nothing) Then
        Throw New ArgumentNullException("table")
      End If

      Dim column As BaseColumn
      For Each column In _columns
        If Not StringUtils.InvariantUCase(column.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name)) Then
          Return False
        End If
      Next
      Return True
    End Function

    ' Serialization methods----------------------------------------------------------
    Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As DrillDownFilter

      ' Columns are restored before values because AddColumnValue needs them in place; _Enabled is
      ' set on the field directly.
      Dim myElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
      Dim isEnabled As Boolean = CType(myElement.GetAttribute("enabled"), Boolean)

      Dim df As New DrillDownFilter()
      df._Enabled = isEnabled

      Dim cols() As BaseColumn = XmlDataObjectDefinition.DeserializeColumnsFromXmlElement(myElement.Item("Cols"))
      df.AddColumns(cols)

      Dim colValue As String
      Dim colValues As String() = XmlDataObjectDefinition.DeserializeStringsFromXmlElement(myElement, IML_TAG_COLUMN_VALUES, IML_TAG_COLUMN_VALUE)
      For Each colValue In colValues
        df.AddColumnValue(colValue)
      Next
      Return df
    End Function

    ''' <summary>
    ''' Columns and values are each written in their stored order, which DeSerializeFromXml relies
    ''' on to pair them again.
    ''' </summary>
    Public Overrides Function SerializeToXml(ByVal name As String) As System.Xml.XmlElement
      Dim myElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
      myElement.SetAttribute(BaseFilter.IML_ATTRIBUTE_FILTER_TYPE, BaseFilter.FILTER_TYPE_DRILL_DOWN)
      myElement.SetAttribute("enabled", CStr(_Enabled))

      Dim columns As Xml.XmlElement = XmlDataObjectDefinition.SerializeColumnsToXmlElement(GetColumns)
      Dim columnValues As Xml.XmlElement = XmlDataObjectDefinition.SerializeStringsToXmlElement(GetColumnValues, IML_TAG_COLUMN_VALUES, IML_TAG_COLUMN_VALUE)

      myElement.AppendChild(columns)
      myElement.AppendChild(columnValues)

      Return myElement
    End Function

    ''' <summary>
    ''' The alias is ignored, so the columns keep their own tables.
    ''' </summary>
    Protected Friend Overloads Overrides Sub SetTableAlias(tableALias As String)
      ' Do nothing
    End Sub

  End Class

End Namespace
