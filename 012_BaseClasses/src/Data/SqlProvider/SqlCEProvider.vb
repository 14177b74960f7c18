' Gates each call into BaseSqlCEProvider behind the application's UseSQLCE setting and turns every
' exception into a neutral result: False, Nothing or 0. Callers therefore get the same answer when
' SQL CE use is switched off, when the settings object is missing and when the underlying call
' fails, and must treat Nothing or 0 as not available rather than as a reported error. Every
' method carries NoOptimization, which keeps the JIT from optimizing its body.
Option Strict On

Imports System.Data
Imports System.Runtime.CompilerServices
Imports BaseClasses.Data

Namespace Data.SqlProvider
    Public Module SqlCEProvider
        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function IsSqlCEConnection(ByVal connection As IDbConnection) As Boolean
            Try
                ' The cheap name test runs first: only a database name ending in .sdf in any
                ' letter case, such as Data.SDF, goes on to the setting check and the provider
                ' call; a null connection or a null database name returns False at once.
                If (connection Is Nothing OrElse connection.Database Is Nothing OrElse Not connection.Database.ToLowerInvariant.EndsWith(".sdf")) Then
                    Return False
                End If

                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return False
                End If

                Return BaseSqlCEProvider.IsSqlCEConnection(connection)

            Catch ex As Exception
                Return False
            End Try

        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function IsSqlCEParameter(ByVal param As IDataParameter) As Boolean
            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return False
                End If
                Return BaseSqlCEProvider.IsSqlCEParameter(param)

            Catch ex As Exception
                Return False
            End Try

        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function GetSqlCEConnection(ByVal connectionString As String) As IDbConnection
            Try
                ' Unlike the other methods, a missing settings object does not stop this one: with
                ' Current Nothing the check is skipped and the provider is still asked for a
                ' connection, while elsewhere the null access throws and the Catch returns the
                ' default.
                If (Not BaseClasses.Configuration.ApplicationSettings.Current Is Nothing AndAlso Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE()) Then
                    Return Nothing
                End If

                Return BaseSqlCEProvider.GetSqlCEConnection(connectionString)

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function GetSqlCECommand(ByVal dbconnection As IDbConnection, ByVal dbCommandString As String) As IDbCommand
            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return Nothing
                End If

                Return BaseSqlCEProvider.GetSqlCECommand(dbconnection, dbCommandString)

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function GetSqlCEParameter(ByVal dbParamString As String, ByVal paramType As Object) As IDataParameter
            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return Nothing
                End If
                Return BaseSqlCEProvider.GetSqlCEParameter(dbParamString, paramType)
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function GetSqlCEDataAdapter(ByVal command As IDbCommand) As IDataAdapter
            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return Nothing
                End If

                Return BaseSqlCEProvider.GetSqlCEDataAdapter(command)

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function GetRows(ByVal da As IDataAdapter, ByRef ds As DataSet, ByVal startRecord As Integer, ByVal batchSize As Integer, ByVal tableName As String) As Integer
            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return 0
                End If
                ' ds is passed by reference so the provider can fill or replace it; a result of 0
                ' stands for a disabled setting, a failure or an empty batch alike.
                Return BaseSqlCEProvider.GetRows(da, ds, startRecord, batchSize, tableName)

            Catch ex As Exception
                Return 0
            End Try

        End Function

        <MethodImpl(MethodImplOptions.NoOptimization)> _
        Public Function IsInstanceOfType(ByVal da As IDataAdapter) As Boolean

            Try
                If Not BaseClasses.Configuration.ApplicationSettings.Current.UseSQLCE() Then
                    Return False
                End If
                ' The result only says whether the provider recognises da; with the setting off it
                ' is False whatever da is.
                Return BaseSqlCEProvider.IsInstanceOfType(da)

            Catch ex As Exception
                Return False
            End Try
        End Function
    End Module
End Namespace
