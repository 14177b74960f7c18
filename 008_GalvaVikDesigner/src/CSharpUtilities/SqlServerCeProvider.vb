Imports System.Data

Namespace Global.GalvaVik.CSharpUtilities.SqlServerCe

    ''' <summary>
    ''' Makes SQL Server Compact connections and commands for a version of the engine. The provider
    ''' is found when it is asked for, by its type name in the System.Data.SqlServerCe assembly, so
    ''' a machine without it fails at that point (the callers take that as "not installed"). The
    ''' provider found here serves the 3.5 and the 4.0 file formats alike.
    ''' </summary>
    Public NotInheritable Class SqlServerCeProvider

        Public Enum SqlServerCeVersion
            [Default]
            Version_3_1
            SqlServerCe35
            SqlServerCe40
            SQLCeSupportMayBeAvailable
            SQLCeVersion35Format
            SQLCeVersion40Format
            V3_5 = SqlServerCe35
            V4_0 = SqlServerCe40
        End Enum

        Private Const ProviderTypeName As String = "System.Data.SqlServerCe.SqlCeConnection, System.Data.SqlServerCe"

        Private Sub New()
        End Sub

        Public Shared Function GetConnection(ByVal version As SqlServerCeVersion, ByVal connectionString As String) As IDbConnection
            Dim provider As Type = Type.GetType(ProviderTypeName)
            If provider Is Nothing Then Throw New InvalidOperationException("SQL Server Compact (" & version.ToString() & ") is not installed.")
            Dim connection As IDbConnection = CType(Activator.CreateInstance(provider), IDbConnection)
            connection.ConnectionString = connectionString
            Return connection
        End Function

        Public Shared Function GetCommand(ByVal version As SqlServerCeVersion, ByVal commandText As String, ByVal connection As IDbConnection) As IDbCommand
            Dim command As IDbCommand = connection.CreateCommand()
            command.CommandText = commandText
            Return command
        End Function
    End Class

End Namespace
