' Holds constant captions for the designer's layers and an enum of button operations, grouped in
' EnumsLocal. It also defines CodeTelescope, which pairs fixed folder paths with per-instance
' state: a root path, settings, a tree control and one lens field per layer.
Option Explicit On
Option Strict On

Namespace DesignerUI

''' <summary>
''' Nested types are reached through the class, e.g. EnumsLocal.ButtonOperations. NodeTypes,
''' TelescopeLevels and TelescopeTreeNode stand in TelescopeShared.
''' </summary>
Friend Class EnumsLocal

    ' Layer names
    Friend Const PresentationLayerText As String = "Presentation Layer"
    Friend Const BusinessLayerText As String = "Business Layer"
    Friend Const DataAccessLayerText As String = "Data Access Layer"
    Friend Const StoredProceduresText As String = "Stored Procedures"
    ''' <summary>
    ''' This caption is a separate string from StoredProceduresText, so an equality test against
    ''' that one won't match this caption.
    ''' </summary>
    Friend Const StoredProceduresEnterpriseText As String = "Stored Procedures (Enterprise only)"

    ''' <summary>
    ''' Members have no explicit values, so they take 0 to 15 in declaration order. Inserting a
    ''' member shifts every later value, which matters wherever the values are kept as integers.
    ''' </summary>
    Friend Enum ButtonOperations
        Save
        Delete
        Add
        Search
        Redirect
        Custom
        Export
        PDF
        Word
        Excel
        Import
        Reset
        Refresh
        Signout
        ExpandCollapseRow
        UpdatePanels
    End Enum

End Class

    Friend Class CodeTelescope
        ''' <summary>
        ''' Each folder starts and ends with a backslash. Joining one to a root with no trailing
        ''' separator, e.g. "C:\App" plus HtmlFolder, gives "C:\App\DesignerUI\CodeTelescope\Html\".
        ''' A root ending in a backslash would double it.
        ''' </summary>
        Friend Const HtmlFolder As String = "\DesignerUI\CodeTelescope\Html\"
        Friend Const ImagesFolder As String = "\DesignerUI\CodeTelescope\Images\"
        Friend Const XmlFolder As String = "\DesignerUI\CodeTelescope\XML\"
        Friend Const TelescopeFolder As String = "\DesignerUI\CodeTelescope\"
        Friend rootPath As String
        Friend config As GalvaVik.Designer.DesignerSettings
        Friend htmlPath As String
        Friend xmlPath As String
        Friend tree As codeTelescopeUserControl
        Friend presentationLayer As PresentationLayerLense
        Friend businessLayer As BusinessLayerLense
        Friend dataAccessLayer As DatabaseLayerLense
        Friend storedProceduresLayer As StoredProcedureLayerLense
    End Class

End Namespace
