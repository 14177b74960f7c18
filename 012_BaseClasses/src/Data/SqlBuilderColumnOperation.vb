' Pairs a column and optional alias info with a transform for the SQL builder. The transform is
' either an aggregate (Sum, Count, Average, Min, Max) or a per-value change such as Upper, Lower,
' Negate or EmptyStrToNull. None means no transform. SelectItem.GetSqlBuilderOperationType
' produces the aggregate values from SelectItem operators.
Namespace Data
Public Class SqlBuilderColumnOperation

    Public Sub New(ByVal col As BaseColumn, ByVal oper As OperationType)
        ' Without alias info the AliasInfo property is Nothing.
        Me.New(col, Nothing, oper)
    End Sub

    Public Sub New(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal oper As OperationType)
        Me.Column = col
        Me.AliasInfo = aliasInfo
        Me.Operation = oper
    End Sub

    Public Property Column() As BaseColumn
        Get
            Return Me._Column
        End Get
        Set(ByVal Value As BaseColumn)
            Me._Column = Value
        End Set
    End Property
    Private _Column As BaseColumn

    Public Property AliasInfo() As IdentifierAliasInfo
        Get
            Return Me._AliasInfo
        End Get
        Set(ByVal Value As IdentifierAliasInfo)
            Me._AliasInfo = Value
        End Set
    End Property
    Private _AliasInfo As IdentifierAliasInfo

    Public Property Operation() As OperationType
        Get
            Return Me._Operation
        End Get
        Set(ByVal Value As OperationType)
            Me._Operation = Value
        End Set
    End Property
    Private _Operation As OperationType

    Public Enum OperationType
        Sum
        Count
        Average
        Min
        Max
        Upper
        Lower
        Negate
        EmptyStrToNull
        None
    End Enum
    ''' <summary>
    ''' True only for the five aggregate kinds. Upper, Lower, Negate, EmptyStrToNull and None change
    ''' individual values rather than summarising rows.
    ''' </summary>
    Public Function IsStatisticsOperation() As Boolean
        Select Case Me.Operation
            Case OperationType.Sum, OperationType.Count, OperationType.Average, OperationType.Min, OperationType.Max
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
End Namespace
