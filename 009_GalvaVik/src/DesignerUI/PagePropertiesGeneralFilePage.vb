Imports System.Windows.Forms
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Generators


Namespace DesignerUI
Friend Class PagePropertiesGeneralFilePage
    Inherits System.Windows.Forms.UserControl

    Private _selectedTreeNode As DesignerTreeNode
    Private _fileName As String

    Friend Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal Value As String)
            _fileName = Value
        End Set
    End Property

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        RefreshContents()
    End Sub

    Friend Sub RefreshContents()
        Dim objMainForm As MainForm = MainForm.Instance
        Me._selectedTreeNode = CType(objMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
        If (IsNothing(FileName)) Then
            Me.tbxFile.Text = "<none>"
            Me.tbxCreatedDate.Text = "<none>"
            Me.tbxModifiedDate.Text = "<none>"
            Me.tbxType.Text = "<none>"
            Exit Sub
        End If

        Dim strFile As String = Me.FileName
        Dim objFileInfo As New FileInfo(strFile)

        Me.tbxFile.Text = strFile
        ' Date and time are joined with one space, in the current culture's short formats.
        Me.tbxCreatedDate.Text = objFileInfo.CreationTime.ToShortDateString + " " + objFileInfo.CreationTime.ToShortTimeString
        Me.tbxModifiedDate.Text = objFileInfo.LastWriteTime.ToShortDateString + " " + objFileInfo.LastWriteTime.ToShortTimeString

        Dim strFileType As String
        ' The type comes from the tree node selected at refresh time, not from FileName.
        strFileType = PagePropertiesPageUtils.GetFileTypeForFile(Me._selectedTreeNode)
        Me.tbxType.Text = strFileType
    End Sub


End Class
End Namespace
