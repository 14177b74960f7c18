' Holds the settings for one database connection: connection-string name, provider, connection
' string, table names for webs and groups, a selection flag and a web application name, plus fixed
' table and column names. The table-name getters fall back to "Webs" and "Groups" whenever the
' stored name is blank, so callers always get a usable name. GetDatabaseConnection parses the name
' and string into a DatabaseConnection, which EqualsTo uses to compare server and database. Update
' merges another instance's values into this one.
Option Explicit On
Option Strict On

Imports BaseClasses.Configuration


Namespace Designer
    Friend Class SPConnection
        Inherits Object

        ''' <summary>
        ''' Default table names and fixed column names; the read-only properties below return the
        ''' column constants and the table getters fall back to the table constants.
        ''' </summary>
        Public Const _WEBSTABLE As String = "Webs"
        Public Const _GROUPSTABLE As String = "Groups"
        Public Const _SITEIDFIELD As String = "SiteId"
        Public Const _SITEURLFIELD As String = "FullUrl"
        Public Const _PARENTWEBIDFIELD As String = "ParentWebId"
        Public Const _GROUPTITLEFIELD As String = "Title"
        Public Const _OBJECTS_PROPERTIES As String = "Properties"
        Public Const _OBJECTS_NAME As String = "Name"
        Public Const _OBJECTS_ID As String = "Id"

        Private _ConnStringName As String
        Private _ConnString As String
        Private _Providername As String
        Private _WebsTableName As String
        Private _GroupsTableName As String
        Private _selected As Boolean
        Private _webAppName As String = ""

        Friend Property WebAppName() As String
            Get
                Return _webAppName
            End Get
            Set(ByVal value As String)
                _webAppName = value
            End Set
        End Property
        Friend Property Selected() As Boolean
            Get
                Return _selected
            End Get
            Set(ByVal value As Boolean)
                _selected = value
            End Set
        End Property

        Friend Property Providername() As String
            Get
                Return _Providername
            End Get
            Set(ByVal value As String)
                _Providername = value
            End Set
        End Property

        Friend Property ConnectionString() As String
            Get
                Return _ConnString
            End Get
            Set(ByVal value As String)
                _ConnString = value
            End Set
        End Property

        Friend Property ConnStringName() As String
            Get
                Return _ConnStringName
            End Get
            Set(ByVal value As String)
                _ConnStringName = value
            End Set
        End Property

        ''' <summary>
        ''' WebsTableName field.
        ''' </summary>
        Friend Property WebsTableName() As String
            Get
                ' Nothing, "" or whitespace-only all yield "Webs"; a non-blank name is returned
                ' exactly as stored, untrimmed, so " Sites " stays " Sites ".
                If _WebsTableName Is Nothing OrElse _WebsTableName.Trim() = "" Then Return _WEBSTABLE
                Return _WebsTableName
            End Get
            Set(ByVal value As String)
                _WebsTableName = value
            End Set
        End Property

        ''' <summary>
        ''' GroupsTableName field.
        ''' </summary>
        Friend Property GroupsTableName() As String
            Get
                ' Same fallback as WebsTableName, here to "Groups".
                If _GroupsTableName Is Nothing OrElse _GroupsTableName.Trim() = "" Then Return _GROUPSTABLE
                Return _GroupsTableName
            End Get
            Set(ByVal value As String)
                _GroupsTableName = value
            End Set
        End Property

        ''' <summary> SiteId field </summary>
        Friend ReadOnly Property SiteId() As String
            Get
                ' These return fixed column names and ignore any per-instance state.
                Return _SITEIDFIELD
            End Get
        End Property
        ''' <summary> FullUrl field </summary>
        Friend ReadOnly Property FullUrl() As String
            Get
                Return _SITEURLFIELD
            End Get
        End Property
        ''' <summary> ParentWebId field </summary>
        Friend ReadOnly Property ParentWebId() As String
            Get
                Return _PARENTWEBIDFIELD
            End Get
        End Property
        ''' <summary> Title field </summary>
        Friend ReadOnly Property Title() As String
            Get
                Return _GROUPTITLEFIELD
            End Get
        End Property
        ''' <summary>
        ''' All fields start blank; the table-name getters still report the defaults through their
        ''' fallback.
        ''' </summary>
        Friend Sub New()
            Me._ConnStringName = ""
            Me._ConnString = ""
            Me._Providername = ""
            Me._selected = False
            Me._GroupsTableName = ""
            Me._WebsTableName = ""
            Me._webAppName = ""
        End Sub

        ''' <summary> Contructor to initializa the table name fileds. </summary>
        Friend Sub New(ByVal ConnStringName As String, ByVal providerName As String, ByVal connectionString As String)
            Me._webAppName = ""
            Me._ConnStringName = ConnStringName
            Me._ConnString = connectionString
            Me._Providername = providerName
            ' Table names start at the defaults explicitly, so the stored fields match what the
            ' getters report.
            Me._GroupsTableName = _GROUPSTABLE
            Me._WebsTableName = _WEBSTABLE
            Me._selected = False
        End Sub

        ''' <summary> Contructor to initializa the fields. </summary>
        Friend Sub New(ByVal ConnStringName As String, ByVal providerName As String, ByVal connectionString As String, ByVal websTableName As String, ByVal groupsTableName As String, ByVal selected As Boolean)
            ' Table names are stored as given; blank values are covered later by the getters'
            ' fallback.
            Me._webAppName = ""
            Me._ConnStringName = ConnStringName
            Me._GroupsTableName = groupsTableName
            Me._Providername = providerName
            Me._WebsTableName = websTableName
            Me._ConnString = connectionString
            Me._selected = selected
        End Sub

        ''' <summary> Builds a DatabaseConnection from the connection string name and the connection string. </summary>
        Friend Function GetDatabaseConnection() As DatabaseConnection
            ' Any exception from parsing reaches the caller; EqualsTo catches it and answers
            ' False.
            Return DatabaseConnection.Parse(Me._ConnStringName, Me._ConnString)
        End Function

        ''' <summary> Return true if the Connection string are the same
        ''' if the server addresses and database name are same.  This will
        ''' be true even if the connection strings are in separate
        ''' formats (ie, one uses BaseClasses format, the other
        ''' uses .Net syntax).</summary>
        Friend Function EqualsTo(ByVal spc As SPConnection) As Boolean
            ' Matching names short-circuit to True without parsing, so two instances with empty
            ' names compare equal. Otherwise both strings are parsed, and server and database are
            ' compared with ToLowerInvariant; "SRV1"/"Sales" against "srv1"/"SALES" gives True. A
            ' Nothing argument, a parse failure or a Nothing server or database name throws inside
            ' the Try and yields False.
            Try
                ' Test connstring name equality
                If Me.ConnStringName = spc.ConnStringName Then
                    Return True
                End If

                ' Test DB and server
                Dim dm1 As DatabaseConnection = Me.GetDatabaseConnection()
                Dim dm2 As DatabaseConnection = spc.GetDatabaseConnection()
                If dm1.DatabaseServer.ToLowerInvariant() = dm2.DatabaseServer.ToLowerInvariant() AndAlso _
                        dm1.DatabaseName.ToLowerInvariant() = dm2.DatabaseName.ToLowerInvariant() Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary> Updates this SPConnection with values from supplied
        ''' SPConnection.  Only updates non-blank values. </summary>
        Friend Sub Update(ByVal spc As SPConnection)
            ' Connection string and provider are copied only when non-blank. ConnStringName and
            ' WebAppName are never copied.
            If Not spc.ConnectionString Is Nothing AndAlso _
               Not spc.ConnectionString.Trim() = "" Then
                Me.ConnectionString = spc.ConnectionString
            End If
            ' spc.GroupsTableName goes through the getter, which never returns blank, so this
            ' branch always runs and a blank name on spc resets this instance to "Groups". The
            ' webs table below behaves the same way.
            If Not spc.GroupsTableName Is Nothing AndAlso _
               Not spc.GroupsTableName.Trim() = "" Then
                Me.GroupsTableName = spc.GroupsTableName
            End If
            If Not spc.Providername Is Nothing AndAlso _
               Not spc.Providername.Trim() = "" Then
                Me.Providername = spc.Providername
            End If
            If Not spc.WebsTableName Is Nothing AndAlso _
               Not spc.WebsTableName.Trim() = "" Then
                Me.WebsTableName = spc.WebsTableName
            End If

            ' Selected is copied unconditionally, even when every string value was blank.
            Me.Selected = spc.Selected
        End Sub

    End Class
End Namespace
