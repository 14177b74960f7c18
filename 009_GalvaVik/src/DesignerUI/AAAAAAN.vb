' Describes one tree entry by a name, a kind, a status and a full path string. The name property
' reads and writes g_name, and the kind and status come from the two nested enums. No code here
' assigns these fields, so callers set them after construction.
Imports System.Windows.Forms
Namespace DesignerUI
Friend Class AAAAAAN
    Inherits AAAAAAM

    ''' <summary>
    ''' Passes values straight through to g_name without checks, so Nothing or an empty string is
    ''' stored as given.
    ''' </summary>
    Friend Property name() As String
        Get
            Return g_name
        End Get
        Set(ByVal Value As String)
            g_name = Value
        End Set
    End Property

#Region "Collection of member attributes"
    Friend g_type As TreeNodeType


    Friend g_status As TreeNodeStatusType
    Friend g_full_path As String

    ''' <summary>
    ''' A TreeNodeType field defaults to zero, so g_type reads ApplicationDocumentation until it is
    ''' assigned.
    ''' </summary>
    Friend Enum TreeNodeType
        ApplicationDocumentation
        Ascx
        Aspx
        BaseClassesDocumentation
        Config
        CSharpClass
        CSharpCodeBehind
        DatabaseConnection
        DatabaseQuery
        DatabaseTable
        DatabaseField
        DatabaseView
        Folder
        Generic
        Html
        Image
        Master

        Sql
        StyleSheet
        VisualBasicClass
        VisualBasicCodeBehind
        Report
        Word
        Sitemap
    End Enum
    ''' <summary>
    ''' Likewise, g_status starts as Active, the zero member.
    ''' </summary>
    Friend Enum TreeNodeStatusType
        Active
        Inactive
        Outdated
    End Enum
#End Region

End Class
End Namespace
