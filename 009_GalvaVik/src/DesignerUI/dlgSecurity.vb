' Holds a loading flag per instance and one helper shared by all instances.
Namespace DesignerUI
Friend Class dlgSecurity

    Friend m_isLoading As Boolean
    Shared m_helper As UIHelper
End Class
End Namespace
