' Holds a dialog's state around one property dependency: its table name, page names and join list.
' It also keeps loading and changed flags, a shared default instance and helper, and Win32
' close-command values.
Namespace DesignerUI
Friend Class dlgPreviewDependencies

    Friend m_isLoading As Boolean
    Shared m_helper As UIHelper
    Friend m_dependency As PropertyDependencies.Dependency
    Friend m_tableName As String
    Friend m_pages As System.Collections.Generic.List(Of String)
    Friend m_joins As GalvaVik.Designer.Cdf.Generated.JoinsListType
    Friend m_hasChanges As Boolean

    Shared m_defaultInstance As dlgPreviewDependencies

    Friend Const WM_SYSCOMMAND As Integer = 274
    Friend Const SC_CLOSE As Integer = 61536

End Class
End Namespace
