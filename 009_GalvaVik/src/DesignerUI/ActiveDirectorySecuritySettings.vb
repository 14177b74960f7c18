' Shows Windows domains and their groups in a tree so the designer can pick the roles a page
' requires, and turns those picks back into tagged role text. InitializeRolesList rebuilds the
' tree from domain nodes, and DomainNode fills each new domain with the four audiences and the
' groups FindRoles returns. InitializeRequiredRoles then ticks or selects the roles in the tagged
' text and adds nodes for any role it cannot find. AfterCheck mirrors ticks into _requiredRoles,
' so in checkbox mode GetRequiredRolesFromUI also returns roles the tree does not show; in
' selection mode it reads the selected nodes instead. _ignoreEvents stays True while the code
' changes the tree itself, so those changes do not mark the panel changed.
Imports System.DirectoryServices
Imports GalvaVik.Designer
Imports BaseClasses.Configuration

Namespace DesignerUI
''' <summary>
''' The roles panel for Active Directory security with Windows users and groups: under each domain
''' ("All Domains" first, then the designer's own domain and the domains the required roles name)
''' the four audiences and the domain's groups whose names match the search. The required roles are
''' coded "&lt;WUG&gt;CORP\Sales;All Domains\NOT_ANONYMOUS&lt;/WUG&gt;".
''' </summary>
Friend Class ActiveDirectorySecuritySettings
    Inherits AbstractSecuritySettings

    ''' <summary>
    ''' Appended to a required role that has no node of its own, but only when the tree lists
    ''' directory groups; such nodes are also painted red.
    ''' </summary>
    Private Const _NotPresent As String = " (not found)"
    ''' <summary>Audience captions and their codes, in list order.</summary>
    Private Shared ReadOnly Audiences As String(,) = { _
        {"Everyone", "Everyone"}, {"Signed-in users", "NOT_ANONYMOUS"}, _
        {"Not signed-in users", "ANONYMOUS"}, {"No one", "NO_ACCESS"}}

    Friend WithEvents mstvRoles As GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2

    Private _setCheckBoxes As Boolean
    Private _changed As Boolean
    ''' <summary>
    ''' True while the code builds the tree or ticks nodes itself, so the AfterCheck and AfterSelect
    ''' handlers skip those changes.
    ''' </summary>
    Private _ignoreEvents As Boolean
    ''' <summary>
    ''' Set by InitializeRolesList. When True, new domains get only their audiences and no directory
    ''' groups, and missing required roles are shown without the not-found mark.
    ''' </summary>
    Private _selectedRolesOnly As Boolean
    Private _searchPattern As String = ""
    ''' <summary>
    ''' Caps the directory groups listed per domain and the required roles that get nodes of their
    ''' own; it stays Integer.MaxValue until InitializeRolesList sets it.
    ''' </summary>
    Private _qtyLimit As Integer = Integer.MaxValue
    Private _dbConn As DatabaseConnection
    ''' <summary>The required roles, domain\role, kept also for roles the page size or search hides.</summary>
    Private ReadOnly _requiredRoles As New List(Of String)

    Friend Sub New()
        Me.New(272, 225)
    End Sub

    ''' <summary>
    ''' The tree is 37 pixels narrower than the panel and anchored on all sides, so it grows with
    ''' the panel.
    ''' </summary>
    Friend Sub New(ByVal horizontalSize As Integer, ByVal verticalSize As Integer)
        MyBase.New()
        _ignoreEvents = True
        mstvRoles = New GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2
        SuspendLayout()
        mstvRoles.HideSelection = False
        mstvRoles.Location = New System.Drawing.Point(8, 0)
        mstvRoles.Name = "mstvRoles"
        mstvRoles.Size = New System.Drawing.Size(horizontalSize - 37, verticalSize)
        mstvRoles.TabIndex = 6
        mstvRoles.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right Or AnchorStyles.Left
        Controls.Add(mstvRoles)
        Name = Me.GetType().Name
        Size = New System.Drawing.Size(horizontalSize, verticalSize)
        ResumeLayout(False)
        _ignoreEvents = False
    End Sub

    ''' <summary>
    ''' Overridable together with RolesEndTag, so a derived panel can read and write another section
    ''' of the same tagged text.
    ''' </summary>
    Protected Overridable ReadOnly Property RolesTag() As String
        Get
            Return SecurityConstants.WindowsUsersGroupsTagOpen
        End Get
    End Property

    Protected Overridable ReadOnly Property RolesEndTag() As String
        Get
            Return SecurityConstants.WindowsUsersGroupsTagClose
        End Get
    End Property

    ''' <summary>
    ''' The groups of the domain's directory whose names match searchString, at most pageSize, in
    ''' name order; "All Domains" has no directory. An unreachable directory gives none, after a
    ''' message.
    ''' </summary>
    Protected Overridable Function FindRoles(ByVal domain As String, ByVal searchString As String, ByVal pageSize As Integer) As List(Of String)
        Dim roles As New List(Of String)
        ' All Domains only groups the audiences and has no directory to search.
        If domain = SecurityConstants.AllDomains Then Return roles
        Try
            Using entry As New DirectoryEntry("LDAP://" & domain)
                Using searcher As New DirectorySearcher(entry, "(objectCategory=group)", New String() {"cn"})
                    ' This is the directory's paging size; the caller's pageSize separately caps
                    ' how many matching groups are kept.
                    searcher.PageSize = SecurityConstants.ADPageSize
                    For Each result As SearchResult In searcher.FindAll()
                        ' pageSize counts matches, not results read: with pageSize 3, the loop
                        ' exits on the next result after three groups were kept, and 0 keeps none.
                        If roles.Count >= pageSize Then Exit For
                        ' Only cn was requested, so the first cn value of each result is the group
                        ' name.
                        Dim group As String = CStr(result.Properties("cn")(0))
                        If CommonUtils.RoleMatchesSearchCriteria(group, searchString) Then roles.Add(group)
                    Next
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("It is not possible to list the groups of " & domain & " because its directory is currently unreachable.  " & ex.Message, _
                "Unreachable Directory", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' The case-insensitive sort sets the order under the domain whatever order the directory
        ' returned. It also runs after a failure, on the groups kept so far.
        roles.Sort(StringComparer.OrdinalIgnoreCase)
        Return roles
    End Function

    Friend Overrides Property SetCheckBoxes() As Boolean
        Get
            Return _setCheckBoxes
        End Get
        Set(ByVal value As Boolean)
            ' The mode decides both how required roles are shown (ticked or selected) and how
            ' GetRequiredRolesFromUI reads them back.
            _setCheckBoxes = value
            mstvRoles.CheckBoxes = value
            mstvRoles.HideSelection = True
        End Set
    End Property

    Friend Overrides Property Changed() As Boolean
        Get
            Return _changed
        End Get
        Set(ByVal value As Boolean)
            _changed = value
        End Set
    End Property

    Friend Overrides Property RoleTableDBConnection() As DatabaseConnection
        Get
            Return _dbConn
        End Get
        Set(ByVal value As DatabaseConnection)
            _dbConn = value
        End Set
    End Property

    ''' <summary>The roles between this store's tags; "" when the text has none.</summary>
    Friend Overrides Function GetMyUntaggedRoles(ByVal taggedRoles As String) As String
        If taggedRoles Is Nothing Then Return ""
        ' With "<WUG>CORP\Sales;All Domains\NOT_ANONYMOUS</WUG>", start ends up just after the
        ' opening tag and the result is "CORP\Sales;All Domains\NOT_ANONYMOUS". Without a closing
        ' tag, everything after the opening tag is returned.
        Dim start As Integer = taggedRoles.IndexOf(RolesTag)
        If start = -1 Then Return ""
        start += RolesTag.Length
        Dim finish As Integer = taggedRoles.IndexOf(RolesEndTag, start)
        If finish = -1 Then Return taggedRoles.Substring(start)
        Return taggedRoles.Substring(start, finish - start)
    End Function

    Friend Overrides Function GetCustomRoleDisplayName(ByVal role As String) As String
        Return role
    End Function

    ''' <summary>Each domain's list starts with the four audiences.</summary>
    Friend Overrides Sub InitializeRadioButtons()
        For Each domainNode As TreeNode In mstvRoles.Nodes
            For i As Integer = 0 To Audiences.GetLength(0) - 1
                ' The lookup searches the whole tree by tag, ignoring case. A domain that already
                ' has its audiences is therefore left alone, although this runs over every domain
                ' each time DomainNode adds one.
                If FindRoleNode(domainNode.Text & "\" & Audiences(i, 1)) Is Nothing Then
                    Dim node As New TreeNode(Audiences(i, 0))
                    node.Tag = domainNode.Text & "\" & Audiences(i, 1)
                    ' Inserting at index i keeps the audiences first, in Audiences order, ahead of
                    ' any groups already under the domain.
                    domainNode.Nodes.Insert(i, node)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Lists "All Domains" and the designer's own domain with their audiences and up to pageSize
    ''' roles whose names match searchString. With selectedOnly the list is left to
    ''' InitializeRequiredRoles, which shows the required roles alone.
    ''' </summary>
    Friend Overrides Sub InitializeRolesList(ByVal pageSize As Integer, ByVal searchString As String, Optional ByVal selectedOnly As Boolean = False, Optional ByVal ForceInitialize As Boolean = True)
        _selectedRolesOnly = selectedOnly
        _searchPattern = searchString
        _qtyLimit = pageSize
        ' The search settings are stored even when the existing tree is kept, so domains that
        ' InitializeRequiredRoles adds later still use them.
        If Not ForceInitialize AndAlso mstvRoles.Nodes.Count > 0 Then Return
        ' Because this clears _requiredRoles, a forced call must come before
        ' InitializeRequiredRoles, or the roles that call recorded are lost.
        _requiredRoles.Clear()
        _ignoreEvents = True
        mstvRoles.SuspendLayout()
        mstvRoles.Nodes.Clear()
        DomainNode(SecurityConstants.AllDomains)
        ' With selected roles only, just All Domains is added here; other domains appear only when
        ' a required role names them.
        If Not selectedOnly Then DomainNode(Environment.UserDomainName)
        mstvRoles.ResumeLayout()
        _ignoreEvents = False
    End Sub

    ''' <summary>Ticks (or selects) the given required roles; none means Everyone in all domains.</summary>
    Friend Overrides Sub InitializeRequiredRoles(ByVal requiredR As String)
        _ignoreEvents = True
        _requiredRoles.Clear()
        Dim roles As String = GetMyUntaggedRoles(requiredR)
        ' An empty requirement reads as All Domains\Everyone, the same value that
        ' GetRequiredRolesFromUI drops when it stands alone.
        If roles.Trim() = "" Then roles = SecurityConstants.AllDomains & "\Everyone"
        For Each role As String In roles.Split(";"c)
            role = role.Trim()
            If role = "" OrElse _requiredRoles.Contains(role) Then Continue For
            ' A role without a domain goes under All Domains: "NOT_ANONYMOUS" becomes "All
            ' Domains\NOT_ANONYMOUS", which is the tag of that domain's Signed-in users node.
            If role.IndexOfAny(New Char() {"\"c, "/"c}) < 0 Then role = SecurityConstants.AllDomains & "\" & role
            _requiredRoles.Add(role)
            Dim node As TreeNode = FindRoleNode(role)
            If node Is Nothing Then
                ' Past the limit, the role gets no node but stays in _requiredRoles, so checkbox
                ' mode still returns it. With a limit of 2, a third required role that has no node
                ' is kept but not shown.
                If _requiredRoles.Count > _qtyLimit Then Continue For
                ' Either separator splits domain from name: "CORP/Sales" gives the node text
                ' "Sales" under the domain "CORP".
                Dim separator As Integer = role.IndexOfAny(New Char() {"\"c, "/"c})
                node = New TreeNode(role.Substring(separator + 1))
                node.Tag = role
                If Not _selectedRolesOnly Then
                    node.Text &= _NotPresent
                    node.ForeColor = System.Drawing.Color.Red
                End If
                ' When the tree lacks the domain, DomainNode creates it with its audiences before
                ' the role is added under it.
                DomainNode(role.Substring(0, separator)).Nodes.Add(node)
            End If
            ' Because _ignoreEvents is set, this tick does not go through AfterCheck; the role is
            ' already in _requiredRoles.
            If _setCheckBoxes Then
                node.Checked = True
            Else
                mstvRoles.SelectedNode = node
            End If
            node.EnsureVisible()
        Next
        _ignoreEvents = False
    End Sub

    ''' <summary>The required roles as ticked (or selected), tagged: "&lt;WUG&gt;CORP\Sales&lt;/WUG&gt;".</summary>
    Friend Overrides Function GetRequiredRolesFromUI() As String
        Dim roles As New List(Of String)
        If _setCheckBoxes Then
            ' Returns _requiredRoles rather than the ticked nodes, so required roles hidden by the
            ' limit or the search are kept.
            roles.AddRange(_requiredRoles)
        Else
            For Each node As TreeNode In CType(mstvRoles, GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView).SelectedNodes
                ' Domain nodes have no tag, so selecting one adds nothing, and the Contains check
                ' drops repeated tags.
                If node.Tag IsNot Nothing AndAlso Not roles.Contains(CStr(node.Tag)) Then roles.Add(CStr(node.Tag))
            Next
        End If
        ' Everyone in all domains alone is the same as no requirement.
        If roles.Count = 1 AndAlso roles(0) = SecurityConstants.AllDomains & "\Everyone" Then roles.Clear()
        ' With no roles the result is the two tags with nothing between them, which
        ' GetMyUntaggedRoles reads back as empty.
        Return RolesTag & String.Join(";", roles.ToArray()) & RolesEndTag
    End Function

    Private Sub mstvRoles_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles mstvRoles.AfterCheck
        ' Domain nodes carry no tag, and changes made while _ignoreEvents is set come from the
        ' code itself.
        If _ignoreEvents OrElse e.Node.Tag Is Nothing Then Return
        Dim role As String = CStr(e.Node.Tag)
        If e.Node.Checked Then
            If Not _requiredRoles.Contains(role) Then _requiredRoles.Add(role)
        Else
            _requiredRoles.Remove(role)
        End If
        _changed = True
    End Sub

    Private Sub mstvRoles_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles mstvRoles.AfterSelect
        ' Selection records roles only when there are no checkboxes, so only then does it count as
        ' a change.
        If Not _ignoreEvents AndAlso Not _setCheckBoxes Then _changed = True
    End Sub

    ''' <summary>The domain's node, made with its audiences and matching roles when new.</summary>
    Private Function DomainNode(ByVal domain As String) As TreeNode
        ' An existing domain is returned unchanged, so repeated calls for the same domain add its
        ' groups only once.
        Dim node As TreeNode = SPSecuritySettings.FindNode(mstvRoles.Nodes, domain)
        If node IsNot Nothing Then Return node
        node = New TreeNode(domain)
        mstvRoles.Nodes.Add(node)
        InitializeRadioButtons()
        If Not _selectedRolesOnly Then
            ' The groups use the search and limit from the last InitializeRolesList. Each tag is
            ' domain\group, the same form the required roles use.
            For Each role As String In FindRoles(domain, _searchPattern, _qtyLimit)
                Dim roleNode As New TreeNode(role)
                roleNode.Tag = domain & "\" & role
                node.Nodes.Add(roleNode)
            Next
        End If
        node.Expand()
        Return node
    End Function

    Private Function FindRoleNode(ByVal role As String) As TreeNode
        For Each domainNode As TreeNode In mstvRoles.Nodes
            For Each node As TreeNode In domainNode.Nodes
                ' Only nodes one level below a domain are compared, and case is ignored, so
                ' "corp\sales" finds the CORP\Sales node.
                If String.Equals(CStr(node.Tag), role, StringComparison.OrdinalIgnoreCase) Then Return node
            Next
        Next
        Return Nothing
    End Function

End Class
End Namespace
