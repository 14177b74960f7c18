' Holds the navigator's tree event logic and the context-menu handlers for the code and database
' trees. Entity-change events go through the two ShouldEntityChangeForceReinitalize functions,
' which decide whether a tree must be rebuilt. The rebuild itself happens later, in the
' VisibleChanged handler, once the trees are visible and an application is loaded. Switching
' navigator pages re-selects a node so that selection-driven panels update. The menu handlers save
' pending edits first, then hand off to the main form, the schema handler, the build handler or
' the dialogs.
Imports System.IO
Imports ComponentFactory.Krypton.Navigator
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement.Common

Namespace DesignerUI

Partial Friend Class DesignerTreeView
    Inherits KryptonNavigator

#Region "Tree view variables"


    Public Delegate Sub RefreshPresentationLayerNodeDelegate()

#End Region

#Region "Table info structure used for sorting tables"

    ''' <summary>
    ''' Sort key for a table entry: connection first, then table name, with table type added in the
    ''' typed overload.
    ''' </summary>
    Private Class TableInfo : Implements IComparable
        Friend Connection As String
        Friend TableName As String
        Friend TableID As String
        Friend TableType As String
        Friend NeedsRelink As Boolean
        Friend NeedsUnlink As Boolean
        Friend IsLinked As Boolean
        Friend InUse As Boolean
        ''' <summary>
        ''' Lets an entry be kept in the list while its tree node is suppressed.
        ''' </summary>
        Friend HideFromTree As Boolean

        Sub New(ByVal connection As String, ByVal tableName As String, ByVal tableID As String, ByVal tableType As String, _
                    ByVal isLinked As Boolean, ByVal isInUsed As Boolean, ByVal hideFromTree As Boolean)
            Me.Connection = connection
            Me.TableName = tableName
            Me.TableID = tableID
            Me.TableType = tableType
            Me.NeedsRelink = False
            Me.NeedsUnlink = False
            Me.IsLinked = isLinked
            Me.InUse = isInUsed
            Me.HideFromTree = hideFromTree
        End Sub

        ''' <summary>
        ''' Runs when the entry is compared as an Object, for example by a non-generic sort. It
        ''' orders by Connection, then TableName, and ignores TableType. Any other object type
        ''' compares as equal (0).
        ''' </summary>
        Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim rtn As Integer = 0
            If obj.GetType Is Me.GetType Then
                Dim tblinfo As TableInfo = DirectCast(obj, TableInfo)
                rtn = Me.Connection.CompareTo(tblinfo.Connection)
                If rtn = 0 Then rtn = Me.TableName.CompareTo(tblinfo.TableName)
            End If
            Return rtn
        End Function

        ''' <summary>
        ''' Calls made with a TableInfo argument bind to this overload rather than the Object one.
        ''' For equal connections, TableType decides before TableName, so "TABLE" entries and "VIEW"
        ''' entries form separate runs.
        ''' </summary>
        Function CompareTo(ByVal obj As TableInfo) As Integer
            Dim rtn As Integer = 0
            rtn = Me.Connection.CompareTo(obj.Connection)
            If rtn = 0 Then
                rtn = Me.TableType.CompareTo(obj.TableType)
                If rtn = 0 Then
                    rtn = Me.TableName.CompareTo(obj.TableName)
                End If
            End If
            Return rtn
        End Function

    End Class


#End Region ' Table info structure used for sorting tables

#Region "Redraw the tree"

    'iTreeImage enumerator. When adding or editing this be sure that
    ' the correct index is used in the treeImage imagelist.

#Region "Enumerations"
    ''' <summary>
    ''' Image indexes for tree nodes. Each member's value is its position in the tree's image list.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Enum TreeImage
        myapp_gif = 0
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

        ''' <summary>
        ''' The explicit 34 is the value implicit numbering would already give (databaseField_gif is
        ''' 33). It pins the mobile images at 34, so aspx_master_gif is 40 and
        ''' mobile_aspx_master_gif is 41.
        ''' </summary>
        mobile_aspx_gif = 34
        mobile_aspx_start_gif
        mobile_ascx_gif
        mobile_ascx_start_gif
        ascx_start_gif
        mobile_sp_top_mp_gif
        aspx_master_gif
        mobile_aspx_master_gif
    End Enum
#End Region

#End Region ' Redraw the tree

    ''' <summary>
    ''' Returns True only when the database tree must be rebuilt. Changes raised by this control
    ''' itself are ignored so its own edits don't trigger a rebuild.
    ''' </summary>
    Protected Function ShouldEntityChangeForceReinitalizeDatabasesTree(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
        If sender Is Me Then Return False

        'When entity changes are made redraw the tree, but don't bubbles events to persistent object
        Select Case e.Type
            Case EntityChangeEventArgs.EntityType.All
                SchemaMgr.IsNeedsRefresh = True
                Return True

            Case EntityChangeEventArgs.EntityType.DBServer, EntityChangeEventArgs.EntityType.DBConnection
                SchemaMgr.IsNeedsRefresh = True
                Return True


            Case EntityChangeEventArgs.EntityType.Table
                ' Every table change, including Selected and Changed, marks the schema manager
                ' stale, but only structural changes force a rebuild.
                SchemaMgr.IsNeedsRefresh = True
                Select Case e.Action

                    Case EntityChangeEventArgs.EntityAction.Added
                        Return True

                    Case EntityChangeEventArgs.EntityAction.Deleted
                        Return True

                    Case EntityChangeEventArgs.EntityAction.Renamed
                        Return True

                    Case EntityChangeEventArgs.EntityAction.Selected
                        ' A selection doesn't rebuild the tree. It sets the flag that
                        ' VisibleChanged later passes to RefreshDatabaseNode.
                        _selectChangedNode = True
                        Return False

                    Case EntityChangeEventArgs.EntityAction.Changed
                        Return False

                End Select
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Page-tree counterpart. All and Theme changes always rebuild. Page, menu, binding and layout
    ''' changes rebuild only when added, deleted or renamed. Changed falls through to False.
    ''' </summary>
    Protected Function ShouldEntityChangeForceReinitalizePagesTree(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
        If sender Is Me Then Return False

        'When entity changes are made redraw the tree, but don't bubbles events to persistent object
        Select Case e.Type
            Case EntityChangeEventArgs.EntityType.All
                Return True

            Case EntityChangeEventArgs.EntityType.Theme
                Return True

            Case EntityChangeEventArgs.EntityType.ASPXFile, _
                EntityChangeEventArgs.EntityType.Menu, _
                EntityChangeEventArgs.EntityType.PageBindings, _
                EntityChangeEventArgs.EntityType.PageLayout
                Select Case e.Action

                    Case EntityChangeEventArgs.EntityAction.Added
                        Return True

                    Case EntityChangeEventArgs.EntityAction.Deleted, _
                        EntityChangeEventArgs.EntityAction.Renamed
                        Return True

                    Case EntityChangeEventArgs.EntityAction.Changed

                End Select

        End Select
        Return False
    End Function
    Friend Sub DesignerTreeView_VisibleChanged(ByVal sender As Object, _
                                               ByVal e As System.EventArgs) Handles codeTree.VisibleChanged, dbTree.VisibleChanged
        ' The rebuild waits until the tree is visible and an application name and directory exist,
        ' so hidden trees are not rebuilt on every event.
        If Me.Visible AndAlso Not IsNothing(Me.ApplicationName) AndAlso Not IsNothing(Me.ApplicationDirectory) Then
            If _forceRefreshDatabasesTree Then
                RefreshDatabaseNode(_selectChangedNode, True)
            End If
            If _forceRefreshPagesTree Then
                Me.RefreshGeneratedApplicationNode()
            End If
        End If
    End Sub

    Friend Sub Activate()
        _LANRODEXIsActive = True
    End Sub

    Friend Sub Deactivate()
        _LANRODEXIsActive = False
    End Sub
    Private Sub DesignerTreeView_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles codeTree.MouseHover, dbTree.MouseHover
    End Sub

    ''' <summary>
    ''' A click with nothing selected picks the first aspx/ascx node, so the dependent panels always
    ''' have a node to show.
    ''' </summary>
    Private Sub DesignerTreeView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles codeTree.Click, dbTree.Click
        If (SelectedNode Is Nothing) Then
            Me.SelectFirstApplicationAspxAscxNode()
        End If

    End Sub


    Private Sub DesignerTreeView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles codeTree.GotFocus, dbTree.GotFocus
        Dim mainForm As Main.MainForm = Main.MainForm.Instance
        ' Focus goes to the block editor's grid only when the grid exists, live preview is off and
        ' the selection differs from the one recorded last time. Recording the node stops repeated
        ' focus events on the same node from pulling focus away again.
        If (Not mainForm.CurrentDesignAndPreviewPage Is Nothing AndAlso _
            Not mainForm.CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso _
            Not mainForm.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1() Is Nothing AndAlso _
            Not mainForm.CurrentDesignAndPreviewPage.ShowLivePreview) AndAlso _
            lastSelectedNode IsNot CurrentSelectedNode Then
            mainForm.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.Focus()
            lastSelectedNode = CurrentSelectedNode
        End If
    End Sub

    Private Sub DesignerTreeView_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedPageChanged
        If SelectedPage Is codeTab Then
            ' A node whose FullPath is empty or contains no "." is treated as a folder rather than
            ' a file. In that case, or when nothing is selected, the start page is chosen instead.
            If (codeTree.SelectedNode Is Nothing AndAlso codeTree.Nodes.Count > 0) OrElse (codeTree.SelectedNode IsNot Nothing AndAlso (codeTree.SelectedNode.FullPath = "" OrElse Not codeTree.SelectedNode.FullPath.Contains("."))) Then
                ' when no node is selected in code tree, please automatically select the first start aspx page.
                SelectStartPageNode()
            Else
                ' force refresh the help note by selecting a node and then clicking back the same node
                Dim selectNode As TreeNode = codeTree.SelectedNode
                ' Setting Nothing first makes the re-assignment a real selection change, so
                ' selection events fire again even for the same node.
                codeTree.SelectedNode = Nothing
                codeTree.SelectedNode = selectNode
            End If
        ElseIf SelectedPage Is dbTab Then
            ' The database tree is filled lazily, on the first visit to its tab only.
            If _databaseNodeNotRefreshYet Then
                RefreshDatabaseNode(False, True)
                _databaseNodeNotRefreshYet = False
            End If
            Dim selectingNode As TreeNode = Nothing
            ' For no selection or a top-level group node, look for a leaf-level node. The nested
            ' loops visit nodes four levels deep under the first root, and the check keeps only
            ' the first one found.
            If (dbTree.SelectedNode Is Nothing AndAlso dbTree.Nodes.Count > 0) OrElse _
                (dbTree.SelectedNode IsNot Nothing AndAlso (dbTree.SelectedNode.Text = "Databases" OrElse dbTree.SelectedNode.Text = "Stored Procedures")) Then
                ' when no node is selected in database tree or "Databases" or "Stored Procedures" node is selected in database tree, automatically select the first Table/View node if any.
                Dim one As TreeNode = dbTree.Nodes(0)
                If one.Nodes IsNot Nothing Then
                    For Each two As TreeNode In one.Nodes
                        If two.Nodes IsNot Nothing Then
                            For Each three As TreeNode In two.Nodes
                                If three.Nodes IsNot Nothing Then
                                    For Each four As TreeNode In three.Nodes
                                        If selectingNode Is Nothing Then
                                            selectingNode = four
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            ' Fallback order: first fourth-level node, then the current selection, then the first
            ' root. If the tree is empty, selectingNode stays Nothing.
            If selectingNode Is Nothing Then
                selectingNode = dbTree.SelectedNode
            End If
            If selectingNode Is Nothing AndAlso dbTree.Nodes.Count > 0 Then
                selectingNode = dbTree.Nodes(0)
            End If
            dbTree.SelectedNode = Nothing
            dbTree.SelectedNode = selectingNode
        ElseIf SelectedPage Is docTab Then
            ' The documentation tab has no tree of its own, so the main window switches to the
            ' CodeTelescope primary tab.
            TabInterface.SelectPrimaryTab(TabInterface.PrimaryTabs.CodeTelescope)
        Else
            ' force refresh the help note by selecting a node and then clicking back the same node
            Dim selectNode As TreeNode = dbTree.SelectedNode
            dbTree.SelectedNode = Nothing
            dbTree.SelectedNode = selectNode
        End If
    End Sub

    Private Sub miConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miConfigure.Click
        Dim dap As DesignAndPreviewPage = Main.MainForm.Instance.CurrentDesignAndPreviewPage
        Dim menuPropertiesFile As String = ""
        ' The menu properties file sits beside the layout with the extension swapped. For example,
        ' "TopMenu.html" becomes "TopMenu.xml". Replace swaps every ".html" in the path, not just
        ' the last.
        menuPropertiesFile = dap.LayoutFileURL.Replace(".html", ".xml")

        If Not File.Exists(menuPropertiesFile) Then
            MessageBox.Show("This menu properties file cannot be found: " + menuPropertiesFile + ". Please make sure the menu properties are correct and that the menu properties file exists.", "Menu Binding File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Let's first save the layout html file
        Dim saved As Boolean = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.Save()
        Dim compDef1 As ComponentDefinition
        compDef1 = New ComponentDefinition(menuPropertiesFile)
        ' The MenuType attribute picks the editor: "MultiLevelMenu" opens the site map dialog, and
        ' any other value opens the flat menu editor.
        Dim isMultiLevelMenu As Boolean = compDef1.GetSelfAttribute("MenuType", Nothing) = "MultiLevelMenu"
        If isMultiLevelMenu Then
            Dim layoutDef As String = compDef1.GetLayoutDefinition()
            Dim siteMap As New Dialogs.frmSiteMap(menuPropertiesFile, layoutDef)
            ' The site map dialog is shown only when it built its node tree.
            If siteMap.tvSiteMapNodes IsNot Nothing Then
                Dim result As DialogResult = siteMap.ShowDialog
                If result = Windows.Forms.DialogResult.OK Then
                    ' Only an OK result marks the design page dirty. Cancel leaves the page's
                    ' saved state alone.
                    DesignAndPreviewPage.IsDirty = True
                End If
            End If
        Else
            Dim menu As New Dialogs.MenuEditorDialog(menuPropertiesFile, "", dap.LayoutFileURL)
            Dim result As DialogResult = menu.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                DesignAndPreviewPage.IsDirty = True
            End If
        End If
    End Sub

#Region "Code and Database tree's context menu"

    Private Sub miCodeTelescopeForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCodeTelescopeForCodeBehind.Click
        Dim instance As Main.MainForm = Main.MainForm.Instance
        If IsNothing(instance) Then Exit Sub
        Dim savedTitle As String = Main.MainForm.Instance.Text

        'create CodeTelescope User Control
        Dim CodeTelescope As codeTelescopeUserControl = New codeTelescopeUserControl(True)
        CodeTelescope.btnInsertCode.Visible = False
        CodeTelescope.btnExpand.Visible = False
        CodeTelescope.SetTelescopeTabSelected()
        ' The constructor's True and the hidden insert/expand buttons set the telescope up for
        ' read-only viewing inside the dialog.
        CodeTelescope.tabsNavigator.NavigatorMode = CType(16, NavigatorMode)

        'define and instantiate a CodeDocDialog
        Dim CodeDoc As CodeDocDialog = New CodeDocDialog(CodeTelescope)
        ' Titles the viewer after the node selected in the main form's tree view.
        CodeDoc.Text = instance.objTreeView.SelectedNode.Text & " - Code Documentation Viewer"
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main.MainForm))
        CodeDoc.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)

        CodeDoc.BringToFront()
        ' Shown modeless, so the user can keep working in the designer. Position is set after
        ' Show. Integer division places it at a sixth of the page height and a quarter of the
        ' width, e.g. a 600×800 page gives Top 100 and Left 200.
        CodeDoc.Show()
        CodeDoc.BringToFront()
        CodeDoc.Top = instance.CurrentDesignAndPreviewPage.Height \ 6
        CodeDoc.Left = instance.CurrentDesignAndPreviewPage.Width \ 4
        ' Assigns the main form caption, captured at the start, to this control's Text.
        Me.Text = savedTitle
    End Sub

    Private Sub miBaseClassDocumentationForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBaseClassDocumentationForCodeBehind.Click
        HelpMenuHandler.OnlineBaseClasses()
    End Sub

    Private Sub miCodeCustomizationsForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCodeCustomizationsForCodeBehind.Click
        ' Customization only starts once the save succeeds. A failed or cancelled save aborts it.
        If Not FileMenuHandler.Save Then Exit Sub
        _mainFormInstance = Main.MainForm.Instance

        ' Runs the customization wizard against the current code-behind file, with both remaining
        ' arguments empty.
        CustomizationWizardDialog.InvokeCodeCustomizationWizard(GetCurrentCBF, "", "")

    End Sub

    Private Sub miLaunchVisualStudioForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miLaunchVisualStudioForCodeBehind.Click
        Dim instance As Main.MainForm = Main.MainForm.Instance
        If instance Is Nothing Then Exit Sub

        'Launch VisualStudio code page
        instance.LaunchVisualStudio()
    End Sub

    Private Sub miBuildCurrentPageForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBuildCurrentPageForCodeBehind.Click
        Dim instance As Main.MainForm = Main.MainForm.Instance
        If IsNothing(instance) Then Exit Sub

        ' The block editor must save successfully before a build, so the build sees the current
        ' page.
        If Not instance.SaveBlockEditor Then Exit Sub

        ' Clears old output so only this build's messages remain.
        instance.objOutputArea.Clear()

        ' Builds with the user's pre-compilation setting. The rest of the argument list is fixed
        ' for the single-page build from this menu.
        BuildMenuHandler.BuildApplication(False, False, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, True)
    End Sub

    Private Sub miRunPageForCodeBehind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRunPageForCodeBehind.Click
        Dim instance As Main.MainForm = Main.MainForm.Instance
        If IsNothing(instance) Then Exit Sub

        'if Call Run Current Application Via HTTP
        instance.miRun_Current_Application2_Click(Nothing, Nothing)
    End Sub

#End Region

#Region "Database menu items, for tables, views and stored procedures"

#Region "Code to refresh changes"

    Private Sub miDatabase_SynchronizDatabaseSchema_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDatabase_SynchronizDatabaseSchema.Click
        Dim objMainTabControl As Main.MainForm = Main.MainForm.Instance
        ' Records whether the sample database is in use before the schema refresh, so any change
        ' in that state can be detected afterwards.
        Main.MainForm.Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

        ' If the CodeTelescope tab is showing, switch to the class page first. DoEvents lets the
        ' tab change be processed before the long schema operation blocks the UI thread.
        If objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab.Name = "tabPageCodeTelescope" Then
            objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab = objMainTabControl.objMainTabControl.tabPageClassPage
            Application.DoEvents()
        End If

        TableHandler.RefreshAllSchemaChanges()

        ' Warns only when the application was on the sample database before the refresh and no
        ' longer is.
        If (Main.MainForm.Instance.IsFreeEnhanced AndAlso Not LicenseFeatures.IsFreeUsingSampleDB()) Then
            ' popup dialog box to let user know and put content into the log as well
            MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub miDatabase_SynchronizDatabaseSchemaScanOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDatabase_SynchronizDatabaseSchemaScanOnly.Click
        Dim objMainTabControl As Main.MainForm = Main.MainForm.Instance
        Main.MainForm.Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

        If objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab.Name = "tabPageCodeTelescope" Then
            objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab = objMainTabControl.objMainTabControl.tabPageClassPage
            Application.DoEvents()
        End If

        ' The scan-only variant searches for schema changes (argument True) instead of refreshing
        ' them all.
        TableHandler.SearchAllSchemaChanges(True)

        If (Main.MainForm.Instance.IsFreeEnhanced AndAlso Not LicenseFeatures.IsFreeUsingSampleDB()) Then
            ' popup dialog box to let user know and put content into the log as well
            MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub miDatabase_AcceptChangesForSelectedTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDatabase_AcceptChangesForSelectedTab.Click
        Dim objMainTabControl As Main.MainForm = Main.MainForm.Instance
        Main.MainForm.Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

        If objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab.Name = "tabPageCodeTelescope" Then
            objMainTabControl.objMainTabControl.tabctrlTabs.SelectedTab = objMainTabControl.objMainTabControl.tabPageClassPage
            Application.DoEvents()
        End If

        ' Accepts changes only for the selected table, using the same sample-database check before
        ' and after.
        TableHandler.RefreshSelectedSchemaChanges()

        If (Main.MainForm.Instance.IsFreeEnhanced AndAlso Not LicenseFeatures.IsFreeUsingSampleDB()) Then
            ' popup dialog box to let user know and put content into the log as well
            MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

#End Region

    'If on "Database Schema has been changed scan but not synchronized" then Enable.
    Private Sub miDatabase_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDatabase.Popup
        Dim DBScanNotSynchron As Boolean
        Dim objMainTabControl As Main.MainForm = Main.MainForm.Instance

        If objMainTabControl.objTreeView Is Nothing OrElse objMainTabControl.objTreeView.CurrentSelectedNode Is Nothing Then
            ' With no selection, Accept simply mirrors the scan-only item's enabled state.
            miDatabase_AcceptChangesForSelectedTab.Enabled = miDatabase_SynchronizDatabaseSchemaScanOnly.Enabled
            Return
        End If

        Dim resType As String = CStr(objMainTabControl.objTreeView.CurrentSelectedNode.Tag)
        ' Builds the unique table name used as the lookup key from the node's Tag (its resource
        ' type) and its schema and table name.
        Dim connection As String = TableNamingManager.GetTableUniqueName(resType, "", TableNamingManager.GetSchemaAndTableName(objMainTabControl.objTreeView.CurrentSelectedNode))

        'Checking if Database Schema has been changed and scanned but not synchronized.  Then Enable
        Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(connection)
        ' A table with no currently linked definition always enables Accept.
        If tableDef Is Nothing Then
            DBScanNotSynchron = True
            miDatabase_AcceptChangesForSelectedTab.Enabled = DBScanNotSynchron
            Exit Sub
        End If

        ' A table with a linked definition follows the scan-only item's enabled state.
        miDatabase_AcceptChangesForSelectedTab.Enabled = miDatabase_SynchronizDatabaseSchemaScanOnly.Enabled
    End Sub

#End Region

End Class

End Namespace
