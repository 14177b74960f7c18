' Carries one filter choice as a table name, a field name and a FilterInfo.FilterFormatType. The
' values are stored as given, with no checks on empty or Nothing names.
Namespace DesignerUI
Friend Class FilterObject
    Private _tableName As String
    Private _fieldName As String
    Private _formatType As PageBuilder.FilterInfo.FilterFormatType
    Friend Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(ByVal Value As String)
            _tableName = Value
        End Set
    End Property
    Friend Property FieldName() As String
        Get
            Return _fieldName
        End Get
        Set(ByVal Value As String)
            _fieldName = Value
        End Set
    End Property
    Friend Property FormatType() As PageBuilder.FilterInfo.FilterFormatType
        Get
            Return _formatType
        End Get
        Set(ByVal Value As PageBuilder.FilterInfo.FilterFormatType)
            _formatType = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor assigns through the properties, so any logic later added to a setter also
    ''' applies at construction.
    ''' </summary>
    Friend Sub New(ByVal tName As String, ByVal fName As String, _
                    ByVal fmt As PageBuilder.FilterInfo.FilterFormatType)
        TableName = tName
        FieldName = fName
        FormatType = fmt
    End Sub
End Class
End Namespace
