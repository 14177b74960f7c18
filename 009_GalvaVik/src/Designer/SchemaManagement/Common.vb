' Keeps one SchemaManager in session state under a fixed key. SchemaMgr creates and stores it on
' first use, SchemaMgrLoaded checks for it without creating one, and UnloadSchemaManager disposes
' it and clears the entry.
Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports GalvaVik.DataSourceCollection
Imports GalvaVik.DBCollection
Imports GalvaVik.AssemblyCollection
Imports GalvaVik.Designer
Imports BaseClasses.Utils
Imports Microsoft.Office.Interop.Access.Dao

Namespace Designer.SchemaManagement
    Friend Class Common

#Region "Session Variables (stored in DB)"

        Private Shared Function AppVariableName() As String
            Return "SCHEMA_MANAGER"
        End Function

        ''' <summary>
        ''' Lazily creates the manager, so every read returns the same stored instance until it is
        ''' unloaded.
        ''' </summary>
        Public Shared ReadOnly Property SchemaMgr() As SchemaManager
            Get
                Dim s As SchemaManager = CType(SessionState.Item(AppVariableName), SchemaManager)
                If IsNothing(s) Then
                    s = New SchemaManager()
                    SessionState.Item(AppVariableName) = s
                End If
                Return s
            End Get
        End Property

        Public Shared ReadOnly Property SchemaMgrLoaded() As Boolean
            Get
                Dim s As SchemaManager = CType(SessionState.Item(AppVariableName), SchemaManager)
                Return Not IsNothing(s)
            End Get
        End Property

        ''' <summary>
        ''' Disposes the stored manager if there is one, then clears the key, so the next SchemaMgr
        ''' read builds a new one.
        ''' </summary>
        Friend Shared Function UnloadSchemaManager() As SchemaManager
            Dim s As SchemaManager = CType(SessionState.Item(AppVariableName), SchemaManager)
            If s IsNot Nothing Then
                s.Dispose()
            End If
            SessionState.Item(AppVariableName) = Nothing
        End Function

#End Region

    End Class

End Namespace
