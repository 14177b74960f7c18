' Shows the file-related properties of the page selected in the designer tree, stacking three
' captioned sections: generated application files, the layout file and the properties file. The
' constructor builds the child pages and their headers in code, then fills them at once.
' RefreshContents reads the main form's current tree node and uses its Tag as the page ID. From
' that ID it gets the layout path and the component-binding path, hands them to the child pages,
' and has each child page refresh itself.
Imports System.IO

Namespace DesignerUI
    Partial Friend Class PagePropertiesGeneralLayoutFilePage
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Holds the node read by the most recent RefreshContents call; it is overwritten on every
        ''' refresh.
        ''' </summary>
        Private _selectedTreeNode As DesignerTreeNode

        Friend WithEvents usrLayoutFileHeader As GalvaVik.DesignerUI.ClippedGroupBox
        Friend WithEvents usrFilePageProperties As GalvaVik.DesignerUI.PagePropertiesGeneralFilePage
        Friend WithEvents usrComponentBindingFileHeader As GalvaVik.DesignerUI.ClippedGroupBox
        Friend WithEvents usrPagePropertiesGeneralLayoutFileComponentBindingFilePage As PagePropertiesGeneralLayoutFileComponentBindingFilePage
        Friend WithEvents usrGeneratedFilesHeader As GalvaVik.DesignerUI.ClippedGroupBox
        Friend WithEvents usrPagePropertiesGeneralLayoutFileGeneratedFilesPage As PagePropertiesGeneralLayoutFileGeneratedFilesPage

        Friend Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call
            LoadItems()
            ' Must follow LoadItems, since RefreshContents writes to the child pages that
            ' LoadItems creates and would hit Nothing references otherwise.
            RefreshContents()
        End Sub

#Region "Helper"

        ''' <summary>
        ''' Every control is docked Top in the same panel, and a later-added Top control is docked
        ''' above earlier ones. Adding them bottom-up therefore shows each header directly above its
        ''' page, and TabIndex 1 to 6 follows that top-down order.
        ''' </summary>
        Private Sub LoadItems()
            usrPagePropertiesGeneralLayoutFileComponentBindingFilePage = New PagePropertiesGeneralLayoutFileComponentBindingFilePage()
            usrPagePropertiesGeneralLayoutFileComponentBindingFilePage.TabIndex = 6
            usrPagePropertiesGeneralLayoutFileComponentBindingFilePage.Dock = System.Windows.Forms.DockStyle.Top
            ' The component-binding page is added first, so it ends up lowest in the panel.
            pnlLayoutFilePageArea.Controls.Add(usrPagePropertiesGeneralLayoutFileComponentBindingFilePage)

            usrComponentBindingFileHeader = New GalvaVik.DesignerUI.ClippedGroupBox
            usrComponentBindingFileHeader.LineText = "Properties File"
            usrComponentBindingFileHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                       Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            usrComponentBindingFileHeader.TabStop = False
            usrComponentBindingFileHeader.TabIndex = 5
            usrComponentBindingFileHeader.Dock = System.Windows.Forms.DockStyle.Top
            pnlLayoutFilePageArea.Controls.Add(usrComponentBindingFileHeader)

            usrFilePageProperties = New PagePropertiesGeneralFilePage()
            usrFilePageProperties.TabIndex = 4
            usrFilePageProperties.Dock = System.Windows.Forms.DockStyle.Top
            pnlLayoutFilePageArea.Controls.Add(usrFilePageProperties)

            usrLayoutFileHeader = New GalvaVik.DesignerUI.ClippedGroupBox
            usrLayoutFileHeader.LineText = "Layout File"
            usrLayoutFileHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            usrLayoutFileHeader.TabStop = False
            usrLayoutFileHeader.TabIndex = 3
            usrLayoutFileHeader.Dock = System.Windows.Forms.DockStyle.Top
            pnlLayoutFilePageArea.Controls.Add(usrLayoutFileHeader)

            usrPagePropertiesGeneralLayoutFileGeneratedFilesPage = New PagePropertiesGeneralLayoutFileGeneratedFilesPage()
            usrPagePropertiesGeneralLayoutFileGeneratedFilesPage.TabIndex = 2
            usrPagePropertiesGeneralLayoutFileGeneratedFilesPage.Dock = System.Windows.Forms.DockStyle.Top
            pnlLayoutFilePageArea.Controls.Add(usrPagePropertiesGeneralLayoutFileGeneratedFilesPage)

            usrGeneratedFilesHeader = New GalvaVik.DesignerUI.ClippedGroupBox
            usrGeneratedFilesHeader.LineText = "Application Files"
            usrGeneratedFilesHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            usrGeneratedFilesHeader.TabStop = False
            usrGeneratedFilesHeader.TabIndex = 1
            usrGeneratedFilesHeader.Dock = System.Windows.Forms.DockStyle.Top
            ' Added last, so this header sits at the very top of the panel.
            pnlLayoutFilePageArea.Controls.Add(usrGeneratedFilesHeader)

        End Sub

        ''' <summary>
        ''' Can be called again after construction to reload all three sections for the node now
        ''' selected in the main form's tree.
        ''' </summary>
        Friend Sub RefreshContents()

            Dim aMainForm As Main.MainForm = Main.MainForm.Instance()
            _selectedTreeNode = aMainForm.objTreeView.CurrentSelectedNode

            ' The node's Tag is taken as the page ID, and both file paths below are looked up from
            ' it.
            Dim filePageID As String = _selectedTreeNode.Tag
            Dim layoutFilePath As String = Designer.FileManager.GetLayoutFilePath(filePageID, False)
            ' The file page receives a name only when the path exists on disk; a missing path or a
            ' missing file both leave it with Nothing.
            If Not IsNothing(layoutFilePath) AndAlso File.Exists(layoutFilePath) Then
                usrFilePageProperties.FileName = layoutFilePath
            Else
                usrFilePageProperties.FileName = Nothing
            End If
            ' Each child is refreshed right after its input is set, so it always draws from the
            ' values just assigned.
            usrFilePageProperties.RefreshContents()

            Dim componentBindingFilePath As String = Designer.FileManager.GetCBFFilePath(filePageID, False)
            ' FileInfo is built even when the properties file does not exist; without a path its
            ' page gets Nothing.
            Dim fileInfoCBF As FileInfo = Nothing
            If Not IsNothing(componentBindingFilePath) Then fileInfoCBF = New FileInfo(componentBindingFilePath)
            usrPagePropertiesGeneralLayoutFileComponentBindingFilePage.ComponentBindingFileInfo = fileInfoCBF
            usrPagePropertiesGeneralLayoutFileComponentBindingFilePage.RefreshContents()

            Dim fileInfoLayoutPage As FileInfo = Nothing
            ' Unlike the FileName check above, this checks only for a path and not for the file,
            ' so the generated-files page may get a FileInfo for a layout file that does not
            ' exist.
            If Not IsNothing(layoutFilePath) Then fileInfoLayoutPage = New FileInfo(layoutFilePath)
            usrPagePropertiesGeneralLayoutFileGeneratedFilesPage.LayoutPageFileInfo = fileInfoLayoutPage
            usrPagePropertiesGeneralLayoutFileGeneratedFilesPage.RefreshContents()

        End Sub

#End Region

    End Class

End Namespace
