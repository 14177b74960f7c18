' Lazily creates a single shared holder of a DAO database engine, reached through Instance, with a
' private constructor so no other code can build one. If creating the engine throws, Instance
' returns Nothing and tries again on the next read.
Imports Dao = Microsoft.Office.Interop.Access.Dao

Namespace Designer.SchemaManagement
    Class DBEngineManager

        Private Sub New()
            _dbe = New Dao.DBEngineClass
        End Sub

        Friend Shared ReadOnly Property Instance() As DBEngineManager
            Get
                If IsNothing(_instance) Then
                    Try
                        _instance = New DBEngineManager
                    Catch
                        _instance = Nothing
                    End Try
                End If
                Return _instance
            End Get
        End Property

        Friend Function GetDBEngine() As Dao.DBEngine
            Return _dbe
        End Function

        Private Shared _instance As DBEngineManager = Nothing
        Private Shared _dbe As Dao.DBEngine = Nothing

    End Class
End Namespace
