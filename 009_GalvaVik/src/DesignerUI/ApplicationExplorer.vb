' Keeps the state of a navigator control that shows the application as a tree of ExplorerTreeNode
' items. It holds layer captions and an offline suffix, switches for automatic scanning, saving,
' building, opening files and showing errors, the web application folder and project file, and one
' reference per well-known node. TreeNodeDisplaySort carries a node's display text, path, icon key
' and role flags and is ordered through IComparable. TreeImage names the icon set.
Option Strict On
Option Explicit On

Namespace DesignerUI
Partial Friend Class ApplicationExplorer
    Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator


#Region "variables"


    ''' <summary>
    ''' Takes no arguments and returns nothing, so any parameterless Sub can be wrapped in it and
    ''' passed to calls that accept a Delegate.
    ''' </summary>
    Public Delegate Sub UpdateTreeCallback()

    Friend Const PresentationLayerName As String = "Presentation Layer (Pages)"
    Friend Const BusinessLayerName As String = "Business Layer"
    Friend Const DataAccessLayerName As String = "Data Access Layer"
    ''' <summary>
    ''' Starts with a space so it reads as a suffix: DataAccessLayerName &amp; OfflineText gives
    ''' "Data Access Layer - OFFLINE".
    ''' </summary>
    Friend Const OfflineText As String = " - OFFLINE"

    Friend autoScan As Boolean
    Friend autoSaveFiles As Boolean
    Friend autoBuild As Boolean
    Friend autoOpenFiles As Boolean
    Friend autoShowErrors As Boolean
    Friend autoSaveApplication As Boolean

    Friend webAppDir As String
    Friend vbProjectFile As String

    Friend presentationTreeNode As ExplorerTreeNode
    Friend businessTreeNode As ExplorerTreeNode
    Friend baseBusinessTreeNode As ExplorerTreeNode
    Friend dataAccessTreeNode As ExplorerTreeNode
    Friend aspxTreeNode As ExplorerTreeNode
    Friend basePageTreeNode As ExplorerTreeNode
    Friend printRecordPageTreeNode As ExplorerTreeNode
    Friend baseRecordControlTreeNode As ExplorerTreeNode
    Friend baseTableControlTreeNode As ExplorerTreeNode
    Friend emailRecordPageTreeNode As ExplorerTreeNode
    Friend browsePageTreeNode As ExplorerTreeNode
    Friend dataAccessPageTreeNode As ExplorerTreeNode
    Friend appCodeTreeNode As ExplorerTreeNode

    ''' <summary>
    ''' Shared, so every ApplicationExplorer instance sees one value, whereas updatingTreeSelection
    ''' belongs to each instance.
    ''' </summary>
    Friend Shared synchronizing As Boolean
    Friend updatingTreeSelection As Boolean

    Partial Private Class TreeNodeDisplaySort
        Implements IComparable
        Friend displayName As String
        Friend text As String
        Friend path As String
        Friend imageKey As String

        Friend isPrimaryNode As Boolean
        Friend isLinkedChild As Boolean
        Friend isRedundantNode As Boolean
        Friend isBindingNode As Boolean
        Friend isSilent As Boolean
    End Class

#End Region

    Friend selectASPXFileTypeTreeNode As System.Windows.Forms.TreeNode

#Region "Custom Component Tree Icons"
    ''' <summary>
    ''' Members take implicit values from 0 in declared order: myapp_gif is 0, master_gif is 32 and
    ''' databaseField_gif is 33. Inserting a member shifts every later value.
    ''' </summary>
    Friend Enum TreeImage
        myapp_gif
        html_gif
        database_gif
        application_gif
        documentation_gif
        folder_gif
        folder_aspx_gif
        folder_vb_gif
        folder_cs_gif
        folder_sql_gif
        mydoc_gif
        aspx_gif
        aspx_vb_gif
        aspx_start_gif
        sp_top_mp_gif
        ascx_gif
        ascx_vb_gif
        vb_gif
        cs_gif
        sql_gif
        image_gif
        config_gif
        css_gif
        blank_gif
        table_normal_gif
        table_unlinked_gif
        view_normal_gif
        view_unlinked_gif
        queries_gif
        report_gif
        word_gif
        sitemap_gif
        master_gif

        databaseField_gif
    End Enum
#End Region
    Friend updateDBTree As Boolean
    Friend updateCodeTree As Boolean


    Friend webPageNode As ExplorerTreeNode
    Friend treeHandle As Boolean
    Friend rightClickable As Boolean
    Friend pageClickable As Boolean
    Friend pendingTreeRefresh As Boolean

    Friend lastKeyedNode As System.Windows.Forms.TreeNode

End Class
End Namespace
