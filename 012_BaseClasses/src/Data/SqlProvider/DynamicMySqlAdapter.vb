Option Strict On
Option Explicit On

Namespace Data.SqlProvider

    ''' <summary>
    ''' MySQL adapter that generates inline SQL.
    ''' </summary>
    Public Class DynamicMySqlAdapter
        Inherits MySqlDynamicSQLAdapter

        Public Sub New()
            MyBase.New()
            ' setting generation type to inline and adapter type to MySQL
            Me.AdapterMetaData.AdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.MySQL
            Me.AdapterMetaData.SQLGeneration = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLGenerationType.Inline
        End Sub

        ''' <summary>
        ''' Constructor for DynamicMySqlAdapter
        ''' </summary>
        ''' <param name="connectionName"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal connectionName As String)
            ' Chains to the parameterless constructor, so adapter type and SQL generation are set
            ' before the connection name.
            Me.New()
            Me.ConnectionName = connectionName
        End Sub

    End Class

End Namespace
