' Pairs a table name with a field name, both set at construction and changeable afterwards.
Namespace DesignerUI
Class TotalsObject

    Private _tableName As String
    Private _fieldName As String

    Friend Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(ByVal value As String)
            _tableName = value
        End Set
    End Property

    Friend Property FieldName() As String
        Get
            Return _fieldName
        End Get
        Set(ByVal value As String)
            _fieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Any strings are accepted, including Nothing, because the setters store values unchecked.
    ''' </summary>
    Friend Sub New(ByVal tName As String, ByVal fName As String)
        TableName = tName
        FieldName = fName
    End Sub

End Class
End Namespace
