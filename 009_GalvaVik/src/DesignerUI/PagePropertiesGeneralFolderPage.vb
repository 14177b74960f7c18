' Shows the path, creation time and last-write time of the folder whose path is stored in the Tag
' of the tree node selected in the main form. The constructor runs RefreshContents once, so a node
' must already be selected then.
Imports System.Windows.Forms
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Generators


Namespace DesignerUI
Friend Class PagePropertiesGeneralFolderPage
    Inherits System.Windows.Forms.UserControl

    Private _selectedTreeNode As DesignerTreeNode

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        RefreshContents()
    End Sub

    Friend Sub RefreshContents()
        Dim objMainForm As MainForm = MainForm.Instance
        ' The selection is read again on each refresh, so the page follows the tree's current
        ' node.
        Me._selectedTreeNode = CType(objMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

        ' The Tag is turned into the path string that feeds DirectoryInfo and the directory box.
        Dim strDirectory As String = CStr(Me._selectedTreeNode.Tag)
        Dim objDirectoryInfo As DirectoryInfo

        objDirectoryInfo = New DirectoryInfo(strDirectory)

        Me.tbxDirectory.Text = strDirectory
        Me.tbxCreatedDate.Text = objDirectoryInfo.CreationTime.ToShortDateString + " " + objDirectoryInfo.CreationTime.ToShortTimeString
        Me.tbxModifiedDate.Text = objDirectoryInfo.LastWriteTime.ToShortDateString + " " + objDirectoryInfo.LastWriteTime.ToShortTimeString
    End Sub


End Class
End Namespace
