Namespace Designer.WebConfigDataAccessLayerWhereClauseSection

    ''' <summary>
    ''' One global where clause of the application's DataAccessLayerWhereClause web.config section
    ''' (read and written with XmlSerializer): "LHS Operand RHS", where RHS is a formula. Only
    ''' applied clauses go into the generated data access code.
    ''' </summary>
    <Serializable()> _
    Public Class WhereClause
        Public Property Apply() As Boolean
        Public Property LHS() As String
        Public Property Operand() As String
        Public Property RHS() As String
        Public Property CompareWithDFKAValue() As Boolean
        Public Property IgnoreIfEvaluatesToBlankString() As Boolean
    End Class

    ''' <summary>
    ''' One initialization or validation formula of the same section: on an event (such as
    ''' "Initialize when inserting") the column gets the formula's value. Only applied formulas are
    ''' generated.
    ''' </summary>
    <Serializable()> _
    Public Class Formula
        Public Property Apply() As Boolean
        Public Property [Event]() As String
        Public Property ColumnName() As String
        Public Property Value() As String
    End Class

End Namespace
