' Stand-in for Microsoft.Office.Interop.Access.Dao.DBEngine and DBEngineClass, the DAO database engine. The
' designer only creates one engine and holds it (DBEngineManager) and calls no member of it; Access
' databases are not opened on this machine.
Namespace Microsoft.Office.Interop.Access.Dao

    Public Interface DBEngine
    End Interface

    Public Class DBEngineClass
        Implements DBEngine
    End Class

End Namespace
