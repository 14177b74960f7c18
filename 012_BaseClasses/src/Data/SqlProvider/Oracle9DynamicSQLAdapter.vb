' Subclass of OracleDynamicSQLAdapter that adds only constructors, one of which also sets the
' connection name.
#Region "Imports statements"


#End Region

Namespace Data.SqlProvider

Public Class Oracle9DynamicSQLAdapter
    Inherits OracleDynamicSQLAdapter

    '******************************************************************************
    '
    ' Constructor
    '
    '******************************************************************************

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal connectionName As String)
        ' Chaining to the parameterless constructor runs base initialization before ConnectionName
        ' is assigned.
        Me.New()
        Me.ConnectionName = connectionName
    End Sub

End Class

End Namespace
