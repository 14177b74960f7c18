' Shows the properties panel for the node selected in the project tree, decides which tabs it
' offers (general, design-and-preview) and refreshes their content. Entity-change events from the
' main form, tab selection changes and the page becoming visible all lead into RefreshContents.
' RefreshContents takes the current tree selection, may save pending edits, refreshes the tab
' matching the last one used, and rebuilds the tab set when a different node was just clicked.
' These paths share _selectedTreeNode and _lastTab, the _isRefreshing reentrancy guard, and the
' _forceRefreshContents flag, which holds a change that could not be shown at once. Separate entry
' points load files into the code editor work area and the code customizations tab, and remember
' the file's last seen write time so a later outside change can prompt a reload.
Option Explicit On 
Option Strict On

Imports System.Threading
Imports System.Xml
Imports System.IO
Imports System.IO.Path

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics
Imports System.Security.Permissions
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Main.MainForm
Imports GalvaVik.Designer.CommonUtils

Namespace DesignerUI

    Friend Class PagePropertiesPage

        ''' <summary>
        ''' Set by HandleEntityChange when a change needs a reload, and cleared at the start of
        ''' RefreshContents. VisibleChanged checks it so that a change which arrived while the page
        ''' was hidden, deferred or on another main tab is applied once the page is shown.
        ''' </summary>
        Friend _forceRefreshContents As Boolean = False
        ''' <summary>
        ''' True only after InitializeComponent has run, so SelectionChanged events raised while the
        ''' tabs are first built are ignored.
        ''' </summary>
        Private _isInitialized As Boolean = False
        ''' <summary>
        ''' Reentrancy guard. RefreshContents returns at once while it is set, and SelectionChanged
        ''' ignores tab changes made by RefreshContents itself, such as reselecting the last tab.
        ''' </summary>
        Private _isRefreshing As Boolean = False
        ''' <summary>
        ''' The node last taken by RefreshContents. It is compared by reference to detect a newly
        ''' clicked node, and by CBFFile to decide whether the undo buffer may be kept.
        ''' </summary>
        Private _selectedTreeNode As DesignerTreeNode
        ''' <summary>
        ''' Shared by all instances. It is set when a design-and-preview refresh fails, so the next
        ''' RefreshDesignAndPreviewTab rebuilds the tree even when the layout file is unchanged.
        ''' </summary>
        Friend Shared NeedToRefresh As Boolean = True

        ''' <summary>
        ''' Makes the design-and-preview tab the one carried over and reselected the next time a new
        ''' node is clicked.
        ''' </summary>
        Friend Sub ResetLastTab()
            _lastTab = DesignerMainTabControl.DesignAndPreviewPageTabName
        End Sub

        ''' <summary>
        ''' Name of the tab the user last chose. RefreshContents uses it to pick which tab's content
        ''' to refresh for a new node and to reselect that tab after the tab set is rebuilt.
        ''' </summary>
        Private _lastTab As String = DesignerMainTabControl.DesignAndPreviewPageTabName
        Friend Property LastTab() As String
            Get
                Return _lastTab
            End Get
            Set(ByVal Value As String)
                _lastTab = Value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the reentrancy guard; setting it to True from outside makes RefreshContents
        ''' return without doing anything until it is cleared.
        ''' </summary>
        Friend Property IsRefreshing() As Boolean
            Get
                Return Me._isRefreshing
            End Get
            Set(ByVal Value As Boolean)
                Me._isRefreshing = Value
            End Set
        End Property

        ''' <summary>
        ''' When mfInstance is Nothing, no change notifications are subscribed, and the page
        ''' refreshes only through tab selection and visibility.
        ''' </summary>
        Friend Sub New(ByRef mfInstance As MainForm)

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            _isInitialized = True
            _isRefreshing = False

            ' The page subscribes twice: to the main form's handler event and to a shared delegate
            ' list keyed by the full type name. AddressOf resolves to whichever HandleEntityChange
            ' overload matches each delegate's signature.
            If mfInstance IsNot Nothing Then
                Dim ec As EntityChangeEventHandler = mfInstance.MainEntityChangeHandler
                AddHandler ec.EntityChangeEvent, AddressOf Me.HandleEntityChange
                EntityChangeEventHandler.AddEntityChangeEventDelegate(Me.GetType.ToString, AddressOf Me.HandleEntityChange)
            End If

            tabctrlPageProperties.AllowDrop = False
        End Sub

        ''' <summary>
        ''' Runs the normal handling, then signals done so that a caller waiting on the
        ''' AutoResetEvent can continue.
        ''' </summary>
        Friend Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As AutoResetEvent)
            HandleEntityChange(sender, e)
            done.Set()
        End Sub

        Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
            ' Once a reinitializing change has been seen, _forceRefreshContents stays True until
            ' the next RefreshContents clears it. Any later event, even an irrelevant one,
            ' therefore also passes this test and reruns the utility handler.
            Try
                If Me.ShouldEntityChangeForceReinitalize(sender, e) OrElse Me._forceRefreshContents Then
                    Me._forceRefreshContents = True
                    ' The shared utility handler runs even when e.Defer is set; only the page
                    ' refresh below is postponed, and it stays pending in _forceRefreshContents.
                    PagePropertiesPageUtils.HandleEntityChange(sender, e)
                    If Not e.Defer Then
                        Dim mfTemp As MainForm = Instance
                        ' The page refreshes immediately only when the main design-and-preview tab
                        ' is selected. Otherwise the flag remains set for VisibleChanged to apply.
                        If mfTemp.objMainTabControl.tabctrlTabs.SelectedTab Is mfTemp.objMainTabControl.tabPageDesignAndPreview Then

                            ' If the CBF file is the same as at the last refresh, the undo buffer
                            ' is left alone; if it differs, the buffer is reset. Neither call
                            ' saves first, because the change came from outside this page.
                            If Not (_selectedTreeNode Is Nothing) AndAlso (Not Instance.objTreeView.CurrentSelectedNode Is Nothing) _
                                AndAlso (_selectedTreeNode.CBFFile = DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile) Then

                                RefreshContents(False, True)
                            Else
                                RefreshContents(saveIfNecessary:=False)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

                ' Errors are logged with the event's type, action and name rather than passed back
                ' to the raiser. Converting the enum values with CType to String writes their
                ' numeric values.
                CommonUtils.LogEvent("Error while handling refresh event", "type:" + CType(e.Type, String) & " Action: " & CType(e.Action, String) & " Name:" & e.Name, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Decides whether a change requires this page to reload. Changes raised by this page never
        ''' do. All and Culture always do. Table does only when Renamed, Changed or Deleted, and the
        ''' listed web-related types do on those same three actions. Every other type returns False.
        ''' Example: Table with Added gives False; Menu with Renamed gives True.
        ''' </summary>
        Protected Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
            If (sender Is Me) Then Return False
            Select Case e.Type
                Case EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityType.Culture
                    Return True
                Case EntityChangeEventArgs.EntityType.Table
                    Select Case e.Action
                        Case EntityChangeEventArgs.EntityAction.Renamed, EntityChangeEventArgs.EntityAction.Changed, EntityChangeEventArgs.EntityAction.Deleted
                            Return True
                        Case Else
                            Return False
                    End Select
                ' This inner Select has no Case Else, so other actions on these types fall through
                ' to the final Return False.
                Case EntityChangeEventArgs.EntityType.ASPXFile, EntityChangeEventArgs.EntityType.Menu, EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityType.SelectorControl, EntityChangeEventArgs.EntityType.StartPage, EntityChangeEventArgs.EntityType.Theme
                    Select Case e.Action
                        Case EntityChangeEventArgs.EntityAction.Deleted, EntityChangeEventArgs.EntityAction.Renamed, EntityChangeEventArgs.EntityAction.Changed
                            Return True
                    End Select
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Records the tab the user picked and refreshes for it. Events before initialization or
        ''' during a refresh are ignored, so tab changes made by RefreshContents itself do not
        ''' recurse.
        ''' </summary>
        Friend Sub tabctrlPageProperties_SelectionChanged(ByVal sender As Crownwood.DotNetMagic.Controls.TabControl, ByVal newPage As Crownwood.DotNetMagic.Controls.TabPage) Handles tabctrlPageProperties.SelectionChanged
            If Me._isInitialized AndAlso Not Me._isRefreshing Then
                'record the last tab for later refresh 

                If Not IsNothing(tabctrlPageProperties) AndAlso
                    Not IsNothing(tabctrlPageProperties.SelectedTab) Then
                    _lastTab = tabctrlPageProperties.SelectedTab.Name
                End If

                'We don't save here.  Instead, we ask the user to confirm prior to processing the
                'the tree selection change.  It doesn't happen here because there's no event for
                'selectedTab.Leave.
                Instance.editManager.DisposeFindReplaceForm()
                ' Resets a shared edited flag of another page type on every user tab change.
                ShortcutToWebPagePage.IsEdited = False
                'the tree view does not change, only the contents on the right
                'if the tags are the same values, we just update that tab
                If (Not _selectedTreeNode Is Nothing) _
                    AndAlso (Not Instance.objTreeView.CurrentSelectedNode Is Nothing) _
                    AndAlso (_selectedTreeNode.CBFFile = DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile) Then

                    ' Unlike the entity-change path, this path saves first. The undo history is
                    ' kept only while the CBF file is unchanged.
                    RefreshContents(saveIfNecessary:=True, leaveUndoBufferAlone:=True)
                Else
                    RefreshContents(saveIfNecessary:=True, leaveUndoBufferAlone:=False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns False for any node and tab; neither argument is read.
        ''' </summary>
        Friend Function ShouldDisplayDesignContent(ByVal selectedNode As DesignerTreeNode, ByVal selectedTab As Crownwood.DotNetMagic.Controls.TabPage) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Copies Tag, CBFFile and NodeType from the saved node back onto the altered one and
        ''' returns the same instance. These are exactly the three fields AlterNode overwrites.
        ''' </summary>
        Private Function RestoreOriginal(ByVal tempOriginalNode As DesignerTreeNode, ByVal alteredNode As DesignerTreeNode) As DesignerTreeNode
            alteredNode.Tag = tempOriginalNode.Tag
            alteredNode.CBFFile = tempOriginalNode.CBFFile
            alteredNode.NodeType = tempOriginalNode.NodeType
            Return alteredNode
        End Function

        ''' <summary>
        ''' Makes node describe the file open in the main design-and-preview tab, whose Tag holds
        ''' its path. Tag gets the original path. For an .ascx or .aspx path, that extension becomes
        ''' .html, CBFFile gets the .xml form and NodeType is set to match. Example:
        ''' "Pages\Orders.aspx" keeps Tag "Pages\Orders.aspx" and gets CBFFile "Pages\Orders.xml"
        ''' and type Aspx.
        ''' </summary>
        Private Function AlterNode(ByVal node As DesignerTreeNode) As DesignerTreeNode
            Dim mfTemp As MainForm = Instance
            Dim filePath As String = CType(mfTemp.objMainTabControl.tabPageDesignAndPreview.Tag, String)
            node.Tag = filePath
            ' The match is case-insensitive, finds the first occurrence anywhere in the path
            ' rather than only at its end, and tries .ascx before .aspx.
            If StringUtils.InvariantUCase(filePath).IndexOf(StringUtils.InvariantUCase(".ascx")) >= 0 Then
                'the selected tab is an ascx file.
                'make the ascx look like aspx file so that the preview designer thinks that this is a
                'page, not a control.  Besides, we always render controls in html
                Dim index As Integer = StringUtils.InvariantUCase(filePath).IndexOf(StringUtils.InvariantUCase(".ascx"))
                filePath = filePath.Remove(index, StringUtils.InvariantUCase(".ascx").Length).Insert(index, ".html")
                ' Replace is case-sensitive and changes every ".html" in the path, not just the
                ' one inserted above.
                node.CBFFile = filePath.Replace(".html", ".xml")
                node.NodeType = DesignerTreeNode.TreeNodeType.Ascx
            ElseIf StringUtils.InvariantUCase(filePath).IndexOf(StringUtils.InvariantUCase(".aspx")) >= 0 Then
                'the selected tab is an aspx file.
                Dim index As Integer = StringUtils.InvariantUCase(filePath).IndexOf(StringUtils.InvariantUCase(".aspx"))
                filePath = filePath.Remove(index, StringUtils.InvariantUCase(".aspx").Length).Insert(index, ".html")
                node.CBFFile = filePath.Replace(".html", ".xml")
                node.NodeType = DesignerTreeNode.TreeNodeType.Aspx
            End If
            ' A path with neither extension changes only Tag; CBFFile and NodeType keep their
            ' previous values.
            Return node
        End Function

        ''' <summary>
        ''' Central refresh. It does nothing when the page is disabled or a refresh is already
        ''' running. The saveIfNecessary argument decides whether pending edits are saved first, and
        ''' leaveUndoBufferAlone is passed on to the design-and-preview refresh.
        ''' </summary>
        Friend Sub RefreshContents(Optional ByVal saveIfNecessary As Boolean = True, Optional ByVal leaveUndoBufferAlone As Boolean = False)
            If Not Me.Enabled Then
                Return
            Else
                If Me._isRefreshing Then
                    Return
                End If
            End If

            Try
                ' The guard is set inside the Try, so the Finally clears it on every early Return
                ' below. Clearing _forceRefreshContents here marks pending changes as handled even
                ' when a later check returns early.
                Me._isRefreshing = True
                Me._forceRefreshContents = False

                Dim mfTemp As MainForm = Instance
                Dim newFileJustClicked As Boolean
                If mfTemp Is Nothing OrElse mfTemp.objMainTabControl Is Nothing OrElse mfTemp.objMainTabControl.tabctrlTabs Is Nothing Then
                    Return
                End If

                ' This is a reference comparison, so reselecting the same node object counts as no
                ' new click. Nodes that IgnoreNodeSelectionType rejects leave the previous
                ' _selectedTreeNode in place.
                Dim alteredTmp As DesignerTreeNode = CType(mfTemp.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                If _selectedTreeNode Is alteredTmp OrElse DesignerTreeView.IgnoreNodeSelectionType(alteredTmp) Then
                    newFileJustClicked = False
                Else
                    _selectedTreeNode = alteredTmp
                    newFileJustClicked = True
                End If

                ' With no previous node and no usable tree selection there is nothing to show.
                If IsNothing(_selectedTreeNode) Then Return

                'do not change the _selectedTreeNode.... pollutes too much

                Dim success As Boolean = False
                Dim tag As String = CType(_selectedTreeNode.Tag, String)
                If IsNothing(tag) Then Return

                ' Stops only when the primary file is missing and a CBF file is named but also
                ' missing. A node whose CBFFile is Nothing continues even if its primary file is
                ' gone.
                If Not File.Exists(tag) _
                    AndAlso Not IsNothing(_selectedTreeNode.CBFFile) _
                 AndAlso Not File.Exists(_selectedTreeNode.CBFFile) Then
                    Exit Sub
                End If

                ' previousTab decides whose content gets refreshed below. Left empty, neither the
                ' general nor the design tab is refreshed.
                Dim previousTab As String = ""
                ' For a newly clicked node, the last tab carries over only if it suits the node
                ' type. General always does; the design tab does only for Ascx, Aspx, Master, or
                ' Html with a layout file. Example: last tab was design and the user clicks an
                ' Html node without a layout file, so previousTab stays empty and the browser
                ' control is removed.
                If newFileJustClicked Then
                    If _lastTab = tabpageGeneral.Name Then _
                        previousTab = tabpageGeneral.Name


                    Select Case _selectedTreeNode.NodeType
                        Case DesignerTreeNode.TreeNodeType.Ascx, DesignerTreeNode.TreeNodeType.Aspx, _
                             DesignerTreeNode.TreeNodeType.Master
                            If _lastTab = DesignerMainTabControl.DesignAndPreviewPageTabName Then _
                                    previousTab = DesignerMainTabControl.DesignAndPreviewPageTabName

                        Case DesignerTreeNode.TreeNodeType.Html
                            If Not _selectedTreeNode.LayoutFile Is Nothing Then
                                If _lastTab = DesignerMainTabControl.DesignAndPreviewPageTabName Then _
                                    previousTab = DesignerMainTabControl.DesignAndPreviewPageTabName
                            End If

                        Case Else
                    End Select

                Else
                    ' For the same node, the tab currently shown is refreshed.
                    previousTab = tabctrlPageProperties.SelectedTab.Name
                End If

                ' get ready to change pages... set the next selected property
                If saveIfNecessary Then
                    If (Not mfTemp.objMainTabControl.tabPageDesignAndPreview Is Nothing) AndAlso _
                        mfTemp.objMainTabControl.tabPageDesignAndPreview.Selected Then
                        If Not mfTemp.CurrentDesignAndPreviewPage Is Nothing AndAlso Not mfTemp.CurrentDesignAndPreviewPage.ShowLivePreview Then
                            Save(True)
                        Else
                            Save(False)
                        End If
                    Else
                        Save(True)

                    End If
                End If

                ' The web browser control is removed whenever the design tab is not the one being
                ' refreshed, for example when switching to General or to a non-web node.
                If Not previousTab = DesignerMainTabControl.DesignAndPreviewPageTabName _
                    AndAlso (Not mfTemp.CurrentDesignAndPreviewPage Is Nothing) Then _
                    mfTemp.CurrentDesignAndPreviewPage.RemoveWebBrowserControl()

                ' The design refresh is bracketed by SuspendLayout and ResumeLayout on the page
                ' and on the tab control, so rebuilding its controls lays them out once.
                If previousTab = tabpageGeneral.Name Then
                    RefreshGeneralTab()
                ElseIf previousTab = DesignerMainTabControl.DesignAndPreviewPageTabName Then
                    ' Suspend layout on design and preview
                    Me.SuspendLayout()
                    tabctrlPageProperties.SuspendLayout()

                    RefreshDesignAndPreviewTab(leaveUndoBufferAlone)

                    tabctrlPageProperties.ResumeLayout()
                    Me.ResumeLayout()
                End If

                'now that we have selected a different node, the number and set of tabs displayed might change.
                If newFileJustClicked Then
                    ' The tab set depends on the node type. Master, Aspx and Ascx get the design
                    ' tab, and Html gets it only with a layout file. The listed code, config and
                    ' report types lose it. DatabaseConnection gets General added. Any other type
                    ' loses the design tab and gets General added.
                    Select Case _selectedTreeNode.NodeType
                        Case DesignerTreeNode.TreeNodeType.Master, DesignerTreeNode.TreeNodeType.Aspx, _
                            DesignerTreeNode.TreeNodeType.Ascx
                            ' this is now going to be ASP.NET files, aspx, ascx and html
                            'If ASP.NET and if it has an AssociatedLayout file add the Design and Preview Tab
                            If Not _selectedTreeNode.LayoutFile Is Nothing Then
                                If Not PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                    ' Inserting at index 0 keeps the design tab first; the
                                    ' Contains check stops it being inserted a second time.
                                    PagePropertiesPageVirtualTC.TabPages.Insert(0, mfTemp.objMainTabControl.tabPageDesignAndPreview)
                                End If
                            Else
                                If Not PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                    PagePropertiesPageVirtualTC.TabPages.Insert(0, mfTemp.objMainTabControl.tabPageDesignAndPreview)
                                End If
                            End If

                        Case DesignerTreeNode.TreeNodeType.Html
                            If Not _selectedTreeNode.LayoutFile Is Nothing Then
                                If Not PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                    PagePropertiesPageVirtualTC.TabPages.Insert(0, mfTemp.objMainTabControl.tabPageDesignAndPreview)
                                End If
                            Else
                                If PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                    PagePropertiesPageVirtualTC.TabPages.Remove(mfTemp.objMainTabControl.tabPageDesignAndPreview)
                                End If
                            End If

                        Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                            ' only 1 tab.. general
                            PagePropertiesPageVirtualTC.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabpageGeneral})

                        Case DesignerTreeNode.TreeNodeType.Config, DesignerTreeNode.TreeNodeType.CSharpClass, _
                             DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeType.Sql, DesignerTreeNode.TreeNodeType.StyleSheet _
                            , DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, _
                             DesignerTreeNode.TreeNodeType.Report, DesignerTreeNode.TreeNodeType.Word, DesignerTreeNode.TreeNodeType.Sitemap
                            If PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                PagePropertiesPageVirtualTC.TabPages.Remove(mfTemp.objMainTabControl.tabPageDesignAndPreview)
                            End If

                        Case Else
                            If PagePropertiesPageVirtualTC.TabPages.Contains(mfTemp.objMainTabControl.tabPageDesignAndPreview) Then
                                PagePropertiesPageVirtualTC.TabPages.Remove(mfTemp.objMainTabControl.tabPageDesignAndPreview)
                            End If

                            ' only 1 tab.. general
                            PagePropertiesPageVirtualTC.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabpageGeneral})
                    End Select
                End If

                'make sure we display the correct tab icon for html, aspx, and ascx
                UpdateHTMLandASPXicon()

                'if the last tab that the user clicked in this file is in the list , select it.
                If newFileJustClicked AndAlso Not IsNothing(PagePropertiesPageVirtualTC.TabPages) _
                      AndAlso PagePropertiesPageVirtualTC.TabPages.Count > 0 Then
                    ' For a new node, the tab named _lastTab is reselected. Setting Selected
                    ' raises SelectionChanged, which is ignored because _isRefreshing is still
                    ' True. If no tab matches, the selection is left as it is.
                    Dim pageTabs As Crownwood.DotNetMagic.Controls.TabPage() = PagePropertiesPageVirtualTC.TabPages.TabPagesCollection
                    For i As Integer = 0 To pageTabs.Length - 1
                        Dim pageTab As Crownwood.DotNetMagic.Controls.TabPage = pageTabs(i)
                        If pageTab.Name = _lastTab Then
                            If pageTab.Selected Then Exit For
                            pageTab.Selected = True
                            Exit For
                        End If
                    Next
                End If

                ' The main tab is retitled only for node text ending in .aspx, .ascx or .master;
                ' this EndsWith test is case-sensitive.
                If TabInterface.IsDesignAndPreviewTabSelected(True) Then
                    Dim tab As Crownwood.DotNetMagic.Controls.TabPage = mfTemp.objMainTabControl.tabctrlTabs.SelectedTab
                    Dim alterednode As TreeNode = Instance.objTreeView.CurrentSelectedNode
                    If (TabInterface.GetSelectedNodeText.EndsWith(".aspx")) OrElse (TabInterface.GetSelectedNodeText.EndsWith(".ascx")) OrElse (TabInterface.GetSelectedNodeText.EndsWith(".master")) Then
                        tab.Title = TabInterface.GetSelectedNodeText
                        ' The tab's Tag is set to the tree node's Tag first, so the tooltip
                        ' takes the new value.
                        tab.Tag = alterednode.Tag
                        tab.ToolTip = CType(mfTemp.objMainTabControl.tabctrlTabs.SelectedTab.Tag, String)
                    End If
                End If

            Catch ex As Exception
                'Breakpoint only
            Finally
                ' Runs on every exit from the Try, including the early Returns and any swallowed
                ' exception.
                Me._isRefreshing = False
            End Try
        End Sub

        ''' <summary>
        ''' Reuses the General page control when it is the tab's first child, and otherwise clears
        ''' the tab and adds a new one. The check compares the runtime type against the type looked
        ''' up by its full name, so any other control already in the tab is replaced.
        ''' </summary>
        Private Sub RefreshGeneralTab()
            Dim page As PagePropertiesGeneralPage

            If tabpageGeneral.Controls.Count = 0 OrElse _
               (Not tabpageGeneral.Controls(0).GetType Is Type.GetType("GalvaVik.DesignerUI.PagePropertiesGeneralPage")) Then
                page = New PagePropertiesGeneralPage

                page.Dock = DockStyle.Fill

                tabpageGeneral.Focus()
                tabpageGeneral.Controls.Clear()
                tabpageGeneral.Controls.Add(page)
            Else
                page = CType(tabpageGeneral.Controls(0), PagePropertiesGeneralPage)
            End If

            ' Runs on both the new and the reused page, so the general tab always reflects the
            ' current node.
            page.RefreshContents()
        End Sub

        ''' <summary>
        ''' For Html, Ascx or Aspx nodes whose layout file exists, the design tab icon is taken from
        ''' the real file type. For Ascx and Aspx, ".html" in the layout path is replaced by the
        ''' node's extension. Example: layout "Orders.html" on an Aspx node gives "Orders.aspx",
        ''' used if it exists, otherwise the layout file itself. All other nodes get image index 1.
        ''' </summary>
        Private Sub UpdateHTMLandASPXicon()
            If (_selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Html _
                 Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx _
                 Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx) _
                 AndAlso Not IsNothing(_selectedTreeNode.LayoutFile) AndAlso File.Exists(_selectedTreeNode.LayoutFile) Then
                Dim fileName As String = _selectedTreeNode.LayoutFile
                Dim iconFile As String = ""
                'make sure we display the correct tab icon for html, aspx, and ascx
                If _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx Then
                    iconFile = StringUtils.InvariantReplace(fileName, ".html", ".ascx")
                ElseIf _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx Then
                    iconFile = StringUtils.InvariantReplace(fileName, ".html", ".aspx")
                ElseIf _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Html Then
                    iconFile = fileName
                End If

                'Flip the Web tab icon to actual file type instead of html
                If Not Instance Is Nothing AndAlso Not Instance.objMainTabControl Is Nothing Then
                    ' The current image is cleared before the icon is added from the chosen file.
                    Instance.objMainTabControl.tabPageDesignAndPreview.ImageIndex = -1
                    If File.Exists(iconFile) Then
                        DesignerMainTabControl.AddIconToTabPage(Instance.objMainTabControl.tabPageDesignAndPreview, iconFile, 1)
                    Else
                        DesignerMainTabControl.AddIconToTabPage(Instance.objMainTabControl.tabPageDesignAndPreview, fileName, 1)
                    End If
                End If
            Else
                Instance.objMainTabControl.tabPageDesignAndPreview.ImageIndex = 1
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when the file's write time is later than the one last recorded and the
        ''' user agrees to reload. It returns False while a save is in progress, when the file is
        ''' missing, or when reading the time throws.
        ''' </summary>
        Private Function PromptReload(ByVal filePath As String) As Boolean
            If FileMenuHandler.IsFileSaving Then Return False
            Dim newTime As Date
            Try
                If Not File.Exists(filePath) Then Return False
                newTime = Designer.SharedUtils.UpdateDateIfInFuture(filePath)
            Catch
                Return False
            End Try

            If newTime.Subtract(_currFileWriteTime).Milliseconds > 0 OrElse newTime > _currFileWriteTime Then
                ' The stored time is updated before asking, so the same outside change is not
                ' reported again even if the user answers No.
                _currFileWriteTime = newTime

                'force a reload of the editor with new file contents
                Dim msg As String = filePath
                msg &= vbCr + vbLf
                msg &= vbCr + vbLf
                msg &= "This file has been modified outside of GalvaVik Designer."
                msg &= vbCr + vbLf
                msg &= "Do you want to reload it?"
                If (MessageBox.Show(Instance, msg, "GalvaVik Designer", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes) Then
                    Return True
                End If
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' Reentrancy guard for RefreshWorkingAreaContent, cleared in its Finally.
        ''' </summary>
        Private _reloadingCodeEditor As Boolean = False
        ''' <summary>
        ''' Write time last seen for the file in the code editor; PromptReload compares against it.
        ''' </summary>
        Private _currFileWriteTime As Date
        ''' <summary>
        ''' Brings the stored write time up to date without reloading, so the file's present state
        ''' is not later taken as an outside change. It acts only while this page sits inside the
        ''' main form, and any exception is swallowed.
        ''' </summary>
        Friend Sub DoNotReloadCodeEditor()
            Try
                If Designer.SharedUtils.IsParentAndChild(Instance, Me) Then
                    Dim newTag As String = CType(_selectedTreeNode.Tag, String)
                    ' With a layout file, its last four characters are replaced by "aspx".
                    ' Example: "Orders.html" becomes "Orders.aspx".
                    If Not IsNothing(_selectedTreeNode.LayoutFile) Then newTag = _selectedTreeNode.LayoutFile.Substring(0, _selectedTreeNode.LayoutFile.Length - 4) + "aspx"
                    _currFileWriteTime = Designer.SharedUtils.UpdateDateIfInFuture(newTag)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Clears a disposed StartFocus, so focusing the tab does not target a disposed control.
        ''' The source page is added only when the tab is empty, but Dock is set on it either way.
        ''' </summary>
        Private Sub RefreshControlsOnSourceTab(ByRef tab As Crownwood.DotNetMagic.Controls.TabPage, ByVal sourcepage As PagePropertiesSourcePage)
            If Instance Is Nothing OrElse Instance.objMainTabControl Is Nothing OrElse tab Is Nothing Then
                Exit Sub
            End If

            If Not tab.StartFocus Is Nothing AndAlso tab.StartFocus.IsDisposed Then
                tab.StartFocus = Nothing
            End If

            Try
                tab.Focus()
            Catch ex As Exception
                ' Can happen if there is no selected node, (e.g. the Refresh All Files 
                ' before the Project file has been loaded.)
            End Try

            'populate the control if we have not yet done so
            sourcepage.Dock = DockStyle.Fill
            If tab.Controls.Count = 0 Then
                ' Add the properties page to the XML tab
                tab.Controls.Add(sourcepage)
            End If
        End Sub

        ''' <summary>
        ''' Loads the selected node into the code editor work area control, creating and registering
        ''' one if absent. It runs only while the page is inside the main form and not already
        ''' reloading, and only for text-editable node types whose primary file exists.
        ''' </summary>
        Friend Sub RefreshWorkingAreaContent(Optional ByVal displayReloadPrompt As Boolean = False)
            If Not Designer.SharedUtils.IsParentAndChild(Instance, Me) Then
                Exit Sub
            End If
            If Me._reloadingCodeEditor Then
                Exit Sub
            End If

            Dim mfTemp As MainForm = Instance
            Dim codeEditor As PagePropertiesSourcePage = CType(WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
            If mfTemp Is Nothing OrElse mfTemp.objMainTabControl Is Nothing Then Exit Sub

            If (_selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Html _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicClass _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpClass _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpCodeBehind _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Sql _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.StyleSheet _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Report _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Word _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Sitemap _
                 Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Config) _
                AndAlso File.Exists(CType(_selectedTreeNode.Tag, String)) Then
                Dim newTag As String
                ' Setting the flag inside this branch, with its reset in the Finally, blocks
                ' nested calls while the editor reloads.
                Me._reloadingCodeEditor = True
                Try
                'If the layoutfile does not exist, then the primary file is the aspx file.
                If Not IsNothing(_selectedTreeNode.LayoutFile) Then
                    ' Same mapping as in DoNotReloadCodeEditor: the .aspx beside the layout file
                    ' is treated as the primary file.
                    newTag = _selectedTreeNode.LayoutFile.Substring(0, _selectedTreeNode.LayoutFile.Length - 4) + "aspx"
                Else
                    newTag = CType(_selectedTreeNode.Tag, String)
                End If

                ' When displayReloadPrompt is set, the editor reloads only if PromptReload returns
                ' True. Without the prompt, it always reloads.
                If displayReloadPrompt AndAlso Not PromptReload(newTag) Then
                    'abort loading...
                Else
                    If IsNothing(codeEditor) Then
                        codeEditor = New PagePropertiesSourcePage(False, False)

                        'populate the control if we have not yet done so
                        codeEditor.Dock = DockStyle.Fill

                        WorkAreaManager.AddWorkAreaContent(codeEditor)
                    End If

                    ' The node is assigned before RefreshContents so that the editor loads this
                    ' node's file.
                    codeEditor.TreeNode = _selectedTreeNode
                    codeEditor.RefreshContents()
                End If
                ' Recorded whether or not the editor reloaded, so a declined change is not
                ' prompted again.
                _currFileWriteTime = Designer.SharedUtils.UpdateDateIfInFuture(newTag)
                Finally
                    Me._reloadingCodeEditor = False
                End Try
            End If

        End Sub

        'called when the application tab is first selected or selected page changes
        Friend Sub RefreshCodeCustomizationsTab(Optional ByVal codeFilePath As String = "")
            ' Picks the file from the node's Tag for Ascx, Aspx or class nodes whose file exists,
            ' and otherwise from the selected main tab's tooltip; a non-empty codeFilePath
            ' overrides both. It then resolves the code file and either shows it in the editor or,
            ' when none is found, shows an explanatory label.
            Dim mfTemp As MainForm = Instance
            Dim codeEditor As PagePropertiesSourcePage = CType(WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
            Dim foundFileToShow As Boolean = False

            Dim filePath As String = Nothing
            If (Not IsNothing(_selectedTreeNode)) AndAlso
                ( _
                (_selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpClass _
                Or _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicClass) _
                ) _
                AndAlso File.Exists(CType(_selectedTreeNode.Tag, String)) Then
                filePath = CType(_selectedTreeNode.Tag, String)
            Else
                filePath = Instance.objMainTabControl.GetSelectedTab().ToolTip
            End If

            'this function was queued and the codeFilePath paramater was set by the BlockEdtior.
            If Not codeFilePath = "" Then filePath = codeFilePath

            If Not IsNothing(filePath) Then
                'lazy create

                If IsNothing(codeEditor) Then
                    ' A lazily created editor is placed alone in the class page tab and becomes
                    ' the work area's content after ClearWorkArea.
                    codeEditor = New PagePropertiesSourcePage(False, True)

                    'populate the control if we have not yet done so
                    codeEditor.Dock = DockStyle.Fill

                    ' Add the properties page to the XML tab
                    mfTemp.objMainTabControl.tabPageClassPage.Focus()
                    mfTemp.objMainTabControl.tabPageClassPage.Controls.Clear()
                    mfTemp.objMainTabControl.tabPageClassPage.Controls.Add(codeEditor)
                    WorkAreaManager.ClearWorkArea()
                    WorkAreaManager.AddWorkAreaContent(codeEditor)
                End If

                'display the default code file... context sensitive
                If Not StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(".vb")) _
                    AndAlso Not StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(".cs")) Then
                    If File.Exists(filePath & ".vb") Then
                        Dim treeNode As New DesignerTreeNode(filePath & ".vb", 0, 0, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active)
                        treeNode.Tag = filePath & ".vb"
                        codeEditor.TreeNode = treeNode
                        foundFileToShow = True
                    ElseIf File.Exists(filePath & ".cs") Then
                        Dim treeNode As New DesignerTreeNode(filePath & ".cs", 0, 0, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active)
                        treeNode.Tag = filePath & ".cs"
                        codeEditor.TreeNode = treeNode
                        foundFileToShow = True
                    End If
                Else
                    If File.Exists(filePath) AndAlso StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(".vb")) Then
                        Dim treeNode As New DesignerTreeNode(filePath, 0, 0, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active)
                        treeNode.Tag = filePath
                        codeEditor.TreeNode = treeNode
                        foundFileToShow = True
                    ElseIf File.Exists(filePath) Then
                        Dim treeNode As New DesignerTreeNode(filePath, 0, 0, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active)
                        treeNode.Tag = filePath
                        codeEditor.TreeNode = treeNode
                        foundFileToShow = True
                    End If
                End If

                ' Without a file to show, the editor is not refreshed and keeps its previous node.
                If foundFileToShow Then codeEditor.RefreshContents()
            End If

            ' The label replaces every control in the class page tab, including an existing
            ' editor. This also happens when filePath is Nothing.
            If Not foundFileToShow Then
                mfTemp.objMainTabControl.tabPageClassPage.Focus()
                mfTemp.objMainTabControl.tabPageClassPage.Controls.Clear()
                Dim lbl As Label = New Label
                lbl.Location = New Point(20, 40)
                lbl.Name = "lblNoSourceView"
                lbl.Size = New Size(400, 86)
                lbl.Text = "No code customizations may be done yet for " & If(IsNothing(_selectedTreeNode), "this file", _selectedTreeNode.Text) & ".  You must first build your application."
                mfTemp.objMainTabControl.tabPageClassPage.Controls.Add(lbl)
            End If

        End Sub

        'called when the Design and preview tab is first selected
        Friend Sub RefreshDesignAndPreviewTab(Optional ByVal leaveUndoBufferalone As Boolean = False)
            ' Brings _selectedTreeNode into line with the tree selection, then loads the node's
            ' layout into the shared DesignAndPreviewPage. On first use it creates the page; later
            ' it either switches the page to a new layout file or rebuilds its tree.
            Dim tmpCursor As System.Windows.Forms.Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            If (_selectedTreeNode Is Nothing) Then
                If Instance Is Nothing OrElse Instance.objTreeView Is Nothing _
                                        OrElse Instance.objTreeView.CurrentSelectedNode Is Nothing Then Exit Sub
                _selectedTreeNode = CType(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Else
                ' A node whose CBF file matches the tree selection is kept, even if the selected
                ' object differs.
                If Not _selectedTreeNode.CBFFile = DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile Then
                    _selectedTreeNode = CType(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                End If
            End If

            Dim filePath As String = _selectedTreeNode.CBFFile

            Dim mfTemp As MainForm = Instance
            If mfTemp Is Nothing OrElse mfTemp.objMainTabControl Is Nothing Then Return
            Dim refreshFailed As Boolean = False
            Try
                Cursor.Current = Cursors.WaitCursor
                ' Only web node types continue. The others leave inside the Try, where the Finally
                ' still clears NeedToRefresh.
                If _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Html _
                        OrElse _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx _
                        OrElse _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx _
                        OrElse _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Master Then
                    ' Without a CBF file, the primary path from Tag is loaded instead.
                    If IsNothing(_selectedTreeNode.CBFFile) Then
                        filePath = CType(_selectedTreeNode.Tag, String)
                    End If
                Else
                    'go to the generic tab if it is selected and it is not a web file
                    If _selectedTreeNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                End If

                If mfTemp.CurrentDesignAndPreviewPage Is Nothing Then
                    mfTemp.CurrentDesignAndPreviewPage = New DesignAndPreviewPage(filePath)

                Else
                    ' Pages are compared without extensions: four characters are cut if the path
                    ' ends in "xml", otherwise five. Example: "Orders.xml" and "Orders.aspx" both
                    ' become "Orders.", so they count as the same page.
                    Dim newLayoutFile As String = filePath
                    Dim currentLayout As String = mfTemp.CurrentDesignAndPreviewPage.LayoutFileURL


                    ' When comparing, make sure we compare layout file name
                    ' first need to chop off .xml
                    If Not newLayoutFile.EndsWith("xml") Then
                        newLayoutFile = newLayoutFile.Substring(0, newLayoutFile.Length - 5)
                    Else
                        newLayoutFile = newLayoutFile.Substring(0, newLayoutFile.Length - 4)
                    End If

                    If Not currentLayout.EndsWith("xml") Then
                        currentLayout = currentLayout.Substring(0, currentLayout.Length - 5)
                    Else
                        currentLayout = currentLayout.Substring(0, currentLayout.Length - 4)
                    End If

                    ' Compare case-insensitively (in case user renamed file and just changed case)
                    If StringUtils.InvariantUCase(currentLayout).Equals(StringUtils.InvariantUCase(newLayoutFile), StringComparison.InvariantCulture) = False Then
                        ' The new page is a different page than the old one, so switch the
                        ' layout file and rebuild the tree for it.
                        mfTemp.CurrentDesignAndPreviewPage.LayoutFileURL = filePath
                        ' For a different page the tree is rebuilt, passing the current dirty
                        ' state. For the same page it is rebuilt only when dirty, or when
                        ' NeedToRefresh was left set by a failed refresh.
                        mfTemp.CurrentDesignAndPreviewPage.RefreshTree(True, DesignAndPreviewPage.IsDirty)

                    ElseIf DesignAndPreviewPage.IsDirty OrElse NeedToRefresh Then
                        mfTemp.CurrentDesignAndPreviewPage.RefreshTree(False, True)
                    End If
                End If

                'Because the button state is initialized at startup for the view that is
                'initially loaded.  We need to update the tool enabled state on first selection
                'of another view.
                If Not mfTemp.CurrentStateManager Is Nothing Then
                    mfTemp.CurrentStateManager.UpdateButtons(False)
                End If

                ' populate the controls on the Designer and Preview Tab
                RefreshControlsOnDAPTab()

                'lazy create
                If mfTemp.CurrentDesignAndPreviewPage.ShowLivePreview Then
                    ' The browser control is added only with live preview on; RefreshContents
                    ' removes it when another tab is refreshed.
                    mfTemp.CurrentDesignAndPreviewPage.AddWebBrowserControl()
                End If

            Catch ex As Exception
                refreshFailed = True
                NeedToRefresh = True
                CommonUtils.LogEvent("Error while refreshing design and preview tab", "", "PagePropertiesPage.RefreshDesignAndPreviewTab", ex, EventLogEntryType.Error)
            Finally
                ' NeedToRefresh is Shared, so this clears the pending refresh for every instance.
                ' It runs on every exit through the Try, including the non-web Exit Sub, but not
                ' after an error, nor on the Exit Sub and Return above the Try.
                If Not refreshFailed Then NeedToRefresh = False
            End Try
        End Sub

        ''' <summary>
        ''' Puts the shared DesignAndPreviewPage in the main design tab only while that tab has no
        ''' controls, so an existing child stays in place.
        ''' </summary>
        Private Sub RefreshControlsOnDAPTab()
            If Instance Is Nothing OrElse Instance.objMainTabControl Is Nothing _
              OrElse Instance.objMainTabControl.tabPageDesignAndPreview Is Nothing Then Exit Sub

            If Instance.objMainTabControl.tabPageDesignAndPreview.Controls.Count = 0 Then
                Instance.objMainTabControl.tabPageDesignAndPreview.Controls.Add(Instance.CurrentDesignAndPreviewPage)
            End If
        End Sub

        'returns true if the page is been previously saved or was successfully saved.
        Friend Function Save(ByVal ask As Boolean) As Boolean
            ' With the application tab selected, it saves the block editor when live preview is
            ' off and otherwise writes state through the StateManager. With the design tab
            ' selected, it saves the source page in the work area, if there is one, passing ask
            ' on. Any other tab returns True without saving.
            Dim propertiesPage As PagePropertiesSourcePage = Nothing
            If Instance Is Nothing OrElse Instance.objMainTabControl Is Nothing Then Return False

            ' A missing StateManager is created and pointed at the selected node's CBF file; with
            ' no selected node, nothing is saved and False is returned.
            If Instance.CurrentStateManager Is Nothing Then
                Instance.CurrentStateManager = New StateManager

                If Instance.objTreeView.CurrentSelectedNode IsNot Nothing Then
                    Instance.CurrentStateManager.SetNewPage(DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile)
                Else
                    Return False
                End If
            End If

            If Nothing IsNot Instance.objMainTabControl.GetSelectedTab Then

                If TabInterface.IsApplicationTabSelected() Then
                    If Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso Instance.CurrentDesignAndPreviewPage.ShowLivePreview = False Then
                        If Not Instance.CurrentDesignAndPreviewPage.SaveCurrentBlockEditor Then Return False
                    Else
                        If Instance.CurrentStateManager Is Nothing OrElse Not Instance.CurrentStateManager.StoreStateToFiles(True, "") Then Return False
                    End If

                ElseIf (Instance.objMainTabControl.GetSelectedTab Is Instance.objMainTabControl.tabPageDesignAndPreview) Then
                    propertiesPage = CType(WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
                    If Not propertiesPage Is Nothing AndAlso Not propertiesPage.Save(ask) Then Return False

                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns False when the main form or its tab control is missing, otherwise True; it
        ''' discards nothing itself.
        ''' </summary>
        Friend Function Discard() As Boolean
            If Instance Is Nothing _
                OrElse Instance.objMainTabControl Is Nothing Then Return False

            Return True
        End Function

        Friend Sub SelectTab(ByVal index As Integer)
            ' Indices at or above the tab count are ignored.
            If index < PagePropertiesPageVirtualTC.TabPages.Count Then
                Me.tabctrlPageProperties.SelectedIndex = index
            End If
            'we are only setting the index of the tab selected, no need to pass in any parameters.
            'if there is an index change, a tab_selectionchange event is always raised.
        End Sub

        ''' <summary>
        ''' On show, applies a pending refresh flagged by HandleEntityChange: with the same CBF file
        ''' it keeps the undo buffer and does not save; otherwise it uses the defaults, which save
        ''' with a prompt and reset the undo buffer. On hide, it disables the toolbar state.
        ''' </summary>
        Friend Sub PagePropertiesPage_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
            If Visible Then
                If Me._forceRefreshContents Then
                    'Reload any pending changes on visible.
                    If (Not _selectedTreeNode Is Nothing) AndAlso (Not Instance.objTreeView.CurrentSelectedNode Is Nothing) _
                    AndAlso (_selectedTreeNode.CBFFile = DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile) Then

                        RefreshContents(False, True)
                    Else
                        RefreshContents()
                    End If
                End If
            Else
                ' A StateManager is created if absent, so DisableToolbarEnableState has one to act
                ' on; its page is set only when a tree node is selected.
                If Instance.CurrentStateManager Is Nothing Then
                    Instance.CurrentStateManager = New StateManager
                    If Instance.objTreeView.CurrentSelectedNode IsNot Nothing Then
                        Instance.CurrentStateManager.SetNewPage(DirectCast(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile)
                    End If
                End If
                Instance.CurrentStateManager.DisableToolbarEnableState()
            End If
        End Sub
    End Class


End Namespace
