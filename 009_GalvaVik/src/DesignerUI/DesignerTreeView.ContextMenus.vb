' Builds and maintains the right-click menu shared by the code and database trees, plus the
' toolbar's drop-down list of new-page templates. CreateContextMenu creates the items once and
' attaches one menu to both trees. On each update, UpdateContextMenu hides every top-level item,
' shows those that fit the selected node's type, and then tidies the separators. It also records
' in _showNewASPXPages whether New was offered, and PopulatePagesToolbarMenu reads that flag.
' Folder-delete checks rely on the reserved-name list, which InitializeReservedFolderNames must
' fill first.
#Region "Imports"

Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports ComponentFactory.Krypton.Toolkit.WinFormsUtilities
Imports Genghis.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Globalization
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Windows

Imports GalvaVik.Base
Imports System.Web
Imports GalvaVik.Designer.DeployLX
Imports GalvaVik.DesignerUI.Dialogs

Imports GalvaVik.Navigation
Imports GalvaVik.Navigation.Cdf
Imports GalvaVik.Navigation.Constants
Imports GalvaVik.Navigation.NavigationRoot
Imports GalvaVik.Navigation.Utils
Imports GalvaVik.Designer.UserDefinedCode
Imports AxSHDocVw

Imports GalvaVik.multilang

Imports GalvaVik.Designer.Configuration
Imports ComponentFactory.Krypton.Toolkit
Imports System.Diagnostics.CodeAnalysis
Imports BaseClasses.Utils

#End Region

Namespace DesignerUI

    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region "Contextual Menu Methods"

        ' Database context menus.


        ' Page contextual menu


        ' code navigation contextual menu


        Private Sub CreateContextMenu()

            ' One menu object serves both trees; later updates only toggle the Visible and Enabled
            ' flags of these items and never rebuild them.
            Me.ctxMenu = New ContextMenu()

            Dim mainFormInstance As MainForm = MainForm.Instance

            ' Each CoolMenuItem belongs to the tree's context menu. Its ToolStripMenuItem twin
            ' with the Toolbar suffix is what PopulatePagesToolbarMenu adds to the toolbar
            ' drop-down, and the twin carries the same text and shortcut.
            miNewASPXPage = New CoolMenuItem("Page from Template...")
            miNewASPXPageToolbar = New ToolStripMenuItem("Page from Template...")
            miNewASPXPage.Shortcut = Shortcut.CtrlT
            miNewASPXPageToolbar.ShortcutKeys = CType(Keys.Control Or Keys.T, Keys)
            miNewASCXPage = New CoolMenuItem("Control (ASCX)")
            miNewASCXPageToolbar = New ToolStripMenuItem("Control (ASCX)")

            miNewMasterPage = New CoolMenuItem("Master Page")
            miNewMobileMasterPage = New CoolMenuItem("Master Mobile Page")
            miNewMasterPageToolbar = New ToolStripMenuItem("Master Page")
            miNewMobileMasterPageToolbar = New ToolStripMenuItem("Master Mobile Page")

            miNewPage = New CoolMenuItem("Ne&w")
            miNewPage.Image = mainFormInstance.imageCreatePages
            miNewDB = New CoolMenuItem("New Database &Server...")
            miDatabase = New CoolMenuItem("Synchronize Database Schema")
            miDatabase.Image = MainForm.LoadImageResource("schema_accept_all_changes.gif")
            miDatabase_SynchronizDatabaseSchemaScanOnly = New CoolMenuItem("Synchronize Database Schema (Scan &Only)")
            miDatabase_SynchronizDatabaseSchema = New CoolMenuItem("&Synchronize Database Schema")
            miDatabase_SynchronizDatabaseSchema.Image = MainForm.LoadImageResource("schema_accept_all_changes.gif")
            miDatabase_AcceptChangesForSelectedTab = New CoolMenuItem("&Accept Changes for Selected Table")
            ' These are sub-items of miDatabase. UpdateContextMenu only resets top-level items, so
            ' these three stay visible whenever their parent is shown.
            miDatabase.MenuItems.AddRange(New CoolMenuItem() {miDatabase_SynchronizDatabaseSchema, _
                                                              miDatabase_SynchronizDatabaseSchemaScanOnly, _
                                                              miDatabase_AcceptChangesForSelectedTab})

            miSetAsStartPage = New CoolMenuItem("Set As &Web Start Page")
            miSetAsMobileStartPage = New CoolMenuItem("Set As &Mobile Start Menu Page")
            miRunPage = New CoolMenuItem("&Run Page")
            miBuildCurrentPage = New CoolMenuItem("&Build This Page Only")

            miSetAsDefaultMaster = New CoolMenuItem("Set As Default &Web Master Page")
            miSetAsMobileDefaultMaster = New CoolMenuItem("Set As Default &Mobile Master Page")
            miSetAsDefaultTopMaster = New CoolMenuItem("Set As Default Top Level Master Page")
            miSetAsDefaultTopMasterMobile = New CoolMenuItem("Set As Default Top Level Mobile Master Page")
            miSetAsDefaultMenu = New CoolMenuItem("Set As Default Web Menu")
            miSetAsMobileDefaultMenu = New CoolMenuItem("Set As Default Mobile Menu")
            miShowContentPages = New CoolMenuItem("List Pages Using This Master Page")


            miCopy = New CoolMenuItem("Create a Dup&licate")
            miCopy.Image = MainForm.Instance.imageCopy
            miDelete = New CoolMenuItem("&Delete...")
            miDelete.Shortcut = Shortcut.Del
            miDelete.Image = MainForm.Instance.imageDelete
            miRename = New CoolMenuItem("Rena&me")
            miConfigure = New CoolMenuItem("Configure Menu...")
            miScanForChanges = New CoolMenuItem("Scan for Sc&hema Changes")
            miAcceptChanges = New CoolMenuItem("&Accept Schema Changes")
            miIncludeInApplication = New CoolMenuItem("Include in Application")
            miIncludeTable = New CoolMenuItem("&Include in Application")
            miAllowEditing = New CoolMenuItem("Allow Insert, &Update and Delete")
            miCodeTelescope = New CoolMenuItem("&Code Documentation...")
            miCodeTelescope.Shortcut = Shortcut.CtrlShiftC
            miCodeTelescope.Image = MainForm.LoadImageResource("CodeDocs.gif")
            ' This second Code Documentation item is the one shown for code-behind and class
            ' nodes. It shares Ctrl+Shift+C, but ShowShortcut is off, so no key text is drawn
            ' beside it.
            miCodeTelescopeForCodeBehind = New CoolMenuItem("&Code Documentation...")
            miCodeTelescopeForCodeBehind.Shortcut = Shortcut.CtrlShiftC
            miCodeTelescopeForCodeBehind.Image = MainForm.LoadImageResource("CodeDocs.gif")
            miCodeTelescopeForCodeBehind.ShowShortcut = False
            miCodeCustomizationsForCodeBehind = New CoolMenuItem("Code Customization &Tutorial...")
            miCodeCustomizationsForCodeBehind.Shortcut = Shortcut.CtrlShiftZ
            miCodeCustomizationsForCodeBehind.ShowShortcut = False
            miBaseClassDocumentationForCodeBehind = New CoolMenuItem("&Base Classes Documentation...")

            miLaunchVisualStudioForCodeBehind = New CoolMenuItem("Launch Microsoft &Visual Studio...")
            miBuildCurrentPageForCodeBehind = New CoolMenuItem("&Build This Page Only")
            miBuildCurrentPageForCodeBehind.Image = mainFormInstance.imageGenerate
            miRunPageForCodeBehind = New CoolMenuItem("&Run Page")

            miNewPage.MenuItems.AddRange(New CoolMenuItem() {miNewASCXPage, miNewMasterPage, miNewMobileMasterPage})
            ' The order here defines the groups. Each "-" item is a separator whose visibility
            ' UpdateContextMenu recomputes from the items before it, so moving an item can move it
            ' into a different group.
            Me.ctxMenu.MenuItems.AddRange(New CoolMenuItem() {miNewPage, miNewDB, miDatabase, New CoolMenuItem("-"), miConfigure, New CoolMenuItem("-"), miSetAsStartPage, miSetAsMobileStartPage, miBuildCurrentPage, miRunPage, miShowContentPages, miSetAsDefaultMaster, miSetAsMobileDefaultMaster, miSetAsDefaultTopMaster, miSetAsDefaultTopMasterMobile, miSetAsDefaultMenu, miSetAsMobileDefaultMenu, miCodeTelescopeForCodeBehind, miBaseClassDocumentationForCodeBehind, miCodeCustomizationsForCodeBehind, New CoolMenuItem("-"), miScanForChanges, miAcceptChanges, miIncludeInApplication, miLaunchVisualStudioForCodeBehind, New CoolMenuItem("-"), miCopy, New CoolMenuItem("-"), miDelete, miRename, miBuildCurrentPageForCodeBehind, miRunPageForCodeBehind})

            ' Both trees share this one menu, so UpdateContextMenu must run for the current
            ' selection before the menu is shown.
            codeTree.ContextMenu = Me.ctxMenu
            dbTree.ContextMenu = Me.ctxMenu
        End Sub


        Private Sub CreateContextMenuForCodeBehind()
        End Sub

        ''' <summary>
        ''' Returns True when the node's full tree path contains "Shared" anywhere, compared
        ''' upper-cased so case is ignored. For example, Pages\shared\Login.aspx matches, and so
        ''' does any path that merely contains the word. A Nothing node or a root node returns
        ''' False.
        ''' </summary>
        Private Function isLocatedUnderSharedDirectory(ByVal node As DesignerTreeNode) As Boolean
            If IsNothing(node) OrElse IsNothing(node.Parent) Then
                Return False
            End If
            Dim parent As DesignerTreeNode = CType(node.Parent, DesignerTreeNode)
            Dim fullPath As String = node.FullPath
            If StringUtils.InvariantUCase(fullPath).IndexOf(StringUtils.InvariantUCase("Shared"), StringComparison.InvariantCulture) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Uses the same substring test for "Menu Panels". It decides whether an ASCX node also
        ''' gets the menu configuration and default-menu items.
        ''' </summary>
        Private Function isLocatedUnderMenuPanelsDirectory(ByVal node As DesignerTreeNode) As Boolean
            If IsNothing(node) OrElse IsNothing(node.Parent) Then
                Return False
            End If
            Dim parent As DesignerTreeNode = CType(node.Parent, DesignerTreeNode)
            Dim fullPath As String = node.FullPath
            If StringUtils.InvariantUCase(fullPath).IndexOf(StringUtils.InvariantUCase("Menu Panels"), StringComparison.InvariantCulture) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Rebuilds the toolbar's new-page drop-down from scratch. It lists one template item per
        ''' master-page definition, then the fixed creation items. Its output depends on
        ''' _showNewASPXPages as last set by UpdateContextMenu.
        ''' </summary>
        Friend Sub PopulatePagesToolbarMenu(ByVal pageMenu As ContextMenuStrip)
            Dim menu As ContextMenuStrip
            menu = pageMenu
            ' Delete any existing menu items
            menu.Items.Clear()

            ' If no application open, return
            Dim appName As String = ApplicationFunctions.GetApplicationName()
            ' Items were cleared before this check, so with no application open the menu stays
            ' empty. Only Nothing stops here; an empty name carries on.
            If IsNothing(appName) Then Exit Sub
            ' Suspending layout lets all the Add calls below settle in a single layout pass at
            ' ResumeLayout.
            menu.SuspendLayout()
            Dim mainFormInstance As MainForm = MainForm.Instance
            If Not IsNothing(mainFormInstance) Then
                mainFormInstance.SuppressShortcutRepeat = 0
            End If
            ' Templates come from the application's Master Pages folder. If that folder doesn't
            ' exist, only the fixed items further down are added.
            Dim masterPagesFilePath As String = SharedUtils.GetApplicationPath("Master Pages", "", "")
            Dim pageDir As DirectoryInfo = New DirectoryInfo(masterPagesFilePath)
            If pageDir.Exists() Then
                Dim pages As FileInfo() = pageDir.GetFiles()
                Dim pagePath As FileInfo
                Dim hasMobileDevices As Boolean = HasMobile()
                For Each pagePath In pages
                    ' The extension comparison is ordinal and case-sensitive, so a file ending in
                    ' ".XML" is skipped.
                    If (pagePath.Extension.Equals(".xml")) Then
                        Dim menuItem As ToolStripMenuItem
                        Dim compDef As ComponentDefinition = New ComponentDefinition(pagePath.FullName)
                        ' Keeps only definitions whose Type attribute is Master, in any case, and
                        ' leaves out those whose SubType is SharePointDefault.
                        If (Not (compDef Is Nothing) AndAlso compDef.GetSelfAttribute("Type", Nothing).Equals("Master", StringComparison.InvariantCultureIgnoreCase) AndAlso Not compDef.GetSelfAttribute("SubType", Nothing).Equals("SharePointDefault", StringComparison.InvariantCultureIgnoreCase)) Then
                            ' The device size chooses the marker icon below and decides whether
                            ' the template is hidden when no mobile devices exist.
                            Dim deviceSize As Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(pagePath.FullName, True)
                            ' Every template item runs miNewPage_Click. Its text is the file name
                            ' without extension plus menuTextSuffix, so Main.xml becomes "Main"
                            ' followed by the suffix.
                            menuItem = New ToolStripMenuItem(Path.GetFileNameWithoutExtension(pagePath.FullName) + menuTextSuffix, Nothing, New EventHandler(AddressOf miNewPage_Click))
                            ' Both paths are lower-cased, trimmed and have "/" turned into "\"
                            ' before comparing. So C:/App/Master Pages/Main.xml matches
                            ' c:\app\master pages\main.xml. The default web master gets image 41
                            ' if it is a small-device master, otherwise image 40, and it gets
                            ' Ctrl+N.
                            If (Not (DefaultMasterPageNode Is Nothing) AndAlso (Not (DefaultMasterPageNode.CBFFile Is Nothing) AndAlso DefaultMasterPageNode.CBFFile.ToLowerInvariant().Trim().Replace("/", "\") = pagePath.FullName.ToLowerInvariant().Trim().Replace("/", "\"))) Then
                                If deviceSize = Constants.DeviceSizeEnum.Small Then
                                    menuItem.Image = DirectCast(codeTree.ImageList.Images(41), Image)
                                Else
                                    menuItem.Image = DirectCast(codeTree.ImageList.Images(40), Image)
                                End If
                                menuItem.ShortcutKeys = (Keys.Control Or Keys.N)
                            Else
                                ' This check runs only when the file is not the default web
                                ' master. A file that is both therefore gets Ctrl+N only. The
                                ' default mobile master gets Ctrl+M.
                                If (Not (DefaultMobileMasterPageNode Is Nothing) AndAlso (Not (DefaultMobileMasterPageNode.CBFFile Is Nothing) AndAlso DefaultMobileMasterPageNode.CBFFile.ToLowerInvariant().Trim().Replace("/", "\") = pagePath.FullName.ToLowerInvariant().Trim().Replace("/", "\"))) Then
                                    If deviceSize = Constants.DeviceSizeEnum.Small Then
                                        menuItem.Image = DirectCast(codeTree.ImageList.Images(41), Image)
                                    Else
                                        menuItem.Image = DirectCast(codeTree.ImageList.Images(40), Image)
                                    End If
                                    menuItem.ShortcutKeys = (Keys.Control Or Keys.M)
                                End If
                            End If
                            Dim isVisible As Boolean
                            ' Small-device masters are left out when HasMobile reports no mobile
                            ' devices; every other size is kept.
                            If Not hasMobileDevices AndAlso (deviceSize = Constants.DeviceSizeEnum.Small) Then
                                isVisible = False
                            Else
                                isVisible = True
                            End If
                            ' An item is added only when isVisible is True. Even then it stays
                            ' hidden if the last UpdateContextMenu did not show New for the
                            ' selected node.
                            menuItem.Visible = (_showNewASPXPages AndAlso isVisible)
                            If isVisible Then
                                menu.Items.Add(menuItem)
                            End If
                        End If
                    End If
                Next
            End If

            ' The page-from-template item and the separators around it follow the same flag as the
            ' master templates.
            If _showNewASPXPages Then
                menu.Items.Add(New ToolStripSeparator())
                menu.Items.Add(miNewASPXPageToolbar)
                menu.Items.Add(New ToolStripSeparator())
            End If
            ' The control and master-page creation items are always appended, even when no
            ' templates were found.
            menu.Items.Add(miNewASCXPageToolbar)
            menu.Items.Add(miNewMasterPageToolbar)
            menu.Items.Add(miNewMobileMasterPageToolbar)

            menu.ResumeLayout()
        End Sub

        ''' <summary>
        ''' Shows the context menu items that apply to the selected node and hides the others; a
        ''' separator shows only between two visible groups. Delete stays visible but disabled on a
        ''' folder the developer may not delete. The page templates are offered under New wherever
        ''' New is shown.
        ''' </summary>
        Friend Sub UpdateContextMenu()
            ' Every top-level item is reset on each call. Resetting Enabled matters: otherwise a
            ' Delete disabled for one folder would stay disabled on the next node. Separators are
            ' recalculated afterwards.
            For Each item As MenuItem In Me.ctxMenu.MenuItems
                item.Visible = False
                item.Enabled = True
            Next

            ' When the selection is not a DesignerTreeNode, every item stays hidden and
            ' _showNewASPXPages becomes False.
            Dim node As DesignerTreeNode = TryCast(CurrentSelectedNode, DesignerTreeNode)
            If Not IsNothing(node) Then
                Select Case node.NodeType
                    Case DesignerTreeNode.TreeNodeType.Aspx
                        ShowItems(miNewPage, miBuildCurrentPage, miRunPage, miCopy, miDelete, miRename)
                        ' Pages under a Shared path can't be start pages. The mobile start item
                        ' also needs mobile devices to exist.
                        miSetAsStartPage.Visible = Not isLocatedUnderSharedDirectory(node)
                        miSetAsMobileStartPage.Visible = miSetAsStartPage.Visible AndAlso HasMobile()
                    Case DesignerTreeNode.TreeNodeType.Ascx
                        ShowItems(miNewPage, miBuildCurrentPage, miCopy, miDelete, miRename)
                        If isLocatedUnderMenuPanelsDirectory(node) Then
                            ShowItems(miConfigure, miSetAsDefaultMenu)
                            miSetAsMobileDefaultMenu.Visible = HasMobile()
                        End If
                    Case DesignerTreeNode.TreeNodeType.Master
                        ShowItems(miNewPage, miShowContentPages, miSetAsDefaultMaster, miCopy, miDelete, miRename)
                        miSetAsMobileDefaultMaster.Visible = HasMobile()
                        ' New pages take the default top level master only in web application projects (PageCreator).
                        miSetAsDefaultTopMaster.Visible = AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                        miSetAsDefaultTopMasterMobile.Visible = miSetAsDefaultTopMaster.Visible AndAlso HasMobile()
                    Case DesignerTreeNode.TreeNodeType.Html, DesignerTreeNode.TreeNodeType.DatabaseQuery
                        ShowItems(miDelete)
                    Case DesignerTreeNode.TreeNodeType.Folder
                        ShowItems(miNewPage, miDelete)
                        ' Delete stays shown but is disabled when CanDeleteFolder refuses the
                        ' folder, so the developer can still see the command.
                        miDelete.Enabled = CanDeleteFolder(node)
                    Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                        ShowItems(miCodeTelescopeForCodeBehind, miBaseClassDocumentationForCodeBehind, miCodeCustomizationsForCodeBehind, _
                                  miLaunchVisualStudioForCodeBehind, miBuildCurrentPageForCodeBehind, miRunPageForCodeBehind, miDelete)
                    Case DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.CSharpClass
                        ShowItems(miCodeTelescopeForCodeBehind, miBaseClassDocumentationForCodeBehind, miCodeCustomizationsForCodeBehind, _
                                  miLaunchVisualStudioForCodeBehind, miDelete)
                        ' For class nodes this depends on CanCCMenuBeEnabled. Code-behind nodes
                        ' keep the Enabled value from the reset above.
                        miCodeCustomizationsForCodeBehind.Enabled = CanCCMenuBeEnabled()
                    Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                        ShowItems(miNewDB, miDatabase)
                    Case DesignerTreeNode.TreeNodeType.DatabaseTable, DesignerTreeNode.TreeNodeType.DatabaseView
                        ShowItems(miDatabase, miScanForChanges, miAcceptChanges, miIncludeInApplication)
                    Case DesignerTreeNode.TreeNodeType.Generic
                        ' The two checks are independent. The pages root gets New, and the
                        ' database root gets New Database Server and Synchronize. Any other
                        ' generic node shows nothing.
                        If node Is PresentationLayerNode Then ShowItems(miNewPage)
                        If node Is DatabaseNode Then ShowItems(miNewDB, miDatabase)
                End Select
            End If
            ' This value is stored so the toolbar's template list matches what the context menu
            ' offers.
            _showNewASPXPages = miNewPage.Visible

            ' Tracing an ASPX node: New is visible, so the first "-" shows. Configure is hidden,
            ' so the second "-" follows a separator and stays hidden. The result is that no two
            ' separators end up adjacent, and no separator leads the menu.
            Dim lastVisible As MenuItem = Nothing
            For Each item As MenuItem In Me.ctxMenu.MenuItems
                If item.Text = "-" Then item.Visible = Not IsNothing(lastVisible) AndAlso lastVisible.Text <> "-"
                If item.Visible Then lastVisible = item
            Next
            ' A separator left as the last visible item would close an empty group, so it is
            ' hidden.
            If Not IsNothing(lastVisible) AndAlso lastVisible.Text = "-" Then lastVisible.Visible = False
        End Sub

        ''' <summary>
        ''' Sets Visible only and leaves Enabled unchanged.
        ''' </summary>
        Private Shared Sub ShowItems(ByVal ParamArray items() As MenuItem)
            For Each item As MenuItem In items
                item.Visible = True
            Next
        End Sub

        ''' <summary>
        ''' The page folders every application is made with, in lower case: the pages tree shows
        ''' them, but CanDeleteFolder refuses them at the top of the tree.
        ''' </summary>
        Private _reservedFolderNames As List(Of String)

        ''' <summary>
        ''' Names are lower-cased with the same helper CanDeleteFolder uses, so the lookup ignores
        ''' case. This must run before CanDeleteFolder checks a folder directly under the pages
        ''' node, because until then the list is Nothing.
        ''' </summary>
        Private Sub InitializeReservedFolderNames()
            _reservedFolderNames = New List(Of String)
            For Each name As String In New String() {"Shared", "Master Pages", "Menu Panels", "Header and Footer", "Images", "Styles"}
                _reservedFolderNames.Add(StringUtils.InvariantLCase(name))
            Next
        End Sub

        ''' <summary>
        ''' True for a folder node of the pages tree whose folder exists and that is not one of the
        ''' reserved page folders directly under the pages node; a "Shared" folder deeper down is
        ''' the developer's own.
        ''' </summary>
        Friend Function CanDeleteFolder(ByVal node As DesignerTreeNode) As Boolean
            ' The Tag must hold the folder's path as a String; a non-folder node or any other kind
            ' of Tag gives False.
            If IsNothing(node) OrElse node.NodeType <> DesignerTreeNode.TreeNodeType.Folder OrElse Not TypeOf node.Tag Is String Then
                Return False
            End If
            ' For example, "IMAGES" directly under the pages node is refused, while an Images
            ' folder one level deeper passes on to the existence check.
            If node.Parent Is PresentationLayerNode AndAlso _reservedFolderNames.Contains(StringUtils.InvariantLCase(node.Text)) Then
                Return False
            End If
            ' A folder that no longer exists on disk gives False, so Delete is shown disabled for
            ' it.
            Return Directory.Exists(CStr(node.Tag))
        End Function

#End Region ' Contextual Menu Methods

    End Class

End Namespace
