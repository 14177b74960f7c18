Imports GalvaVik.Designer
Imports GalvaVik.Designer.LicenseFeatures
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils

Namespace DesignerUI
Partial Friend Class SPSecuritySettings
    Inherits GalvaVik.DesignerUI.AbstractSecuritySettings

    ''' <summary>
    ''' These texts are both the root node captions and the values KeyBelongsToCurrentWebApp returns
    ''' to the Select Case blocks, so changing one here changes both.
    ''' </summary>
    Private Const AllWA As String = "All Web Applications"
    Private Const SpecificWA As String = "Current Web Application Specific"
    Private Const OtherWA As String = "Other Web Application"

    Private _selectedRolesOnly As Boolean = False
    Private _searchPattern As String = ""
    ''' <summary>
    ''' MaxValue means no limit until InitializeRolesList sets a page size.
    ''' </summary>
    Private _qtyLimit As Integer = Integer.MaxValue
    Private _SPSitesGroups As Hashtable = Nothing
    Private _ignoreEvents As Boolean = False
    Private _errorMessage As String = ""
    Private _requredRolesList As List(Of String)
    Private _setCheckBoxes As Boolean = False
    ''' <summary>
    ''' This suffix is shown on stored roles that the current groups no longer have, and it is
    ''' removed everywhere before a role key is built.
    ''' </summary>
    Private Const _NotPresent As String = " (not found)"
    Private _Changed As Boolean = False

    Private Shared _sitesGroups As Hashtable
    Private _sizeH As Integer = 0
    Private _sizeV As Integer = 0
    Private _dbConn As BaseClasses.Configuration.DatabaseConnection

    ''' <summary>
    ''' Also chooses which source GetRequiredRolesFromUI reads from.
    ''' </summary>
    Friend Overrides Property SetCheckBoxes() As Boolean
        Get
            Return _setCheckBoxes
        End Get
        Set(ByVal value As Boolean)
            _setCheckBoxes = value
            Me.mstvRoles.CheckBoxes = value
            Me.mstvRoles.HideSelection = True
        End Set
    End Property

    Friend Overrides Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
        End Set
    End Property

    Friend Shared Property SitesGroups() As Hashtable
        'populate the sites groups hashtable, if it is null.
        Get
            ' Never returns Nothing, because a cleared or unset table is replaced by an empty one.
            ' The table is shared by all instances.
            If _sitesGroups Is Nothing Then
                _sitesGroups = New Hashtable
            End If
            Return _sitesGroups
        End Get
        Set(ByVal value As Hashtable)
            _sitesGroups = value
        End Set
    End Property

    Private Property SizeH() As Integer
        Get
            ' An Integer compared with Nothing tests for zero, so a zero size falls back to 272 by
            ' 225, and the tree is then 235 wide.
            If _sizeH = Nothing Then
                Return 272
            End If
            Return _sizeH
        End Get
        Set(ByVal value As Integer)
            _sizeH = value
        End Set
    End Property

    Private Property SizeV() As Integer
        Get
            If _sizeV = Nothing Then
                Return 225
            End If
            Return _sizeV
        End Get
        Set(ByVal value As Integer)
            _sizeV = value
        End Set
    End Property

    Friend Overrides Property RoleTableDBConnection() As BaseClasses.Configuration.DatabaseConnection
        Get
            Return _dbConn
        End Get
        Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
            _dbConn = value
        End Set
    End Property

    Friend Sub New()
        MyBase.New()
        Me._requredRolesList = New List(Of String)
        ' Keeps control events during construction from marking the settings as changed.
        _ignoreEvents = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
            Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
            'populating the tree with roles and their "unchecking"
        End If
        'Add any initialization after the InitializeComponent() call.
        _ignoreEvents = False
    End Sub

    Friend Sub New(ByVal horizontalSize As Integer, ByVal verticalSize As Integer)
        MyBase.New()
        Me._requredRolesList = New List(Of String)
        _ignoreEvents = True
        ' Sizes must be set before InitializeComponent, which reads SizeH and SizeV for the
        ' layout.
        SizeH = horizontalSize
        SizeV = verticalSize
        InitializeComponent()
        _ignoreEvents = False
    End Sub

    ''' <summary>
    ''' Returns the text between the first "&lt;SP&gt;" and the first "&lt;/SP&gt;", so "&lt;SP&gt;A
    ''' | B;C | D&lt;/SP&gt;" gives "A | B;C | D". Without "&lt;SP&gt;" it returns an empty string.
    ''' A "&lt;/SP&gt;" must follow the opening tag, or Substring throws.
    ''' </summary>
    Friend Overrides Function GetMyUntaggedRoles(ByVal taggedRoles As String) As String
        If (taggedRoles.IndexOf("<SP>") = -1) Then
            Return ""
        Else
            Dim startIndex As Integer = taggedRoles.IndexOf("<SP>") + "<SP>".Length
            Dim endIndex As Integer = taggedRoles.IndexOf("</SP>")
            Return taggedRoles.Substring(startIndex, endIndex - startIndex)
        End If
    End Function

    Friend Overrides Function GetCustomRoleDisplayName(ByVal role As String) As String
        Return role
    End Function

    Friend Overrides Sub InitializeRadioButtons()
        'This provider is for supporting selected roles only. 
    End Sub
    ''' <summary>
    ''' Site nodes get only Everyone; all four audiences appear only under "All Sites".
    ''' </summary>
    Private Sub AddStandardNodes(ByRef nodeList As TreeNodeCollection, Optional ByVal EveryoneOnly As Boolean = False)
        AddNode(nodeList, "Everyone")
        If EveryoneOnly = False Then
            AddNode(nodeList, "Signed-in users")
            AddNode(nodeList, "Not signed-in users")
            AddNode(nodeList, "No one")
        End If
    End Sub

    Friend Overrides Sub InitializeRolesList(ByVal pageSize As Integer, ByVal searchString As String, Optional ByVal selectedOnly As Boolean = False, Optional ByVal ForceInitialize As Boolean = True)
        _selectedRolesOnly = selectedOnly
        _searchPattern = searchString
        _qtyLimit = pageSize
        ' A forced call, or an empty tree, rebuilds the tree and clears the recorded selection. In
        ' selected-only mode the tree is left for PopulateRequiredRolesOnly, which
        ' InitializeRequiredRoles calls.
        If ForceInitialize Or (Me.mstvRoles Is Nothing OrElse Me.mstvRoles.Nodes Is Nothing OrElse Me.mstvRoles.Nodes.Count = 0) Then
            Me._requredRolesList.Clear()
            If _selectedRolesOnly = False Then
                InitializeSitesGroups(ForceInitialize)
                PopulateRolesTree(pageSize, searchString, ForceInitialize)
            End If
            If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
                Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
            End If
        End If
    End Sub

    Private Sub ShowUnreachableMessage()
        MessageBox.Show("It is not possible to retrieve sites and groups information because your SharePoint database is currently unreachable.  " + _errorMessage, "Unreachable SharePoint Database", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Function InitializeSitesGroups(ByVal ForceInitialize As Boolean) As Boolean
        If Not SecurityWizard.isInWizard Then
            If ForceInitialize OrElse SitesGroups Is Nothing Then
                ' Outside the wizard, the shared table is refilled through a SharePointConfigStep,
                ' and settings are saved only if validation does not cancel. In the wizard the
                ' table is used as it stands.
                SitesGroups = Nothing
                'we need to call the SharePointConfigStep's OnShow event to populate SitesGroups
                Dim shp As New SharePointConfigStep
                shp.InitializeOnShow(_qtyLimit, _searchPattern)
                Dim c As New System.ComponentModel.CancelEventArgs()
                shp.OnValidateStep(c)
                If c.Cancel = False Then
                    shp.SaveSettings(c)
                End If
            End If
        End If
        ' This instance keeps its own reference, so later assignments to the shared property do
        ' not replace it until the next call.
        Me._SPSitesGroups = SitesGroups
        If Me._SPSitesGroups Is Nothing Then
            ShowUnreachableMessage()
            Return False
        Else
            Return True
        End If
    End Function

    Friend Sub PopulateRolesTree(ByVal pageSize As Integer, ByVal searchstring As String, Optional ByVal ForceInitialize As Boolean = True)
        Me.mstvRoles.Enabled = True
        Me.mstvRoles.SuspendLayout()
        Me.mstvRoles.Nodes.Clear()
        Dim anode As TreeNode
        Dim bnode As TreeNode
        Dim allgroups As List(Of String) = New List(Of String)

        anode = AddNode(Me.mstvRoles.Nodes, AllWA)
        Dim cnode As TreeNode = AddNode(Me.mstvRoles.Nodes, SpecificWA)
        bnode = AddNode(anode.Nodes, "All Sites")
        AddStandardNodes(bnode.Nodes)
        'populate the tree from hashtable
        If Not Me._SPSitesGroups Is Nothing Then
            Dim qtyGroupsAdd As Integer = 0
            'Populate the tree with specific site nodes.
            'Another loop: adding sites which are mentioned in the groups only
            Dim sortedKeys As List(Of String) = New List(Of String)
            ' Keys are sorted so sites are added in key order, whatever order the table holds them
            ' in.
            For Each key As String In Me._SPSitesGroups.Keys
                sortedKeys.Add(key)
                'We sort the data received from the SharePoint.RolesDatasource in the GetRolesDataSourceControl
                'method of SP_SecuritySettings_SPPolicy.cs so the SitesGroups hashtable already contains sorted data.
                'But, the default roles data inserted by our tool are not sorted in the database while creating the 
                'role tables. To handle both these data types here, we sort it again here.
                sortedKeys.Sort()
            Next
            For Each key As String In sortedKeys
                Dim siteInfo As SiteGroupsInfo = DirectCast(Me._SPSitesGroups(key), SiteGroupsInfo)
                Dim siteToAdd As String = siteInfo.SiteUrl
                Dim dnode As TreeNode = FindNode(anode.Nodes, siteToAdd)
                If IsNothing(dnode) Then
                    'the site does not exist under anode. We can create it, then...
                    dnode = New TreeNode(siteToAdd)
                    anode.Nodes.Add(dnode)
                    'here we add standard nodes to the each site node
                    AddStandardNodes(dnode.Nodes, True)
                End If
                ' Two keys with the same SiteUrl share one node. That node keeps the first key's
                ' Tag and gathers the groups of both keys.
                Dim enode As TreeNode = FindNode(cnode.Nodes, siteToAdd)
                If IsNothing(enode) Then
                    'the site does not exist under cnode. We can create it, then...
                    enode = New TreeNode(siteToAdd)
                    enode.Tag = key
                    cnode.Nodes.Add(enode)
                    'here we add standard nodes to the each site node
                    AddStandardNodes(enode.Nodes, True)
                End If
                'adding groups to both specific site and the common site list
                Dim groups As List(Of String) = siteInfo.Groups
                If Not groups Is Nothing AndAlso groups.Count > 0 Then
                    groups.Sort()
                    For Each s As String In groups
                        'adding the group to sites nodes
                        dnode.Nodes.Add(s)
                        enode.Nodes.Add(s)
                        'adding the group to common site list
                        If qtyGroupsAdd < pageSize AndAlso Not allgroups.Contains(s) Then 'should filter by name and pageSize
                            allgroups.Add(s)
                            qtyGroupsAdd = qtyGroupsAdd + 1
                        End If
                    Next
                End If
            Next
        End If
        If allgroups.Count > 0 Then
            'Populate the tree with unrelated to specific site nodes.
            allgroups.Sort()
            For Each s As String In allgroups
                AddNode(bnode.Nodes, s)
            Next
        End If
        Me.mstvRoles.CollapseAll()
        anode.Expand()
        ' FirstNode is "All Sites", because it was added before any site node.
        anode.FirstNode.Expand()
        Me.mstvRoles.ResumeLayout()
        Me.mstvRoles.Refresh()
        If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
            Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
        End If
    End Sub

    Friend Overrides Function GetRequiredRolesFromUI() As String
        Const isSetCheckBoxes As Boolean = True
        'Here we save current selection into "requiredR" array
        Dim requiredR As String = ""
        Dim TreeNodesList As List(Of String) = New List(Of String)
        ' With checkboxes the output comes from _requredRolesList, which nodeClicked and the
        ' Initialize methods keep up to date. Without them it comes from the selected tree nodes.
        If _setCheckBoxes = isSetCheckBoxes Then
            Dim sep As String() = {"|"}
            'use the _requredRolesList forthe set checkboxes version
            Dim role As String
            Dim Words As String()
            Dim n1 As String
            Dim n2 As String
            EliminateDuplicatesAndSort(_requredRolesList)
            For Each role In Me._requredRolesList
                Words = role.Split(sep, StringSplitOptions.RemoveEmptyEntries)
                ' Entries without exactly one non-empty part on each side of a single "|" are
                ' dropped.
                If Words.Length = 2 Then
                    n1 = Words(0).Trim
                    n2 = Words(1).Trim
                    ' Display captions are stored as NOT_ANONYMOUS, NO_ACCESS and ANONYMOUS, and
                    ' group names pass through unchanged. The reverse mappings in
                    ' PopulateRequiredRolesOnly and InitializeRequiredRoles must stay in step with
                    ' this one and the one below.
                    Select Case n2
                        Case "Everyone"
                            n2 = "Everyone"
                        Case "Signed-in users"
                            n2 = "NOT_ANONYMOUS"
                        Case "No one"
                            n2 = "NO_ACCESS"
                        Case "Not signed-in users"
                            n2 = "ANONYMOUS"
                        Case Else
                    End Select
                    requiredR = requiredR + n1 + " | " + n2 + ";"
                End If
            Next
        Else
            'use TreeNodes
            Dim aNode As TreeNode
            For Each aNode In CType(Me.mstvRoles, GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView).SelectedNodes
                ' Only third-level nodes, the audiences and groups under a site, are roles. Web
                ' application roots and site nodes are skipped.
                If (aNode.Parent IsNot Nothing) AndAlso (aNode.Parent.Parent IsNot Nothing) Then
                    Dim n1 As String
                    Dim n2 As String
                    ' Removes the " (not found)" suffix that InitializeRequiredRoles puts on
                    ' stored roles missing from the tree, so they are saved under their real name.
                    Dim tmpstr As String = aNode.Text.Replace(_NotPresent, "")
                    Select Case tmpstr
                        Case "Everyone"
                            n2 = "Everyone"
                        Case "Signed-in users"
                            n2 = "NOT_ANONYMOUS"
                        Case "No one"
                            n2 = "NO_ACCESS"
                        Case "Not signed-in users"
                            n2 = "ANONYMOUS"
                        Case Else
                            n2 = aNode.Text
                    End Select
                    n1 = aNode.Parent.Text.Replace(_NotPresent, "")
                    If Not aNode.Parent.Tag Is Nothing Then
                        ' The site's Tag holds its table key with braces, so the entry reads
                        ' "SiteA{K1} | NOT_ANONYMOUS" and KeyBelongsToCurrentWebApp can split it
                        ' again on load. Sites under AllWA have no Tag and are stored by their
                        ' text alone.
                        n1 = n1 + CType(aNode.Parent.Tag, String)
                    End If
                    requiredR = requiredR + n1 + " | " + n2.Replace(_NotPresent, "") + ";"
                End If
            Next
        End If

        ' Every entry ends with ";" after at least " | ", so a ";" past index 0 means there is at
        ' least one entry, and the trailing ";" is dropped. One entry "All Sites | Everyone;"
        ' becomes "<SP>All Sites | Everyone</SP>"; no entries give "<SP></SP>".
        If requiredR.IndexOf(";") > 0 Then 'this means that we have some selected roles
            requiredR = "<SP>" + requiredR.Remove(requiredR.Length - 1, 1) + "</SP>"
        Else
            requiredR = "<SP></SP>"
        End If
        Return requiredR
    End Function

    Private Sub PopulateRequiredRolesOnly(ByVal requiredR As String)
        Dim requiredRoles As String
        Dim sep As String() = {"|"}
        Dim i As Integer = 0 'to control the number of roles to add to the tree
        'Reset the treeview 
        Me.mstvRoles.Enabled = True
        Me.mstvRoles.SuspendLayout()
        Me.mstvRoles.Nodes.Clear()
        Dim anode As TreeNode = AddNode(Me.mstvRoles.Nodes, AllWA)
        requiredRoles = GetMyUntaggedRoles(requiredR)
        ' An empty selection means Everyone on all sites. The entry is recorded so the checkbox
        ' output says so too.
        If Len(requiredRoles) < 1 Then
            'add the default entry and return
            Dim bnode As TreeNode = AddNode(anode.Nodes, "All Sites")
            'we fake requredRoles here
            Me._requredRolesList.Add("All Sites | Everyone")
            Dim cnode As TreeNode = AddNode(bnode.Nodes, "Everyone")
            Me.mstvRoles.ResumeLayout()
            If Not cnode Is Nothing Then
                cnode.EnsureVisible()
                cnode.Checked = True
                bnode.Checked = True
                If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
                    Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
                Else
                    Me.mstvRoles.Enabled = True
                End If
                Return 'we do not need to do anything else
            End If
        Else
            Dim all() As String = Split(requiredRoles, ";"c, , CompareMethod.Binary)
            For Each role As String In all
                ' The list gets every stored entry before the loop, in its stored form. Entries
                ' hidden by the page limit, the search filter or another web application are
                ' therefore still kept in the checkbox output.
                Me._requredRolesList.Add(role)
            Next
            'first, we add specific sites and related to the sites group roles
            Dim enode As TreeNode = AddNode(Me.mstvRoles.Nodes, SpecificWA)
            Dim siteNode As TreeNode = Nothing
            For Each role As String In all 'with loop
                ' i counts the checked role nodes added, and once it reaches _qtyLimit the rest
                ' are not shown. The search pattern filters group names only, never the four
                ' built-in audiences.
                If i >= Me._qtyLimit Then
                    Exit For
                End If
                ' A "|" that is neither first nor last marks a "site | role" entry. Anything else
                ' is taken as a role for all sites.
                If role.IndexOf("|") > 0 And role.IndexOf("|") < role.Length - 1 Then
                    Dim Words2 As String() = role.Split(sep, StringSplitOptions.RemoveEmptyEntries)
                    If Words2.Length = 2 Then
                        Dim key As String = ""
                        Dim site As String = ""
                        Dim n1 As String = Words2(0).Trim

                        Select Case KeyBelongsToCurrentWebApp(n1, key, site)
                            Case AllWA
                                siteNode = AddNode(anode.Nodes, site)
                            Case SpecificWA
                                siteNode = AddNode(enode.Nodes, site)
                                siteNode.Tag = key
                            Case OtherWA
                                'nothing to add for other web applications
                                siteNode = Nothing
                        End Select
                        If Not siteNode Is Nothing Then
                            Dim n2 As String
                            Dim n3 As String = Words2(1).Trim
                            Select Case n3
                                Case "Everyone"
                                    n2 = "Everyone"
                                Case "NOT_ANONYMOUS"
                                    n2 = "Signed-in users"
                                Case "NO_ACCESS"
                                    n2 = "No one"
                                Case "ANONYMOUS"
                                    n2 = "Not signed-in users"
                                Case Else
                                    n2 = Words2(1).Trim 'normal sp role
                                    If Not RoleMatchesSearchCriteria(n2, _searchPattern) Then
                                        n2 = ""
                                    End If
                            End Select
                            If n2 <> "" Then
                                Dim xnode As TreeNode = AddNode(siteNode.Nodes, n2)
                                If Not xnode Is Nothing Then
                                    xnode.EnsureVisible()
                                    xnode.Checked = True
                                    siteNode.Checked = True
                                    i = i + 1
                                End If
                            End If
                        End If

                    End If
                Else
                    'second, we add the roles unrelated to the particular sites
                    Dim bnode As TreeNode = FindNode(anode.Nodes, "All Sites")
                    If bnode Is Nothing Then
                        bnode = AddNode(anode.Nodes, "All Sites")
                    End If
                    Dim n2 As String

                    Select Case role
                        Case "Everyone"
                            n2 = "Everyone"
                        Case "NOT_ANONYMOUS"
                            n2 = "Signed-in users"
                        Case "NO_ACCESS"
                            n2 = "No one"
                        Case "ANONYMOUS"
                            n2 = "Not signed-in users"
                        Case Else
                            n2 = role 'normal sp role
                            If Not RoleMatchesSearchCriteria(n2, _searchPattern) Then
                                n2 = ""
                            End If
                    End Select
                    If n2 <> "" Then
                        Dim cnode As TreeNode = AddNode(bnode.Nodes, n2)
                        If Not cnode Is Nothing Then
                            cnode.EnsureVisible()
                            i = i + 1
                            cnode.Checked = True
                            bnode.Checked = True
                        End If
                    End If
                End If
            Next
            Me.mstvRoles.ExpandAll()
            Me.mstvRoles.ResumeLayout()
            If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
                Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
            Else
                Me.mstvRoles.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits an entry's site part at the first "{" and first "}", so "SiteA{K1}" gives site
    ''' "SiteA" and key "{K1}", braces kept. Without both braces the whole text is the site and the
    ''' result is AllWA. A key found in the shared sites table gives SpecificWA. Any other key gives
    ''' OtherWA, and those entries are left out of the tree.
    ''' </summary>
    Private Function KeyBelongsToCurrentWebApp(ByVal originalSite As String, ByRef key As String, ByRef site As String) As String
        Dim result As String = ""
        If originalSite Is Nothing OrElse originalSite.Trim = "" OrElse originalSite.IndexOf("{") < 0 OrElse originalSite.IndexOf("}") < 0 Then
            site = originalSite
            key = ""
            result = AllWA
        Else
            Dim dx As Integer = originalSite.IndexOf("{")
            Dim dy As Integer = originalSite.IndexOf("}")
            key = originalSite.Substring(dx, dy + 1 - dx)
            site = originalSite.Substring(0, dx)
            If Me._SPSitesGroups Is Nothing Then
                InitializeSitesGroups(True)
            End If
            If Me._SPSitesGroups Is Nothing Then
                ShowUnreachableMessage()
                Return OtherWA
            End If

            For Each apair As String In Me._SPSitesGroups.Keys
                If key = apair Then
                    'the site is the live site, use standard implementation.
                    result = SpecificWA
                    Exit For
                End If
            Next
            If result = "" Then
                result = OtherWA
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Expects the tree built by PopulateRolesTree, so the AllWA root and its "All Sites" node must
    ''' already exist. Stored roles are checked on existing nodes; a role missing under a known site
    ''' is added in red with " (not found)".
    ''' </summary>
    Friend Overrides Sub InitializeRequiredRoles(ByVal requiredR As String)
        Dim requiredRoles As String
        Dim sep As String() = {"|"}
        Dim i As Integer = 0 'to control the number of roles to add to the tree

        Me._requredRolesList.Clear()
        If _selectedRolesOnly Then
            PopulateRequiredRolesOnly(requiredR)
            Return 'we should not do anything else
        End If
        requiredRoles = GetMyUntaggedRoles(requiredR)
        If Len(requiredRoles) < 1 Then
            'the default entry have not been selected for the current control
            'we need to select it.
            Dim anode As TreeNode = FindNode(Me.mstvRoles.Nodes, AllWA)
            Dim bnode As TreeNode = FindNode(anode.Nodes, "All Sites")
            Me._requredRolesList.Add("All Sites | Everyone")
            Dim cnode As TreeNode = FindNode(bnode.Nodes, "Everyone")
            If Not cnode Is Nothing Then
                cnode.EnsureVisible()
                cnode.Checked = True
                bnode.Checked = True
                If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
                    Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
                Else
                    Me.mstvRoles.Enabled = True
                End If
                Return 'we do not need to do anything else
            End If
        Else
            Dim all() As String = Split(requiredRoles, ";"c, , CompareMethod.Binary)
            For Each role As String In all
                If role.IndexOf("|") > 0 And role.IndexOf("|") < role.Length - 1 Then
                    Dim Words2 As String() = role.Split(sep, StringSplitOptions.RemoveEmptyEntries)
                    If Words2.Length = 2 Then
                        Dim anode As TreeNode
                        Dim key As String = ""
                        Dim site As String = ""
                        Select Case KeyBelongsToCurrentWebApp(Words2(0).Trim, key, site)
                            Case AllWA
                                anode = FindNode(Me.mstvRoles.Nodes, AllWA)
                            Case SpecificWA
                                ' PopulateRolesTree already created this root, so AddNode returns
                                ' the existing one.
                                anode = AddNode(Me.mstvRoles.Nodes, SpecificWA)
                            Case OtherWA
                                anode = Nothing
                        End Select

                        If Not anode Is Nothing Then
                            Dim snode As TreeNode = FindNode(anode.Nodes, site)
                            If Not snode Is Nothing Then 'searching for specific sites nodes
                                Dim n1 As String
                                Dim n2 As String = Words2(1).Trim
                                Select Case n2
                                    Case "Everyone"
                                        n1 = "Everyone"
                                    Case "NOT_ANONYMOUS"
                                        n1 = "Signed-in users"
                                    Case "NO_ACCESS"
                                        n1 = "No one"
                                    Case "ANONYMOUS"
                                        n1 = "Not signed-in users"
                                    Case Else
                                        n1 = Words2(1).Trim 'normal sp role
                                End Select
                                ' Only entries whose site node exists are recorded, so with
                                ' checkboxes, entries for other web applications or unknown sites
                                ' do not come back out of GetRequiredRolesFromUI. The display
                                ' caption is recorded here, and GetRequiredRolesFromUI maps it
                                ' back.
                                Me._requredRolesList.Add(Words2(0).Trim + " | " + n1)
                                'adding role to the tree
                                Dim dnode As TreeNode = FindNode(snode.Nodes, n1)
                                If dnode Is Nothing Then
                                    dnode = AddNode(snode.Nodes, n1 + _NotPresent)
                                    'adding fore color to the role
                                    dnode.ForeColor = Color.Red
                                End If
                                dnode.EnsureVisible()
                                dnode.Checked = True
                                snode.Checked = True
                                i = i + 1
                            End If
                        End If

                    End If
                Else 'If it is a not-related-to-sites-and-groups role we should add an "All Sites" group and "All Web Application" site
                    Dim anode As TreeNode = FindNode(Me.mstvRoles.Nodes, AllWA)
                    Dim bnode As TreeNode = FindNode(anode.Nodes, "All Sites")
                    Dim cnode As TreeNode
                    Dim n2 As String
                    Select Case role
                        Case "Everyone"
                            n2 = "Everyone"
                        Case "NOT_ANONYMOUS"
                            n2 = "Signed-in users"
                        Case "NO_ACCESS"
                            n2 = "No one"
                        Case "ANONYMOUS"
                            n2 = "Not signed-in users"
                        Case Else
                            n2 = role 'normal sp role
                    End Select
                    ' A site-less entry is recorded with an "All Sites" prefix, so a stored
                    ' "NOT_ANONYMOUS" comes back out as "All Sites | NOT_ANONYMOUS".
                    Me._requredRolesList.Add("All Sites | " + n2)
                    cnode = FindNode(bnode.Nodes, n2)
                    If Not cnode Is Nothing Then
                        cnode.EnsureVisible()
                        i = i + 1
                        cnode.Checked = True
                        bnode.Checked = True
                    End If
                End If
            Next
            If LicenseFeatures.IsFeatureEnabled(Features.SharePoint) = False AndAlso Not SecurityWizard.isInWizard Then
                Me.mstvRoles.Enabled = False 'this is a short cut to prevent the user from 
            Else
                Me.mstvRoles.Enabled = True
            End If
        End If
    End Sub

    Private Sub mstvRoles_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mstvRoles.MouseDown
        If _ignoreEvents = True Then
            Return
        End If
        _Changed = True
    End Sub
    Private Sub mstvRoles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mstvRoles.KeyDown
        If _ignoreEvents = True Then
            Return
        End If
        If Me.mstvRoles.Enabled Then
            _Changed = True
        End If
    End Sub

    'If the node with such text is already exist under node list given
    'we do not create another one, but use existing instead.
    Friend Shared Function AddNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
        Dim returnvalue As TreeNode = FindNode(nodeList, nodeText)
        If IsNothing(returnvalue) Then
            returnvalue = New TreeNode(nodeText)
            nodeList.Add(returnvalue)
        End If
        Return returnvalue
    End Function

    ''' <summary>
    ''' Matches exact, case-sensitive text among direct children only, and returns the first match.
    ''' </summary>
    Friend Shared Function FindNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
        Dim aNode As TreeNode

        For Each aNode In nodeList
            If aNode.Text = nodeText Then
                Return aNode
            End If
        Next
        Return Nothing
    End Function

    Private Sub mstvRoles_BeforeCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles mstvRoles.BeforeCollapse
        ' Marks the next node click as an expand or collapse click. Until nodeClicked clears the
        ' flag, mouse and key presses do not set Changed.
        _ignoreEvents = True
        Return
    End Sub

    Private Sub mstvRoles_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles mstvRoles.BeforeExpand
        _ignoreEvents = True
        Return
    End Sub

    Private Sub nodeClicked(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles mstvRoles.NodeMouseClick
        'whenever a node is clicked, we need to update the "requiredRole" table.
        If _ignoreEvents = True Then 'nodeClicked event is raising in this case, but e.Node = null
            'and we should ignore it and return
            _ignoreEvents = False
            ' Root nodes and expand/collapse glyph clicks stop here, while other clicks on deeper
            ' nodes still go on to update their check state.
            If e.Node.Parent Is Nothing OrElse Me.mstvRoles.HitTest(e.X, e.Y).Location = TreeViewHitTestLocations.PlusMinus Then
                Return
            End If
        End If
        Dim s1 As String
        SyncLock e.Node
            If _setCheckBoxes Then
                ' Second-level nodes are sites, including "All Sites". Checking one checks all its
                ' roles and records them, and unchecking it clears them.
                If (e.Node.Parent IsNot Nothing) AndAlso (e.Node.Parent.Parent Is Nothing) Then
                    'e.Node is a child of the root level node...
                    If e.Node.Checked = False Then
                        'the user should not be able to uncheck site without unchecking all of the groups inside...
                        'we should uncheck all nodes of e.Node
                        For Each aNode As TreeNode In e.Node.Nodes
                            aNode.Checked = False
                            Dim tmpstr As String = e.Node.Text.Replace(_NotPresent, "")
                            If Not e.Node.Tag Is Nothing Then
                                'for the non-live sites we should add {SiteGuid}...
                                tmpstr = tmpstr + CType(e.Node.Tag, String)
                            End If
                            s1 = tmpstr + " | " + aNode.Text.Replace(_NotPresent, "")
                            Me._requredRolesList.Remove(s1)
                        Next
                    Else
                        For Each aNode As TreeNode In e.Node.Nodes
                            aNode.Checked = True
                            Dim tmpstr As String = e.Node.Text.Replace(_NotPresent, "")
                            If Not e.Node.Tag Is Nothing Then
                                'for the non-live sites we should add {SiteGuid}...
                                tmpstr = tmpstr + CType(e.Node.Tag, String)
                            End If
                            s1 = tmpstr + " | " + aNode.Text.Replace(_NotPresent, "")
                            If Me._requredRolesList.Contains(s1) = False Then
                                Me._requredRolesList.Add(s1)
                            End If
                        Next
                        e.Node.Expand() 'we need to expand the node here to avoid flicker when the user will click on child node.
                    End If
                ElseIf (e.Node.Parent IsNot Nothing) AndAlso (e.Node.Parent.Parent IsNot Nothing) Then
                    'e.Node is a child of the one of the sites...
                    Dim tmpstr As String = e.Node.Parent.Text.Replace(_NotPresent, "")
                    If Not e.Node.Parent.Tag Is Nothing Then
                        'for the non-live sites we should add {SiteGuid}...
                        tmpstr = tmpstr + CType(e.Node.Parent.Tag, String)
                    End If
                    ' The entry key is the site text plus its Tag, then the role caption, both
                    ' without " (not found)". This matches what InitializeRequiredRoles records.
                    s1 = tmpstr + " | " + e.Node.Text.Replace(_NotPresent, "")
                    ' Checking a role also checks its site, but unchecking a role leaves the site
                    ' checked.
                    If e.Node.Checked Then
                        e.Node.Parent.Checked = True 'to make sure that parent checked too.
                        If Me._requredRolesList.Contains(s1) = False Then
                            Me._requredRolesList.Add(s1)
                        End If
                    Else
                        Me._requredRolesList.Remove(s1)
                    End If
                End If
            End If
        End SyncLock
    End Sub
End Class
End Namespace
