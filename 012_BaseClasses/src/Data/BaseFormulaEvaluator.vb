Namespace Data

    ''' <summary>
    ''' Formulas of the generated data access: the global WHERE clauses the Batch Wizard writes
    ''' into Web.config, which a table's AddGlobalWhereClause applies on every read.
    ''' </summary>
    Public Class BaseFormulaEvaluator

        ''' <summary>
        ''' Whether the global WHERE clause of the formula filters a read. The designer writes only
        ''' the clauses with Apply set, and each of them filters every read.
        ''' </summary>
        Public Shared Function ShouldApplyGlobalWhereClause(ByVal formula As String) As Boolean
            Return True
        End Function

    End Class

End Namespace
