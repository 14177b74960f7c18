' Holds a table name and a field name together as a mutable pair. The constructor stores both
' through the properties. Each property reads and writes a Friend backing field, so code in the
' assembly can also set the fields directly.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Namespace DesignerUI
    Friend Class ColumnPair
        ''' <summary>
        ''' Arguments are stored as given; Nothing or empty names are accepted without checks.
        ''' </summary>
        Friend Sub New(ByVal tName As String, ByVal fName As String)
            Me.TableName = tName
            Me.FieldName = fName
        End Sub
        Friend Property TableName() As String
            Get
                Return TableNameValue
            End Get
            Set(ByVal Value As String)
                TableNameValue = Value
            End Set
        End Property
        Friend TableNameValue As String

        Friend Property FieldName() As String
            Get
                Return FieldNameValue
            End Get
            Set(ByVal Value As String)
                FieldNameValue = Value
            End Set
        End Property
        Friend FieldNameValue As String


    End Class
End Namespace
