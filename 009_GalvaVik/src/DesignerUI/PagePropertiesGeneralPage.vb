Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    ''' <summary>
    ''' Properties panel that keeps exactly one child page in pnlPagePropertiesGeneralArea: a
    ''' folder, layout-file or file page, chosen by the selected tree node's type.
    ''' </summary>
    Friend Class PagePropertiesGeneralPage
        Private _selectedTreeNode As DesignerTreeNode

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            'Load the shortcut panel
            LoadShortcutPanel()

            'Refresh Contents
            RefreshContents()

        End Sub

        'Loads the shortcut panel and makes it visible
        Private Sub LoadShortcutPanel()
            ' Added after InitializeComponent and docked Top, so it sits above the Fill-docked
            ' general area.
            pnlShortcutToWebPage = New ShortcutToWebPagePage(True)
            pnlShortcutToWebPage.Dock = System.Windows.Forms.DockStyle.Top
            pnlShortcutToWebPage.TabIndex = 2
            Me.Controls.Add(pnlShortcutToWebPage)
        End Sub

        'Master method for refreshing all page fields
        Friend Sub RefreshContents()
            'Check to decide which page should be displayed in the 
            'pnlPagePropertiesGeneral. If the selected file is a folder or a
            'Web Page, the appropriate should be displayed accordingly

            Dim designerForm As MainForm = MainForm.Instance
            ' Requires MainForm.Instance and a selected node. CType throws if the node is not a
            ' DesignerTreeNode.
            _selectedTreeNode = CType(designerForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

            If _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                'Show the folder page if not visible already
                Dim folderPage As PagePropertiesGeneralFolderPage
                ' An existing child page of the same type is reused and only refreshed. A new page
                ' is created when the panel is empty or holds a different type.
                If pnlPagePropertiesGeneralArea.Controls.Count = 0 OrElse _
                  pnlPagePropertiesGeneralArea.Controls(0).GetType IsNot System.Type.GetType("GalvaVik.DesignerUI.PagePropertiesGeneralFolderPage") Then
                    folderPage = New PagePropertiesGeneralFolderPage()
                    folderPage.Dock = System.Windows.Forms.DockStyle.Fill
                    ' Focus moves to the panel before Clear, so it is not left inside the page
                    ' being removed. ClearGeneralArea removes the old page and disposes it.
                    pnlPagePropertiesGeneralArea.Focus()
                    ClearGeneralArea()
                    pnlPagePropertiesGeneralArea.Controls.Add(folderPage)
                Else
                    folderPage = CType(pnlPagePropertiesGeneralArea.Controls(0), PagePropertiesGeneralFolderPage)

                End If
                folderPage.RefreshContents()
            ElseIf _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Html OrElse _
                   _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx OrElse _
                   _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx Then

                ' Html, Aspx and Ascx nodes with a LayoutFile get the layout page. Without one,
                ' they get the file page, like every other non-folder node.
                If Not IsNothing(_selectedTreeNode.LayoutFile) Then
                    Dim layoutFilePage As PagePropertiesGeneralLayoutFilePage
                    If pnlPagePropertiesGeneralArea.Controls.Count = 0 OrElse _
                        pnlPagePropertiesGeneralArea.Controls(0).GetType IsNot System.Type.GetType("GalvaVik.DesignerUI.PagePropertiesGeneralLayoutFilePage") Then
                        layoutFilePage = New PagePropertiesGeneralLayoutFilePage()
                        layoutFilePage.Dock = System.Windows.Forms.DockStyle.Fill
                        pnlPagePropertiesGeneralArea.Focus()
                        ClearGeneralArea()
                        pnlPagePropertiesGeneralArea.Controls.Add(layoutFilePage)
                    Else
                        layoutFilePage = CType(pnlPagePropertiesGeneralArea.Controls(0), PagePropertiesGeneralLayoutFilePage)

                    End If

                    layoutFilePage.RefreshContents()
                Else

                    Dim htmlFilePage As PagePropertiesGeneralFilePage
                    If pnlPagePropertiesGeneralArea.Controls.Count = 0 OrElse _
                      pnlPagePropertiesGeneralArea.Controls(0).GetType IsNot System.Type.GetType("GalvaVik.DesignerUI.PagePropertiesGeneralFilePage") Then
                        htmlFilePage = New PagePropertiesGeneralFilePage()
                        htmlFilePage.Dock = System.Windows.Forms.DockStyle.Fill
                        pnlPagePropertiesGeneralArea.Focus()
                        ClearGeneralArea()
                        pnlPagePropertiesGeneralArea.Controls.Add(htmlFilePage)
                    Else
                        htmlFilePage = CType(pnlPagePropertiesGeneralArea.Controls(0), PagePropertiesGeneralFilePage)
                    End If
                    ' The node's Tag must hold the file name as a String; CType throws for any
                    ' other type.
                    htmlFilePage.FileName = CType(_selectedTreeNode.Tag, String)
                    htmlFilePage.RefreshContents()
                End If
            Else
                'Show thr file page if not visible already
                Dim htmlFilePage As PagePropertiesGeneralFilePage
                If pnlPagePropertiesGeneralArea.Controls.Count = 0 OrElse _
                  pnlPagePropertiesGeneralArea.Controls(0).GetType IsNot System.Type.GetType("GalvaVik.DesignerUI.PagePropertiesGeneralFilePage") Then
                    htmlFilePage = New PagePropertiesGeneralFilePage()
                    htmlFilePage.Dock = System.Windows.Forms.DockStyle.Fill
                    pnlPagePropertiesGeneralArea.Focus()
                    ClearGeneralArea()
                    pnlPagePropertiesGeneralArea.Controls.Add(htmlFilePage)
                Else
                    htmlFilePage = CType(pnlPagePropertiesGeneralArea.Controls(0), PagePropertiesGeneralFilePage)
                End If
                htmlFilePage.FileName = CType(_selectedTreeNode.Tag, String)
                htmlFilePage.RefreshContents()
            End If

            'Refresh the shortcut panel
            pnlShortcutToWebPage.RefreshContents()
        End Sub

        'Removes and disposes the child page held in the general area
        Private Sub ClearGeneralArea()
            Dim oldPages(pnlPagePropertiesGeneralArea.Controls.Count - 1) As System.Windows.Forms.Control
            pnlPagePropertiesGeneralArea.Controls.CopyTo(oldPages, 0)
            pnlPagePropertiesGeneralArea.Controls.Clear()
            For Each oldPage As System.Windows.Forms.Control In oldPages
                oldPage.Dispose()
            Next
        End Sub

    End Class
End Namespace
