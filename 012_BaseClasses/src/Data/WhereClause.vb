Namespace Data

''' <summary>
''' Builds the filter of a query step by step: each iAND / iOR / AddFilter call combines one more
''' condition with what is there. GetFilter returns the result for the table calls.
''' </summary>
<Serializable()>
Public Class WhereClause

    Private _Filter As BaseFilter

    ''' <summary>
    ''' When set, the filter from GetFilter tells the table not to add its global where clause.
    ''' </summary>
    Public Property IgnoreGlobalWhereClause() As Boolean

    ''' <summary>
    ''' Cleared where a value the query needs is not chosen (a formula giving --PLEASE_SELECT-- or --ANY--): no rows are read.
    ''' </summary>
    Public Property RunQuery() As Boolean = True

    ''' <summary>
    ''' Combines filter with the clause; a Nothing filter leaves the clause as it is.
    ''' </summary>
    Public Sub AddFilter(ByVal filter As BaseFilter, ByVal op As CompoundFilter.CompoundingOperators)
        Me._Filter = BaseFilter.CombineFilters(op, Me._Filter, filter)
    End Sub

    ''' <summary>
    ''' Adds "col op value" with AND. compareWithDFKAValue compares the value with the display
    ''' value of a foreign key column instead of the key.
    ''' </summary>
    Public Sub iAND(ByVal col As BaseColumn, ByVal op As BaseFilter.ComparisonOperator, ByVal value As String, Optional ByVal compareWithDFKAValue As Boolean = False)
        Me.AddFilter(New ColumnValueFilter(col, value, op, compareWithDFKAValue), CompoundFilter.CompoundingOperators.And_Operator)
    End Sub

    Public Sub iAND(ByVal filter As BaseFilter)
        Me.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
    End Sub

    Public Sub iAND(ByVal clause As WhereClause)
        If clause IsNot Nothing Then Me.iAND(clause.GetFilter())
    End Sub

    Public Sub iOR(ByVal col As BaseColumn, ByVal op As BaseFilter.ComparisonOperator, ByVal value As String, Optional ByVal compareWithDFKAValue As Boolean = False)
        Me.AddFilter(New ColumnValueFilter(col, value, op, compareWithDFKAValue), CompoundFilter.CompoundingOperators.Or_Operator)
    End Sub

    Public Sub iOR(ByVal filter As BaseFilter)
        Me.AddFilter(filter, CompoundFilter.CompoundingOperators.Or_Operator)
    End Sub

    Public Sub iOR(ByVal clause As WhereClause)
        If clause IsNot Nothing Then Me.iOR(clause.GetFilter())
    End Sub

    ''' <summary>
    ''' The combined filter, always a CompoundFilter (DataSource clones it as one); without
    ''' conditions it holds none.
    ''' </summary>
    Public Function GetFilter() As BaseFilter
        If Not TypeOf Me._Filter Is CompoundFilter Then Me._Filter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Me._Filter, Nothing)
        Me._Filter.IgnoreGlobalWhereClause = Me.IgnoreGlobalWhereClause
        Return Me._Filter
    End Function

End Class

''' <summary>
''' Marks a table class whose instance TableDefinition.CreateBaseTable caches and hands out again.
''' </summary>
Public Interface ISingleton
End Interface

''' <summary>
''' Reads a string one character at a time for the free-text query parser.
''' </summary>
Public Class TextParser

    Private _Text As String
    Private _Position As Integer

    Public Sub New(ByVal text As String)
        Me._Text = If(text, "")
    End Sub

    Public ReadOnly Property Position() As Integer
        Get
            Return Me._Position
        End Get
    End Property

    Public ReadOnly Property EndOfText() As Boolean
        Get
            Return Me._Position >= Me._Text.Length
        End Get
    End Property

    ''' <summary>
    ''' The current character, or Chr(0) past the end.
    ''' </summary>
    Public Function Peek() As Char
        If Me.EndOfText Then Return ChrW(0)
        Return Me._Text.Chars(Me._Position)
    End Function

    Public Sub MoveAhead()
        If Not Me.EndOfText Then Me._Position += 1
    End Sub

    Public Sub MovePastWhitespace()
        Do While Not Me.EndOfText AndAlso Char.IsWhiteSpace(Me.Peek())
            Me.MoveAhead()
        Loop
    End Sub

    ''' <summary>
    ''' The text from startPos up to, not including, endPos.
    ''' </summary>
    Public Function Extract(ByVal startPos As Integer, ByVal endPos As Integer) As String
        Return Me._Text.Substring(startPos, endPos - startPos)
    End Function

End Class

End Namespace
