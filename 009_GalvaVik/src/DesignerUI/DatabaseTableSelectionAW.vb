' Drives a wizard panel with two trees: one lists servers, their databases and the tables, views
' and custom queries of each, and the other lists page templates grouped as a page definitions XML
' file lays them out. Checking a table and then checking pages records the chosen templates per
' table name in TablePageSelections, and table and database node texts then show page counts in
' parentheses. Paired before/after check handlers do the bookkeeping, while the _initializing and
' _suppress* flags keep programmatic check changes from re-entering them. Initialize fills the
' table tree and InitializePanelTypes fills the page tree. Edition limits on table count and on
' multiple databases are tested after each user check change.
Imports System.Windows.Forms

Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils

Imports System.Collections.Generic
Imports System.Xml

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Tools

Namespace DesignerUI

Friend Class DatabaseTableSelectionAW
    ''' <summary>
    ''' Raised by InitializePanelTypes, by every user-driven page check and by the clear button,
    ''' before listeners read the new table or page selection.
    ''' </summary>
    Friend Event TablesSelectionChanging()
    ''' <summary>
    ''' These three texts name the category nodes under each database node; AddNode and FindNode
    ''' match them case-insensitively, so rebuilding a database reuses existing category nodes
    ''' rather than duplicating them.
    ''' </summary>
    Friend Const NodeTypeTables As String = "Tables"
    Friend Const NodeTypeViews As String = "Views"
    Friend Const NodeTypeQueries As String = "Custom Queries"
    Friend Const DataDisplayPanels As String = "Data Display"
    Friend Const DataEntryPanels As String = "Data Entry"
    Friend Const ReportPanels As String = "Reporting"
    ''' <summary>
    ''' Stored in TreeNode.Name of page nodes. A Disabled page cannot be checked (its BeforeCheck is
    ''' cancelled), is skipped with its subtree by checkChildren, and has no context menu.
    ''' </summary>
    Friend Const NodeEnabled As String = "Enabled"
    Friend Const NodeDisabled As String = "Disabled"

    Private _ignoreTreeServerChange As Boolean = False
    Private _ignoreAvailableTableChange As Boolean = False
    ''' <summary>
    ''' While True, the table tree's check, select and expand handlers and the page tree's check
    ''' handlers return at once, so building trees in code does not run per-table page bookkeeping.
    ''' </summary>
    Private _initializing As Boolean = False
    Private _SelectedQueryNode As TreeNode = Nothing
    Private _tablesTreeHeight As Integer = 0

    Private Property Connections() As DatabaseConnection()
        Get
            Return _Connections
        End Get
        Set(ByVal Value As DatabaseConnection())
            _Connections = Value
        End Set
    End Property
    Friend Const SelectedServerKey As String = "APP_WIZARD_SERVER"
    Friend Const SelectedDatabaseKey As String = "APP_WIZARD_DATABASE"


    Private _allTemplates As PanelTemplate()
    Private _AppWiz As AppWizard
    Private _err As ArrayList
    Private _errConnection As ArrayList
    Private _errCount As Integer
    Private _Connections As DatabaseConnection()
    ''' <summary>
    ''' Set by MultipleDatabaseSupportedNew; NewTablesAfterCheck reads it, shows the edition message
    ''' and resets it to False.
    ''' </summary>
    Friend _multipleDBErr As Boolean = False
    ''' <summary>
    ''' Set of distinct (database name, server display name) pairs that currently hold checked
    ''' tables; AppendSelectedDBList keeps it current and CheckedDatabaseConnections turns it into
    ''' connections.
    ''' </summary>
    Private _SelectedDBConnList As SelectedDBConn

    ''' <summary>
    ''' -1 means not yet counted. Any other value, zero included, is returned as is, so code that
    ''' assigns it takes over counting until -1 is stored again.
    ''' </summary>
    Private _checkedTablesCount As Integer = -1
    Friend _tooManytables As Boolean = False
    ''' <summary>
    ''' AppendSelectedDBList adjusts this by one per user check, and SetOverTableTreeLabel and
    ''' InitializeDatabaseAndTablesList overwrite it with a full recount of checked table leaves.
    ''' </summary>
    Friend Property CheckedTablesCount() As Integer
        Get
            If _checkedTablesCount = -1 Then    'Calculate all checked nodes
                _checkedTablesCount = 0
                If trvAvailableTables IsNot Nothing AndAlso trvAvailableTables.Nodes.Count > 0 Then
                    For Each tnode As TreeNode In trvAvailableTables.Nodes
                        _checkedTablesCount += CountCheckedNodes(tnode)
                    Next
                End If
            End If
            Return _checkedTablesCount
        End Get
        Set(ByVal value As Integer)
            _checkedTablesCount = value
        End Set
    End Property

    Private _allPagesArray As PanelTemplate() = Nothing
    ''' <summary>
    ''' Cached list of every page template in the page tree, checked or not. When the page tree is
    ''' empty GetCheckedTemplates returns Nothing, and the standard templates of the wizard's theme
    ''' are used instead. Initialize clears this cache and AllPagesList.
    ''' </summary>
    Private ReadOnly Property AllPagesArray() As PanelTemplate()
        Get
            If IsNothing(_allPagesArray) Then
                _allPagesArray = GetCheckedTemplates(True)
                If IsNothing(_allPagesArray) Then
                    _allPagesArray = PanelTemplateManager.GetStandardPageDefinitionTemplates(_AppWiz.SelectedTheme)
                End If
            End If
            Return _allPagesArray
        End Get
    End Property

    Private _allPagesList As List(Of PanelTemplate) = Nothing
    ''' <summary>
    ''' List copy of AllPagesArray; passed to ResetPageWarnings, where it makes every tagged page
    ''' count as allowed and so clears all warning marks.
    ''' </summary>
    Private ReadOnly Property AllPagesList() As List(Of PanelTemplate)
        Get
            If IsNothing(_allPagesList) Then
                _allPagesList = New List(Of PanelTemplate)(AllPagesArray)
            End If
            Return _allPagesList
        End Get
    End Property

    Private _SplittingDistance1 As Integer = 0
    ''' <summary>
    ''' Zero in the backing field means no value was set this session; the getter then returns the
    ''' persisted setting when positive, otherwise 230. The setter writes both so the distance
    ''' survives restarts.
    ''' </summary>
    Friend Property SplittingDistance1() As Integer
        Get
            If _SplittingDistance1 = 0 Then
                If DesignerSettings.Current.SplitterDistance1 > 0 Then Return DesignerSettings.Current.SplitterDistance1
                Return 230
            End If
            Return _SplittingDistance1
        End Get
        Set(ByVal value As Integer)
            _SplittingDistance1 = value
            DesignerSettings.Current.SplitterDistance1 = value
        End Set
    End Property
    Private _SplittingDistance2 As Integer = 0
    ''' <summary>
    ''' Same scheme as SplittingDistance1, with a fallback of 738 when neither the field nor the
    ''' persisted setting is positive.
    ''' </summary>
    Friend Property SplittingDistance2() As Integer
        Get
            If _SplittingDistance2 = 0 Then
                If DesignerSettings.Current.SplitterDistance2 > 0 Then Return DesignerSettings.Current.SplitterDistance2
                Return 738
            End If
            Return _SplittingDistance2
        End Get
        Set(ByVal value As Integer)
            _SplittingDistance2 = value
            DesignerSettings.Current.SplitterDistance2 = value
        End Set
    End Property
    ''' <summary>
    ''' Both are overwritten in the constructor with the real heights after InitializeComponent; the
    ''' resize handler adds the control's height change to the child height.
    ''' </summary>
    Private _parentInitialHeight As Integer = 437
    Private _childInitialHeight As Integer = 437

    Private _SchamaMgr As SchemaManager
    Private Property SchemaMgr() As SchemaManager
        Get
            Return _SchamaMgr
        End Get
        Set(value As SchemaManager)
            _SchamaMgr = value
        End Set
    End Property

    Private _InsidePanelWizard As Boolean
    Friend Property InsidePanelWizard() As Boolean
        Get
            Return _InsidePanelWizard
        End Get
        Set(ByVal value As Boolean)
            _InsidePanelWizard = value
        End Set
    End Property

    Private _ExpandCustomQuery As Boolean = False
    Private _selectedTables As DatabaseTable() = Nothing
    Friend Property ExpandCustomQuery() As Boolean
        Get
            Return _ExpandCustomQuery
        End Get
        Set(value As Boolean)
            _ExpandCustomQuery = value
        End Set
    End Property

    Friend Property SelectedTables() As DatabaseTable()
        Get
            Return _selectedTables
        End Get
        Set(ByVal value As DatabaseTable())
            _selectedTables = value
        End Set
    End Property

    Private _HideCustomQueryNode As Boolean = False
    Friend Property HideCustomQueryNode() As Boolean
        Get
            Return _HideCustomQueryNode
        End Get
        Set(ByVal value As Boolean)
            _HideCustomQueryNode = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a table name from GetNodeTableName to the PanelTemplate array chosen for that table.
    ''' Since the key holds only the table name, same-named tables under different databases share
    ''' one entry.
    ''' </summary>
    Friend _tablePageSelections As New Hashtable
    Friend _tableDBLocation As New Hashtable
    Friend ReadOnly Property TablePageSelections() As Hashtable
        Get
            Return _tablePageSelections
        End Get
    End Property

    ''' <summary>
    ''' The page set most recently applied to a table; a newly checked or newly selected table with
    ''' no entry of its own inherits it.
    ''' </summary>
    Private _defaultPageSelections As PanelTemplate() = New PanelTemplate() {}
    Private Property DefaultPageSelections() As PanelTemplate()
        Get
            Return _defaultPageSelections
        End Get
        Set(ByVal value As PanelTemplate())
            _defaultPageSelections = value
        End Set
    End Property

    ''' <summary>
    ''' Text of the top server node for which sample tables have already been checked, so a second
    ''' Initialize on the same server does not check them again.
    ''' </summary>
    Friend SampleInitialized As String = ""
    ''' <summary>
    ''' While True, ShowPageWarnings returns at once, so the burst of sample table checks does not
    ''' repaint warnings per table.
    ''' </summary>
    Private _sampleSetupInProgress As Boolean = False
    Private shouldThrowEvent As Boolean = True
    ''' <summary>
    ''' Shared across all instances. Holds the pages that were checked when the page tree was last
    ''' disabled; GetCheckedTemplates returns it while the tree stays disabled, unless all nodes are
    ''' requested.
    ''' </summary>
    Friend Shared _savedPages As PanelTemplate()
    ''' <summary>
    ''' Page node selected when the page tree was disabled; EnablePages reselects it only if it is
    ''' still checked.
    ''' </summary>
    Private Shared _savedSelection As TreeNode

    Private m_OldSelectNode As TreeNode
    Private trNd As TreeNode
    Private Shared myLocation As String = "DatabaseTableSelectionAW"

    ''' <summary>
    ''' Initial heights are captured after InitializeComponent so SizeChanged can grow or shrink
    ''' SplitContainer1 by the same amount as the whole control.
    ''' </summary>
    Friend Sub New()
        _err = New ArrayList
        _errConnection = New ArrayList
        _errCount = 0
        _masterCheckedNode = Nothing
        InitializeComponent()
        InsidePanelWizard = False
        _parentInitialHeight = Me.Size.Height
        _childInitialHeight = SplitContainer1.Size.Height
    End Sub

    ''' <summary>
    ''' Error flags are reset on every call, but when the table tree is already filled and
    ''' forceInitialize is False only the page caches are cleared and the method returns. Otherwise
    ''' it records the checked tables of the old tree, rebuilds the tree, checks sample tables for
    ''' trial new applications, and makes sure a table node is selected.
    ''' </summary>
    Friend Sub Initialize(ByVal AppWiz As AppWizard, ByVal dbConnections As DatabaseConnection(), ByVal newSchemaMgr As SchemaManager, ByVal forceInitialize As Boolean, ByVal expandCustomQry As Boolean, Optional hideQueryNode As Boolean = False)
        _errCount = 0
        _masterCheckedNode = Nothing
        _multipleDBErr = False
        _tooManytables = False

        If dbConnections Is Nothing Then
            Throw New ArgumentNullException("connections")
        End If

        ' Cleared before the early return so the next use rebuilds both lists from the current
        ' page tree.
        _allPagesArray = Nothing
        _allPagesList = Nothing
        If Not forceInitialize AndAlso trvAvailableTables IsNot Nothing AndAlso trvAvailableTables.Nodes.Count > 0 Then
            Return
        End If

        _AppWiz = AppWiz
        Connections = dbConnections
        SchemaMgr = newSchemaMgr

        ' pnlPages takes the saved splitter width only when it fits inside pnlRightNew; otherwise
        ' its designer width stays.
        If SplittingDistance1 < pnlRightNew.Width Then
            pnlPages.Width = SplittingDistance1
        End If

        ExpandCustomQuery = expandCustomQry
        HideCustomQueryNode = hideQueryNode

        ' The old tree is still in place here, so GetSelectedTablesNew reads its checked tables
        ' that have pages before InitializeDatabaseAndTablesList clears it;
        ' InitializeTablesForNode later rechecks matching tables through FindInSelectedTables.
        If trvAvailableTables IsNot Nothing AndAlso trvAvailableTables.Nodes IsNot Nothing AndAlso trvAvailableTables.Nodes.Count > 0 Then
            SelectedTables = GetSelectedTablesNew()

        Else
            SelectedTables = Nothing
        End If

        InitializeDatabaseAndTablesList()

        If LicenseManager.IsTrial(Nothing) Then
            If AppWiz.Mode = AppWizard.EditMode.NewApplication Then
                InitializeSampleTablesAndPages()
            End If
        End If

        ' With no table selected, the first checked leaf is selected. If nothing is checked and
        ' the first server has exactly one database, the loop walks down through the first
        ' expanded child, or the first child after expanding it, until a table node is reached,
        ' e.g. server, database, Tables category, first table. If the chosen category is empty the
        ' walk stops on it and nothing is selected.
        If trvAvailableTables.SelectedNode Is Nothing OrElse String.IsNullOrEmpty(GetNodeTableName(trvAvailableTables.SelectedNode)) Then
            Dim chkNode As TreeNode = GetFirstCheckedNode(trvAvailableTables.Nodes)
            If IsNothing(chkNode) Then
                Dim dirNode As TreeNode = trvAvailableTables.Nodes(0)
                If (dirNode.Nodes.Count = 1) Then
                    While (String.IsNullOrEmpty(GetNodeTableName(dirNode)) AndAlso dirNode.Nodes.Count <> 0)
                        Dim node As Object = GetOrCreateFirstExpandedNode(dirNode.Nodes)
                        If IsNothing(node) Then
                            Exit While
                        End If
                        dirNode = CType(node, TreeNode)
                    End While
                    If Not String.IsNullOrEmpty(GetNodeTableName(dirNode)) Then
                        If AppWiz.Mode = AppWizard.EditMode.NewApplication Then
                            ' This check runs after InitializeDatabaseAndTablesList has cleared
                            ' _initializing, so it goes through the normal check handlers and
                            ' assigns default pages.
                            dirNode.Checked = True
                        End If
                        trvAvailableTables.SelectedNode = dirNode
                    End If
                End If
            Else
                trvAvailableTables.SelectedNode = chkNode
            End If
        ElseIf Not trvAvailableTables.SelectedNode.Checked Then
            trvAvailableTables.SelectedNode.Checked = True
        End If

        SetOverTableTreeLabel()
    End Sub

    ''' <summary>
    ''' Storing 0 rather than -1 stops the CheckedTablesCount getter from recounting the now empty
    ''' tree.
    ''' </summary>
    Friend Sub ClearTableTree()
        If trvAvailableTables IsNot Nothing AndAlso trvAvailableTables.Nodes IsNot Nothing AndAlso trvAvailableTables.Nodes.Count > 0 Then
            trvAvailableTables.Nodes.Clear()
        End If
        CheckedTablesCount = 0
    End Sub

    ''' <summary>
    ''' The first pass sums, over every checked table, the length of its TablePageSelections entry;
    ''' e.g. two checked tables with 3 and 2 pages give "Create 5 new pages", while a single page
    ''' gives "Create 1 new page". The second pass recounts checked table leaves into
    ''' CheckedTablesCount.
    ''' </summary>
    Private Sub SetOverTableTreeLabel()
        'set new page label
        Dim pageCnt As Integer = 0
        For Each root As TreeNode In trvAvailableTables.Nodes
            pageCnt += CountCheckedPages(root)
        Next
        If pageCnt = 0 Then
            lblSelectedTables.Text = "Select a table"
        Else
            lblSelectedTables.Text = "Create " & pageCnt & " new page"
            If pageCnt > 1 Then
                lblSelectedTables.Text &= "s"
            End If
        End If

        'now set checked tables count
        pageCnt = 0
        For Each root As TreeNode In trvAvailableTables.Nodes
            pageCnt += CountCheckedNodes(root)
        Next
        CheckedTablesCount = pageCnt
    End Sub

    ''' <summary>
    ''' Marks pages in the page tree that the selected table cannot support and shows the legend
    ''' when any are marked. Without a selected table every mark is cleared, and when no table
    ''' definition is found the marks are left as they were.
    ''' </summary>
    Friend Sub ShowPageWarnings()
        If _sampleSetupInProgress Then   'db initialization for samples is underway
            Return
        End If

        ShowWarningLegend(False)  ' initialize display of ** legend

        Dim tnode As TreeNode
        Dim tblName As String
        tnode = trvAvailableTables.SelectedNode
        tblName = GetNodeTableName(tnode)
        If IsNothing(tnode) OrElse String.IsNullOrEmpty(tblName) Then
            ResetPageWarnings(AllPagesList)
            Return
        End If

        ' The control must sit directly inside a TableSelectionStep; the cast fails for any other
        ' parent.
        Dim tds As TableSelectionStep = CType(Me.Parent, TableSelectionStep)
        Dim tbldef As XmlTableDefinition
        tbldef = tds.GetOneTableDefinition(tnode)
        If tbldef Is Nothing Then
            Return
        End If

        Dim allPTs As PanelTemplate() = AllPagesArray
        Dim allowedPTs As PanelTemplate() = PanelTemplateManager.GetAllowedRecordAndTableTemplates(tbldef, allPTs)
        ' Only the lengths are compared: equal lengths are taken to mean every page is allowed, so
        ' all marks are removed and the legend stays hidden.
        If allPTs.Length = allowedPTs.Length Then
            'no warnings for this table definition, all pages are allowed
            ResetPageWarnings(AllPagesList)
            Return
        End If

        Dim okPanelsList As New List(Of PanelTemplate)(allowedPTs)
        ' Every tagged page whose display name is not in the allowed list is marked, and the
        ' number marked decides whether the legend is shown.
        Dim warningCount As Integer = ResetPageWarnings(okPanelsList)

        ShowWarningLegend(warningCount > 0)
    End Sub

    'reset all the page warnings, given the list of pages that are ok to be created.
    Private Function ResetPageWarnings(ByVal okPages As List(Of PanelTemplate)) As Integer
        Dim warningCount As Integer = 0
        For Each pgnode As TreeNode In trPanelTypes.Nodes
            warningCount += ShowPageWarningForNode(pgnode, okPages)
        Next
        Return warningCount
    End Function

    ''' <summary>
    ''' Recursive: a group node with no PanelTemplate tag returns only its children's count. An
    ''' allowed page is black, or light grey if disabled; a page not allowed is red, or light pink
    ''' if disabled, with "  **" appended to its display name. Text is rewritten only when the
    ''' colour changes, so repeated calls never stack the marker.
    ''' </summary>
    Private Function ShowPageWarningForNode(ByVal pgnode As TreeNode, ByVal okPages As List(Of PanelTemplate)) As Integer
        Dim textAppend As String = "  **"
        Dim idx As Integer = 0

        If pgnode.Nodes.Count > 0 Then
            For Each childnode As TreeNode In pgnode.Nodes
                idx += ShowPageWarningForNode(childnode, okPages)
            Next
        End If

        Dim pt As PanelTemplate = TryCast(pgnode.Tag, PanelTemplate)
        If IsNothing(pt) Then
            Return idx
        End If

        If IsPageIncluded(pgnode, okPages) Then
            Dim nodeColor As Color = Color.Black
            If pgnode.Name = NodeDisabled Then
                nodeColor = Color.LightGray
            End If
            If pgnode.ForeColor <> nodeColor Then
                pgnode.Text = pt.DisplayName
                pgnode.ForeColor = nodeColor
            End If
        Else
            Dim nodeColor As Color = Color.Red
            If pgnode.Name = NodeDisabled Then
                nodeColor = Color.LightPink
            End If
            If pgnode.ForeColor <> nodeColor Then
                pgnode.Text = pt.DisplayName & textAppend
                pgnode.ForeColor = nodeColor
            End If
            idx += 1
        End If
        Return idx
    End Function

    ''' <summary>
    ''' Matching is by DisplayName, not by object identity; a node with no tag, a non-template tag
    ''' or an empty display name is never included.
    ''' </summary>
    Private Function IsPageIncluded(ByVal pgNode As TreeNode, ByVal ptList As List(Of PanelTemplate)) As Boolean
        Dim result As Boolean = False

        If IsNothing(pgNode.Tag) Then
            Return result
        End If

        Dim pgTemplate As PanelTemplate = TryCast(pgNode.Tag, PanelTemplate)
        If IsNothing(pgTemplate) OrElse String.IsNullOrEmpty(pgTemplate.DisplayName) Then
            Return result
        End If

        For Each pt As PanelTemplate In ptList
            If pt.DisplayName = pgTemplate.DisplayName Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' If the disallowed abilities include "View", a fixed primary key message is shown; otherwise
    ''' the abilities are joined after "** Table not able to", e.g. "Edit" and "Delete" give "**
    ''' Table not able to Edit, Delete" once the final comma is cut off.
    ''' </summary>
    Private Sub ShowWarningLegend(ByVal isVisible As Boolean)
        Dim dap As String
        lblKeyRequired.Visible = isVisible
        If Not isVisible Then
            Return
        End If
        If PanelTemplateManager.DisAllowedPanelAbilities.Contains("View") Then
            lblKeyRequired.Text = "** Primary key required on Keys step"
        Else
            lblKeyRequired.Text = "** Table not able to"
            For Each dap In PanelTemplateManager.DisAllowedPanelAbilities
                lblKeyRequired.Text &= " " & dap & ","
            Next
            lblKeyRequired.Text = lblKeyRequired.Text.Substring(0, lblKeyRequired.Text.Length - 1)
        End If
        Return
    End Sub

    ''' <summary>
    ''' Unchecks a node and its whole subtree. A node that was collapsed before the pass is
    ''' collapsed again afterwards, so only the check state is left changed.
    ''' </summary>
    Private Sub ClearCheckedBoxes(ByVal node As TreeNode)
        Dim wasExpanded As Boolean
        If node Is Nothing Then Return
        node.Checked = False
        If node.Nodes Is Nothing Then Return
        If node.Nodes.Count = 0 Then Return
        wasExpanded = node.IsExpanded
        For Each child As TreeNode In node.Nodes
            ClearCheckedBoxes(child)
        Next
        If Not wasExpanded Then
            node.Collapse()
        End If
    End Sub

    Private Sub ClearCheckedBoxes(ByVal tree As TreeView)
        If tree Is Nothing Then Return
        If tree.Nodes.Count = 0 Then Return
        For Each node As TreeNode In tree.Nodes
            ClearCheckedBoxes(node)
        Next
    End Sub

    ''' <summary>
    ''' Counts checked leaves whose Tag is set and is not a DatabaseConnection, which in the table
    ''' tree are table, view and query nodes. Any exception makes the subtree count as 0.
    ''' </summary>
    Private Function CountCheckedNodes(ByVal node As TreeNode) As Integer
        Try
            Dim count As Integer = 0
            If IsNothing(node) Then Return 0
            If node.Checked AndAlso node.Nodes.Count = 0 AndAlso node.Tag IsNot Nothing AndAlso Not TypeOf node.Tag Is DatabaseConnection Then
                count += 1
            End If
            For Each child As TreeNode In node.Nodes
                count += CountCheckedNodes(child)
            Next
            Return count
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Uses the same leaf test as CountCheckedNodes but adds the length of each checked table's
    ''' page array; a checked table with no entry adds nothing.
    ''' </summary>
    Private Function CountCheckedPages(ByVal node As TreeNode) As Integer
        Dim count As Integer = 0
        Dim pages As PanelTemplate()
        Dim tname As String
        If node.Checked And node.Nodes.Count = 0 AndAlso node.Tag IsNot Nothing AndAlso Not TypeOf node.Tag Is DatabaseConnection Then
            tname = GetNodeTableName(node)
            pages = CType(TablePageSelections(tname), PanelTemplate())
            If Not IsNothing(pages) Then
                count += pages.Length
            End If
        End If
        For Each child As TreeNode In node.Nodes
            count += CountCheckedPages(child)
        Next
        Return count
    End Function

    ''' <summary>
    ''' While the page tree is disabled and pages were saved, the saved pages stand for the checked
    ''' ones unless getAllNodes is True. An empty page tree yields Nothing, which AllPagesArray
    ''' relies on for its fallback. Only top-level leaves and the direct children of groups are
    ''' read.
    ''' </summary>
    Friend Function GetCheckedTemplates(Optional ByVal getAllNodes As Boolean = False) As PanelTemplate()
        If Not ArePagesEnabled() AndAlso Not IsNothing(_savedPages) AndAlso Not getAllNodes Then
            Return _savedPages
        End If
        Dim checkedList As New List(Of PanelTemplate)
        If trPanelTypes Is Nothing OrElse trPanelTypes.Nodes Is Nothing OrElse trPanelTypes.Nodes.Count = 0 Then
            Return Nothing
        End If
        For Each groupNode As TreeNode In trPanelTypes.Nodes
            If groupNode.Nodes.Count = 0 Then
                If (groupNode.Checked OrElse getAllNodes) AndAlso groupNode.Tag IsNot Nothing Then
                    checkedList.Add(CType(groupNode.Tag, PanelTemplate))
                End If
            Else
                For Each pageNode As TreeNode In groupNode.Nodes
                    If (pageNode.Checked OrElse getAllNodes) AndAlso pageNode.Tag IsNot Nothing Then
                        checkedList.Add(CType(pageNode.Tag, PanelTemplate))
                    End If
                Next
            End If
        Next
        Return checkedList.ToArray()
    End Function

    ''' <summary>
    ''' Depth-first search in tree order. With endRequired True only checked leaves are returned;
    ''' with False a checked inner node is returned before its children are searched.
    ''' </summary>
    Friend Function GetFirstCheckedNode(ByVal nodeList As TreeNodeCollection, Optional ByVal endRequired As Boolean = True) As TreeNode
        For Each node As TreeNode In nodeList
            If IsNothing(node.Nodes) OrElse node.Nodes.Count = 0 Then
                If node.Checked Then
                    Return node
                End If
            Else
                If Not endRequired AndAlso node.Checked Then
                    Return node
                End If
                Dim childNode As TreeNode = GetFirstCheckedNode(node.Nodes, endRequired)
                If Not IsNothing(childNode) Then
                    Return childNode
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first expanded node, or expands and returns the first node; the collection must
    ''' not be empty, as Initialize ensures before calling.
    ''' </summary>
    Friend Function GetOrCreateFirstExpandedNode(ByVal nodeList As TreeNodeCollection) As TreeNode
        For Each node As TreeNode In nodeList
            If node.IsExpanded Then
                Return node
            End If
        Next
        Dim firstNode As TreeNode = nodeList(0)
        firstNode.Expand()
        Return firstNode
    End Function

    ''' <summary>
    ''' Runs only for trial new applications. When the top server node is a listed sample database
    ''' server and its first database matches one of the two known sample files in either extension,
    ''' the named tables in its first category are checked. Check events are suppressed, so pages
    ''' are not assigned here; the Finally block, which also runs after the early return, clears the
    ''' flag and refreshes warnings.
    ''' </summary>
    Private Sub InitializeSampleTablesAndPages()
        Try
            _sampleSetupInProgress = True
            Dim sampleDatabases As List(Of String) = _AppWiz.Step2.SampleDatabaseList
            Dim topNode As TreeNode = trvAvailableTables.TopNode
            If SampleInitialized = topNode.Text Then
                Return
            End If
            SampleInitialized = topNode.Text
            If Not IsNothing(sampleDatabases) AndAlso sampleDatabases.Contains(topNode.Text) Then
                Dim dbNode As TreeNode = topNode.Nodes(0)
                Dim sampleTables As New List(Of String)
                ' Node text is lowered so the match ignores case; an unknown file name leaves the
                ' list empty, so the tables are expanded but none are checked.
                Select Case dbNode.Text.ToLowerInvariant()
                    Case "southwind.mdb", "southwind.sdf"
                        Dim southwindTables As String() = {"categories", "customers", "salesrep", "orders", "products"}
                        sampleTables = New List(Of String)(southwindTables)
                    Case "jobapplication.mdb", "jobapplication.sdf"
                        Dim jobTables As String() = {"applications", "departments", "education", "employmenthistory", "jobopenings", "positions"}
                        sampleTables = New List(Of String)(jobTables)
                End Select
                If Not IsNothing(dbNode) Then
                    dbNode.Expand()
                    Dim tablesNode As TreeNode = dbNode.Nodes(0)
                    If Not IsNothing(tablesNode) Then
                        tablesNode.ExpandAll()
                        ' The previous flag value is restored rather than set to False, so a
                        ' caller that had already suppressed events keeps that state.
                        Dim savedSuppress As Boolean = _suppressCheckTableEvent
                        _suppressCheckTableEvent = True
                        For Each tableNode As TreeNode In tablesNode.Nodes
                            If sampleTables.Contains(tableNode.Text.ToLowerInvariant()) Then
                                tableNode.Checked = True
                            End If
                        Next
                        _suppressCheckTableEvent = savedSuppress
                    End If
                End If
            End If
        Finally
            _sampleSetupInProgress = False
            ShowPageWarnings()
        End Try
    End Sub

    ''' <summary>
    ''' Returns without change in the designer, when no selected templates are given, or when the
    ''' full template list is missing or empty. Otherwise it rebuilds the page tree from
    ''' PageDefinitions.xml, drops the top-level "General" group, shows the first page's thumbnail
    ''' and tooltip, expands every group and raises TablesSelectionChanging.
    ''' </summary>
    Friend Sub InitializePanelTypes(allPanelTemplates As PanelTemplate(), selectedPanelTemplates As PanelTemplate(), Optional appWiz As AppWizard = Nothing)
        If Me.DesignMode Then Return
        If selectedPanelTemplates Is Nothing Then Return

        If allPanelTemplates IsNot Nothing Then
            If allPanelTemplates.Length = 0 Then Return

            _errCount = 0
            _masterCheckedNode = Nothing

            Dim result As PanelTemplate()
            Try
                trPanelTypes.SuspendLayout()
                _initializing = True

                _allTemplates = allPanelTemplates
                Me.DefaultPageSelections = selectedPanelTemplates

                trPanelTypes.Nodes.Clear()
                trPanelTypes.CheckBoxes = True
                Dim pageDefDoc As New XmlDocument()
                ' With no resolver, loading the definitions file does not fetch external entities
                ' or DTDs.
                pageDefDoc.XmlResolver = Nothing
                pageDefDoc.Load(SharedUtils.GetDesignerPath("", "PageDefinitions.xml"))

                ' The root definition is taken as the document's second top-level node, so the
                ' file needs exactly one node, such as an XML declaration, before its root
                ' element.
                Dim rootDefNode As XmlNode = pageDefDoc.ChildNodes(1)

                ' Groups are built under a throwaway root and then moved into the tree one by one.
                Dim rootNode As New TreeNode()
                If IsNothing(appWiz) Then
                    AddNodeToPageTypeTree(rootDefNode, rootNode, allPanelTemplates, selectedPanelTemplates, _AppWiz)
                Else
                    AddNodeToPageTypeTree(rootDefNode, rootNode, allPanelTemplates, selectedPanelTemplates, appWiz)
                End If
                ' The children are copied first because each Remove changes rootNode.Nodes while
                ' it is being enumerated.
                Dim nodes As New ArrayList(rootNode.Nodes)
                For Each tmpNode As TreeNode In nodes
                    tmpNode.Remove()
                    If tmpNode.Text = "General" Then Continue For
                    trPanelTypes.Nodes.Add(tmpNode)
                Next

                Dim foundSelection As Boolean = False
                Dim first_node As Boolean = False
                For Each categoryNode As TreeNode In trPanelTypes.Nodes
                    If (Not first_node) _
                    AndAlso (categoryNode.Nodes.Count > 0) _
                    AndAlso (Not IsNothing((categoryNode.FirstNode))) _
                    AndAlso (Not IsNothing((categoryNode.FirstNode.Tag))) Then

                        Dim tpt_first_Node As TreeNode = categoryNode.FirstNode
                        imgPage.Image = CType(tpt_first_Node.Tag, PanelTemplate).WizardThumbnail
                        lblUnderPicture.Text = CType(tpt_first_Node.Tag, PanelTemplate).ToolTip
                        foundSelection = True
                        first_node = True

                        ' When pages are disabled, trPanelTypes_BeforeSelect cancels every
                        ' selection, so the label that ArePagesEnabled reads is enabled only for
                        ' the moment of selecting and then disabled again.
                        If (Me.ArePagesEnabled) Then
                            trPanelTypes.SelectedNode = tpt_first_Node
                        Else
                            lblPageTemplates.Enabled = True
                            trPanelTypes.SelectedNode = tpt_first_Node
                            lblPageTemplates.Enabled = False
                        End If

                    End If
                    categoryNode.Expand()
                    categoryNode.ExpandAll()
                Next
                If trPanelTypes.Nodes.Count > 0 AndAlso trPanelTypes.Nodes(0) IsNot Nothing Then
                    trPanelTypes.Nodes.Item(0).EnsureVisible()
                End If
                ' Collapse is cancelled in BeforeCollapse anyway, so the expand and collapse
                ' glyphs are hidden.
                trPanelTypes.ShowPlusMinus = False
                result = GetCheckedTemplates()
                RaiseEvent TablesSelectionChanging()
            Finally
                ' _initializing is cleared only here, so the checks made by AddNodeToPageTypeTree
                ' did not reach the page check handlers.
                trPanelTypes.ResumeLayout()
                _initializing = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Walks the definition XML recursively. PageDefinition passes its children to the same parent;
    ''' Group adds a node named by its Name attribute, leaving out "Workflow" unless QA mode is on;
    ''' XMLPath adds a leaf whose text is matched case-insensitively to a template's DisplayName. A
    ''' matched leaf gets that template as Tag and is either checked when a selected template has
    ''' the same page type, or greyed out and disabled when its page type is unlicensed or off for
    ''' the theme.
    ''' </summary>
    Private Sub AddNodeToPageTypeTree(ByVal defNode As XmlNode, ByVal parentNode As TreeNode, ByVal panelTemplates As PanelTemplate(), ByVal selectedPanelTemplates As PanelTemplate(), Optional ByVal appWiz As AppWizard = Nothing)
        If defNode.Name = "PageDefinition" Then
            For Each child As XmlNode In defNode.ChildNodes
                AddNodeToPageTypeTree(child, parentNode, panelTemplates, selectedPanelTemplates, appWiz)
            Next
        ElseIf defNode.Name = "Group" Then
            Dim child As New TreeNode
            child.Text = defNode.Attributes("Name").Value
            If child.Text = "Workflow" AndAlso Not DesignerSettings.Current.QAMode Then
                Return
            End If
            parentNode.Nodes.Add(child)
            For Each grandChild As XmlNode In defNode.ChildNodes
                AddNodeToPageTypeTree(grandChild, child, panelTemplates, selectedPanelTemplates, appWiz)
            Next

        ElseIf defNode.Name = "XMLPath" Then
            Dim path As String = defNode.InnerText
            ' Adding with a key sets the leaf's Name to NodeEnabled; the disabled branch below
            ' replaces it with NodeDisabled.
            Dim gnode As TreeNode = parentNode.Nodes.Add(NodeEnabled, path)
            Dim pgname As String = gnode.Text
            gnode.ContextMenuStrip = contextMenu

            Dim pagetype As String  'checked node
            Dim pageitem As String  'node with display name
            For Each pnp As PanelTemplate In panelTemplates
                pageitem = pnp.DisplayName
                If Not pgname.Equals(pageitem, StringComparison.InvariantCultureIgnoreCase) Then
                    Continue For
                End If
                pagetype = pnp.PageType
                gnode.Tag = pnp
                ' appWiz is used without a Nothing check, so a wizard must be supplied whenever a
                ' path matches a template.
                Dim isInAdmin As Boolean = appWiz.IsPageTypeEnabledForTheme(pagetype)
                If LicenseFeatures.IsPageTypeEnabled(pagetype) AndAlso isInAdmin Then
                    Dim pgt As PanelTemplate
                    For Each pgt In selectedPanelTemplates
                        If pagetype.Equals(pgt.PageType, StringComparison.InvariantCultureIgnoreCase) Then
                            If gnode.Checked Then Exit For   'do not trigger check event on page node 
                            gnode.Checked = True    'triggers a tree node event
                            Exit For
                        End If
                    Next
                    Exit For
                Else
                    gnode.ContextMenuStrip = Nothing
                    gnode.ForeColor = System.Drawing.Color.LightGray
                    gnode.Name = NodeDisabled
                    If gnode.Checked Then gnode.Checked = False
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the table tree: one server node per server display name, and under it
    ''' one node per database, tagged with its connection definition and holding empty Tables, Views
    ''' and, unless hidden, Custom Queries categories. Databases holding previously selected tables
    ''' are loaded at once; in edit mode, databases whose connection name appears in the
    ''' application's connection file are loaded and expanded; the rest stay collapsed and load
    ''' later in BeforeExpand.
    ''' </summary>
    Private Sub InitializeDatabaseAndTablesList()
        Try
            _errCount = 0
            _masterCheckedNode = Nothing
            _initializing = True

            DefaultPageSelections = New PanelTemplate() {}

            trvAvailableTables.SuspendLayout()
            _ignoreTreeServerChange = True
            trvAvailableTables.Nodes.Clear()

            If _SelectedDBConnList Is Nothing Then
                _SelectedDBConnList = New SelectedDBConn()
            Else
                _SelectedDBConnList.Clear()
            End If

            Dim SelectedDatabaseList As New List(Of String)
            Dim SelectedServerList As New List(Of String)
            ' Server and database names are gathered into separate lists, so a database is loaded
            ' when its name appears in any selected table and its server display name appears in
            ' any selected table, not necessarily the same one.
            If SelectedTables IsNot Nothing AndAlso SelectedTables.Length > 0 Then
                For Each tmp As DatabaseTable In SelectedTables
                    If Not SelectedDatabaseList.Contains(tmp.DatabaseName) Then
                        SelectedDatabaseList.Add(tmp.DatabaseName)
                    End If
                    If Not SelectedServerList.Contains(tmp.DatabaseServerDisplayName) Then
                        SelectedServerList.Add(tmp.DatabaseServerDisplayName)
                    End If
                Next
            End If
            For Each dbconn As DatabaseConnection In Me.Connections
                Dim servernode As TreeNode = Nothing
                servernode = AddNode(trvAvailableTables.Nodes, dbconn.DatabaseServerDisplayName)

                Dim divrs As DatabaseConnection() = AppWizardUtils.GetDatabaseList(dbconn, False)
                Dim FileConnList As DatabaseConnectionList = Nothing
                ' In edit mode the connection list is read from the application directory; if that
                ' throws an empty list is used, and if even that throws the method leaves, though
                ' the Finally block still restores the flags and recounts.
                If _AppWiz.Mode = AppWizard.EditMode.EditAppliction Then
                    FileConnList = New DatabaseConnectionList
                    Try
                        FileConnList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)

                    Catch ex As Exception
                        Try
                            FileConnList = New DatabaseConnectionList
                        Catch ex1 As Exception
                            Exit Sub
                        End Try
                    End Try
                End If

                Dim FileConnListAL As New ArrayList
                If Not IsNothing(FileConnList) Then
                    FileConnListAL = FileConnList.GetArrayList
                End If
                For Each dbcsDI As DatabaseConnection In divrs
                    Dim dbconndef As DatabaseConnection = GetDatabaseConnectionDefinition(dbcsDI)
                    Dim dbnameNode As TreeNode = Nothing
                    dbnameNode = AddNode(servernode.Nodes, dbconndef.DatabaseName)
                    ' Assign the server node a tag so that in the event handlers we can get to
                    ' the database connection definition.
                    dbnameNode.Tag = dbconndef

                    Dim tablenode As TreeNode
                    Dim viewnode As TreeNode
                    Dim querynode As TreeNode

                    ' Every database node gets its categories up front; BeforeExpand tests whether
                    ' the first category is empty to tell that the database is not loaded yet.
                    tablenode = AddNode(dbnameNode.Nodes, NodeTypeTables)
                    viewnode = AddNode(dbnameNode.Nodes, NodeTypeViews)
                    If Not HideCustomQueryNode Then
                        querynode = AddNode(dbnameNode.Nodes, NodeTypeQueries)
                    End If

                    If SelectedDatabaseList.Contains(dbconndef.DatabaseName) AndAlso
                        SelectedServerList.Contains(dbconndef.DatabaseServerDisplayName) Then
                        ' Let's initialize the tables, views and queries for this database.
                        InitializeTablesForNode(dbnameNode, _
                            dbconndef, _WhatExpand.DoNotExpand)
                        Dim dbconpair As DbConnPair = New DbConnPair(dbconndef.DatabaseName, dbconndef.DatabaseServerDisplayName)
                        _SelectedDBConnList.Add(dbconpair)
                    Else
                        Dim isExpandSet As Boolean = False
                        For Each dbcs As DatabaseConnection In FileConnListAL
                            If dbcs.ConnectionName = dbconndef.ConnectionName Then
                                isExpandSet = True
                                dbnameNode.Expand()
                                InitializeTablesForNode(dbnameNode, _
                                dbconndef, _WhatExpand.DoNotExpand)
                                dbnameNode.ExpandAll()
                                If dbnameNode.Nodes.Count > 0 Then
                                    ' The table at index min(16, count - 1) of the first category
                                    ' is selected, e.g. the fifth of five tables, after which
                                    ' selection moves to the database node.
                                    Dim tnode As TreeNode = dbnameNode.Nodes.Item(0)

                                    If tnode.Nodes.Count > 0 Then
                                        tnode = tnode.Nodes.Item(System.Math.Min(16, tnode.Nodes.Count - 1))
                                        trvAvailableTables.SelectedNode = tnode
                                    End If
                                End If
                                trvAvailableTables.SelectedNode = dbnameNode
                                Continue For
                            End If
                        Next
                        If Not isExpandSet Then
                            dbnameNode.Collapse()
                        End If
                    End If
                Next
            Next
            For Each tmpTM As TreeNode In trvAvailableTables.Nodes
                tmpTM.Expand()
            Next
            trvAvailableTables.Focus()
        Catch err As Exception
            Throw err
        Finally
            _initializing = False
            ' Setting 0 and adding per server keeps the getter from running its own lazy count,
            ' since that only happens at -1.
            CheckedTablesCount = 0
            If trvAvailableTables IsNot Nothing AndAlso trvAvailableTables.Nodes.Count > 0 Then
                For Each tm As TreeNode In trvAvailableTables.Nodes
                    CheckedTablesCount += CountCheckedNodes(tm)
                Next
            End If
            _ignoreTreeServerChange = False
            trvAvailableTables.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' In edit mode, a connection file entry with the same server display name and database name,
    ''' ignoring case, is copied with the given database name. Failing that, a copy of the given
    ''' connection is named "Database" plus the database name plus the first free number, e.g. with
    ''' "DATABASESALES1" taken, database "Sales" becomes "DatabaseSales2". Outside edit mode the
    ''' first connection on the same server is copied as "&lt;New Connection&gt;", and Nothing is
    ''' returned when no server matches.
    ''' </summary>
    Private Function GetDatabaseConnectionDefinition(ByVal dbConn As DatabaseConnection) As DatabaseConnection
        ' The mode is read from the wizard held by the main form, not from _AppWiz.
        Dim appWiz As AppWizard = Main.MainForm.Instance.AppWizDialog.AppWiz
        If (appWiz.Mode = AppWizard.EditMode.EditAppliction) Then
            Dim filedcl As New DatabaseConnectionList
            If filedcl.GetArrayList.Count > 0 Then
                For Each dbc As DatabaseConnection In filedcl.GetArrayList
                    If (StringUtils.InvariantUCase(dbc.DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase(dbConn.DatabaseServerDisplayName)) AndAlso _
                        StringUtils.InvariantUCase(dbc.DatabaseName).Equals(StringUtils.InvariantUCase(dbConn.DatabaseName))) Then
                        Dim tmpdbConn As New DatabaseConnection(dbc)
                        tmpdbConn.DatabaseName = dbConn.DatabaseName
                        Return tmpdbConn
                    End If
                Next
            End If
            Dim newdbConn As New DatabaseConnection(dbConn)
            Dim CSNames As New Hashtable
            For Each dbc As DatabaseConnection In filedcl.GetArrayList
                If Not CSNames.Contains(StringUtils.InvariantUCase(dbc.ConnectionName)) Then
                    CSNames.Add(StringUtils.InvariantUCase(dbc.ConnectionName), "")
                End If
            Next
            Dim sfx As Integer = 1
            Dim autodb As String
            Do
                autodb = String.Format("Database{0}{1}", dbConn.DatabaseName, sfx)
                If Not CSNames.Contains(StringUtils.InvariantUCase(autodb)) Then
                    Exit Do
                End If
                sfx += 1
            Loop Until sfx > Integer.MaxValue
            newdbConn.ConnectionName = autodb
            Return newdbConn
        End If
        For Each dbc As DatabaseConnection In Connections
            If StringUtils.InvariantUCase(dbc.DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase(dbConn.DatabaseServerDisplayName)) Then
                Dim tmpdbConn As New DatabaseConnection(dbc)
                tmpdbConn.ConnectionName = "<New Connection>"
                tmpdbConn.DatabaseName = dbConn.DatabaseName
                Return tmpdbConn
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on server, database name and table name with case-sensitive string equality; without
    ''' a remembered selection nothing matches.
    ''' </summary>
    Private Function FindInSelectedTables(ByVal table As DatabaseTable) As Boolean
        If SelectedTables Is Nothing Then
            Return False
        End If
        For Each t As DatabaseTable In SelectedTables
            If t.DatabaseServer = table.DatabaseServer _
            AndAlso t.DatabaseName = table.DatabaseName _
            AndAlso t.TableName = table.TableName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Fills the categories of one database node. If the connection fails to verify, the error is
    ''' logged and shown and False is returned with empty categories. A table removes same-named
    ''' entries from Views and Custom Queries, a view is added unless already listed as a table, and
    ''' a query only if it is neither. Tables found in SelectedTables are checked and their
    ''' ancestors expanded. _initializing is restored to its previous value so nested calls keep the
    ''' caller's state.
    ''' </summary>
    Private Function InitializeTablesForNode( _
        ByVal databaseNode As TreeNode, _
        ByVal connection As DatabaseConnection, _
        Optional ByVal toExpand As _WhatExpand = _WhatExpand.DoNotExpand) As Boolean

        Dim wasInitializing As Boolean = _initializing
        Try
            _initializing = True

            If connection Is Nothing Then
                Return False
            End If
            _ignoreAvailableTableChange = True

            Dim queryNode As TreeNode = Nothing
            Dim tableNode As TreeNode
            Dim viewNode As TreeNode
            Dim errMessage As String

            ' These calls find the categories made earlier, or create them when BeforeExpand has
            ' cleared the node.
            tableNode = AddNode(databaseNode.Nodes, NodeTypeTables)
            viewNode = AddNode(databaseNode.Nodes, NodeTypeViews)
            If Not HideCustomQueryNode Then
                queryNode = AddNode(databaseNode.Nodes, NodeTypeQueries)
            End If

            errMessage = ""
            If Not SchemaLookup.VerifyConnection(connection, errMessage, False, False) Then
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errMessage)
                WizardUtils.ShowError(Me.Parent, "Application Wizard", errMessage)
                Return False
            End If

            Dim allTables As TableItem() = AppWizardUtils.GetTables(connection, True)
            'Imports view needs the "Is Nothing" check for allTables

            If Not allTables Is Nothing Then
                Dim tableNames As ArrayList = New ArrayList(50)
                For Each item As TableItem In allTables
                    Dim wrkNode As TreeNode = Nothing
                    Dim wrkNode2 As TreeNode
                    ' Built for every item, but it becomes a node's Tag only when the item ends up
                    ' with a node.
                    Dim aTable As DatabaseTable = New DatabaseTable(connection.DatabaseServer, connection.DatabaseServerDisplayName, connection.DatabaseName, item.Name, item.Name, CType(item.TableType, Definition.TABLETYPES))
                    If item.TableType = TableItem.TableTypeEnum.Table Then
                        ' so, this is a table
                        ' let's see if a view can be promoted to a table
                        ' iterate thru the view node to see if this table is in the view node
                        wrkNode = FindNode(viewNode.Nodes, item.Name)
                        If Not wrkNode Is Nothing Then
                            ' delete from view
                            viewNode.Nodes.Remove(wrkNode)
                        End If
                        If Not HideCustomQueryNode Then
                            wrkNode = FindNode(queryNode.Nodes, item.Name)
                            If Not wrkNode Is Nothing Then
                                ' delete from queries
                                queryNode.Nodes.Remove(wrkNode)
                            End If
                        End If

                        ' and add it to the table list
                        wrkNode = AddTableNode(tableNode.Nodes, item.Name, allTables)
                    ElseIf item.TableType = TableItem.TableTypeEnum.View Then
                        'this is a view
                        'so, this can't be in the table node (as there is no view->table mechanism from here on) but
                        'it can be in the queries node. This is an issue since we don't have an explicit query->view flag.
                        'so at this time, we will strictly check against table->view promotion.

                        'If table was not promoted to view already due to another db connection,
                        'then add it here as a view.
                        wrkNode2 = FindNode(tableNode.Nodes, item.Name)
                        If wrkNode2 Is Nothing Then
                            wrkNode = AddTableNode(viewNode.Nodes, item.Name, allTables)
                        End If

                        'remove it from query node.
                        If Not HideCustomQueryNode Then
                            wrkNode2 = FindNode(queryNode.Nodes, item.Name)
                            If Not wrkNode2 Is Nothing Then
                                queryNode.Nodes.Remove(wrkNode2)
                            End If
                        End If

                    ElseIf (item.TableType = TableItem.TableTypeEnum.Query And Not HideCustomQueryNode) Then
                        'this is a query
                        'so, this can not be either in a table node or view node (theoretically this makes sense as well)
                        wrkNode2 = FindNode(tableNode.Nodes, item.Name)
                        If wrkNode2 Is Nothing Then
                            wrkNode2 = FindNode(viewNode.Nodes, item.Name)
                            If wrkNode2 Is Nothing Then
                                wrkNode = AddTableNode(queryNode.Nodes, item.Name, allTables)
                            End If
                        End If
                    End If

                    ' wrkNode stays Nothing when an item was skipped, e.g. a view already listed
                    ' as a table, or a query when the query category is hidden.
                    If Not wrkNode Is Nothing Then
                        ' Assign the table node with our classes table definition as the tag so that
                        ' when its selected we can use this info
                        wrkNode.Tag = aTable

                        If FindInSelectedTables(aTable) Then
                            ' The check happens with _initializing set, so no page bookkeeping
                            ' runs; the table's entry in TablePageSelections, if any, survives the
                            ' rebuild and restores its page count on the next update.
                            wrkNode.Checked = True

                            ' Three levels up from a table node is its server node, which is
                            ' expanded when present.
                            If wrkNode.Parent.Parent.Parent IsNot Nothing Then wrkNode.Parent.Parent.Parent.Expand()
                            wrkNode.Parent.Parent.Expand()
                            wrkNode.Parent.ExpandAll()
                        End If

                    End If
                Next
            End If

            'new listing feature (expand table list and select first item)
            Select Case toExpand
                Case _WhatExpand.DoNotExpand
                    ' do nothing
                Case _WhatExpand.Tables
                    tableNode.Parent.Expand()
                    tableNode.ExpandAll()
                    If tableNode.Nodes.Count > 0 Then
                        trvAvailableTables.SelectedNode = tableNode.FirstNode
                    End If
                Case _WhatExpand.Views
                    viewNode.Parent.Expand()
                    viewNode.ExpandAll()
                    If viewNode.Nodes.Count > 0 Then
                        trvAvailableTables.SelectedNode = viewNode.FirstNode
                    End If
                Case _WhatExpand.Queries
                    queryNode.Parent.Expand()
                    queryNode.ExpandAll()
                    If queryNode.Nodes.Count > 0 Then
                        trvAvailableTables.SelectedNode = queryNode.FirstNode
                    End If
                Case _WhatExpand.TablesAndViews
                    tableNode.Parent.Expand()
                    tableNode.ExpandAll()
                    viewNode.ExpandAll()
                    If tableNode.Nodes.Count > 0 Then
                        trvAvailableTables.SelectedNode = tableNode.FirstNode
                    ElseIf viewNode.Nodes.Count > 0 Then
                        trvAvailableTables.SelectedNode = viewNode.FirstNode
                    End If
            End Select
            ' An empty query category is removed so only categories with content remain; queryNode
            ' is Nothing when queries are hidden.
            If queryNode IsNot Nothing AndAlso queryNode.Nodes.Count = 0 Then
                queryNode.Remove()
            End If

        Finally
            _initializing = wasInitializing
            _ignoreAvailableTableChange = False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Find-or-add by case-insensitive text, so calling it twice with "tables" and "Tables" yields
    ''' one node.
    ''' </summary>
    Friend Shared Function AddNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
        Dim node As TreeNode = FindNode(nodeList, nodeText)
        If IsNothing(node) Then
            'not found so add it
            node = New TreeNode(nodeText)
            nodeList.Add(node)
        End If
        Return node
    End Function

    ''' <summary>
    ''' The display text from TableNamingManager is used both for the lookup and for a new node, so
    ''' duplicates are judged on the converted text.
    ''' </summary>
    Friend Shared Function AddTableNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String, _
        ByVal tableItems As TableItem()) As TreeNode

        nodeText = TableNamingManager.GetSchemaAndTableDisplayText(nodeText, False)
        Dim node As TreeNode = FindNode(nodeList, nodeText)
        If IsNothing(node) Then
            'not found so add it
            node = New TreeNode(nodeText)
            nodeList.Add(node)
        End If
        Return node
    End Function

    ''' <summary>
    ''' One connection per remembered database pair and matching server in Connections, built by
    ''' SelectedDBConn.GetConnectionsArray.
    ''' </summary>
    Friend ReadOnly Property CheckedDatabaseConnections() As DatabaseConnection()
        Get
            Return _SelectedDBConnList.GetConnectionsArray(Connections)
        End Get
    End Property

    ' Verify that the specified node can be checked or selected - taking into account
    ' the multiple databases rule as determined by the edition and also checked items 
    ' database as per the rule.
    ' Also checks to make sure that we don't go over the maximum number of tables allowed.
    Friend Function MultipleDatabaseSupportedNew(ByVal node As TreeNode) As Boolean

        If IsNothing(node) Then
            ' If it's not a node, then there can be no problem with check or select.
            Return True
        End If

        ' multiple db support is just on or off
        '=================================================
        If Not WizardUtils.IsMultipleDatabaseSupported() Then
            ' This branch runs only in editions without multiple database support; with support,
            ' every node passes.
            Dim tableCount As Integer = LicenseFeatures.GetCurrentLimitValue(LicenseFeatures.LimitType.Tables)
            ' see if we have our one table
            If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Tables, CheckedTablesCount) Then
                _tooManytables = True
                Return False
            End If

            Dim checkedServer As String
            Dim checkedDB As String
            checkedServer = ""
            checkedDB = ""

            ' Depth decides where the names come from: a server node gives only the server, a
            ' database node gives both, a category or table node takes them from its ancestors. An
            ' empty database name later matches any database.
            If node.Parent Is Nothing Then
                checkedServer = InvariantUCase(node.Text)
            ElseIf node.Parent.Parent Is Nothing Then
                checkedServer = InvariantUCase(node.Parent.Text)
                checkedDB = InvariantUCase(GetNodeDBName(node))
            ElseIf node.Parent.Parent.Parent Is Nothing Then
                checkedServer = InvariantUCase(node.Parent.Parent.Text)
                checkedDB = InvariantUCase(GetNodeDBName(node.Parent))
            Else
                checkedServer = InvariantUCase(node.Parent.Parent.Parent.Text)
                checkedDB = InvariantUCase(GetNodeDBName(node.Parent.Parent))
            End If

            Dim dqc As DatabaseConnection() = CheckedDatabaseConnections
            If dqc Is Nothing OrElse dqc.Length = 0 Then
                'nothing checked & nothing selected - OK to select anything
                Return True
            End If

            ' Two or more remembered databases already break the single-database rule whatever
            ' node is involved.
            If dqc.Length > 1 Then
                'more than one database connection selected, so not OK to select any other server & database
                _multipleDBErr = True
                Return False
            End If

            Dim dqconn As DatabaseConnection = dqc(0)
            ' Only a node that is now checked is compared; unchecking always passes. E.g. with
            ' only server A and database X remembered, checking a table in database Y on server A
            ' fails because Y differs from X.
            If node.Checked Then
                ' The server matches on either display name or server name, ignoring case.
                If Not (InvariantUCase(dqconn.DatabaseServerDisplayName).Equals(checkedServer) Or InvariantUCase(dqconn.DatabaseServer).Equals(checkedServer)) OrElse
                        Not (InvariantUCase(dqconn.DatabaseName).Equals(checkedDB) Or checkedDB = "") Then
                    _multipleDBErr = True
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' For each table, finds the server node by display name or server name and the database node
    ''' by name, all ignoring case, then unchecks every same-named node in each category. A missing
    ''' server or database skips that table. Unless _initializing is set, each uncheck goes through
    ''' the normal check handlers.
    ''' </summary>
    Friend Sub ClearSelections(ByVal tables As TableToManage())

        Dim tnodeName As String
        Dim ptable As TableToManage

        For Each ptable In tables

            tnodeName = NodeTypeTables
            ' get the database node
            Dim dbnode As TreeNode = Nothing
            Dim tblDBnode As TreeNode = Nothing
            For Each dnode As TreeNode In trvAvailableTables.Nodes
                If InvariantUCase(dnode.Text).Equals(InvariantUCase(ptable.Connection.DatabaseServerDisplayName)) OrElse
                        InvariantUCase(dnode.Text).Equals(InvariantUCase(ptable.Connection.DatabaseServer)) Then
                    dbnode = dnode
                    Exit For
                End If
            Next

            If dbnode Is Nothing Then
                Continue For
            End If
            For Each dnode As TreeNode In dbnode.Nodes
                If InvariantUCase(dnode.Text).Equals(InvariantUCase(ptable.Connection.DatabaseName)) Then
                    tblDBnode = dnode
                    Exit For
                End If
            Next

            If tblDBnode Is Nothing Then
                Continue For
            End If

            Dim tablenode As TreeNode
            Dim wrkNode As TreeNode
            Dim parentnode As TreeNode

            For Each tablenode In tblDBnode.Nodes
                For Each wrkNode In tablenode.Nodes
                    If InvariantUCase(wrkNode.Text).Equals(InvariantUCase(ptable.TableName)) Then
                        wrkNode.Checked = False
                        parentnode = wrkNode.Parent
                    End If
                Next
            Next

        Next

    End Sub
    ' The following function was provided to be able to handle the following requirement
    ' 1. Database combo should show a list of database as opposed to showing the 
    '    Connection name.
    ' 2. As such we did not want to have to show a list that can be used in a single code page
    '    along with a list of database connection used in Open database method.
    ' It is possible that we are going to removing this logic as a part of the other
    ' fix-ups that is going to be done in M2.
    Private Sub AppendSelectedDBList(ByVal node As TreeNode)
        Dim addFlag As Boolean = True
        If node.Parent Is Nothing Then
            Return
        End If
        ' A node directly under a server with a connection Tag is a database node.
        If node.Parent.Parent Is Nothing AndAlso TypeOf node.Tag Is DatabaseConnection Then
            ' Server level node is being checked or un-checked
            ' For now we will ignore these
            Dim dbName As DatabaseConnection = CType(node.Tag, DatabaseConnection)

            Select Case node.Checked
                Case False
                    _SelectedDBConnList.Add(dbName.DatabaseName, dbName.DatabaseServerDisplayName)
                Case addFlag
                    _SelectedDBConnList.Remove(dbName.DatabaseName, dbName.DatabaseServerDisplayName)
            End Select

        ElseIf node.Parent.Parent.Parent Is Nothing Then
            ' Here we are dealing with a node that is a Database Node
            Dim dbName As DatabaseConnection = CType(node.Parent.Tag, DatabaseConnection)

            Select Case node.Checked
                Case False
                    _SelectedDBConnList.Add(dbName.DatabaseName, dbName.DatabaseServerDisplayName)
                Case addFlag
                    Dim checkCount As Integer = 0
                    For Each child As TreeNode In node.Parent.Nodes
                        If child.Checked Then checkCount += 1
                        ' Another checked category means the database stays in use, so nothing is
                        ' removed.
                        If checkCount > 1 Then
                            Return
                        End If
                    Next
                    If checkCount = 1 Then
                        _SelectedDBConnList.Remove(dbName.DatabaseName, dbName.DatabaseServerDisplayName)
                    End If
            End Select
        Else
            ' Here we are dealing with a table node 
            Dim aTable As DatabaseTable = CType(node.Tag, DatabaseTable)
            Select Case node.Checked
                Case False
                    _SelectedDBConnList.Add(aTable.DatabaseName, aTable.DatabaseServerDisplayName)
                    CheckedTablesCount += 1
                Case addFlag
                    Dim checkCount As Integer = 0
                    For Each checkNode As TreeNode In node.Parent.Parent.Nodes
                        For Each chlNode As TreeNode In checkNode.Nodes
                            If chlNode.Checked Then checkCount += 1
                            If checkCount > 1 Then
                                ' Jumps out of the inner loop; the check after the label then ends
                                ' the outer loop too.
                                GoTo ContOl1
                            End If
                        Next
ContOl1:
                        If checkCount > 1 Then
                            Exit For
                        End If
                    Next
                    If checkCount = 1 Then
                        _SelectedDBConnList.Remove(aTable.DatabaseName, aTable.DatabaseServerDisplayName)
                    End If
                    CheckedTablesCount -= 1

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Recurses to every leaf; leaves that are not table nodes, such as empty categories, are
    ''' ignored by UpdateTableNodePages.
    ''' </summary>
    Friend Sub UpdateAllTableNodes(ByVal tnode As TreeNode, ByVal isPanelChange As Boolean)
        If (tnode.Nodes.Count = 0) Then
            UpdateTableNodePages(tnode, isPanelChange)
        Else
            For Each childNode As TreeNode In tnode.Nodes
                UpdateAllTableNodes(childNode, isPanelChange)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets a table node's text to its name plus its page count, and its database node's text to
    ''' the database name plus the total pages of its checked tables. With isPanelChange True the
    ''' currently checked pages are stored for the table and become the default; otherwise the
    ''' stored pages are used, falling back to the default and then to the checked pages, and
    ''' stored. E.g. "Orders" with 3 pages shows "Orders (3)", and a database also holding
    ''' "Customers (2)" shows "(5)".
    ''' </summary>
    Private Sub UpdateTableNodePages(ByVal tnode As TreeNode, ByVal isPanelChange As Boolean)
        Dim tname, tnodeName As String
        Dim dbnode As TreeNode
        Dim count As Integer
        Dim dbname As String

        tname = GetNodeTableName(tnode)
        If String.IsNullOrEmpty(tname) Then
            Return
        End If

        tnodeName = tname
        ' For unique names, a node whose text contains "." keeps the schema-qualified display
        ' text; otherwise only the table part is shown.
        If TableNamingManager.IsTableUniqueName(tname) Then
            If tnode.Text.Contains(".") Then
                tnodeName = TableNamingManager.GetSchemaAndTableDisplayText(tname, False)
            Else
                tnodeName = TableNamingManager.GetTableNameFromTableUniqueName(tname)
            End If
        End If

        If tnode.Checked Then
            Dim tmptem As PanelTemplate() = New PanelTemplate() {}
            If isPanelChange Then
                tmptem = GetCheckedTemplates()
                If TablePageSelections.Contains(tname) Then
                    TablePageSelections.Remove(tname)
                End If
                TablePageSelections.Add(tname, tmptem)
                DefaultPageSelections = tmptem
            Else
                tmptem = CType(TablePageSelections(tname), PanelTemplate())
                If IsNothing(tmptem) Then
                    tmptem = DefaultPageSelections
                    If IsNothing(tmptem) OrElse tmptem.Length = 0 Then
                        tmptem = GetCheckedTemplates()
                        DefaultPageSelections = tmptem
                    End If
                    TablePageSelections.Add(tname, tmptem)
                ElseIf tmptem.Length > 0 Then
                    DefaultPageSelections = tmptem
                End If
            End If
            tnode.Text = tnodeName
            If tmptem.Length > 0 Then
                tnode.Text &= " (" & CStr(tmptem.Length) & ")"
            End If
        Else
            ' An unchecked table keeps its TablePageSelections entry here; the check handlers
            ' remove it.
            tnode.Text = tnodeName
        End If

        ' A non-empty name means tnode is a table node, so two levels up is its database node.
        dbnode = tnode.Parent.Parent
        dbname = GetNodeDBName(dbnode)

        If Not String.IsNullOrEmpty(dbname) Then
            count = CountDBTreePages(dbnode)
            dbnode.Text = dbname
            If count > 0 Then
                dbnode.Text &= " (" & CStr(count) & ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a table's stored pages to the page tree; without a table name or a stored entry
    ''' nothing changes.
    ''' </summary>
    Private Sub ResetCheckedPages(ByVal tblnode As TreeNode)
        If IsNothing(tblnode) Then Return

        Dim tname As String = GetNodeTableName(tblnode)
        If String.IsNullOrEmpty(tname) Then Return

        Dim pti As PanelTemplate() = CType(TablePageSelections(tname), PanelTemplate())
        If IsNothing(pti) Then Return

        ResetCheckedPages(pti)
    End Sub

    ''' <summary>
    ''' Checks each page node whose display name is in the set and whose text names a page type
    ''' enabled for the theme, and unchecks every other page that differs. Page check events are
    ''' suppressed around each change, and the recursion shares one set. Name-only comparison is on
    ''' for the pass and restored afterwards, even on failure. Nothing happens while the page tree
    ''' is disabled.
    ''' </summary>
    Private Sub ResetCheckedPages(ByVal pgList As PanelTemplate(), Optional ByVal pgNodes As TreeNodeCollection = Nothing, Optional ByVal pgSet As List(Of PanelTemplate) = Nothing)
        If Not ArePagesEnabled() Then Return

        Dim savedName As Boolean = PanelTemplate.IsCompareByNameOnly
        Try
            PanelTemplate.IsCompareByNameOnly = True
            If IsNothing(pgNodes) Then pgNodes = trPanelTypes.Nodes
            If IsNothing(pgSet) Then
                If IsNothing(pgList) Then
                    pgSet = New List(Of PanelTemplate)
                Else
                    pgSet = New List(Of PanelTemplate)(pgList)
                End If
            End If
            For Each pgNode As TreeNode In pgNodes
                Dim isValid As Boolean = IsPageIncluded(pgNode, pgSet)
                If (pgNode.Checked <> isValid) Then
                    ' Following code patch is required to check that page type is enabled on 
                    ' configuration screen.
                    _suppressCheckPageEvent = True
                    Dim isMyPageTypeEnabled As Boolean = _AppWiz.IsPageTypeEnabledForTheme(pgNode.Text)
                    pgNode.Checked = isValid And isMyPageTypeEnabled
                    _suppressCheckPageEvent = False
                End If
                If pgNode.Nodes.Count > 0 Then ResetCheckedPages(Nothing, pgNode.Nodes, pgSet)
            Next
        Finally
            PanelTemplate.IsCompareByNameOnly = savedName
        End Try
    End Sub
    ''' <summary>
    ''' Only a node exactly three levels below a server (server, database, category, table) yields a
    ''' name, taken from its DatabaseTable Tag; any other node, or Nothing, gives an empty string.
    ''' </summary>
    Friend Function GetNodeTableName(ByVal tnode As TreeNode) As String
        'get table name from node text/schema
        If IsNothing(tnode) OrElse IsNothing(tnode.Parent) Then
            Return ""
        End If
        If tnode.Parent.Parent Is Nothing Then Return ""
        If tnode.Parent.Parent.Parent Is Nothing Then Return ""
        If tnode.Parent.Parent.Parent.Parent Is Nothing Then
            Dim tbl As DatabaseTable
            tbl = CType(tnode.Tag, DatabaseTable)
            Return tbl.TableName
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Only a database node, one level below a server, yields a name, taken from its
    ''' DatabaseConnection Tag.
    ''' </summary>
    Private Function GetNodeDBName(ByVal dbnode As TreeNode) As String
        Dim dbName As String = ""
        If dbnode.Parent Is Nothing Then Return ""
        If dbnode.Parent.Parent Is Nothing Then
            Dim tbl As DatabaseConnection
            tbl = CType(dbnode.Tag, DatabaseConnection)
            Return tbl.DatabaseName
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Sums page counts of a database's checked tables across all its categories. include adds one
    ''' named table even when unchecked, and exclude leaves one named table out.
    ''' </summary>
    Private Function CountDBTreePages(ByVal dbNode As TreeNode, Optional ByVal include As String = "", Optional ByVal exclude As String = "") As Integer
        Dim count As Integer = 0

        For Each serverCode As TreeNode In dbNode.Nodes
            For Each tnode As TreeNode In serverCode.Nodes
                Dim tname As String = GetNodeTableName(tnode)
                If tnode.Checked OrElse tname = include Then
                    If tname <> exclude Then
                        Dim pta() As PanelTemplate = CType(TablePageSelections(tname), PanelTemplate())
                        If Not IsNothing(pta) Then count += pta.Length
                    End If
                End If
            Next
        Next
        Return count
    End Function

    Private Shared _masterCheckedNode As TreeNode = Nothing
    ''' <summary>
    ''' Set around code-driven check or select changes so the matching handlers return without doing
    ''' their bookkeeping.
    ''' </summary>
    Private _suppressCheckTableEvent As Boolean = False
    Private _suppressSelectTableEvent As Boolean = False
    Private _suppressCheckPageEvent As Boolean = False

    ''' <summary>
    ''' Sets a subtree to the given state and returns the nodes whose state actually changed. A
    ''' disabled node returns Nothing, so neither it nor its subtree changes. includeMe False leaves
    ''' the root as it is, since the tree flips it itself after BeforeCheck.
    ''' </summary>
    Private Function checkChildren(ByVal node As TreeNode, ByVal check As Boolean, ByVal includeMe As Boolean) As List(Of TreeNode)
        If node.Name = NodeDisabled Then Return Nothing
        Dim pagenodes As List(Of TreeNode)
        Dim masternodes As New List(Of TreeNode)

        If includeMe AndAlso (node.Checked <> check) Then
            node.Checked = check
            masternodes.Add(node)
        End If
        For Each pg As TreeNode In node.Nodes
            pagenodes = checkChildren(pg, check, True)
            If Not IsNothing(pagenodes) Then masternodes.AddRange(pagenodes)
        Next
        Return masternodes
    End Function

    'tells you the panel templates that are on each table
    Friend Function GetSelectedTablesNew() As DatabaseTable()
        ' Returns the checked tables that have at least one page in TablePageSelections.
        Return GetAllTables(False)
    End Function

    Private _localTableSchema As Hashtable = Nothing

    ''' <summary>
    ''' Walks server, database, category and table levels. allTables True also takes unchecked
    ''' tables, but in both modes a table is returned only when its TablePageSelections entry has at
    ''' least one page. Returns Nothing for an empty tree and an empty array when nothing qualifies.
    ''' </summary>
    Friend Function GetAllTables(ByVal allTables As Boolean) As DatabaseTable()
        If trvAvailableTables Is Nothing OrElse trvAvailableTables.Nodes Is Nothing OrElse trvAvailableTables.Nodes.Count = 0 Then
            Return Nothing
        End If
        Dim tables As New ArrayList(25)
        For Each tree1 As TreeNode In trvAvailableTables.Nodes
            If tree1 Is Nothing Then
                Continue For
            End If
            For Each tree2 As TreeNode In tree1.Nodes
                If tree2 Is Nothing Then
                    Continue For
                End If

                ' Node1 will be server node
                ' Node2 will be either table or views
                For Each tree3 As TreeNode In tree2.Nodes
                    If tree3 Is Nothing Then
                        Continue For
                    End If

                    ' Node3 - either table or view node
                    For Each tableNode As TreeNode In tree3.Nodes
                        If (tableNode Is Nothing) Then
                            Continue For
                        End If
                        If Not allTables AndAlso Not tableNode.Checked Then
                            Continue For
                        End If

                        Dim tableName As String = GetNodeTableName(tableNode)
                        Dim selectedPages() As PanelTemplate = CType(Me.TablePageSelections(tableName), PanelTemplate())
                        If Not IsNothing(selectedPages) AndAlso selectedPages.Length > 0 Then
                            Dim theTableDefinition As DatabaseTable = CType(tableNode.Tag, DatabaseTable)
                            tables.Add(theTableDefinition)
                        End If
                    Next
                Next
            Next
        Next
        Return CType(tables.ToArray(GetType(DatabaseTable)), DatabaseTable())
    End Function

    ''' <summary>
    ''' For each database holding at least one checked table with pages, returns every table of that
    ''' database in all its categories, checked or not.
    ''' </summary>
    Friend Function GetAllTablesFromSelectedDatabaeConnection() As DatabaseTable()
        If trvAvailableTables Is Nothing OrElse trvAvailableTables.Nodes Is Nothing OrElse trvAvailableTables.Nodes.Count = 0 Then
            Return Nothing
        End If

        ' This is being called after one selected database connection is being selected.
        ' So only one database-db connection should be selected.

        Dim tables As New ArrayList(25)
        For Each tree1 As TreeNode In trvAvailableTables.Nodes
            If tree1 Is Nothing Then
                Continue For
            End If
            For Each tree2 As TreeNode In tree1.Nodes
                If tree2 Is Nothing Then
                    Continue For
                End If

                Dim hasSelectedTables As Boolean = False
                Dim tableList As List(Of DatabaseTable) = New List(Of DatabaseTable)
                ' Node1 will be database node
                ' Node2 will be either table or views
                For Each tree3 As TreeNode In tree2.Nodes
                    If tree3 Is Nothing Then
                        Continue For
                    End If

                    ' Node3 - either table or view node
                    For Each tnode As TreeNode In tree3.Nodes
                        If (tnode Is Nothing) Then
                            Continue For
                        End If
                        Dim currTable As DatabaseTable = CType(tnode.Tag, DatabaseTable)
                        If tnode.Checked AndAlso Not IsNothing(Me.TablePageSelections(CType(tnode.Tag, DatabaseTable).TableName)) AndAlso (CType(Me.TablePageSelections(CType(tnode.Tag, DatabaseTable).TableName), PanelTemplate())).Length > 0 Then
                            hasSelectedTables = True
                        End If
                        tableList.Add(currTable)
                    Next
                Next

                If hasSelectedTables Then
                    tables.AddRange(tableList.ToArray)
                End If
            Next
        Next
        Return CType(tables.ToArray(GetType(DatabaseTable)), DatabaseTable())
    End Function

    ''' <summary>
    ''' Matches on DatabaseServer, not the display name, and on the database name, both with
    ''' case-sensitive equality.
    ''' </summary>
    Friend Function GetTables(ByVal databaseName As String, ByVal severName As String) As DatabaseTable()
        If trvAvailableTables Is Nothing OrElse trvAvailableTables.Nodes Is Nothing OrElse trvAvailableTables.Nodes.Count = 0 Then
            Return Nothing
        End If
        Dim tables As New ArrayList(25)
        For Each tree1 As TreeNode In trvAvailableTables.Nodes
            If tree1 Is Nothing Then
                Continue For
            End If
            For Each tree2 As TreeNode In tree1.Nodes
                If tree2 Is Nothing Then
                    Continue For
                End If
                For Each tree3 As TreeNode In tree2.Nodes
                    If tree3 Is Nothing Then
                        Continue For
                    End If
                    For Each tnode As TreeNode In tree3.Nodes
                        If tnode Is Nothing Then
                            Continue For
                        End If
                        Dim currTable As DatabaseTable = CType(tnode.Tag, DatabaseTable)
                        If currTable.DatabaseServer = severName AndAlso currTable.DatabaseName = databaseName Then
                            tables.Add(currTable)
                        End If
                    Next
                Next
            Next
        Next
        Return CType(tables.ToArray(GetType(DatabaseTable)), DatabaseTable())
    End Function

    ''' <summary>
    ''' Searches one level only and returns the first node whose text matches, ignoring case.
    ''' </summary>
    Friend Shared Function FindNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
        For Each node As TreeNode In nodeList
            If InvariantUCase(node.Text) = InvariantUCase(nodeText) Then
                Return node
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same find-or-create rule as AddNode, except that a new node goes in at the given index.
    ''' </summary>
    Friend Shared Function InsertNode(ByRef nodeList As TreeNodeCollection, ByVal nodeIndex As Integer, ByVal nodeText As String) As TreeNode
        Dim node As TreeNode = FindNode(nodeList, nodeText)
        If IsNothing(node) Then
            'not found so insert it
            node = New TreeNode(nodeText)
            nodeList.Insert(nodeIndex, node)
        End If
        Return node
    End Function

    Friend Sub SelectAvailableTablesTree()
        trvAvailableTables.Focus()
        trvAvailableTables.Select()
    End Sub

    ''' <summary>
    ''' The page tree is enabled only when the selected node is a checked table. Enabling applies
    ''' that table's pages, or the saved pages, or the currently checked ones, restores a selection
    ''' and context menus. Disabling saves the checked pages and selection, clears the selection,
    ''' removes checkboxes and menus and disables the label that ArePagesEnabled reads.
    ''' </summary>
    Friend Sub EnablePages()
        Dim enable As Boolean = True
        Dim tablePages As PanelTemplate() = Nothing
        Dim tblNode As TreeNode = trvAvailableTables.SelectedNode
        Dim tblName As String
        If IsNothing(tblNode) Then
            enable = False
        Else
            tblName = GetNodeTableName(tblNode)
            If String.IsNullOrEmpty(tblName) OrElse Not tblNode.Checked Then
                enable = False
            Else
                tablePages = CType(TablePageSelections(tblName), PanelTemplate())
            End If
        End If

        If enable Then
            If Not IsNothing(tablePages) Then
                ' Saved pages follow the selected table so that, once pages are disabled,
                ' GetCheckedTemplates reports this table's pages.
                _savedPages = tablePages
            End If
            If IsNothing(_savedPages) Then
                _savedPages = GetCheckedTemplates()
            End If
            If IsNothing(tablePages) Then
                tablePages = _savedPages
            End If
            trPanelTypes.CheckBoxes = True
            ' The label must be enabled before ResetCheckedPages, which does nothing while
            ' ArePagesEnabled is False.
            lblPageTemplates.Enabled = True
            trPanelTypes.ExpandAll()
            PanelTemplate.IsCompareByNameOnly = True
            ResetCheckedPages(tablePages)
            PanelTemplate.IsCompareByNameOnly = False
            If IsNothing(trPanelTypes.SelectedNode) Then
                Dim selNode As TreeNode = Nothing
                If Not IsNothing(_savedSelection) AndAlso _savedSelection.Checked Then
                    selNode = _savedSelection
                End If
                If IsNothing(selNode) Then
                    selNode = GetFirstCheckedNode(trPanelTypes.Nodes)
                End If
                trPanelTypes.SelectedNode = selNode
            End If
            For Each groupNode As TreeNode In trPanelTypes.Nodes
                For Each pageNode As TreeNode In groupNode.Nodes
                    If pageNode.Name = NodeEnabled Then
                        pageNode.ContextMenuStrip = contextMenu
                    End If
                Next
            Next
        Else
            ' If the tree was already disabled, GetCheckedTemplates returns the saved pages
            ' themselves, so repeated disabling keeps the same set.
            _savedPages = GetCheckedTemplates()
            _savedSelection = trPanelTypes.SelectedNode
            trPanelTypes.SelectedNode = Nothing
            For Each groupNode As TreeNode In trPanelTypes.Nodes
                For Each pageNode As TreeNode In groupNode.Nodes
                    pageNode.ContextMenuStrip = Nothing
                Next
            Next
            trPanelTypes.CheckBoxes = False
            lblPageTemplates.Enabled = False
            btnOptions.Enabled = False
            trPanelTypes.ExpandAll()
            If trPanelTypes.Nodes.Count > 0 AndAlso trPanelTypes.Nodes(0) IsNot Nothing Then
                trPanelTypes.Nodes(0).EnsureVisible()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Enabled state of lblPageTemplates is the single flag for whether the page tree is
    ''' active; anything that toggles the label toggles this.
    ''' </summary>
    Private Function ArePagesEnabled() As Boolean
        Return lblPageTemplates.Enabled
    End Function

    ''' <summary>
    ''' Switches to the wait cursor and straight back; no other work is done.
    ''' </summary>
    Private Sub NewPagesBeforeCheck()
        Dim savedCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor
        Finally
            Me.Cursor = savedCursor
        End Try
    End Sub

    Private Sub NewPagesAfterCheck()
        Dim savedCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor
        Finally
            Me.Cursor = savedCursor
        End Try
    End Sub

    ''' <summary>
    ''' Runs before a table-tree node's check flips. Checking a node expands it and its children
    ''' first so BeforeExpand loads any unloaded database before the check spreads. Descendants are
    ''' then set with check events suppressed, each changed table node is updated, unchecked tables
    ''' lose their page entries, and the databases in use are updated for the node itself.
    ''' </summary>
    Private Sub NewTablesBeforeCheck(ByVal tNode As TreeNode)
        Dim savedCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim check As Boolean = Not tNode.Checked
            Dim changedNodes As List(Of TreeNode)
            If check AndAlso tNode.Nodes.Count > 0 Then
                tNode.Expand()
                For Each child As TreeNode In tNode.Nodes
                    child.Expand()
                Next
            ElseIf check AndAlso tNode.Parent IsNot Nothing AndAlso tNode.Parent.Parent Is Nothing Then
                tNode.Expand()
            End If

            _suppressCheckTableEvent = True
            changedNodes = checkChildren(tNode, check, False)
            _suppressCheckTableEvent = False
            For Each changedNode As TreeNode In changedNodes
                If changedNode.Nodes.Count = 0 Then
                    UpdateTableNodePages(changedNode, False)
                    If Not changedNode.Checked Then
                        Dim tblName As String = GetNodeTableName(changedNode)
                        If Not String.IsNullOrEmpty(tblName) Then
                            TablePageSelections.Remove(tblName)
                        End If
                    End If
                End If
            Next
            AppendSelectedDBList(tNode)
        Finally
            Me.Cursor = savedCursor
        End Try
    End Sub

    ''' <summary>
    ''' Runs after a table-tree node's check flipped. A table node is updated and loses its pages on
    ''' uncheck; the first leaf below the node is selected when it is a checked table. The page
    ''' tree, warnings, page checks and label are then refreshed, and the edition checks may show
    ''' the multiple database or table limit message.
    ''' </summary>
    Private Sub NewTablesAfterCheck(ByVal tNode As TreeNode)
        Dim savedCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim leafNode As TreeNode
            Dim leafName, tblName As String
            If tNode.Nodes.Count = 0 Then
                UpdateTableNodePages(tNode, False)
                If Not tNode.Checked Then
                    tblName = GetNodeTableName(tNode)
                    If Not String.IsNullOrEmpty(tblName) Then
                        TablePageSelections.Remove(tblName)
                    End If
                End If
            End If
            leafNode = tNode
            While leafNode.Nodes.Count > 0
                leafNode = leafNode.Nodes(0)
            End While
            leafName = GetNodeTableName(leafNode)
            If leafNode.Checked AndAlso Not String.IsNullOrEmpty(leafName) Then
                trvAvailableTables.SelectedNode = leafNode
            End If
            EnablePages()
            ShowPageWarnings()
            ResetCheckedPages(trvAvailableTables.SelectedNode)
            SetOverTableTreeLabel()
            ' The return value is not used; the outcome is read from _multipleDBErr and
            ' _tooManytables, which the blocks below show and reset.
            MultipleDatabaseSupportedNew(tNode)
            Dim msg As Object
            Dim limitMsg As String
            If _multipleDBErr Then
                _multipleDBErr = False
                LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                msg = "Multiple Databases are not allowed in this edition."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, msg)
                _errCount = 0
                _masterCheckedNode = Nothing
                _AppWiz.Step3.ShouldValidate = True
            End If
            If _tooManytables Then
                _tooManytables = False
                limitMsg = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Tables, CheckedTablesCount)
                MessageBox.Show(limitMsg, "Enhanced Capability", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, limitMsg)
                _errCount = 0
                _masterCheckedNode = Nothing
            End If
        Finally
            Me.Cursor = savedCursor
        End Try
    End Sub

    ''' <summary>
    ''' Server nodes have no Tag, so one with several databases cannot be checked and the user is
    ''' told to pick a database; a server with one database may be checked. A database node whose
    ''' connection fails to verify is not checked, and the errors collected so far are shown and
    ''' cleared while _errCount is 0.
    ''' </summary>
    Private Sub tvAvailableTables_BeforeCheck(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trvAvailableTables.BeforeCheck
        If _initializing Then Return
        If _suppressCheckTableEvent Then Return

        If IsNothing(e.Node.Parent) AndAlso IsNothing(TryCast(e.Node.Tag, DatabaseConnection)) AndAlso e.Node.Nodes.Count > 1 Then
            Dim msg As String = "Please select a database"
            MessageBox.Show(msg, "Server selection not allowed", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
            Return
        End If

        If e.Node.Parent IsNot Nothing AndAlso e.Node.Parent.Parent Is Nothing AndAlso TypeOf e.Node.Tag Is DatabaseConnection Then
            Dim dbConn As DatabaseConnection = CType(e.Node.Tag, DatabaseConnection)
            Dim errMessage As String = ""
            If Not SchemaLookup.VerifyConnection(dbConn, errMessage, False, False) Then
                _errConnection.Add(errMessage)
                e.Cancel = True
                _masterCheckedNode = Nothing
                If _errConnection.Count > 0 And _errCount = 0 Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _errConnection)
                    WizardUtils.ShowErrors(Me.Parent, "Application Wizard", _errConnection)
                    _errConnection.Clear()
                    Me.Cursor = Cursors.Default
                End If
                Return
            End If
        End If
        NewTablesBeforeCheck(e.Node)
    End Sub

    Private Sub trvAvailableTables_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trvAvailableTables.BeforeSelect
        If Not _initializing AndAlso _suppressSelectTableEvent Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Loads a database node on first expand, detected by its first category having no children.
    ''' After verifying the connection, the empty categories are cleared and rebuilt with tables
    ''' expanded and the first table selected. The nested Expand inside InitializeTablesForNode
    ''' comes back here with _initializing set and returns at once.
    ''' </summary>
    Private Sub tvAvailableTables_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trvAvailableTables.BeforeExpand
        If _initializing Then Return
        If e.Node.Parent Is Nothing Then Return

        If e.Node.Parent.Parent Is Nothing AndAlso TypeOf e.Node.Tag Is DatabaseConnection AndAlso e.Node.Nodes(0).Nodes.Count = 0 Then
            Me.Cursor = Cursors.WaitCursor
            Try
                Dim dbConn As DatabaseConnection = CType(e.Node.Tag, DatabaseConnection)
                Dim errMessage As String = ""
                If Not SchemaLookup.VerifyConnection(dbConn, errMessage, False, False) Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errMessage)
                    WizardUtils.ShowError(Me.Parent, "Application Wizard", errMessage)
                    e.Cancel = True
                    Return
                End If
                e.Node.Nodes.Clear()
                If Not InitializeTablesForNode(e.Node, dbConn, _WhatExpand.Tables) Then
                    e.Cancel = True
                    Return
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Code-driven checks during initialization or suppression skip the per-node work;
    ''' NewTablesAfterCheck handles user checks.
    ''' </summary>
    Private Sub tvAvailableTables_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trvAvailableTables.AfterCheck
        If _initializing Then Return
        If _suppressCheckTableEvent Then Return
        NewTablesAfterCheck(e.Node)
    End Sub

    ''' <summary>
    ''' For a table node with no stored pages, a checked table takes the default pages and stores
    ''' them when there are any; a table that has pages makes them the new default. Texts, the page
    ''' tree and the warnings are then refreshed for the new selection. E.g. selecting a checked
    ''' table without an entry while the default has 3 pages stores those 3 and shows "(3)".
    ''' </summary>
    Private Sub trvAvailableTables_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trvAvailableTables.AfterSelect
        If _initializing Then Return
        If _suppressSelectTableEvent Then Return

        Dim tnode As TreeNode = e.Node
        Dim pages As PanelTemplate()
        Dim tblName As String = GetNodeTableName(tnode)
        pages = New PanelTemplate() {}
        If Not String.IsNullOrEmpty(tblName) Then
            pages = CType(TablePageSelections(tblName), PanelTemplate())
            If IsNothing(pages) OrElse pages.Length = 0 Then
                If tnode.Checked Then
                    pages = DefaultPageSelections
                Else
                    pages = New PanelTemplate() {}
                End If
                If pages.Length > 0 Then
                    If TablePageSelections.Contains(tblName) Then
                        TablePageSelections.Remove(tblName)
                    End If
                    TablePageSelections.Add(tblName, pages)
                End If
            Else
                DefaultPageSelections = pages
            End If
            UpdateAllTableNodes(e.Node, False)
        End If
        EnablePages()
        ShowPageWarnings()
    End Sub

    ''' <summary>
    ''' Replaces the tree's own key handling: Space toggles the check through the normal handlers,
    ''' Down moves to the next sibling, Up to the previous sibling or else the parent, Right to the
    ''' first child and Left to the parent, staying put at an edge. With no selection any arrow
    ''' selects the first server node.
    ''' </summary>
    Private Sub tvAvailableTables_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles trvAvailableTables.KeyDown
        _ignoreAvailableTableChange = True
        Select Case e.KeyCode
            Case Keys.Space
                If trvAvailableTables.SelectedNode IsNot Nothing Then
                    trvAvailableTables.SelectedNode.Checked = Not trvAvailableTables.SelectedNode.Checked
                End If
            Case Keys.Down
                If trvAvailableTables.SelectedNode IsNot Nothing Then
                    Dim curNode As TreeNode = trvAvailableTables.SelectedNode
                    Dim nextNode As TreeNode = curNode.NextNode
                    If nextNode Is Nothing Then
                        nextNode = trvAvailableTables.SelectedNode
                    End If
                    trvAvailableTables.SelectedNode = nextNode
                    nextNode.EnsureVisible()
                Else
                    trvAvailableTables.SelectedNode = trvAvailableTables.Nodes(0)
                    trvAvailableTables.Nodes(0).EnsureVisible()
                End If
            Case Keys.Up
                If trvAvailableTables.SelectedNode IsNot Nothing Then
                    Dim curNode As TreeNode = trvAvailableTables.SelectedNode
                    Dim prevNode As TreeNode = curNode.PrevNode
                    If prevNode Is Nothing Then
                        prevNode = curNode.Parent
                    End If
                    If prevNode Is Nothing Then
                        prevNode = curNode
                    End If
                    trvAvailableTables.SelectedNode = prevNode
                    prevNode.EnsureVisible()
                Else
                    trvAvailableTables.SelectedNode = trvAvailableTables.Nodes(0)
                    trvAvailableTables.Nodes(0).EnsureVisible()
                End If
            Case Keys.Right
                If trvAvailableTables.SelectedNode IsNot Nothing Then
                    Dim curNode As TreeNode = trvAvailableTables.SelectedNode
                    Dim childNode As TreeNode = curNode.FirstNode
                    If childNode Is Nothing Then
                        childNode = trvAvailableTables.SelectedNode
                    End If
                    trvAvailableTables.SelectedNode = childNode
                    childNode.EnsureVisible()
                Else
                    trvAvailableTables.SelectedNode = trvAvailableTables.Nodes(0)
                    trvAvailableTables.Nodes(0).EnsureVisible()
                End If
            Case Keys.Left
                If trvAvailableTables.SelectedNode IsNot Nothing Then
                    Dim curNode As TreeNode = trvAvailableTables.SelectedNode
                    Dim parentNode As TreeNode = curNode.Parent
                    If parentNode Is Nothing Then
                        parentNode = trvAvailableTables.SelectedNode
                    End If
                    trvAvailableTables.SelectedNode = parentNode
                    parentNode.EnsureVisible()
                Else
                    trvAvailableTables.SelectedNode = trvAvailableTables.Nodes(0)
                    trvAvailableTables.Nodes(0).EnsureVisible()
                End If
        End Select
        e.Handled = True
        _ignoreAvailableTableChange = False
    End Sub

    ''' <summary>
    ''' A disabled page, or a group whose children are all disabled, is cancelled. The new state is
    ''' also pushed to the children with page check events suppressed; checkChildren leaves disabled
    ''' children and their subtrees unchanged. Exceptions from that pass are ignored.
    ''' </summary>
    Private Sub trPanelType_BeforeCheck(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trPanelTypes.BeforeCheck
        If _suppressCheckPageEvent Then Return
        If _initializing Then Return

        If e.Node.Name = NodeDisabled Then
            e.Cancel = True
        ElseIf e.Node.Nodes.Count > 0 Then
            Dim allDisabled As Boolean = True
            For Each child As TreeNode In e.Node.Nodes
                If child.Name <> NodeDisabled Then
                    allDisabled = False
                    Exit For
                End If
            Next
            If allDisabled Then
                e.Cancel = True
            End If
        End If

        Try
            Dim check As Boolean = Not e.Node.Checked
            For Each child As TreeNode In e.Node.Nodes
                _suppressCheckPageEvent = True
                checkChildren(child, check, True)
                _suppressCheckPageEvent = False
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Group nodes can never be selected. While pages are disabled no node can be selected, but a
    ''' page's thumbnail and tooltip are still shown as a preview.
    ''' </summary>
    Private Sub trPanelTypes_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trPanelTypes.BeforeSelect
        If Not ArePagesEnabled() OrElse e.Node.Nodes.Count > 0 Then
            If Not ArePagesEnabled() Then
                Dim pt As PanelTemplate = TryCast(e.Node.Tag, PanelTemplate)
                If Not IsNothing(pt) Then
                    imgPage.Image = pt.WizardThumbnail
                    imgPage.Visible = True
                    lblUnderPicture.Text = pt.ToolTip
                    lblUnderPicture.Visible = True
                    Me.Refresh()
                End If
            End If
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Groups are kept open at all times.
    ''' </summary>
    Private Sub trPanelTypes_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trPanelTypes.BeforeCollapse
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' A checked page selects the first leaf under it, which shows its preview. If the selected
    ''' table node is an unchecked leaf and pages are now checked, the table is checked silently,
    ''' then its page set is stored and its text updated from the current page checks.
    ''' </summary>
    Private Sub trPanelTypes_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trPanelTypes.AfterCheck
        If _suppressCheckPageEvent Then Return
        If _initializing Then Return

        Dim tblNode, leafNode As TreeNode
        Dim checkedPages As PanelTemplate()
        RaiseEvent TablesSelectionChanging()
        If e.Node.Checked Then
            leafNode = e.Node
            While leafNode.Nodes.Count > 0
                leafNode = leafNode.Nodes(0)
            End While
            If Not leafNode.IsSelected Then
                trPanelTypes.SelectedNode = leafNode
            End If
        End If
        tblNode = trvAvailableTables.SelectedNode
        If Not IsNothing(tblNode) Then
            If tblNode.Nodes.Count > 0 Then Return
            If Not tblNode.Checked Then
                checkedPages = GetCheckedTemplates()
                If checkedPages.Length > 0 Then
                    _suppressCheckTableEvent = True
                    tblNode.Checked = True
                    ' The silent check skips the table check handlers; SetOverTableTreeLabel below
                    ' recounts checked tables.
                    _suppressCheckTableEvent = False
                End If
            End If
            UpdateTableNodePages(tblNode, True)
            SetOverTableTreeLabel()
        End If
    End Sub

    ''' <summary>
    ''' Shows the thumbnail and tooltip of the selected page while pages are enabled; a leaf without
    ''' a template hides both.
    ''' </summary>
    Private Sub trPanelTypes_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trPanelTypes.AfterSelect
        If Not ArePagesEnabled() Then Return
        If e.Node.Nodes.Count > 0 Then Return
        If e.Node.Tag Is Nothing Then
            imgPage.Visible = False
            lblUnderPicture.Visible = False
            Return
        End If
        imgPage.Visible = True
        Dim pt As PanelTemplate = CType(e.Node.Tag, PanelTemplate)
        imgPage.Image = pt.WizardThumbnail
        imgPage.Visible = True
        lblUnderPicture.Text = pt.ToolTip
        lblUnderPicture.Visible = True
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Space toggles only pages named Enabled. Down moves in tree order: to the first child, else
    ''' the next sibling of the node or of its nearest ancestor that has one, e.g. from a group's
    ''' last page to the next group. Up moves to the previous sibling or else the parent.
    ''' </summary>
    Private Sub trPanelType_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles trPanelTypes.KeyDown
        If Not ArePagesEnabled() Then Return
        _ignoreAvailableTableChange = True
        Select Case e.KeyCode
            Case Keys.Space
                If trPanelTypes.SelectedNode IsNot Nothing AndAlso trPanelTypes.SelectedNode.Name = NodeEnabled Then
                    trPanelTypes.SelectedNode.Checked = Not trPanelTypes.SelectedNode.Checked
                End If
            Case Keys.Down
                If trPanelTypes.SelectedNode IsNot Nothing Then
                    Dim nextNode As TreeNode = trPanelTypes.SelectedNode.FirstNode
                    Dim walkNode As TreeNode = trPanelTypes.SelectedNode
                    While nextNode Is Nothing And walkNode IsNot Nothing
                        nextNode = walkNode.NextNode
                        walkNode = walkNode.Parent
                    End While
                    If nextNode Is Nothing Then
                        nextNode = trPanelTypes.SelectedNode
                    End If
                    trPanelTypes.SelectedNode = nextNode
                Else
                    trPanelTypes.SelectedNode = trPanelTypes.Nodes(0)
                End If
                trPanelTypes.SelectedNode.EnsureVisible()
            Case Keys.Up
                If trPanelTypes.SelectedNode IsNot Nothing Then
                    Dim prevNode As TreeNode = trPanelTypes.SelectedNode.PrevNode
                    Dim curNode As TreeNode = trPanelTypes.SelectedNode
                    If prevNode Is Nothing Then
                        prevNode = curNode.Parent
                    End If
                    If prevNode Is Nothing Then
                        prevNode = trPanelTypes.SelectedNode
                    End If
                    trPanelTypes.SelectedNode = prevNode
                Else
                    trPanelTypes.SelectedNode = trPanelTypes.Nodes(0)
                End If
                trPanelTypes.SelectedNode.EnsureVisible()
        End Select
        e.Handled = True
        _ignoreAvailableTableChange = False
    End Sub

    ''' <summary>
    ''' Keeps SplitContainer1 in step with the control's height, e.g. a control grown from 437 to
    ''' 537 makes the container 100 taller than its initial height.
    ''' </summary>
    Private Sub DatabaseTableSelectionAW_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        Dim heightDelta As Integer = Me.Size.Height - _parentInitialHeight
        If heightDelta <> 0 Then
            SplitContainer1.Size = New System.Drawing.Size(SplitContainer1.Size.Width, _childInitialHeight + heightDelta)
        End If
    End Sub

    ''' <summary>
    ''' Caches table definitions by table name. The connection comes from the table node's database
    ''' node, two levels up; without it the result is Nothing. SchemaManager is tried first and
    ''' SchemaLookup is used when it throws.
    ''' </summary>
    Private Function GetLocalTableSchema(ByVal tblName As String, ByVal tblNode As TreeNode) As XmlTableDefinition
        Dim tblDefinition As XmlTableDefinition = Nothing
        If IsNothing(_localTableSchema) Then
            _localTableSchema = New Hashtable
        End If
        tblDefinition = CType(_localTableSchema(tblName), XmlTableDefinition)

        If Not IsNothing(tblDefinition) Then Return tblDefinition

        Dim dbc As DatabaseConnection = Nothing
        Try
            dbc = CType(tblNode.Parent.Parent.Tag, DatabaseConnection)
        Catch exo As Exception
        End Try
        If IsNothing(dbc) Then Return Nothing
        Try
            tblDefinition = SchemaManager.GetTableSchema(tblName, dbc.ConnectionName, dbc, False)
        Catch ex As Exception
            tblDefinition = SchemaLookup.GetTableSchema(tblName, dbc, False)
        End Try
        _localTableSchema.Add(tblName, tblDefinition)

        Return tblDefinition
    End Function

    ''' <summary>
    ''' Follows the Shift key while the clear button has focus; with Shift down a click clears only
    ''' the page checks.
    ''' </summary>
    Private shiftDown As Boolean = False

    Private Sub btnClearTables_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles btnClearTables.KeyDown
        If e.Shift Then
            shiftDown = True
        End If
    End Sub

    Private Sub btnClearTables_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles btnClearTables.KeyUp
        shiftDown = e.Shift
    End Sub

    ''' <summary>
    ''' _initializing is set so the mass unchecking skips every check handler. Shift-click clears
    ''' page checks and stores an empty page set for the selected table; the early return still runs
    ''' the Finally block. A plain click unchecks all tables, clears counts, database pairs, page
    ''' entries and defaults, refreshes node texts under the first server, and disables the page
    ''' tree.
    ''' </summary>
    Private Sub btnClearTables_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearTables.Click
        _initializing = True
        Me.Cursor = Cursors.WaitCursor
        btnClearTables.Enabled = False
        Try
            If shiftDown Then
                ClearCheckedBoxes(trPanelTypes)
                RaiseEvent TablesSelectionChanging()
                SetOverTableTreeLabel()
                UpdateTableNodePages(trvAvailableTables.SelectedNode, True)
                Return
            End If
            ClearCheckedBoxes(trvAvailableTables)
            CheckedTablesCount = 0
            RaiseEvent TablesSelectionChanging()
            _SelectedDBConnList.Clear()
            TablePageSelections.Clear()
            UpdateAllTableNodes(trvAvailableTables.Nodes(0), False)
            DefaultPageSelections = New PanelTemplate() {}
            EnablePages()
            ShowPageWarnings()
            SetOverTableTreeLabel()
        Finally
            btnClearTables.Enabled = True
            Me.Cursor = Cursors.Default
            _initializing = False
        End Try
    End Sub

    'this class allows us to have a connection pair list, not just a datqabase list.
    Private Class DbConnPair
        Private dataBase As String
        Private server As String

        Friend Sub New(ByVal dbName As String, ByVal svName As String)
            dataBase = dbName
            server = svName
        End Sub

        ''' <summary>
        ''' Both names must match with case-sensitive equality.
        ''' </summary>
        Friend Function isEqual(ByVal pair As DbConnPair) As Boolean
            If server = pair.server And dataBase = pair.dataBase Then
                Return True
            Else
                Return False
            End If
        End Function

        Friend Function Equal(ByVal pair As DbConnPair) As DbConnPair
            dataBase = pair.dataBase
            server = pair.server
        End Function

        Friend ReadOnly Property svName() As String
            Get
                Return server
            End Get
        End Property
        Friend ReadOnly Property dbName() As String
            Get
                Return dataBase
            End Get
        End Property


    End Class

    'Connection pair class
    Private Class SelectedDBConn
        Private dbcl As List(Of DbConnPair)

        Friend Sub New()
            dbcl = New List(Of DbConnPair)
        End Sub

        Friend Sub New(ByVal pair As DbConnPair)
            dbcl = New List(Of DbConnPair)
            dbcl.Add(pair)
        End Sub

        Friend Sub Add(ByVal pair As DbConnPair)
            If dbcl Is Nothing Then
                dbcl = New List(Of DbConnPair)
            End If

            If Not Contains(pair) Then
                dbcl.Add(pair)
            End If
        End Sub

        Friend Sub Add(ByVal dbName As String, ByVal svName As String)
            Dim pair As New DbConnPair(dbName, svName)
            If dbcl Is Nothing Then
                dbcl = New List(Of DbConnPair)
            End If

            If Not Contains(pair) Then
                dbcl.Add(pair)
            End If
        End Sub

        Friend Sub Remove(ByVal pair As DbConnPair)
            Dim idx As Integer
            If dbcl IsNot Nothing Then
                If dbcl.Count = 0 Then
                    Exit Sub
                End If
                idx = -1
                For c As Integer = 0 To dbcl.Count - 1
                    If dbcl(c).isEqual(pair) Then
                        idx = c
                        Exit For
                    End If
                Next
                If idx > -1 Then
                    dbcl.RemoveAt(idx)
                End If
            End If

        End Sub

        Friend Sub Remove(ByVal dbName As String, ByVal svName As String)
            Dim idx As Integer
            If dbcl IsNot Nothing Then
                If dbcl.Count = 0 Then
                    Exit Sub
                End If

                Dim pair As New DbConnPair(dbName, svName)
                idx = -1
                For c As Integer = 0 To dbcl.Count - 1
                    If dbcl(c).isEqual(pair) Then
                        idx = c
                        Exit For
                    End If
                Next
                If idx > -1 Then
                    dbcl.RemoveAt(idx)
                End If
            End If

        End Sub

        Friend Function Contains(ByVal pair As DbConnPair) As Boolean
            For Each vDbc As DbConnPair In dbcl
                If vDbc.isEqual(pair) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Sub Clear()
            dbcl.Clear()
        End Sub

        ''' <summary>
        ''' For each pair, every connection whose server display name matches, ignoring case, is
        ''' copied with the pair's database name, so one pair and two connections on the same server
        ''' give two entries; order follows the pairs.
        ''' </summary>
        Friend Function GetConnectionsArray(ByVal Connections As DatabaseConnection()) As DatabaseConnection()
            Dim connectionList As New List(Of DatabaseConnection)
            Dim tmpdbConn As DatabaseConnection
            For Each vDbc1 As DbConnPair In dbcl
                For Each dbc1 As DatabaseConnection In Connections
                    If InvariantUCase(dbc1.DatabaseServerDisplayName).Equals(InvariantUCase(vDbc1.svName)) Then
                        tmpdbConn = New DatabaseConnection(dbc1)
                        tmpdbConn.DatabaseName = vDbc1.dbName
                        connectionList.Add(tmpdbConn)
                    End If
                Next
            Next
            Return connectionList.ToArray()
        End Function

    End Class

    Private _aISettings As AppInfoSettings = Nothing
    Friend Property AISettings() As AppInfoSettings
        Get
            Return _aISettings
        End Get
        Set(ByVal Value As AppInfoSettings)
            _aISettings = Value
        End Set
    End Property

    Private _CreatingNewApp As Boolean
    Friend ReadOnly Property CreatingNewApp() As Boolean
        Get
            Return _CreatingNewApp
        End Get
    End Property

    Private Sub btnOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOptions.Click
        ShowOptionDialog()
    End Sub

    ''' <summary>
    ''' A double-click opens options only when it lands on the label of a child node that is not
    ''' greyed out.
    ''' </summary>
    Private Sub trPanelTypes_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trPanelTypes.NodeMouseDoubleClick
        Dim hitInfo As TreeViewHitTestInfo
        Dim parentNode As TreeNode
        hitInfo = trPanelTypes.HitTest(New Point(e.X, e.Y))
        If hitInfo.Location = TreeViewHitTestLocations.Label Then
            parentNode = e.Node.Parent
            If Not (e.Node.ForeColor = Color.LightGray) AndAlso parentNode IsNot Nothing Then
                ShowOptionDialog()
            End If
        End If
    End Sub

    Private Sub contextMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles contextMenu.Click
        ShowOptionDialog()
    End Sub

    ''' <summary>
    ''' The selected node's text goes to the options dialog as the page type together with the
    ''' wizard theme; the resulting settings are stored on the wizard and the node is selected and
    ''' focused again afterwards.
    ''' </summary>
    Private Sub ShowOptionDialog()
        If trPanelTypes.SelectedNode IsNot Nothing Then
            trNd = New TreeNode()
            trNd = trPanelTypes.SelectedNode
            Dim pageType As String = trPanelTypes.SelectedNode.Text
            AISettings = AppInfoSettings.Current
            BuildMenuHandler.ApplicationOptions(pageType, _AppWiz.SelectedTheme, True, AISettings)
            _AppWiz.AISettings = AISettings
            trPanelTypes.SelectedNode = trNd
            trPanelTypes.Focus()
            btnOptions.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' A right-button release on a node's label selects that node so its context menu acts on it.
    ''' </summary>
    Private Sub trPanelTypes_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles trPanelTypes.MouseUp
        Dim hitInfo As TreeViewHitTestInfo
        Dim clickedNode As TreeNode
        hitInfo = trPanelTypes.HitTest(New Point(e.X, e.Y))
        If hitInfo.Location = TreeViewHitTestLocations.Label AndAlso e.Button = MouseButtons.Right Then
            clickedNode = trPanelTypes.GetNodeAt(New Point(e.X, e.Y))
            If clickedNode IsNot Nothing Then
                m_OldSelectNode = trPanelTypes.SelectedNode
                trPanelTypes.SelectedNode = clickedNode
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the node under the released button, then enables the options button unless the
    ''' selected node is greyed out as disabled.
    ''' </summary>
    Private Sub trPanelTypes_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles trPanelTypes.MouseUp
        If e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then
            Dim clickedNode As TreeNode = trPanelTypes.GetNodeAt(New Point(e.X, e.Y))
            If clickedNode IsNot Nothing Then
                m_OldSelectNode = trPanelTypes.SelectedNode
                trPanelTypes.SelectedNode = clickedNode
            End If
        End If
        If trPanelTypes.SelectedNode IsNot Nothing Then
            If trPanelTypes.SelectedNode.ForeColor = Color.LightGray Then
                btnOptions.Enabled = False
            Else
                btnOptions.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The options button stays enabled only when focus moved to that button.
    ''' </summary>
    Private Sub trPanelTypes_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles trPanelTypes.LostFocus
        If btnOptions.Focused Then
            btnOptions.Enabled = True
        Else
            btnOptions.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Tells InitializeTablesForNode which category to expand and where to select the first item
    ''' after loading.
    ''' </summary>
    Private Enum _WhatExpand As Integer
        DoNotExpand = 0
        Tables = 1
        Views = 2
        Queries = 3
        TablesAndViews = 4
    End Enum
End Class

End Namespace
