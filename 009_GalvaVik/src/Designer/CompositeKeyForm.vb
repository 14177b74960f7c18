' Fields of a Windows Forms dialog; selectedFieldName and designerContext are Shared, so every
' instance of the form sees the same two values.
Namespace Designer
Partial Class CompositeKeyForm
    Inherits System.Windows.Forms.Form

    Friend Shared selectedFieldName As String
    Friend Shared designerContext As GalvaVik.DesignerUI.X
    Friend databaseConnections() As BaseClasses.Configuration.DatabaseConnection

#Region " Member variables "
    Friend tableName As String
    Friend isInitializing As Boolean
#End Region
End Class
End Namespace
