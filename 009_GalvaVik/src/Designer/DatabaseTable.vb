' Holds one table reference made of server, server display name, database, table alias, table name
' and table type, plus a calculation setting and a field alias/name pair. The constructor fills
' the six identifying values from its arguments and gives the other three fixed starting values.
' Every property is a plain get/set over its backing field with no checks, so Nothing or empty
' values pass through unchanged and any value can be changed after construction.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition

Namespace Designer
    Class DatabaseTable
        Private _DatabaseServer As String
        Friend Property DatabaseServer() As String
            Get
                Return _DatabaseServer
            End Get
            Set(ByVal value As String)
                _DatabaseServer = value
            End Set
        End Property

        ''' <summary>
        ''' Stored apart from DatabaseServer and never derived from it, so a caller that changes one
        ''' must update the other itself if they should agree.
        ''' </summary>
        Private _DatabaseServerDisplayName As String
        Friend Property DatabaseServerDisplayName() As String
            Get
                Return _DatabaseServerDisplayName
            End Get
            Set(ByVal value As String)
                _DatabaseServerDisplayName = value
            End Set
        End Property

        Private _DatabaseName As String
        Friend Property DatabaseName() As String
            Get
                Return _DatabaseName
            End Get
            Set(ByVal value As String)
                _DatabaseName = value
            End Set
        End Property

        Private _TableAlias As String
        Friend Property TableAlias() As String
            Get
                Return _TableAlias
            End Get
            Set(ByVal value As String)
                _TableAlias = value
            End Set
        End Property

        Private _TableName As String
        Friend Property TableName() As String
            Get
                Return _TableName
            End Get
            Set(ByVal value As String)
                _TableName = value
            End Set
        End Property

        Private _Type As TABLETYPES
        Friend Property Type() As TABLETYPES
            Get
                Return _Type
            End Get
            Set(ByVal value As TABLETYPES)
                _Type = value
            End Set
        End Property

        ''' <summary>
        ''' Not a constructor argument: it starts as SQLOperationType.None and changes only through
        ''' this setter.
        ''' </summary>
        Private _Calculation As Generated.SQLOperationType
        Friend Property Calculation() As Generated.SQLOperationType
            Get
                Return _Calculation
            End Get
            Set(ByVal value As Generated.SQLOperationType)
                _Calculation = value
            End Set
        End Property

        ''' <summary>
        ''' FieldAlias and FieldName start as empty strings rather than Nothing, so reading them
        ''' before a caller sets them yields "".
        ''' </summary>
        Private _FieldAlias As String
        Friend Property FieldAlias() As String
            Get
                Return _FieldAlias
            End Get
            Set(ByVal value As String)
                _FieldAlias = value
            End Set
        End Property

        Private _FieldName As String
        Friend Property FieldName() As String
            Get
                Return _FieldName
            End Get
            Set(ByVal value As String)
                _FieldName = value
            End Set
        End Property

        ''' <summary>
        ''' Each argument goes through its property setter, which stores it as given.
        ''' </summary>
        Friend Sub New(ByVal databaseServerValue As String, ByVal databaseServerDisplayNameValue As String, _
                       ByVal databaseNameValue As String, ByVal tableAliasValue As String, _
                       ByVal tableNameValue As String, ByVal typeValue As TABLETYPES)
            DatabaseServer = databaseServerValue
            DatabaseServerDisplayName = databaseServerDisplayNameValue
            DatabaseName = databaseNameValue
            TableAlias = tableAliasValue
            TableName = tableNameValue
            Type = typeValue
            ' These three are set here rather than taken as arguments, so every new instance
            ' starts with no calculation and no field.
            Calculation = Generated.SQLOperationType.None
            FieldAlias = ""
            FieldName = ""
        End Sub
    End Class
End Namespace
