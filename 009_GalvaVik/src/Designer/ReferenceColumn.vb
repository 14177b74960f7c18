' Holds a column's name, type and size as strings. It turns them into either a listing line or a
' line of Visual Basic source that adds the column to a list named colList. Match checks a schema
' column definition against the stored name and type.
Namespace Designer
    Friend Class ReferenceColumn
        Private _colName As String = ""
        Private _colType As String = ""
        Private _colSize As String = ""

        Friend Sub New(ByVal name As String)
            Me.ColumnName = name
        End Sub

        Friend Sub New(ByVal name As String, ByVal type As String, ByVal size As String)
            Me.ColumnName = name
            Me.ColumnType = type
            Me.ColumnSize = size
        End Sub

        Friend Property ColumnName() As String
            Get
                Return _colName
            End Get
            Set(ByVal Value As String)
                _colName = Value
            End Set
        End Property

        Friend Property ColumnType() As String
            Get
                Return _colType
            End Get
            Set(ByVal Value As String)
                _colType = Value
            End Set
        End Property

        Friend Property ColumnSize() As String
            Get
                Return _colSize
            End Get
            Set(ByVal Value As String)
                _colSize = Value
            End Set
        End Property

        ''' <summary>
        ''' Example: name 'Id', type 'int' and size '4' give four spaces, then 'Column "Id" , "int"
        ''' , "4"', then a CR LF.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim result As String = "    Column """ & Me.ColumnName & """"
            result += " , """ & Me.ColumnType & """"
            result += " , """ & Me.ColumnSize & """" & vbCrLf

            Return result
        End Function

        ''' <summary>
        ''' The emitted line calls the three-argument constructor, so the size survives a round trip
        ''' through the generated code.
        ''' </summary>
        Public Function ToCode() As String
            Dim result As String = "    colList.Add(New ReferenceColumn(""" & Me.ColumnName & """"
            result += " , """ & Me.ColumnType & """"
            result += " , """ & Me.ColumnSize & """))" & vbCrLf

            Return result
        End Function

        ''' <summary>
        ''' Size is not compared, so columns that differ only in size still match; the name is
        ''' checked against DisplayName.
        ''' </summary>
        Friend Function Match(ByVal colDef As SchemaManagement.ColumnDefinition) As Boolean
            If Me.ColumnName <> colDef.DisplayName Then Return False
            If Me.ColumnType <> colDef.DatabaseType Then Return False

            Return True
        End Function

    End Class
End Namespace
