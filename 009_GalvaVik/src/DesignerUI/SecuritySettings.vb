' Fills a tree with the four audiences and the roles read from the application's role table, shows
' which roles a page requires, and writes the user's choice back as PRoles-tagged text. Roles are
' read once into the shared _roleNames cache, which is cleared when the connection changes or a
' list is forced. InitializeRolesList clears the required roles, so InitializeRequiredRoles must
' run after it. The panel works in one of two modes: in tick mode, AfterCheck keeps _requiredRoles
' in step with the boxes, and in selection mode the selected nodes are read instead.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Configuration

Namespace DesignerUI
''' <summary>
''' The roles panel for the application's own (database) security: the four audiences and the
''' roles held in the application's role table, read through RoleTableDBConnection. The required
''' roles are coded "&lt;PRoles&gt;role;NOT_ANONYMOUS&lt;/PRoles&gt;".
''' </summary>
Friend Class SecuritySettings
    Inherits AbstractSecuritySettings

    Private Const RolesTag As String = "<PRoles>"
    Private Const RolesEndTag As String = "</PRoles>"
    Private Const _NotPresent As String = " (not found)"
    ''' <summary>Audience captions and their codes, in list order.</summary>
    Private Shared ReadOnly Audiences As String(,) = { _
        {"Everyone", "Everyone"}, {"Signed-in users", "NOT_ANONYMOUS"}, _
        {"Not signed-in users", "ANONYMOUS"}, {"No one", "NO_ACCESS"}}

    ''' <summary>
    ''' Each node's Text is its caption and its Tag is the role or audience code, which is what
    ''' lookups and saving use.
    ''' </summary>
    Friend WithEvents mstvRoles As GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2

    ''' <summary>
    ''' Chooses the mode: it decides whether InitializeRequiredRoles ticks or selects nodes, and
    ''' whether GetRequiredRolesFromUI reads _requiredRoles or the selected nodes.
    ''' </summary>
    Private _setCheckBoxes As Boolean
    Private _changed As Boolean
    ''' <summary>
    ''' Set while code fills, ticks or selects nodes, so those changes neither set _changed nor
    ''' alter _requiredRoles through the event handlers.
    ''' </summary>
    Private _ignoreEvents As Boolean
    ''' <summary>
    ''' These three keep the arguments of the last InitializeRolesList; InitializeRequiredRoles uses
    ''' them to decide which missing roles get a node.
    ''' </summary>
    Private _selectedRolesOnly As Boolean
    Private _searchPattern As String = ""
    Private _qtyLimit As Integer = Integer.MaxValue
    Private _dbConn As DatabaseConnection
    ''' <summary>Role code to its name in the role table; Nothing until the table is read.</summary>
    Private _roleNames As Dictionary(Of String, String)
    ''' <summary>The required role codes, kept also for roles the page size or search hides.</summary>
    Private _requiredRoles As New List(Of String)

    Friend Sub New()
        Me.New(272, 225)
    End Sub

    Friend Sub New(ByVal horizontalSize As Integer, ByVal verticalSize As Integer)
        MyBase.New()
        ' Events stay ignored until the tree is built and added.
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
        Name = "SecuritySettings"
        Size = New System.Drawing.Size(horizontalSize, verticalSize)
        ResumeLayout(False)
        _ignoreEvents = False
    End Sub

    Friend Overrides Property SetCheckBoxes() As Boolean
        Get
            Return _setCheckBoxes
        End Get
        Set(ByVal value As Boolean)
            _setCheckBoxes = value
            mstvRoles.CheckBoxes = value
            ' HideSelection ends up True in either mode once this is set, although the constructor
            ' sets it False.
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
            ' Dropping the cache makes the next RoleNames call read the roles through the new
            ' connection.
            _roleNames = Nothing
        End Set
    End Property

    ''' <summary>
    ''' The roles between the PRoles tags; untagged roles pass as they are, and text tagged for
    ''' another kind of role store gives "".
    ''' </summary>
    Friend Overrides Function GetMyUntaggedRoles(ByVal taggedRoles As String) As String
        ' Worked example: "<PRoles>Admin;NOT_ANONYMOUS</PRoles>" gives start 0 + 8 = 8 and finish
        ' at the end tag, so the result is "Admin;NOT_ANONYMOUS".
        If taggedRoles Is Nothing Then Return ""
        Dim start As Integer = taggedRoles.IndexOf(RolesTag)
        If start = -1 Then
            ' Text with no tags, such as "Admin;Sales", passes through whole, while text tagged
            ' some other way returns "".
            If taggedRoles.IndexOf("</") = -1 Then Return taggedRoles
            Return ""
        End If
        start += RolesTag.Length
        Dim finish As Integer = taggedRoles.IndexOf(RolesEndTag, start)
        ' When the end tag is missing, everything after the opening tag is taken.
        If finish = -1 Then Return taggedRoles.Substring(start)
        Return taggedRoles.Substring(start, finish - start)
    End Function

    ''' <summary>The role's name in the role table; the role code itself where the table has none.</summary>
    Friend Overrides Function GetCustomRoleDisplayName(ByVal role As String) As String
        Dim names As Dictionary(Of String, String) = RoleNames()
        Dim name As String = Nothing
        ' A role whose name in the table is empty is shown by its code.
        If names.TryGetValue(role, name) AndAlso name <> "" Then Return name
        Return role
    End Function

    ''' <summary>The four audiences head the list, before the roles of the table.</summary>
    Friend Overrides Sub InitializeRadioButtons()
        For i As Integer = 0 To Audiences.GetLength(0) - 1
            ' An audience node that is already present is reused; otherwise a new one is inserted
            ' at index i, so the four keep their order at the top.
            Dim node As TreeNode = SPSecuritySettings.FindNode(mstvRoles.Nodes, Audiences(i, 0))
            If node Is Nothing Then
                node = New TreeNode(Audiences(i, 0))
                mstvRoles.Nodes.Insert(i, node)
            End If
            ' The Tag holds the code, such as "NOT_ANONYMOUS", which FindRoleNode and
            ' GetRequiredRolesFromUI match on.
            node.Tag = Audiences(i, 1)
        Next
    End Sub

    ''' <summary>
    ''' Lists the audiences and up to pageSize roles of the role table whose names match
    ''' searchString. With selectedOnly the list is left to InitializeRequiredRoles, which shows
    ''' the required roles alone.
    ''' </summary>
    Friend Overrides Sub InitializeRolesList(ByVal pageSize As Integer, ByVal searchString As String, Optional ByVal selectedOnly As Boolean = False, Optional ByVal ForceInitialize As Boolean = True)
        _selectedRolesOnly = selectedOnly
        _searchPattern = searchString
        _qtyLimit = pageSize
        ' Without ForceInitialize, a filled list is kept as it is, and only the paging and search
        ' values above are stored.
        If Not ForceInitialize AndAlso mstvRoles.Nodes.Count > 0 Then Return
        If ForceInitialize Then _roleNames = Nothing
        ' The required roles are lost here, so InitializeRequiredRoles has to be called after
        ' every rebuild.
        _requiredRoles.Clear()
        _ignoreEvents = True
        mstvRoles.SuspendLayout()
        mstvRoles.Nodes.Clear()
        InitializeRadioButtons()
        If Not selectedOnly Then
            Dim count As Integer = 0
            For Each role As KeyValuePair(Of String, String) In RoleNames()
                ' Only matching roles count toward pageSize, and the audiences are not counted: a
                ' pageSize of 0 lists the audiences alone.
                If count >= pageSize Then Exit For
                If CommonUtils.RoleMatchesSearchCriteria(role.Value, searchString) Then
                    AddRoleNode(role.Key, role.Value)
                    count += 1
                End If
            Next
        End If
        mstvRoles.ResumeLayout()
        _ignoreEvents = False
    End Sub

    ''' <summary>Ticks (or selects) the given required roles; none means Everyone.</summary>
    Friend Overrides Sub InitializeRequiredRoles(ByVal requiredR As String)
        _ignoreEvents = True
        _requiredRoles.Clear()
        Dim roles As String = GetMyUntaggedRoles(requiredR)
        ' An empty requirement ticks or selects the Everyone audience node.
        If roles.Trim() = "" Then roles = "Everyone"
        For Each role As String In roles.Split(";"c)
            role = role.Trim()
            ' Repeated codes are skipped, so "Admin;Admin" is recorded once.
            If role = "" OrElse _requiredRoles.Contains(role) Then Continue For
            _requiredRoles.Add(role)
            Dim node As TreeNode = FindRoleNode(role)
            If node Is Nothing Then
                ' A role past the limit is still kept in _requiredRoles but gets no node. For
                ' example, with a limit of 2, a third unlisted required role stays recorded but is
                ' not shown.
                If _requiredRoles.Count > _qtyLimit Then Continue For
                ' Outside selected-only mode, a code the role table lacks gets a red node with the
                ' " (not found)" suffix. In selected-only mode, every required role is added
                ' plainly.
                If Not _selectedRolesOnly AndAlso Not RoleNames().ContainsKey(role) Then
                    node = AddRoleNode(role, GetCustomRoleDisplayName(role) & _NotPresent)
                    node.ForeColor = System.Drawing.Color.Red
                Else
                    node = AddRoleNode(role, GetCustomRoleDisplayName(role))
                End If
            End If
            ' This runs while _ignoreEvents is True, so the tick does not pass through AfterCheck
            ' or mark the panel changed.
            If _setCheckBoxes Then
                node.Checked = True
            Else
                mstvRoles.SelectedNode = node
            End If
            node.EnsureVisible()
        Next
        _ignoreEvents = False
    End Sub

    ''' <summary>The required roles as ticked (or selected), tagged: "&lt;PRoles&gt;Admin;NOT_ANONYMOUS&lt;/PRoles&gt;".</summary>
    Friend Overrides Function GetRequiredRolesFromUI() As String
        Dim roles As New List(Of String)
        If _setCheckBoxes Then
            ' Tick mode saves _requiredRoles, which also holds roles that have no node because of
            ' paging or search.
            roles.AddRange(_requiredRoles)
        Else
            ' Selection mode saves only the codes of the nodes selected in the tree, each code
            ' once.
            For Each node As TreeNode In CType(mstvRoles, GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView).SelectedNodes
                If Not roles.Contains(CStr(node.Tag)) Then roles.Add(CStr(node.Tag))
            Next
        End If
        ' Everyone alone is the same as no requirement.
        If roles.Count = 1 AndAlso roles(0) = "Everyone" Then roles.Clear()
        ' No roles give "<PRoles></PRoles>". A lone Everyone is cleared above to give the same
        ' text, and InitializeRequiredRoles reads it back as Everyone.
        Return RolesTag & String.Join(";", roles.ToArray()) & RolesEndTag
    End Function

    Private Sub mstvRoles_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles mstvRoles.AfterCheck
        ' Nodes without a Tag are ignored.
        If _ignoreEvents OrElse e.Node.Tag Is Nothing Then Return
        Dim role As String = CStr(e.Node.Tag)
        If e.Node.Checked Then
            ' A ticked role is added once and an unticked one removed, so _requiredRoles matches
            ' the boxes, including roles ticked earlier and no longer shown.
            If Not _requiredRoles.Contains(role) Then _requiredRoles.Add(role)
        Else
            _requiredRoles.Remove(role)
        End If
        _changed = True
    End Sub

    Private Sub mstvRoles_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles mstvRoles.AfterSelect
        ' A selection change marks the panel changed only in selection mode.
        If Not _ignoreEvents AndAlso Not _setCheckBoxes Then _changed = True
    End Sub

    Private Function AddRoleNode(ByVal role As String, ByVal text As String) As TreeNode
        Dim node As New TreeNode(text)
        node.Tag = role
        mstvRoles.Nodes.Add(node)
        Return node
    End Function

    Private Function FindRoleNode(ByVal role As String) As TreeNode
        ' Only the top-level nodes are searched, and they are matched on the Tag code, not the
        ' caption.
        For Each node As TreeNode In mstvRoles.Nodes
            If CStr(node.Tag) = role Then Return node
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The roles of the role table by code, in name order: the role column of the user-role
    ''' table, or, where that column is a foreign key, the key and display columns of the table it
    ''' points to. An unreachable table gives none, after a message.
    ''' </summary>
    Private Function RoleNames() As Dictionary(Of String, String)
        If _roleNames IsNot Nothing Then Return _roleNames
        _roleNames = New Dictionary(Of String, String)
        ' With no table definition or no connection, the empty dictionary is cached and not
        ' retried until the cache is cleared.
        If UserRoleTableDefn Is Nothing OrElse _dbConn Is Nothing Then Return _roleNames
        Dim roleColumn As ColumnDefinition = UserRoleTableDefn.GetColumnByAnyName(UserRoleTableDefn.RoleRoleId)
        If roleColumn Is Nothing Then Return _roleNames
        Dim table As XmlTableDefinition = UserRoleTableDefn
        Dim idColumn As String = roleColumn.DisplayName
        Dim nameColumn As String = idColumn
        ' When the role column is a foreign key to a separate role table, codes come from the
        ' key's parent column and names from its DisplayAs column, falling back to the code.
        If roleColumn.ForeignKey IsNot Nothing AndAlso RoleTableDefn IsNot Nothing AndAlso RoleTableDefn IsNot UserRoleTableDefn Then
            Dim keyColumn As ForeignKeyColumn = CType(roleColumn.ForeignKey.Columns(0), ForeignKeyColumn)
            table = RoleTableDefn
            idColumn = keyColumn.ParentName
            nameColumn = If(String.IsNullOrEmpty(keyColumn.DisplayAs), idColumn, keyColumn.DisplayAs)
        End If
        ' SQL Server and Azure use SqlClient, MySQL uses its client, and any other server type
        ' uses OLE DB.
        Dim type As DatabaseConnection.ConnectionType = DatabaseConnection.ConnectionType.OLEDB
        Select Case _dbConn.TypeOfServer
            Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE
                type = DatabaseConnection.ConnectionType.SQLCLIENT
            Case DatabaseConnection.ServerType.MySql
                type = DatabaseConnection.ConnectionType.MYSQLCLIENT
        End Select
        Try
            Using connection As IDbConnection = BaseClasses.Data.SqlProvider.SqlProvider.GetConnection(type, _dbConn.ToConnectionString(type, False, False))
                connection.Open()
                Using command As IDbCommand = connection.CreateCommand()
                    ' The column and table names are put into the SQL as they stand. DISTINCT
                    ' removes rows that are fully repeated, and rows are ordered by name, which
                    ' gives the dictionary its name order.
                    command.CommandText = "SELECT DISTINCT " & idColumn & ", " & nameColumn & " FROM " & table.TableName & " ORDER BY " & nameColumn
                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' Rows with a null code are skipped. If a code comes with several
                            ' names, the first row read keeps its name.
                            If reader.IsDBNull(0) Then Continue While
                            Dim id As String = Convert.ToString(reader.GetValue(0), System.Globalization.CultureInfo.InvariantCulture)
                            If Not _roleNames.ContainsKey(id) Then _roleNames.Add(id, Convert.ToString(reader.GetValue(1), System.Globalization.CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Whatever rows were read before the failure stay cached, so the message appears once
            ' until the cache is cleared.
            MessageBox.Show("It is not possible to list the roles because your Roles table is currently unreachable.  " & ex.Message, _
                "Unreachable Roles Table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return _roleNames
    End Function

End Class
End Namespace
