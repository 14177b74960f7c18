#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System

#End Region

Namespace Data.SqlProvider
'''<Summary>
''' Contains the DynamicSQLServerAdapter class which is used for database operations.
'''</Summary>

Public Class DynamicSQLServerAdapter
    Inherits MicrosoftDynamicSQLAdapter

#Region "Constructors"

    ''' <summary>
    '''  Class constructor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        ' Set after MyBase.New, so these values replace any the base constructor assigns.
        AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.SQLServer
        AdapterMetaData.SQLGeneration = AdapterMetaData.SQLGenerationType.Inline
    End Sub

    ''' <summary>
    '''  Class constructor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal connectionName As String)
        ' Chains to the parameterless constructor so the SQL Server type and inline generation are
        ' set before the connection name.
        Me.New()
        Me.ConnectionName = connectionName
    End Sub

#End Region

End Class
End Namespace
