' Declares only a shared UI helper, one for all instances of the dialog.
Namespace DesignerUI
Friend Class dlgRelatedPages

    Shared m_helper As UIHelper
End Class
End Namespace
