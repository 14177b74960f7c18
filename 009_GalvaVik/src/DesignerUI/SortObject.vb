' Carries one sort or display choice as a table name and field name, plus two flags: whether the
' field is a hyperlink and whether it is an ordering sort. The values are stored unchecked.
Namespace DesignerUI
Friend Class SortObject
    Private _tableName As String
    Private _fieldName As String
    Private _isOrderSort As Boolean
    Private _isHyperlink As Boolean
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
    Friend Property IsOrderSort() As Boolean
        Get
            Return _isOrderSort
        End Get
        Set(ByVal Value As Boolean)
            _isOrderSort = Value
        End Set
    End Property
    Friend Property IsHyperlink() As Boolean
        Get
            Return _isHyperlink
        End Get
        Set(ByVal Value As Boolean)
            _isHyperlink = Value
        End Set
    End Property
    ''' <summary>
    ''' isOrderSort defaults to False. Me is required on that assignment because VB names ignore
    ''' case, so without it the parameter would be assigned to itself and the property would stay
    ''' False.
    ''' </summary>
    Friend Sub New(ByVal tName As String, ByVal fName As String, ByVal isHlink As Boolean, Optional ByVal isOrderSort As Boolean = False)
        TableName = tName
        FieldName = fName
        IsHyperlink = isHlink
        Me.IsOrderSort = isOrderSort
    End Sub
End Class
End Namespace
