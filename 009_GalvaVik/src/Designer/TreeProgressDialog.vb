' Fields, delegates and native structures for a tree progress dialog derived from Al. It holds a
' source and a target TreeView, node and error tables, and running, cancelled and error flags. The
' delegate types let tree edits be passed to Control.Invoke. The TVM and TVIF constants, with
' TVITEM and TVHITTESTINFO, follow the Win32 tree-view message interface.
Imports System.Runtime.Remoting.Contexts

Namespace Designer
''' <summary>
''' The remoting-context SynchronizationAttribute serializes calls into the object only when the
''' class is context-bound.
''' </summary>
<Synchronization()> _
Class TreeProgressDialog
    Inherits Al

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox

    Friend Delegate Sub InsertNodeDelegate(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal index As Integer, ByVal nodeToBeInserted As System.Windows.Forms.TreeNode)

#Region " Members "
    Friend isRunning As Boolean
    Friend currentItem As GalvaVik.Designer.W.x
    Friend nodeTable As System.Collections.Hashtable
    Friend errorTable As System.Collections.Hashtable
    Friend sourceTree As System.Windows.Forms.TreeView
    Friend targetTree As System.Windows.Forms.TreeView
    Friend isCancelled As Boolean
    Friend hasErrors As Boolean

    ''' <summary>
    ''' Tree-view message ids are offsets from TV_FIRST: &amp;H1109 is &amp;H1100 + 9, &amp;H110C is
    ''' + 12, &amp;H110D is + 13 and &amp;H1111 is + 17.
    ''' </summary>
    Friend Const TV_FIRST As Integer = &H1100
    Friend Const TVM_SETIMAGELIST As Integer = &H1109
    Friend Const TVM_GETITEM As Integer = &H110C
    Friend Const TVM_SETITEM As Integer = &H110D
    Friend Const TVM_HITTEST As Integer = &H1111
    Friend Const TVSIL_STATE As Integer = &H2
    Friend Const TVIF_STATE As Integer = &H8
    Friend Const TVIF_HANDLE As Integer = &H10

    ''' <summary>
    ''' The state image index sits in bits 12 to 15 of TVITEM.state, so index n is stored as n
    ''' shifted left 12; for example, 2 is stored as &amp;H2000.
    ''' </summary>
    Friend Const TVIS_STATEIMAGEMASK As Integer = &HF000

    Friend Const TVHT_ONITEMSTATEICON As Integer = &H40

#End Region

#Region "Private data structures "
    Private Delegate Sub HideCheckBoxDelegate(ByVal node As System.Windows.Forms.TreeNode, ByVal tree As System.Windows.Forms.TreeView, ByVal hideCheckBox As Boolean)

    Friend Delegate Sub NodeActionDelegate(ByVal treeview As System.Windows.Forms.TreeView, ByVal node As System.Windows.Forms.TreeNode)

    ''' <summary>
    ''' Fields follow the Win32 TVITEM order. VB structures are laid out sequentially by default,
    ''' which keeps that order when the structure is marshalled.
    ''' </summary>
    Private Structure TVITEM
        Friend mask As Integer
        Friend hItem As System.IntPtr
        Friend state As Integer
        Friend stateMask As Integer
        Friend pszText As Integer
        Friend cchTextMax As Integer
        Friend iImage As Integer
        Friend iSelectedImage As Integer
        Friend cChildren As Integer
        Friend lParam As Integer
    End Structure

    Private Structure POINTAPI
        Friend x As Integer
        Friend y As Integer
    End Structure

    ''' <summary>
    ''' pt must stay first to match the native TVHITTESTINFO layout of point, flags, then item
    ''' handle.
    ''' </summary>
    Private Structure TVHITTESTINFO
        Private pt As POINTAPI
        Friend flags As Integer
        Friend hItem As System.IntPtr
    End Structure

#End Region

End Class
End Namespace
