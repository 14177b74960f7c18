' Caches generated data-access class names per table, so each name is built only once from the
' generated namespace prefix and NamingPolicy. Record class names are built fresh on every call.
' An empty table name yields an empty string from both functions.
Imports GalvaVik.Designer
Imports BaseClasses.Configuration

Namespace DesignerUI
    Class TableAccessInfo
        Private _tablesInfo As Hashtable

        Friend Sub New()
            _tablesInfo = New Hashtable
        End Sub

        Friend Function GetTableAccessClassName(ByVal tableName As String, _
            ByVal connection As DatabaseConnection) As String
            If tableName <> "" Then
                ' Generate TableAccessClassName
                If _tablesInfo.ContainsKey(tableName) AndAlso _
                    Not IsNothing(_tablesInfo.Item(tableName)) Then

                    ' A cache hit ignores connection, so a table name keeps the class name from
                    ' its first lookup whatever connection later calls pass.
                    Return CType(_tablesInfo.Item(tableName), String)
                Else
                    If _tablesInfo.ContainsKey(tableName) Then
                        ' Hashtable.Add throws on an existing key, so an entry holding Nothing is
                        ' removed first.
                        _tablesInfo.Remove(tableName)
                    End If

                    Dim tableAccessClassName As String =
                        ApplicationFunctions.GetGeneratedDataAccessNameSpace() & _
                          NamingPolicy.GetTableAccessClassName(tableName, connection, False)
                    _tablesInfo.Add(tableName, tableAccessClassName)

                    Return tableAccessClassName
                End If
            End If
            Return ""
        End Function

        Friend Function GetRecordClassName(ByVal tableName As String) As String
            If tableName <> "" Then
                Return ApplicationFunctions.GetGeneratedDataAccessNameSpace() & _
                  NamingPolicy.GetRecordClassName(tableName)
            Else
                Return ""
            End If
        End Function
    End Class
End Namespace
