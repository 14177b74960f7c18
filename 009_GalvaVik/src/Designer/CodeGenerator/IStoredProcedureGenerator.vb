' Contract for building stored procedure text, with each member returning a String: a drop script
' for a named procedure, a header, a GetChecksum procedure, and nine operation procedures whose
' Boolean argument asks for the signature only. It has no access modifier, so it is Friend to its
' assembly.
Option Explicit
Option Strict

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Logging
Imports BaseClasses.Data
Imports BaseClasses

Namespace Designer.CodeGenerator
Interface IStoredProcedureGenerator

#Region "Public Method"

    Function GenerateDrop(ByVal procName As String) As String
    Function GenerateHeader() As String
    Function GenerateAdd(ByVal signatureOnly As Boolean) As String
    Function GenerateUpdate(ByVal signatureOnly As Boolean) As String
    Function GenerateGet(ByVal signatureOnly As Boolean) As String
    Function GenerateGetList(ByVal signatureOnly As Boolean) As String
    Function GenerateDelete(ByVal signatureOnly As Boolean) As String
    Function GenerateDeleteList(ByVal signatureOnly As Boolean) As String
    Function GenerateDrillDown(ByVal signatureOnly As Boolean) As String
    Function GenerateGetStats(ByVal signatureOnly As Boolean) As String
    Function GenerateExport(ByVal signatureOnly As Boolean) As String
    Function GenerateGetChecksum() As String

#End Region

End Interface
End Namespace
