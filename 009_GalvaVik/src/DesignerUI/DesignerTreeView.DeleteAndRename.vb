' Handles deleting and renaming items in the designer's page and database trees, opening the code
' customization tools, and refreshing the database tree after entity changes. Each menu handler
' first saves all work, then either passes the selected node to the matching delete routine or
' starts a label edit. The before and after label-edit handlers work as a pair: one switches the
' Delete shortcut off for the edit and the other switches it back on. The after-edit handler
' validates the new name, renames the files, updates the default menu and master page settings,
' raises change events and reselects the renamed node. Entity change events set force-refresh
' flags that are not cleared here, so a deferred change can still trigger a rebuild on a later,
' non-deferred event.
#Region "Imports statements"
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports System.IO
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentElements

#End Region

Namespace DesignerUI

    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region "Private variables"
        'This flag is used to indicated if a complete refresh is necessary

#End Region
#Region "Menu handlers for page related stuff"
        ''' <summary>
        ''' Deletes the selected tree node, choosing the delete routine by node type. A click is
        ''' ignored when the item is hidden or disabled, when the save fails or is cancelled, when
        ''' nothing is selected, or while the node's label is being edited.
        ''' </summary>
        Private Sub miDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDelete.Click
            If miDelete.Visible Then
                If Not miDelete.Enabled Then
                    Exit Sub
                End If

                If Not FileMenuHandler.Save Then
                    Exit Sub
                End If

                Dim ruleExcepetionNeeded As Boolean
                Dim deleteSuccessful As Boolean

                Dim currentNode As DesignerTreeNode = Me.CurrentSelectedNode
                If IsNothing(currentNode) Then
                    Exit Sub
                ElseIf currentNode.IsEditing Then
                    Exit Sub
                End If

                deleteSuccessful = False
                ruleExcepetionNeeded = False

                ' Page-like nodes (markup and code-behind files) share one page delete routine,
                ' while class, folder and database query nodes each have their own. Node types not
                ' listed leave deleteSuccessful False, so nothing further happens.
                Select Case currentNode.NodeType
                    Case DesignerTreeNode.TreeNodeType.Aspx, _
                         DesignerTreeNode.TreeNodeType.Ascx, _
                         DesignerTreeNode.TreeNodeType.Html, _
                         DesignerTreeNode.TreeNodeType.Master, _
                         DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, _
                         DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                        deleteSuccessful = EditMenuHandler.DeletePage()

                    Case DesignerTreeNode.TreeNodeType.VisualBasicClass, _
                         DesignerTreeNode.TreeNodeType.CSharpClass
                        deleteSuccessful = EditMenuHandler.DeleteClasses()

                    Case DesignerTreeNode.TreeNodeType.Folder
                        deleteSuccessful = EditMenuHandler.DeleteFolder()

                    Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                        deleteSuccessful = TableHandler.DeleteQuery()
                End Select

                If deleteSuccessful Then
                    ActionAfterDelete(ruleExcepetionNeeded)
                End If

                ' For database node types, the change status is reset and the application is
                ' rebuilt with the fixed flag set shown, using the current pre-compilation
                ' setting.
                If deleteSuccessful Then
                    If currentNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseConnection OrElse _
                    currentNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField OrElse _
                    currentNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery OrElse _
                    currentNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseTable OrElse _
                    currentNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseView Then

                        StateManager.ChangeType = StateManager.BuildStatus.None
                        BuildMenuHandler.BuildApplication(False, True, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the whole tree after a delete, then re-renders the tabs for whichever node ends
        ''' up selected.
        ''' </summary>
        Private Sub ActionAfterDelete(ByVal ruleExceptionNeeded As Boolean)

            Dim mainFormInstance As MainForm = MainForm.Instance

            mainFormInstance.objTreeView.RefreshRoot("", True)

            'get the selected node. If this is a folder, then select the first aspx/ascx/master in the folder.
            'If folder is missing, this function automatically selects the first aspx/ascx/master in the project.
            Dim currentNode As DesignerTreeNode = mainFormInstance.objTreeView.CurrentSelectedNode

            If Not IsNothing(currentNode) AndAlso currentNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                SelectFirstApplicationAspxAscxNode()
            End If

            ' When the rule exception flag is on and a Generic node is selected, the tabs are
            ' rendered with TabInterface.RuleExceptionForTab set and the node's Tag temporarily
            ' set to "Databases". Both are reset right after RenderTabs, so the override applies
            ' to this one render only.
            If ruleExceptionNeeded AndAlso Not IsNothing(mainFormInstance.objTreeView.CurrentSelectedNode) AndAlso _
                DirectCast(mainFormInstance.objTreeView.CurrentSelectedNode, DesignerTreeNode). _
                    NodeType = DesignerTreeNode.TreeNodeType.Generic Then

                TabInterface.RuleExceptionForTab = True
                mainFormInstance.objTreeView.CurrentSelectedNode.Tag = "Databases"
                TabInterface.RenderTabs(mainFormInstance.objTreeView.CurrentSelectedNode, False)
                TabInterface.RuleExceptionForTab = False
                mainFormInstance.objTreeView.CurrentSelectedNode.Tag = Nothing
            Else
                TabInterface.RenderTabs(mainFormInstance.objTreeView.CurrentSelectedNode, False)
            End If

        End Sub

        ''' <summary>
        ''' Finds the first node that is neither a folder nor Generic. It checks the direct children
        ''' in order and, if none qualifies, descends into the first child only. Example: children
        ''' [FolderA, Page1] return Page1; children [FolderA containing Page2, FolderB] recurse into
        ''' FolderA and return Page2. A missing or childless node returns Nothing, so the search
        ''' ends with Nothing whenever the first child at some level has no children.
        ''' </summary>
        Friend Shared Function GetFirstLeafNode(ByVal parentNode As DesignerTreeNode) As DesignerTreeNode
            If IsNothing(parentNode) OrElse parentNode.GetNodeCount(False) <= 0 Then
                Return Nothing
            End If

            Dim nextNode As DesignerTreeNode
            ' Iterating with a DesignerTreeNode loop variable requires every child node to be of
            ' that type.
            For Each nextNode In parentNode.Nodes
                If Not nextNode.NodeType = DesignerTreeNode.TreeNodeType.Folder AndAlso _
                Not nextNode.NodeType = DesignerTreeNode.TreeNodeType.Generic Then
                    Return nextNode
                End If
            Next
            Return GetFirstLeafNode(parentNode.Nodes(0))
        End Function

        ''' <summary>
        ''' Starts an in-place rename of the selected node after a successful save; the root node,
        ''' which has no parent, cannot be renamed. LabelEdit must be enabled before BeginEdit can
        ''' open the editor, and the rename itself happens in the AfterLabelEdit handler.
        ''' </summary>
        Private Sub miRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRename.Click
            'Saving everything, starting a rename operation
            If Not FileMenuHandler.Save Then
                Exit Sub
            End If

            If (Me.CurrentSelectedNode IsNot Nothing) AndAlso (Me.CurrentSelectedNode.Parent IsNot Nothing) Then
                Me.LabelEdit = True

                If Not Me.CurrentSelectedNode.IsEditing Then
                    Me.CurrentSelectedNode.BeginEdit()
                End If

            End If
        End Sub
        ''' <summary>
        ''' Saves everything, then opens the code customization wizard for the selected node's
        ''' component definition. That definition is Nothing when the node has no existing CBF file.
        ''' </summary>
        Friend Sub miCodeCustomizations_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCodeCustomizations.Click
            'save everything
            If Not FileMenuHandler.Save() Then
                Exit Sub
            End If
            ' Assigning the instance to the event-bound field connects OnBuildComplete to the main
            ' form's BuildComplete event, so the wizard can be reopened after an automatic build.
            _mainFormInstance = MainForm.Instance
            CustomizationWizardDialog.InvokeCodeCustomizationWizard(GetCurrentCBF, "", "")
        End Sub

        Friend Sub miCodeTelescope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCodeTelescope.Click
            'save everything
            If Not FileMenuHandler.Save() Then
                Exit Sub
            End If
            TabInterface.SelectPrimaryTab(TabInterface.PrimaryTabs.CodeTelescope)
        End Sub
#End Region
#Region "Page node Events moved from MainFormInstance"

#Region "BeforeLabelEdit event handler"
        ''' <summary>
        ''' While a label is being edited, the Delete shortcut is removed from both delete menu
        ''' items, so the Delete key edits the label text instead of deleting the node.
        ''' AfterLabelEdit restores the shortcut.
        ''' </summary>
        Private Sub DesignerTreeView_BeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles codeTree.BeforeLabelEdit, dbTree.BeforeLabelEdit
            miDelete.Shortcut = Shortcut.None
            MainForm.Instance.miEdit_Delete.Shortcut = Shortcut.None
            SetEditorTakeFocus(False)
        End Sub
        'simply sees if this is an ASPX page. Does not care if there is a CBF.
        Private Function IsAspxPage(ByVal fullPathToASPXpage As String) As Boolean
            ' Maps the path to its .html form, then probes the .aspx, .ascx and .xml files with
            ' that base name. It returns True only when the page is stored as an .aspx file, or as
            ' an .xml file whose text contains a Page type marker. Example: "C:\App\Orders.aspx"
            ' becomes "C:\App\Orders.html", and C:\App\Orders.aspx is checked first.
            If IsNothing(fullPathToASPXpage) Then
                Return False
            End If

            'Convert page name to htmlfull path. 
            Dim pageName As String = fullPathToASPXpage
            If pageName.EndsWith(".aspx") Then
                pageName = pageName.Replace(".aspx", ".html")
            End If
            If pageName.EndsWith(".ascx") Then
                pageName = pageName.Replace(".ascx", ".html")
            End If

            'Aspx or HTML distinction code removed
            'everything is now Aspx or XML
            If pageName.EndsWith(".xml") Then
                pageName = pageName.Replace(".xml", ".html")
            End If

            If pageName = "" Then
                Return False
            End If

            ' Preview files, recognised by a ".preview.html" suffix or a preview marker in the
            ' path, never count as pages.
            If pageName.EndsWith(".preview.html") OrElse pageName.IndexOf("%lanrodex_page_preview%_", StringComparison.InvariantCulture) >= 0 Then
                Return False
            End If

            Dim aspxFullPath As String = pageName.Replace(".html", ".aspx")
            Dim ascxFullPath As String = pageName.Replace(".html", ".ascx")
            Dim htmlFullPath As String = pageName.Replace(".html", ".xml")


            Dim storedAsAspx As Boolean = False
            Dim storedAsAscx As Boolean = False

            If File.Exists(aspxFullPath) Then
                storedAsAspx = True
            ElseIf File.Exists(ascxFullPath) Then
                storedAsAscx = True
            ElseIf File.Exists(htmlFullPath) Then
                ' An .xml file with no Page type marker is treated as a control.
                Dim data As String
                data = CommonUtils.ReadTextFile(htmlFullPath)
                If (data.IndexOf("<Type>Page</Type", StringComparison.InvariantCulture) >= 0) Then
                    storedAsAspx = True

                Else
                    storedAsAscx = True
                End If
            End If

            ' The date selector and large list selector files are excluded however they are
            ' stored.
            If (pageName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("DATESELECTOR.HTML") OrElse _
                pageName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("LARGELISTSELECTOR.HTML")) Then
                storedAsAspx = False
                storedAsAscx = False
            End If

            If storedAsAspx Then
                Return True
            ElseIf storedAsAscx Then
                Return False
            Else
                Return False
            End If

        End Function

#End Region
#Region "AfterLabelEdit event handler"

        Private Sub SetEditorTakeFocus(ByVal takeFocus As Boolean)
        End Sub

        ''' <summary>
        ''' Completes a rename. It re-enables the Delete shortcuts and rejects the edit if there is
        ''' no application directory or renaming is currently not allowed. For page, control and
        ''' master nodes it validates the name, asks for confirmation, renames the files and updates
        ''' dependent settings. When no node, parent or label is available (the label is Nothing if
        ''' the user leaves the edit unchanged), only the new-item flag is cleared.
        ''' </summary>
        Private Sub DesignerTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles codeTree.AfterLabelEdit, dbTree.AfterLabelEdit
            Dim mainFormInstance As MainForm = MainForm.Instance

            If Not IsNothing(mainFormInstance) Then
                If IsNothing(mainFormInstance.objTreeView.ApplicationDirectory) Then
                    e.CancelEdit = True
                    Exit Sub
                End If
            End If

            miDelete.Shortcut = Shortcut.Del
            MainForm.Instance.miEdit_Delete.Shortcut = Shortcut.Del
            SetEditorTakeFocus(True)

            ' The context menu state is refreshed first because the check below reads the rename
            ' item's Enabled and Visible flags.
            UpdateContextMenu()

            If (Not Me.miRename.Enabled) OrElse (Not Me.miRename.Visible) Then
                e.CancelEdit = True
                Exit Sub
            End If

            If Not IsNothing(Me.CurrentSelectedNode) AndAlso Not IsNothing(Me.CurrentSelectedNode.Parent) AndAlso Not IsNothing(e) AndAlso Not IsNothing(e.Label) Then
                Dim nodeType As DesignerTreeNode.TreeNodeType = DirectCast(Me.CurrentSelectedNode, DesignerTreeNode).NodeType
                Dim canRename As Boolean = True
                ' Despite its name, this holds the new label. For page nodes the matching
                ' extension is added when it is missing, so typing "Orders2" on an Aspx node gives
                ' "Orders2.aspx".
                Dim TagOriginalValueBeforeEdit As String = e.Label
                If (nodeType = DesignerTreeNode.TreeNodeType.Aspx) Or (nodeType = DesignerTreeNode.TreeNodeType.Ascx) Or (nodeType = DesignerTreeNode.TreeNodeType.Master) Then

                    If nodeType = DesignerTreeNode.TreeNodeType.Aspx AndAlso Not TagOriginalValueBeforeEdit.EndsWith(".aspx") Then
                        TagOriginalValueBeforeEdit = TagOriginalValueBeforeEdit & ".aspx"
                    ElseIf nodeType = DesignerTreeNode.TreeNodeType.Ascx AndAlso Not TagOriginalValueBeforeEdit.EndsWith(".ascx") Then
                        TagOriginalValueBeforeEdit = TagOriginalValueBeforeEdit & ".ascx"
                    ElseIf nodeType = DesignerTreeNode.TreeNodeType.Master AndAlso Not TagOriginalValueBeforeEdit.EndsWith(".master") Then
                        TagOriginalValueBeforeEdit = TagOriginalValueBeforeEdit & ".master"
                    End If

                    ' The node Tag holds the original full file path. Its simple name is compared
                    ' case-insensitively with the three shared selector and export files, which
                    ' may not be renamed.
                    Dim tagOriginalText As String = CStr(Me.CurrentSelectedNode.Tag)
                    Dim tagOriginalTextSimpleName As String = Path.GetFileNameWithoutExtension(tagOriginalText)
                    If BaseClasses.Utils.StringUtils.InvariantUCase(tagOriginalTextSimpleName) = "DATESELECTOR" Or _
                        BaseClasses.Utils.StringUtils.InvariantUCase(tagOriginalTextSimpleName) = "LARGELISTSELECTOR" Or _
                        BaseClasses.Utils.StringUtils.InvariantUCase(tagOriginalTextSimpleName) = "EXPORTFIELDVALUE" Then
                        MessageBox.Show("Rename is not allowed on " & tagOriginalText & " because it is a shared resource.", "Rename Not Allowed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        canRename = False
                    End If

                    If canRename Then
                        Try
                            ' ValidatePageName throws an exception with a user-facing message for
                            ' any invalid name; that message is shown and the rename is refused.
                            ValidatePageName(TagOriginalValueBeforeEdit, True)
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Invalid name", MessageBoxButtons.OK)
                            canRename = False
                        End Try
                    End If

                    ' A refused name cancels this edit and immediately reopens the editor so the
                    ' user can type another name.
                    If Not canRename Then
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If

                    ' The node text shows the new name only while the warning dialog is open, and
                    ' is restored either way. A node that was just created (_isNewASCXorMaster
                    ' set) skips the warning once and clears the flag.
                    If (nodeType = DesignerTreeNode.TreeNodeType.Ascx) Then
                        Dim tmp As String = CurrentSelectedNode.Text
                        CurrentSelectedNode.Text = TagOriginalValueBeforeEdit

                        If _isNewASCXorMaster Then
                            _isNewASCXorMaster = False
                        ElseIf MessageBox.Show("You are renaming an ASCX control that may be used by other pages and controls in your application.  After renaming you will need to update all references to this control with the new name of the control. Otherwise your application may not compile and run correctly. " & vbCrLf & vbCrLf & "Are you sure you wish to proceed?", "Rename ASCX Control?", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                            e.CancelEdit = True
                            CurrentSelectedNode.Text = tmp
                            Exit Sub
                        End If
                        CurrentSelectedNode.Text = tmp
                    End If

                    If nodeType = DesignerTreeNode.TreeNodeType.Master Then
                        Dim tmp As String = CurrentSelectedNode.Text
                        CurrentSelectedNode.Text = TagOriginalValueBeforeEdit

                        If _isNewASCXorMaster Then
                            _isNewASCXorMaster = False
                        ElseIf MessageBox.Show("You are renaming a Master Page that may be used by other pages in your application.  After renaming you will need to update all references to this page with the new name. Otherwise your application may not compile and run correctly. " & vbCrLf & vbCrLf & "Are you sure you wish to proceed?", "Rename Master Page?", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                            e.CancelEdit = True
                            CurrentSelectedNode.Text = tmp
                            Exit Sub
                        End If
                        CurrentSelectedNode.Text = tmp
                    End If

                    ' The mobile start page gets the same confirmation, compared against the
                    ' node's current text.
                    If CurrentSelectedNode.Text.Equals(ApplicationFunctions.GetMobileStartPagePathFilename()) Then
                        Dim tmp As String = CurrentSelectedNode.Text
                        CurrentSelectedNode.Text = TagOriginalValueBeforeEdit

                        If MessageBox.Show("You are renaming an ASCX control that may be used by other pages and controls in your application.  After renaming you will need to update all references to this control with the new name of the control. Otherwise your application may not compile and run correctly. " & vbCrLf & vbCrLf & "Are you sure you wish to proceed?", "Rename Mobile Start Page?", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                            e.CancelEdit = True
                            CurrentSelectedNode.Text = tmp
                            Exit Sub
                        End If
                        CurrentSelectedNode.Text = tmp
                    End If

                    Dim parentNode As DesignerTreeNode = DirectCast(Me.CurrentSelectedNode.Parent, DesignerTreeNode)
                    Dim success As Boolean = False

                    Dim DefaultMasterPageTargetFilePath As String
                    Dim targetPageName As String
                    ' Locking on the BuildMenuHandler type serialises the rename and the setting
                    ' updates with any other code that locks that same object.
                    SyncLock (GetType(BuildMenuHandler))
                        Try
                            FileMenuHandler.Save(True)

                            ' The new path replaces the node's current text with the new name
                            ' inside the original path. Example: Tag "C:\App\Pages\Orders.aspx",
                            ' text "Orders.aspx" and new name "Orders2.aspx" give
                            ' "C:\App\Pages\Orders2.aspx". When RenamePage returns False, the
                            ' handler returns with success set, so the Finally block cancels the
                            ' edit and reopens the editor.
                            If Not FileManager.RenamePage(tagOriginalText, tagOriginalText.Replace(Me.CurrentSelectedNode.Text, TagOriginalValueBeforeEdit)) Then
                                success = True
                                Return
                            End If
                        Catch ex As Exception
                            MessageBox.Show("Unable to rename page " & Me.CurrentSelectedNode.Text & " to " & e.Label & ". " & ex.Message, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        Finally
                            ' Finally runs on every exit from the Try. When success is False (a
                            ' completed rename or an exception), the label edit is ended and
                            ' cancelled and LabelEdit is switched off, so the node text comes from
                            ' the tree refresh below.
                            If success Then
                                e.CancelEdit = True
                                e.Node.BeginEdit()
                            Else

                                e.Node.EndEdit(True)
                                miDelete.Shortcut = Shortcut.Del
                                e.CancelEdit = True
                                Me.LabelEdit = False
                            End If
                        End Try


                        ' The layout paths use the .xml extension in the original directory.
                        ' Renaming Orders.aspx to Orders2.aspx gives ...\Orders.xml and
                        ' ...\Orders2.xml.
                        Dim oldHtmlPath As String = Path.GetDirectoryName(tagOriginalText) & "\" & _
                                                    Path.GetFileNameWithoutExtension(tagOriginalText) & ".xml"

                        Dim newHtmlPath As String = Path.GetDirectoryName(tagOriginalText) & "\" & _
                                                    Path.GetFileNameWithoutExtension(TagOriginalValueBeforeEdit) & ".xml"

                        'now the new page needs to be added with the actual extension from the old page
                        Dim newActualPagePath As String = newHtmlPath.Replace(".xml", tagOriginalText.Substring(tagOriginalText.LastIndexOf(".")))
                        ' The new page path takes the original extension: newHtmlPath
                        ' "...\Orders2.xml" with ".aspx" from the old Tag gives
                        ' "...\Orders2.aspx", which is passed to RenameFramesID.
                        MainForm.Instance.CurrentStateManager.RenameFramesID(newActualPagePath)

                        Dim defaultMenuLocationPath As String
                        defaultMenuLocationPath = SharedUtils.GetApplicationDirectory() & "\" & CStr(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                        ' When the large-device default menu location points at the renamed
                        ' layout, the setting is rewritten as a path relative to the application
                        ' directory and a Menu change event is raised.
                        If BaseClasses.Utils.StringUtils.InvariantUCase(defaultMenuLocationPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(oldHtmlPath)) Then
                            AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), newHtmlPath), Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            Dim evtArgs As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.Menu, EntityChangeEventArgs.EntityAction.Changed, "", False)
                            MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(MainForm.Instance, evtArgs)
                        End If

                        Dim oldMasterFilePath As String = Path.GetDirectoryName(tagOriginalText) & "\" & _
                                                    Path.GetFileNameWithoutExtension(tagOriginalText) & ".master"

                        Dim newMasterFilePath As String = Path.GetDirectoryName(tagOriginalText) & "\" & _
                                                    Path.GetFileNameWithoutExtension(TagOriginalValueBeforeEdit) & ".master"

                        ' The default master page setting is a virtual path. Removing "~" and
                        ' turning "/" into "\" makes it comparable with a file path, so
                        ' "~/Shared/Main.master" becomes the application directory followed by
                        ' "\Shared\Main.master".
                        DefaultMasterPageTargetFilePath = SharedUtils.GetApplicationDirectory() & _
                          CStr(AppInfoSettings.Current.GetOptionValue("DefaultMasterPage", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)).Replace("~", "").Replace("/", "\")
                        If BaseClasses.Utils.StringUtils.InvariantUCase(DefaultMasterPageTargetFilePath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(oldMasterFilePath)) Then
                            Dim defaultMasterPageFileName As String
                            defaultMasterPageFileName = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ' Only the file name inside the stored setting is replaced, keeping
                            ' its virtual form. Renaming Main.master to Site.master turns
                            ' "~/Shared/Main.master" into "~/Shared/Site.master".
                            targetPageName = defaultMasterPageFileName.Replace(New FileInfo(oldMasterFilePath).Name, _
                                                                               New FileInfo(newMasterFilePath).Name)
                            AppInfoSettings.Current.SetOptionValue("DefaultMasterPage", targetPageName, Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

                        End If

                        ' The rename event carries both layout paths in its name, joined as
                        ' "old<>new".
                        Dim evtArgs2 As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Renamed, oldHtmlPath & "<>" & newHtmlPath, False)

                        MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(MainForm.Instance, evtArgs2)
                        RefreshPresentationLayerNode()


                        Dim newlyMovedNode As DesignerTreeNode

                        ' After the presentation layer refresh, the renamed node is looked up by
                        ' its new name among the parent's direct children and selected. If
                        ' SelectedNode stays Nothing, the backing field is set directly, and
                        ' AfterSelect is called by hand to run the selection logic.
                        newlyMovedNode = parentNode.FindNode(TagOriginalValueBeforeEdit, False)

                        If Not IsNothing(newlyMovedNode) Then

                            SelectedNode = newlyMovedNode

                            If SelectedNode Is Nothing Then
                                _CurrentSelectedNode = newlyMovedNode
                            End If

                            DesignerTreeView_AfterSelect(sender, New TreeViewEventArgs(newlyMovedNode))
                        End If
                    End SyncLock

                End If

            Else
                ' No rename took place, so a new control or master page loses its one-time skip of
                ' the rename warning.
                _isNewASCXorMaster = False

            End If

        End Sub

        ''' <summary>
        ''' Used to validate page names and give quick error message.
        ''' </summary>
        Friend Sub ValidatePageName(ByVal newName As String, ByVal checkWithClassFiles As Boolean)
            ' Checks run in this order: name pattern, reserved word, clash with an existing page
            ' or control, then optionally clash with data access class names. The first failure
            ' throws an Exception carrying the message to show.
            Dim legalPageNameRegex As Regex
            ' When the application's original version is below 10.0.0, underscores are allowed in
            ' names; otherwise hyphens are allowed instead. Both patterns require a leading letter
            ' and exactly one dot: "Orders2.aspx" passes, while "2Orders.aspx" and "My Page.aspx"
            ' fail.
            If AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0) Then
                legalPageNameRegex = New Regex("^[a-zA-Z]+[a-zA-Z0-9_]*\.[a-zA-Z0-9_]*$")
            Else
                legalPageNameRegex = New Regex("^[a-zA-Z]+[a-zA-Z0-9\-]*\.[a-zA-Z0-9\-]*$")
            End If
            If Not legalPageNameRegex.IsMatch(newName) Then
                Dim ex As New Exception("The name """ & newName & """ is invalid. It must start with a letter and must not contain spaces or special characters.  Please select a different name.")
                Throw ex
            End If

            ' The regex guarantees a dot, so IndexOf finds one here, and the simple name is
            ' everything before it.
            Dim newSimpleName As String = newName.Substring(0, newName.IndexOf(".", StringComparison.InvariantCulture)) ' remove extension
            'Are we renaming to a Reserved-word?
            If ReservedWords.Instance.IsReserved(newSimpleName) Then
                Dim ex As New Exception("""" & newSimpleName & """ is a reserved word.  Please select a different name.")
                Throw ex
            End If

            'Are we renaming the page to generated page?
            'generated page (having the same name and in same folder).

            'OK start running these tests
            Dim newPageSuffix As String = BaseClasses.Utils.StringUtils.InvariantLCase(newName)
            ' A name ending in "gen" is checked under its base name: "OrdersGen.aspx" gives
            ' "ordersgen.aspx", then "orders.aspx".
            If BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName).EndsWith("gen") Then
                newPageSuffix = newPageSuffix.Replace("gen.", ".")
            End If

            Dim newPageSuffixASCX As String
            ' The counterpart with the other page extension is also checked, so "orders.aspx" is
            ' tested as "orders.ascx" too. For other extensions the counterpart stays unset.
            If newName.EndsWith(".aspx") Then
                newPageSuffixASCX = newPageSuffix.Replace(".aspx", ".ascx")
            ElseIf newName.EndsWith(".ascx") Then
                newPageSuffixASCX = newPageSuffix.Replace(".ascx", ".aspx")
            End If

            'There are some additional checks need to be performed if the node has just been added.
            ' If the tree is null, we are loading a new XML file and so there is no pres layer tree to check
            If Not (PresentationLayerNode Is Nothing) Then
                Dim oldNodeIParent As System.Windows.Forms.TreeNode
                ' there can be user-named ASPX file name that conflicts with ASCX file name used by system.
                oldNodeIParent = PresentationLayerNode.FindNode(newPageSuffix, True)
                ' The counterpart search runs only when the direct name finds no node. A hit from
                ' either search raises an error naming the clashing node's Tag.
                If IsNothing(oldNodeIParent) Then
                    oldNodeIParent = PresentationLayerNode.FindNode(newPageSuffixASCX, True)
                End If

                If Not IsNothing(oldNodeIParent) Then
                    Dim ex As New Exception("The name """ & newSimpleName & """ is already being used by " & CStr(oldNodeIParent.Tag) & ".  Please select a different name.")
                    Throw ex
                End If
            End If

            ' Each deployable table name yields seven generated class names. A case-insensitive
            ' match with any of them falls through to the throw, while the Else branch moves on to
            ' the next table. Example: if the name equals a table's record class name, the error
            ' names that table.
            If checkWithClassFiles Then
                Dim possibleConflicts() As String
                possibleConflicts = ApplicationFunctions.GetDeployableTableNames()
                For Each tableName As String In possibleConflicts
                    If Not (BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetTableSqlAccessClassName(tableName, Nothing, False))) Then
                        If BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetTableSqlAccessBaseClassName(tableName)) Then
                        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetRecordClassName(tableName)) Then
                        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetRecordBaseClassName(tableName)) Then
                        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetTableAccessClassName(tableName)) Then
                        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetTableAccessBaseClassName(tableName)) Then
                        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(newSimpleName) = BaseClasses.Utils.StringUtils.InvariantLCase(NamingPolicy.GetTableAccessDefinitionClassName(tableName)) Then
                        Else
                            Continue For
                        End If
                    End If

                    Dim ex As New Exception("The name """ & newSimpleName & """ conflicts with a Data Access class name used for the """ & tableName & """ table, view, or custom query.  Please select a different name.")
                    Throw ex
                Next
            End If


        End Sub

#End Region
#Region "Code Customization"
        ''' <summary>
        ''' Reopens the code customization wizard once, after a build that was requested for it. The
        ''' request flag is cleared first so later builds do not reopen the wizard; a failed build
        ''' shows a message instead.
        ''' </summary>
        Private Sub OnBuildComplete(ByVal sender As Object, ByVal args As BuildCompleteEventArgs) Handles _mainFormInstance.BuildComplete
            If MainForm.Instance.AutoBuildCCWRequested() = True Then
                MainForm.Instance.AutoBuildCCWRequested = False
                If args.BuildWasSuccessful Then
                    CustomizationWizardDialog.InvokeCodeCustomizationWizard(GetCurrentCBF, "", "")
                Else
                    MessageBox.Show("The application build did not complete successfully, so the Code Customization Wizard will not be re-invoked.", "Code Customization Wizard Cancelled", MessageBoxButtons.OK)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the component definition from the selected node's CBF file, or Nothing when no
        ''' node is selected or that file does not exist.
        ''' </summary>
        Private Function GetCurrentCBF() As Designer.Cdf.ComponentDefinition
            If Not IsNothing(Me.CurrentSelectedNode) AndAlso TypeOf Me.CurrentSelectedNode Is DesignerTreeNode Then
                Dim lastNode As DesignerTreeNode = DirectCast(Me.CurrentSelectedNode, DesignerTreeNode)
                Dim ccAvailablePath As String = ""
                ccAvailablePath = lastNode.CBFFile
                If File.Exists(ccAvailablePath) Then
                    Return PagePropertiesPageUtils.GetComponentDefinition(ccAvailablePath)
                End If
            End If

            Return Nothing
        End Function
#End Region 'Code Customization
#End Region

#Region " Event handler for entity change events "

        ''' <summary>
        ''' Applies an entity change to the trees, but does nothing until a non-empty application
        ''' directory is set.
        ''' </summary>
        Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
            If IsNothing(Me.ApplicationDirectory) Then
                Exit Sub
            End If
            If Me.ApplicationDirectory.Length = 0 Then
                Exit Sub
            End If

            Try
                ' BeginUpdate is matched by EndUpdate in the Finally, so painting resumes even
                ' after the early Exit Sub below or an exception.
                dbTree.BeginUpdate()

                ' The pages flag is not cleared here, so a deferred change can still refresh the
                ' generated application node on a later call with Defer False.
                If ShouldEntityChangeForceReinitalizePagesTree(sender, e) OrElse _forceRefreshPagesTree Then
                    _forceRefreshPagesTree = True
                    If Not e.Defer Then
                        RefreshGeneratedApplicationNode()
                    End If
                End If

                ' The database tree is left alone unless this change, an earlier deferred one, or
                ' the page properties page asks for a refresh.
                If Not ShouldEntityChangeForceReinitalizeDatabasesTree(sender, e) AndAlso Not _forceRefreshDatabasesTree AndAlso Not PagePropertiesPage.NeedToRefresh Then
                    Exit Sub
                End If

                Dim refreshDatabases As Boolean = False
                If ShouldEntityChangeForceReinitalizeDatabasesTree(sender, e) OrElse _forceRefreshDatabasesTree Then
                    _forceRefreshDatabasesTree = True
                    refreshDatabases = True
                End If

                If Not e.Defer Then
                    Dim strLastName As String = ""
                    Dim strLastFullPath As String = ""
                    If refreshDatabases Then
                        If (dbTree.SelectedNode IsNot Nothing) Then
                            ' A node marked deleted will not exist after the rebuild, so the
                            ' selection moves to its parent first.
                            If dbTree.SelectedNode.Text.Contains("deleted") Then
                                dbTree.SelectedNode = dbTree.SelectedNode.Parent
                            End If
                            Dim lastSelectedNode As TreeNode = dbTree.SelectedNode
                            ' The name and full path are recorded with the (added), (deleted),
                            ' (renamed) and (changed) markers removed, so they still match after
                            ' the rebuild changes the markers. Example: "Databases\Customers
                            ' (changed)" becomes "Databases\Customers".
                            Dim changelessName As String = lastSelectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
                            strLastName = lastSelectedNode.Name
                            strLastFullPath = lastSelectedNode.FullPath.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
                        End If

                        RefreshDatabaseNode(_selectChangedNode, True)
                    End If

                    ' After the rebuild, the whole tree is searched for nodes with the recorded
                    ' Name, and the first one whose cleaned full path matches is reselected.
                    If _selectChangedNode AndAlso dbTree.SelectedNode IsNot Nothing Then
                        Dim currentNode As TreeNode = Nothing
                        dbTree.SelectedNode = Nothing
                        Dim allNodes() As TreeNode = dbTree.Nodes.Find(strLastName, True)
                        For Each currentNode In allNodes
                            If (currentNode IsNot Nothing) Then
                                Dim fullPath As String = currentNode.FullPath
                                fullPath = fullPath.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
                                If (fullPath.Equals(strLastFullPath)) Then
                                    Me.SelectedNode = currentNode
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                End If


            Catch ex As Exception
                ' Failures are logged with the change type and action as numbers plus the name,
                ' rather than being passed to the caller.
                CommonUtils.LogEvent("Error while handling refresh event", "type:" & CInt(e.Type) & " Action: " & CInt(e.Action) & " Name:" & e.Name, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
            Finally
                dbTree.EndUpdate()
            End Try
        End Sub
#End Region


    End Class
End Namespace
