' A panel of shortcut links that send the main designer window to a related area. Each handler
' first gets the main form singleton and quits if it is absent. It then uses the tree view,
' ContextManager and WorkAreaManager to select a node and a properties tab, open a dialog, or show
' a help topic. The navigation links first call CollapseAllNodes, which folds the database and
' documentation branches. They then follow a fixed order: select in the tree, switch to the
' application tab, mark the node selected, and pick a tab on the page properties page.
Namespace DesignerUI
Friend Class SeeAlso

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Turning Visible off and straight back on puts the panel through one hide and show right
        ' after the designer has built it.
        UserCollapsiblePanel.Visible = False
        UserCollapsiblePanel.Visible = True

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "General Functions"

    ''' <summary>
    ''' Collapses only the database and documentation branches, skipping either one that is Nothing.
    ''' </summary>
    Private Sub CollapseAllNodes()
        Dim objMainForm As Main.MainForm
        objMainForm = Main.MainForm.Instance
        If objMainForm Is Nothing Then
            Return
        End If

        Dim appNode As DesignerTreeNode
        appNode = objMainForm.objTreeView.GeneratedApplicationNode

        If Not objMainForm.objTreeView.DatabaseNode Is Nothing Then
            objMainForm.objTreeView.DatabaseNode.Collapse()
        End If

        If Not objMainForm.objTreeView.DocumentationNode Is Nothing Then
            objMainForm.objTreeView.DocumentationNode.Collapse()
        End If
    End Sub


#End Region

#Region " Event Handlers "

    Private Sub lnkAdvancedPageLayout_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAdvancedPageLayout.LinkClicked

        Dim objMainForm As Main.MainForm
        objMainForm = Main.MainForm.Instance
        If objMainForm Is Nothing Then
            Return
        End If

        CollapseAllNodes()

        ' If no layout node is found, the application tab is still switched to, but no node or
        ' properties tab is selected.
        Dim objTreeNode As DesignerTreeNode = objMainForm.objTreeView.SelectFirstApplicationLayoutNode()
        ContextManager.SetApplicationTabSelected()
        If Not IsNothing(objTreeNode) Then
            ContextManager.SetDesignerTreeNodeSelected(objTreeNode, True)
            Dim objPagePropPage As PagePropertiesPage = WorkAreaManager.PagePropPage
            If Not IsNothing(objPagePropPage) Then
                ' Index 1 is the tab this link opens; the source-code link uses index 2 on the
                ' same page.
                objPagePropPage.SelectTab(1)
            End If

        End If
    End Sub

    Private Sub lnkViewSourceCode_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkViewSourceCode.LinkClicked
        Dim objMainForm As Main.MainForm
        objMainForm = Main.MainForm.Instance
        If objMainForm Is Nothing Then
            Return
        End If

        ' The lookup only tests whether generated code exists. This happens before anything is
        ' collapsed, so an ungenerated application leaves the tree untouched and only shows the
        ' message.
        Dim objTreeNode As DesignerTreeNode = objMainForm.objTreeView.GetFirstApplicationCodeBehindNode()
        If IsNothing(objTreeNode) Then
            MessageBox.Show("The application is not generated yet." + vbCrLf + vbCrLf + "Please select Build to generate the application.", "View Source Code")
            Return
        End If

        CollapseAllNodes()

        ' The Select call is what moves the tree selection; the node it returns replaces the one
        ' found by the earlier lookup.
        objTreeNode = objMainForm.objTreeView.SelectFirstApplicationCodeBehindNode()
        ContextManager.SetApplicationTabSelected()
        ContextManager.SetDesignerTreeNodeSelected(objTreeNode, True)
        Dim objPagePropPage As PagePropertiesPage = WorkAreaManager.PagePropPage
        If Not IsNothing(objPagePropPage) Then
            objPagePropPage.SelectTab(2)
        End If

    End Sub

    Private Sub lnkGenDoc_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkGenDoc.LinkClicked
        Dim objMainForm As Main.MainForm
        objMainForm = Main.MainForm.Instance
        If objMainForm Is Nothing Then
            Return
        End If

        CollapseAllNodes()

        ContextManager.SetApplicationTabSelected()
        ' CollapseAllNodes has just folded this node, so it is expanded again and assigned
        ' straight to the tree view's current node rather than going through ContextManager.
        If Not (objMainForm.objTreeView.DocumentationNode Is Nothing) Then
            objMainForm.objTreeView.DocumentationNode.Expand()
            objMainForm.objTreeView.CurrentSelectedNode = objMainForm.objTreeView.DocumentationNode
        End If

    End Sub

    Private Sub lnkAddSecurity_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAddSecurity.LinkClicked
        Dim objMainForm As Main.MainForm
        objMainForm = Main.MainForm.Instance
        If objMainForm Is Nothing Then
            Return
        End If

        ' Shows the dialog modally, owned by this panel, and Using disposes it once it closes; the
        ' main form check above is the only precondition.
        Using dialog As SecurityWizardTypeDialog = New SecurityWizardTypeDialog
            dialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub lnkNoSeeApp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNoSeeApp.LinkClicked
        ' Both help links pass the clicked label as the control and a fixed topic key to
        ' HelpMenuHandler.
        HelpMenuHandler.ShowHelp(CType(sender, Control), "TroubleshootingApplication")
    End Sub

    Private Sub lnkMovingApps_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMovingApps.LinkClicked
        HelpMenuHandler.ShowHelp(CType(sender, Control), "DeployingApplications")
    End Sub

#End Region

End Class
End Namespace
