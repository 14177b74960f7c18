' A mutable pair of strings, set through the two-argument constructor or through the properties,
' where ToString gives back only the key.
#Region " System References "

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Xml.XPath
Imports System.Environment

#End Region

#Region " Project References "

' Project

#End Region

Namespace GalvaVik.Installer

Public Class AppSettingsItem
    Public Sub New()
    End Sub
    Public Sub New(ByVal Key As String, ByVal Value As String)
        _Key = Key
        _Value = Value
    End Sub

    Private _Key As String
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property

    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the key is returned, so anything that turns this item into text shows the key and never
    ''' the value; an unset key gives Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _Key
    End Function

End Class

End Namespace
