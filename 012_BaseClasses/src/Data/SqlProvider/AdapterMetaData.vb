Option Explicit On
Option Strict On

Imports System
Imports System.Data


Namespace Data.SqlProvider

    ''' <summary>
    ''' Describes an adapter's database family and how its SQL is produced. The adapters here set
    ''' both in their constructors.
    ''' </summary>
    Public Class AdapterMetaData

        Public Sub New()

        End Sub


        Public Enum SQLGenerationType
            ''' <summary>
            ''' Queries will be generated inline
            ''' </summary>
            Inline

            ''' <summary>
            ''' The logic for generating queries will be through stored procedures.
            ''' </summary>
            StoredProcedure
        End Enum


        Public Enum SQLAdapterType
            ''' <summary>
            ''' Other is the first member (0), so it is the value of an unset AdapterType. Servers
            ''' with no mapping below also get it.
            ''' </summary>
            Other

            ' The SQLServer 7, 2000, 2005, etc. databases
            SQLServer

            ' The Microsoft Access 97, 2000, 2003, etc. databases
            Access

            ' The Oracle databases
            Oracle

            ' The MySQL databases
            MySQL
        End Enum


        ''' <summary>
        ''' Returns the SQLAdapterType value associated with the given DBConnection
        ''' </summary>
        ''' <param name="connObject"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ToAdapterType(ByVal connObject As IDbConnection) As SQLAdapterType
            ' create DatabaseConnection object from connection
            Dim connStr As String = connObject.ConnectionString
            ' The placeholder name is used only for parsing, to learn the server type.
            Dim dbConn As Configuration.DatabaseConnection = Configuration.DatabaseConnection.Parse("tmpConnectionName", connStr)

            If Not IsNothing(dbConn) Then
                Return ToAdapterType(dbConn.TypeOfServer)
            Else
                ' A connection string that does not parse is treated as UNKNOWN, which maps to
                ' Other.
                Return ToAdapterType(Configuration.DatabaseConnection.ServerType.UNKNOWN)
            End If
        End Function


        ''' <summary>
        ''' Returns the SQLAdapterType value associated with the given DatabaseConnection.
        ''' </summary>
        ''' <param name="servType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ToAdapterType(ByVal servType As Configuration.DatabaseConnection.ServerType) As SQLAdapterType
            Select Case servType
                ' SQL Server, Azure SQL and SQL Server Compact share one adapter type, so code
                ' that branches on AdapterType treats them alike.
                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE, Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                    Return SQLAdapterType.SQLServer

                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
                    Return SQLAdapterType.Access

                Case BaseClasses.Configuration.DatabaseConnection.ServerType.ORACLE
                    Return SQLAdapterType.Oracle

                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MYSQL
                    Return SQLAdapterType.MySQL

                Case Else
                    Return SQLAdapterType.Other
            End Select
        End Function


        Public Property AdapterType() As SQLAdapterType
            Get
                Return Me._AdapterType
            End Get
            Set(ByVal Value As SQLAdapterType)
                _AdapterType = Value
            End Set
        End Property
        Private _AdapterType As SQLAdapterType

        Public Property SQLGeneration() As SQLGenerationType
            Get
                Return Me._SQLGeneration
            End Get
            Set(ByVal value As SQLGenerationType)
                Me._SQLGeneration = value
            End Set
        End Property
        ''' <summary>
        ''' Inline is the first member, so it is the default.
        ''' </summary>
        Private _SQLGeneration As SQLGenerationType

    End Class


End Namespace
