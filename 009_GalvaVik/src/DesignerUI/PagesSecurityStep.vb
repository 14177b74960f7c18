' Builds the role-based security wizard step that pairs a roles panel with a grid of application
' pages, so chosen roles can be applied to many pages at once. On the first show, OnShowPageStep
' passes the table definitions and connection to the roles panel, loads its roles list using the
' current size and search pattern, and fills the grid once from the project tree and each page's
' definition file. btnSet writes the panel's roles into the checked rows and flags them as
' changed; btnReset restores their display and clears the flag. GetChangedPagePermissions then
' returns only the flagged rows. Every grid loop is bounded by pageCount.
Imports GalvaVik.DesignerUI.DataGrid
Imports System.Collections.Generic
Imports GalvaVik.DesignerUI.Main
Imports System.IO
Imports System.Diagnostics.CodeAnalysis

Namespace DesignerUI
    ''' <summary>
    ''' Wizard step whose roles panel (SecuritySettings1) is created in the constructor according to
    ''' RoleBasedSecurityType.roleType. Every page conversion, Set action and role query goes
    ''' through that panel, so it must exist before any other method here runs.
    ''' </summary>
    Friend Class PagesSecurityStep
        Inherits TSWizards.BaseStep

        ''' <summary>
        ''' Default maximum role count used when no quantity is stored and the role type is
        ''' ProprietoryRoles or None. Every other role type starts from DEFAULT_ROLES_QTY_AD
        ''' instead.
        ''' </summary>
        Friend Const DEFAULT_ROLES_QTY_DB As Integer = 200
        Friend Const DEFAULT_ROLES_QTY_AD As Integer = 100
        ''' <summary>
        ''' Value that _pageSize takes when the quantity box is blank or holds 0.
        ''' </summary>
        Friend Const ROLES_QTY_NON_SPECIFIED As Integer = 1000
        Friend Const DEFAULT_SEARCH_DB As String = "*"
        Friend Const DEFAULT_SEARCH_AD As String = "*"

        ''' <summary>
        ''' Padding in pixels added to a measured text width so the widest entry in a column is not
        ''' clipped.
        ''' </summary>
        Private Const SPACE_AFTER As Integer = 15
        ''' <summary>
        ''' Smallest width the Permissions column may have. The resize and Set handlers both push
        ''' the column back up to this value if it falls below it.
        ''' </summary>
        Private Const INITIAL_PERM_WIDTH As Integer = 275
        Private Const INITIAL_PAGE_WIDTH As Integer = 150
        ''' <summary>
        ''' Upper limit for the page and folder column widths, so a very long path cannot push the
        ''' Permissions column off screen.
        ''' </summary>
        Private Const PAGE_WIDTH_MAX As Integer = 400
        Private Const SELECT_COL_WIDTH As Integer = 30

        ' When this flag is set, the page grid is initialized and populated from the file system.
        ' This flag is set once during the roles security assignment.
        Private PageTableInitialized As Boolean = False

        ''' <summary>
        ''' Stays zero until GetPageGridSource measures the permission strings. It is then
        ''' recomputed by btnSet, and dgPages_Resize reads it to rebuild the column width.
        ''' </summary>
        Private _permissionsColWidth As Integer = 0
        Private _pagesColWidth As Integer = INITIAL_PAGE_WIDTH
        Private _foldersColWidth As Integer = INITIAL_PAGE_WIDTH
        Private _currentPagesColWidth As Integer = INITIAL_PAGE_WIDTH
        ''' <summary>
        ''' Role query settings passed to InitializeRolesList. They are seeded from stored designer
        ''' settings and are later replaced by btnOK or UpdateDesignerSettings.
        ''' </summary>
        Private _pageSize As Integer = DEFAULT_ROLES_QTY_AD
        Private _searchString As String = DEFAULT_SEARCH_AD

        ''' <summary>
        ''' Number of rows loaded into the page grid. Every row loop in this class runs from 0 to
        ''' pageCount - 1, and the value stays 0 until InitializeDataGrid runs.
        ''' </summary>
        Private pageCount As Integer = 0
        ''' <summary>
        ''' Set in tbxQty_KeyDown and read in tbxQty_KeyPress. It carries the decision about one
        ''' keystroke from the first event to the second.
        ''' </summary>
        Private nonNumberEntered As Boolean = False

#Region "All class properties"
        Private _rolesStepRoleTable As String
        ''' <summary>
        ''' Current maximum role count and search pattern, in the exact form last passed to the
        ''' roles panel.
        ''' </summary>
        Friend ReadOnly Property PageSize As Integer
            Get
                Return Me._pageSize
            End Get
        End Property

        Friend ReadOnly Property SearchString As String
            Get
                Return Me._searchString
            End Get
        End Property

        Friend Property RolesStepRoleTable() As String
            Get
                Return Me._rolesStepRoleTable
            End Get
            Set(value As String)
                Me._rolesStepRoleTable = value
            End Set
        End Property

        Private _rolesStepRoleFieldId As String
        Friend Property RolesStepRoleFieldId() As String
            Get
                Return Me._rolesStepRoleFieldId
            End Get
            Set(value As String)
                Me._rolesStepRoleFieldId = value
            End Set
        End Property

        Private _userRolesTableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition

        ''' <summary>
        ''' Definition handed to SecuritySettings1.SetTableDefn on each show. Under
        ''' ProprietorySecurity, a Nothing value here disables the search controls.
        ''' </summary>
        Friend Property UserRolesTableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
            Get
                Return Me._userRolesTableDefinition
            End Get
            Set(value As GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
                Me._userRolesTableDefinition = value
            End Set
        End Property

        Private _rolesTableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        Friend Property RolesTableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
            Get
                Return Me._rolesTableDefinition
            End Get
            Set(value As GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
                Me._rolesTableDefinition = value
            End Set
        End Property

        Private _userTableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        Friend Property UserTableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
            Get
                Return Me._userTableDefinition
            End Get
            Set(value As GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
                Me._userTableDefinition = value
            End Set
        End Property

        Private _ForceInitializeOfRolesTree As Boolean = True
        ''' <summary>
        ''' Starts as True, so the first OnShowPageStep resets the radio buttons and forces a full
        ''' roles load. OnShowPageStep clears it afterwards, so later shows keep what the user
        ''' picked unless a caller sets it again.
        ''' </summary>
        Friend Property ForceInitializeOfRolesTree() As Boolean
            Get
                Return Me._ForceInitializeOfRolesTree
            End Get
            Set(ByVal value As Boolean)
                Me._ForceInitializeOfRolesTree = value
            End Set
        End Property

        Private _dbConn As BaseClasses.Configuration.DatabaseConnection
        ''' <summary>
        ''' Connection forwarded to SecuritySettings1 in OnShowPageStep, before the roles list is
        ''' loaded.
        ''' </summary>
        Friend Property RoleTableDBConnection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return Me._dbConn
            End Get
            Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
                Me._dbConn = value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The designer controls must exist before InitializeUserControls, because that method
        ''' writes into tbxPattern and tbxQty and adds the roles panel to pnlSecurity.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add custom initialization code after the InitializeComponent() call.
            Call InitializeUserControls()

            ' Ensures the first show of this step runs a full roles tree initialization.
            Me.ForceInitializeOfRolesTree = True
        End Sub

#End Region

#Region "Class Methods"

#Region "User Control Page Methods"

        Private Sub InitializeUserControls()
            ' The resource manager supplies the tooltip image. The tooltip text explains the
            ' wildcard forms that the pattern box accepts.
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PagesSecurityStep))
            csInfoTipPagesSecurity.AutomaticDelay = 500
            csInfoTipPagesSecurity.AutoPopDelay = 5000
            csInfoTipPagesSecurity.Image = CType(resources.GetObject("csInfoTipPagesSecurity.Image"), System.Drawing.Image)
            csInfoTipPagesSecurity.InitialDelay = 500
            csInfoTipPagesSecurity.InfoText = "Set Search  to" & vbCrLf & " - '*' to display all roles" & vbCrLf & " - 'abc*' to display all roles beginning with 'abc'" & vbCrLf & " - '*abc' to display all roles ending with 'abc'" & vbCrLf & " - '*abc*' to display all roles containing 'abc'" & vbCrLf & "Set Max to limit number of non-standard roles displayed"

            'Added menu role sharepoint
            If RoleBasedSecurityType.roleType = "ProprietoryRoles" Or _
                                            RoleBasedSecurityType.roleType = "None" Then


                ' Each branch picks a roles panel type for the role type and then fills both
                ' search boxes. A stored pattern of "" becomes "*". A stored quantity of ""
                ' becomes 200 for these two role types and 100 for all others.
                Me.SecuritySettings1 = New GalvaVik.DesignerUI.SecuritySettings
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    tbxPattern.Text = "*"
                Else
                    tbxPattern.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = "" Then
                    tbxQty.Text = DEFAULT_ROLES_QTY_DB.ToString()
                Else
                    tbxQty.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty
                End If

            ElseIf RoleBasedSecurityType.roleType = "WindowsUsersGroups" Then
                ' The Active Directory, AzMan and SharePoint panels receive the same two size
                ' arguments, and all three fall back to the AD default quantity.
                Me.SecuritySettings1 = New GalvaVik.DesignerUI.ActiveDirectorySecuritySettings(276, 332)
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    tbxPattern.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = "" Then
                    tbxQty.Text = DEFAULT_ROLES_QTY_AD.ToString()
                Else
                    tbxQty.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty
                End If
                ' To copy the default roles textbox setting component definition code
            ElseIf RoleBasedSecurityType.roleType = "AzMan" Then
                Me.SecuritySettings1 = New GalvaVik.DesignerUI.AzManSecuritySettings(276, 332)
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    tbxPattern.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = "" Then
                    tbxQty.Text = DEFAULT_ROLES_QTY_AD.ToString()
                Else
                    tbxQty.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty
                End If
            ElseIf RoleBasedSecurityType.roleType = "SharePoint" Then
                Me.SecuritySettings1 = New GalvaVik.DesignerUI.SPSecuritySettings(276, 332)
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    tbxPattern.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = "" Then
                    tbxQty.Text = DEFAULT_ROLES_QTY_AD.ToString()
                Else
                    tbxQty.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty
                End If
            Else
                Me.SecuritySettings1 = New GalvaVik.DesignerUI.SecuritySettings
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    tbxPattern.Text = "*"
                Else
                    tbxPattern.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = "" Then
                    tbxQty.Text = DEFAULT_ROLES_QTY_AD.ToString()
                Else
                    tbxQty.Text = GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty
                End If

            End If
            ' Set the initial values for roles query.
            _pageSize = Integer.Parse(tbxQty.Text)
            ' Together with the parse just above, this makes the stored setting or the default
            ' shown in the boxes the starting query values. A quantity box holding non-numeric
            ' text would make that parse throw here in the constructor.
            _searchString = tbxPattern.Text

            ' The panel sits below the search controls at y = 66 and is anchored on all four
            ' sides, so it stretches with pnlSecurity.
            Me.SecuritySettings1.Location = New System.Drawing.Point(0, 66)
            Me.SecuritySettings1.Size = New System.Drawing.Size(276, 318)
            Me.SecuritySettings1.TabIndex = 6
            Me.SecuritySettings1.SetCheckBoxes = True
            Me.SecuritySettings1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Me.pnlSecurity.Controls.Add(SecuritySettings1)

        End Sub

        ' Initialize the page grid.
        Private Sub InitializeDataGrid()
            ' Runs once, from OnShowPageStep. It loads the rows, binds them through the table's
            ' default view, and builds one table style whose column order matches PageGridColumns.
            ' That order matters because the click, Set, Reset and change handlers read cells by
            ' index, not by name.
            Dim pageColumnGridStyle As DataGridTextBoxColumn
            Dim myPageGridSource As System.Data.DataTable = GetPageGridSource()

            ' Prevent user from adding new rows to the table.
            Dim myDataView As DataView = myPageGridSource.DefaultView
            ' With AllowNew off the grid shows no blank new-row line, so pageCount always equals
            ' the number of visible rows.
            myDataView.AllowNew = False
            myDataView.ApplyDefaultSort = False

            ' Set the DataSource to the DataView and initialize page row counter.
            dgPages.DataSource = myDataView
            ' pageCount is taken from the table just built. A later change to the data source does
            ' not update it.
            pageCount = myPageGridSource.Rows.Count

            ' Always Show Folders.
            Dim pageGridStyle As New DataGridTableStyle
            ' The style applies only because this name matches the table name. Other handlers also
            ' look the style up by "Pages".
            pageGridStyle.MappingName = "Pages"

            'Selected column
            Dim selectColumnGridStyle As New DataGridBoolColumn
            ' Column 0 is the checkbox column. It maps to the table's select column, which the
            ' Set, Reset and select-all handlers read by index 0.
            selectColumnGridStyle.MappingName = "select"
            selectColumnGridStyle.HeaderText = ""
            selectColumnGridStyle.Width = SELECT_COL_WIDTH
            selectColumnGridStyle.AllowNull = False
            pageGridStyle.GridColumnStyles.Add(selectColumnGridStyle)

            ' The page column width depends on which display the Show Folders box selects. The
            ' width must be chosen before the PageName column is sized below.
            If cbxShowFolders.Checked Then
                _currentPagesColWidth = _foldersColWidth
            Else
                _currentPagesColWidth = _pagesColWidth
            End If

            'PageName column
            pageColumnGridStyle = New DataGridTextBoxColumn
            pageColumnGridStyle.MappingName = "PageName"
            pageColumnGridStyle.HeaderText = "Page"
            pageColumnGridStyle.Width = INITIAL_PAGE_WIDTH
            ' The page column never starts narrower than INITIAL_PAGE_WIDTH. With measured names
            ' 120 px wide, _pagesColWidth is 135 and the column keeps 150.
            If _currentPagesColWidth > pageColumnGridStyle.Width Then
                pageColumnGridStyle.Width = _currentPagesColWidth
            End If
            pageColumnGridStyle.TextBox.Enabled = False
            pageColumnGridStyle.ReadOnly = True
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            'FolderName column - replacement for PageName column.
            pageColumnGridStyle = New DataGridTextBoxColumn
            pageColumnGridStyle.MappingName = "FolderName"
            pageColumnGridStyle.HeaderText = "Page"
            pageColumnGridStyle.TextBox.Enabled = False
            ' The folder column starts hidden at width 0. cbxShowFolders_CheckedChanged swaps
            ' widths between it and PageName.
            pageColumnGridStyle.Width = 0
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            ' The Permissions column must stay at index 3 for btnSet and btnReset. Its width is
            ' the larger of INITIAL_PERM_WIDTH and the width measured in GetPageGridSource.
            Dim permissionsColumnGridStyle As New DataGridFormattableTextBoxColumn(4)
            permissionsColumnGridStyle.MappingName = "Permissions"
            permissionsColumnGridStyle.HeaderText = "Permissions"
            permissionsColumnGridStyle.TextBox.Enabled = False
            permissionsColumnGridStyle.ReadOnly = False
            permissionsColumnGridStyle.Width = INITIAL_PERM_WIDTH
            If _permissionsColWidth > permissionsColumnGridStyle.Width Then
                permissionsColumnGridStyle.Width = _permissionsColWidth
            End If
            pageGridStyle.GridColumnStyles.Add(permissionsColumnGridStyle)

            'PermissionsChanged column
            pageColumnGridStyle = New DataGridTextBoxColumn
            ' The changed flag, coded roles, initial roles and page path are kept as zero-width
            ' columns. They stay out of sight but can still be read and written through
            ' dgPages(row, index).
            pageColumnGridStyle.MappingName = "PermissionsChanged"
            pageColumnGridStyle.HeaderText = "PermissionsChanged"
            pageColumnGridStyle.Width = 0
            pageColumnGridStyle.TextBox.Enabled = False
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            'PermissionsCode column
            pageColumnGridStyle = New DataGridTextBoxColumn
            pageColumnGridStyle.MappingName = "PermissionsCode"
            pageColumnGridStyle.HeaderText = "PermissionsCode"
            pageColumnGridStyle.Width = 0
            pageColumnGridStyle.TextBox.Enabled = False
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            'InitialPermissions column
            pageColumnGridStyle = New DataGridTextBoxColumn
            pageColumnGridStyle.MappingName = "InitialPermissions"
            pageColumnGridStyle.HeaderText = "InitialPermissions"
            pageColumnGridStyle.Width = 0
            pageColumnGridStyle.TextBox.Enabled = False
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            'PagePath column
            pageColumnGridStyle = New DataGridTextBoxColumn
            pageColumnGridStyle.MappingName = "PagePath"
            pageColumnGridStyle.HeaderText = "PagePath"
            pageColumnGridStyle.Width = 0
            pageColumnGridStyle.TextBox.Enabled = False
            pageGridStyle.GridColumnStyles.Add(pageColumnGridStyle)

            ' Remove the table style if it already there.
            dgPages.TableStyles.Clear()

            ' Row headers are hidden here. The hit-test branch for column -1 in dgPages_Click
            ' depends on how the grid reports clicks outside the cells.
            pageGridStyle.RowHeadersVisible = False
            ' Prevent sorting.
            pageGridStyle.AllowSorting = False
            dgPages.TableStyles.Add(pageGridStyle)

            ' Initialize set and reset functionality.
            CheckSetResetEnable()
        End Sub

        'called when dg is clicked. Checks or unchecks the rows
        Private Sub dgPages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPages.Click
            ' Toggles the checkbox of a row on a single click instead of the grid's default
            ' click-to-edit behaviour. The mouse position is converted into grid coordinates and
            ' hit-tested, and the select column is then flipped only for rows inside the bound
            ' list.
            Dim currencyManager As System.Windows.Forms.BindingManagerBase
            Dim rowHitTest As System.Windows.Forms.DataGrid.HitTestInfo

            Dim iRoleNameCol As Integer = PageGridColumns.Selected
            Dim iClickRoleCol As Integer = -1
            Dim pointClicked As Point
            Dim bSelected As Boolean

            ' Control.MousePosition is in screen coordinates, so it is converted to client
            ' coordinates before HitTest is called.
            pointClicked = Me.dgPages.PointToClient(System.Windows.Forms.Control.MousePosition)
            rowHitTest = Me.dgPages.HitTest(pointClicked)

            ' The binding manager gives the current row count and position for the bound view. Its
            ' Count guards against clicks when the grid has no rows.
            currencyManager = Me.BindingContext(Me.dgPages.DataSource, Me.dgPages.DataMember)
            If currencyManager.Count > 0 Then
                ' A click on a select cell flips that row's value directly, avoiding the grid's
                ' two-click edit behaviour.
                If rowHitTest.Row >= 0 AndAlso _
                   rowHitTest.Row < currencyManager.Count AndAlso _
                   rowHitTest.Column = iRoleNameCol AndAlso _
                   rowHitTest.Type = System.Windows.Forms.DataGrid.HitTestType.Cell Then
                    'Clicked on cell.
                    bSelected = Not CBool(Me.dgPages.Item(rowHitTest.Row, iRoleNameCol))
                    Me.dgPages.Item(rowHitTest.Row, iRoleNameCol) = bSelected

                ElseIf rowHitTest.Row >= 0 AndAlso _
                rowHitTest.Row < currencyManager.Count AndAlso _
                rowHitTest.Column = iClickRoleCol Then

                    ' When the hit test reports column -1, the row at the binding manager's
                    ' current position is toggled instead of the row under the cursor.
                    bSelected = Not CBool(Me.dgPages.Item(currencyManager.Position, iRoleNameCol))
                    Me.dgPages.Item(currencyManager.Position, iRoleNameCol) = bSelected
                End If
            End If
            ' Set and Reset are enabled again after every click, because the click may have
            ' checked or unchecked the last selected row.
            Call CheckSetResetEnable()
        End Sub

        ''' <summary>
        ''' Enables Set and Reset only while at least one row is checked. The scan stops at the
        ''' first checked row, and with pageCount 0 both buttons are disabled.
        ''' </summary>
        Private Sub CheckSetResetEnable()
            Dim rowCount As Integer, isChecked As Boolean
            Dim enableSelection As Boolean = False

            For rowCount = 0 To pageCount - 1
                isChecked = CBool(dgPages.Item(rowCount, 0))
                If isChecked Then
                    enableSelection = True
                    Exit For
                End If
            Next
            btnSet.Enabled = enableSelection
            btnReset.Enabled = enableSelection
        End Sub

        ' Constructs a data table of the pages in the Web-enabled application.
        Private Function GetPageGridSource() As DataTable
            ' Builds one row per page found in the project tree, skipping any page with no
            ' matching .xml definition, the sign-in family of pages, and any page whose processing
            ' throws. While building the rows it measures the text, so the column width fields are
            ' ready before InitializeDataGrid sizes the columns.
            Dim dt As System.Data.DataTable = PageSecurityUtils.GetInitializedPageSecurityDataTable()

            Dim rowCount As Integer
            Dim g As System.Drawing.Graphics
            Dim page As String
            Dim nameWidth As Integer
            Dim folderNameWidth As Integer
            Dim permissionsWidth As Integer
            Dim maxNameWidth As Integer
            Dim maxFolderNameWidth As Integer
            Dim maxPermissionsWidth As Integer = 0
            ' Keys are full page paths and values are display names. SortedList orders the keys,
            ' so the grid lists pages in path order.
            Dim myFAT As System.Collections.SortedList = GetPageFiles(GalvaVik.Designer.SharedUtils.GetApplicationDirectory())

            maxNameWidth = 0
            maxFolderNameWidth = 0
            rowCount = 0
            ' One Graphics object is used for every MeasureString call and is disposed after the
            ' loop.
            g = Me.dgPages.CreateGraphics()
            For Each page In myFAT.Keys
                Dim value As String = CType(myFAT(page), String)
                Dim pagePath As String = page
                ' The layout .html and definition .xml files are found by swapping the .aspx
                ' extension in the full path. Replace changes every ".aspx" in the path, not only
                ' the last one.
                If pagePath.EndsWith(".aspx") Then
                    pagePath = pagePath.Replace(".aspx", ".html")
                End If
                Dim xmlPagePath As String = page
                If xmlPagePath.EndsWith(".aspx") Then
                    xmlPagePath = xmlPagePath.Replace(".aspx", ".xml")
                End If

                Dim codedRoleName As String = ""
                ' This function also skips the sign-in and sign-out pages
                If System.IO.File.Exists(xmlPagePath) AndAlso Not IsSignInOrSignOutPage(page.ToString()) Then
                    ' Any failure while reading a page's files drops only that page. The loop
                    ' continues, and the page gets no row.
                    Try
                        Dim myPageComponent As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(xmlPagePath)
                        Dim LoginRequiredChanged As Boolean = False
                        ' The LoginRequired attribute in the definition file takes priority. The
                        ' layout HTML is read only when the definition lacks it, and only in that
                        ' case can LoginRequiredChanged become True.
                        If Not myPageComponent Is Nothing AndAlso myPageComponent.IsSelfAttributeExisting("LoginRequired") Then
                            codedRoleName = myPageComponent.GetSelfAttribute("LoginRequired", Nothing)
                        ElseIf System.IO.File.Exists(pagePath) Then
                            ' Read the "LoginRequired" setting from the layout html.
                            codedRoleName = GalvaVik.Designer.PanelTemplateManager.GetAttributeValue(RoleBasedSecurityWizardUtils.GetLayoutHTML(pagePath), "BaseClasses:BasePageSettings", "LoginRequired")

                            ' A missing HTML attribute becomes "", which ConvertCodedRoleToString
                            ' shows as Everyone.
                            If codedRoleName Is Nothing Then codedRoleName = ""

                            ' A non-empty value read from the HTML marks the row as changed from
                            ' the start, so GetChangedPagePermissions returns it even if the user
                            ' never presses Set.
                            If codedRoleName.Trim() <> "" Then
                                LoginRequiredChanged = True
                            End If
                        End If

                        ' Convert the role to coded format
                        codedRoleName = SecuritySettings1.GetMyUntaggedRoles(codedRoleName)

                        ' Convert the coded role to string representation.
                        Dim roleDisplayString As String = ConvertCodedRoleToString(codedRoleName)

                        ' PermissionsCode and InitialPermissions start out equal. btnReset later
                        ' restores the display from InitialPermissions.
                        Dim myNewRow As System.Data.DataRow = dt.NewRow()

                        ' New rows take the current select-all state, so they match the checkbox
                        ' shown above the grid.
                        myNewRow("Select") = chkSelectAll.Checked
                        myNewRow("PageName") = value
                        ' FolderName is the path relative to the application directory. btnSet
                        ' uses this value as its row lookup key.
                        myNewRow("FolderName") = page.Replace(GalvaVik.Designer.SharedUtils.GetApplicationDirectory & "\", "")
                        myNewRow("Permissions") = roleDisplayString
                        myNewRow("PermissionsChanged") = LoginRequiredChanged
                        myNewRow("PermissionsCode") = codedRoleName
                        myNewRow("InitialPermissions") = codedRoleName
                        myNewRow("PagePath") = xmlPagePath
                        dt.Rows.Add(myNewRow)

                        ' Only the maximum widths are kept. They feed the column width fields
                        ' computed after the loop.
                        nameWidth = CType(g.MeasureString(value, Me.dgPages.Font).Width, Integer)
                        If maxNameWidth < nameWidth Then
                            maxNameWidth = nameWidth
                        End If

                        folderNameWidth = CType(g.MeasureString(page.Replace(GalvaVik.Designer.SharedUtils.GetApplicationDirectory & "\", ""), Me.dgPages.Font).Width, Integer)
                        If maxFolderNameWidth < folderNameWidth Then
                            maxFolderNameWidth = folderNameWidth
                        End If

                        permissionsWidth = CType(g.MeasureString(roleDisplayString, Me.dgPages.Font).Width, Integer)
                        If maxPermissionsWidth < permissionsWidth Then
                            maxPermissionsWidth = permissionsWidth
                        End If

                    Catch ex As Exception
                        ' Do nothing
                    End Try
                End If
            Next
            g.Dispose()

            ' Page and folder widths are padded and then capped. A folder width of 500 becomes
            ' min(515, 400) = 400.
            _pagesColWidth = Math.Min(maxNameWidth + SPACE_AFTER, PAGE_WIDTH_MAX)
            _foldersColWidth = Math.Min(maxFolderNameWidth + SPACE_AFTER, PAGE_WIDTH_MAX)
            If cbxShowFolders.Checked Then
                _currentPagesColWidth = _foldersColWidth
            Else
                _currentPagesColWidth = _pagesColWidth
            End If
            ' The Permissions column either fits its widest string or fills the rest of the grid,
            ' whichever is larger. With a grid 600 wide, a page column of 135 and permissions text
            ' 100 wide, the result is max(115, 600 - 135 - 30) = 435.
            _permissionsColWidth = Math.Max(maxPermissionsWidth + SPACE_AFTER, dgPages.Size.Width - _currentPagesColWidth - SELECT_COL_WIDTH)

            Return dt
        End Function

        'We should not show signin and signout pages
        Friend Function IsSignInOrSignOutPage(ByVal page As String) As Boolean
            ' Fetches the sign-in, signed-out, forgot-user and send-user-info page names for both
            ' the Large and Small device sizes. All eight are uppercased with InvariantUCase so
            ' the comparison ignores case.
            Dim bExcludeAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim bExcludeAspx_upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bExcludeAspx)

            Dim sExcludeAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim sExcludeAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(sExcludeAspx)

            Dim bForgotUserAspx As String = GalvaVik.Designer.ApplicationFunctions.GetForgotUserPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim bForgotUserAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bForgotUserAspx)

            Dim bSendUserInfoAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSendUserInfoPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim bSendUserInfoAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bSendUserInfoAspx)
            ' getting the names for IPhone as well
            Dim bExcludeMobileAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small)
            Dim bExcludeMobileAspx_upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bExcludeMobileAspx)

            Dim sExcludeMobileAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small)
            Dim sExcludeMobileAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(sExcludeMobileAspx)

            Dim bForgotUserMobileAspx As String = GalvaVik.Designer.ApplicationFunctions.GetForgotUserPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small)
            Dim bForgotUserMobileAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bForgotUserMobileAspx)

            Dim bSendUserInfoMobileAspx As String = GalvaVik.Designer.ApplicationFunctions.GetSendUserInfoPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small)
            Dim bSendUserInfoMobileAspx_Upper As String = BaseClasses.Utils.StringUtils.InvariantUCase(bSendUserInfoMobileAspx)

            ' The full path is made relative to the application directory and its backslashes
            ' become forward slashes, so it can match the page names returned above. For example,
            ' "C:\App\Security\SignIn.aspx" with application directory "C:\App" becomes
            ' "SECURITY/SIGNIN.ASPX".
            Dim myCurrentPage As String = page.Replace(GalvaVik.Designer.SharedUtils.GetApplicationDirectory & "\", "")
            myCurrentPage = myCurrentPage.Replace("\", "/")
            Dim myCurrentPageUpper As String = BaseClasses.Utils.StringUtils.InvariantUCase(myCurrentPage)
            ' Returns True as soon as the relative path equals any of the eight names, and False
            ' only when it matches none of them.
            If myCurrentPageUpper <> bExcludeAspx_upper _
                           AndAlso myCurrentPageUpper <> sExcludeAspx_Upper _
                           AndAlso myCurrentPageUpper <> bForgotUserAspx_Upper _
                           AndAlso myCurrentPageUpper <> bSendUserInfoAspx_Upper _
                           AndAlso myCurrentPageUpper <> bExcludeMobileAspx_upper _
                           AndAlso myCurrentPageUpper <> sExcludeMobileAspx_Upper _
                           AndAlso myCurrentPageUpper <> bForgotUserMobileAspx_Upper _
                           AndAlso myCurrentPageUpper <> bSendUserInfoMobileAspx_Upper Then
                Return False
            End If
            Return True
        End Function

        ' Returns the roles in the codedRole in the string format.
        ' Role name display strings are used in the following precedence:
        ' 1) Display Name in configuration file
        ' 2) Role names from the database.
        ' 3) Role name uses as is.
        ' 4) Display names of the PermissionTypes as opposed to variable names.
        Friend Function ConvertCodedRoleToString(ByVal codedRole As String) As String
            ' A coded role string holds entries separated by ';'. Each entry is either a role or a
            ' folder/role pair, and the keywords Everyone, ANONYMOUS, NOT_ANONYMOUS and NO_ACCESS
            ' map to fixed labels. Any other role is resolved by the roles panel's
            ' GetCustomRoleDisplayName. Labels are joined with ", ", so "Admin;NOT_ANONYMOUS"
            ' becomes the Admin display name followed by ", Signed-in users".
            If codedRole Is Nothing Then
                codedRole = ""
            End If
            Dim roleDisplayString As String
            Dim roleNameList As New ArrayList()

            Dim seperators As String = ";"
            ' Splitting "" gives one empty entry. A Nothing or empty code therefore shows as
            ' "Everyone", never as a blank cell.
            Dim roles As String() = codedRole.Split(seperators.ToCharArray())
            Dim role As String
            For Each role In roles
                ' An entry containing either slash is treated as folder/role. Only the first two
                ' parts after the split are read.
                If role.IndexOf("/") >= 0 Or role.IndexOf("\") >= 0 Then
                    Dim folderRole As String()
                    Dim separatorChars As Char() = New Char(1) {"\"c, "/"c}
                    folderRole = role.Split(separatorChars, StringSplitOptions.None)

                    ' The folder prefix is kept and only the role part is translated, so
                    ' "Reports/NO_ACCESS" shows as "Reports/No one". Custom folder roles pass the
                    ' whole entry to the panel.
                    If folderRole(1) = "" Then
                        roleNameList.Add(folderRole(0) + "/" + GetPermissionDisplayString(PermissionType.Everyone))
                    ElseIf folderRole(1) = "Everyone" Then
                        roleNameList.Add(folderRole(0) + "/" + GetPermissionDisplayString(PermissionType.Everyone))
                    ElseIf folderRole(1) = "NO_ACCESS" Then
                        roleNameList.Add(folderRole(0) + "/" + GetPermissionDisplayString(PermissionType.NoOne))
                    ElseIf folderRole(1) = "NOT_ANONYMOUS" Then
                        roleNameList.Add(folderRole(0) + "/" + GetPermissionDisplayString(PermissionType.SignedIn))
                    ElseIf folderRole(1) = "ANONYMOUS" Then
                        roleNameList.Add(folderRole(0) + "/" + GetPermissionDisplayString(PermissionType.NotSignedIn))
                    Else
                        roleNameList.Add(Me.SecuritySettings1.GetCustomRoleDisplayName(role))
                    End If
                Else
                    ' Keyword matches are case-sensitive, so "everyone" is passed to
                    ' GetCustomRoleDisplayName as a custom role.
                    If role = "" Then
                        roleNameList.Add(GetPermissionDisplayString(PermissionType.Everyone))
                    ElseIf role = "Everyone" Then
                        roleNameList.Add(GetPermissionDisplayString(PermissionType.Everyone))
                    ElseIf role = "ANONYMOUS" Then
                        roleNameList.Add(GetPermissionDisplayString(PermissionType.NotSignedIn))
                    ElseIf role = "NO_ACCESS" Then
                        roleNameList.Add(GetPermissionDisplayString(PermissionType.NoOne))
                    ElseIf role = "NOT_ANONYMOUS" Then
                        roleNameList.Add(GetPermissionDisplayString(PermissionType.SignedIn))
                    Else
                        roleNameList.Add(Me.SecuritySettings1.GetCustomRoleDisplayName(role))
                    End If

                End If
            Next
            ' ArrayList.ToArray with a type gives a typed String array that Join can take.
            roleDisplayString = Join(CType(roleNameList.ToArray(GetType(System.String)), String()), ", ")
            Return roleDisplayString
        End Function

        ' Returns a sorted lists of the tagged pages.
        ' targetDirectory is the application folder.
        Private Shared Function GetPageFiles(ByVal targetDirectory As String) As SortedList
            ' Collects pages from the main window's project tree rather than from disk. It walks
            ' exactly two levels below the presentation layer node and keeps every node whose text
            ' ends in .aspx, ignoring case. The node's Tag holds the full path.
            Dim myFiles As New SortedList
            Dim mainWindow As MainForm = MainForm.Instance

            'goes thru all the node entries and gets the entire path of each page
            Dim _moduleCount As Integer = mainWindow.objTreeView.PresentationLayerNode.GetNodeCount(False)
            Dim _moduleLoop As Integer
            Dim _layerLoop As Integer
            Dim _layerNode As System.Windows.Forms.TreeNode
            Dim _pageNode As System.Windows.Forms.TreeNode
            For _moduleLoop = 0 To _moduleCount - 1
                _layerNode = mainWindow.objTreeView.PresentationLayerNode.Nodes(_moduleLoop)
                For _layerLoop = 0 To _layerNode.GetNodeCount(False) - 1
                    _pageNode = _layerNode.Nodes(_layerLoop)
                    If _pageNode.Text.ToLower().EndsWith(".aspx") Then
                        Dim pageName As String = _pageNode.Text
                        Dim pageFullPathname As String = CStr(_pageNode.Tag)
                        ' SortedList.Add throws if two nodes carry the same full path in Tag.
                        myFiles.Add(pageFullPathname, pageName)
                    End If
                Next
            Next
            Return myFiles
        End Function

        ' Resize the permissions column based on the resizing the dgPages.
        ' Maintain the relative widths of permission and page columns.
        Private Sub dgPages_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPages.Resize
            ' Keeps the Permissions column filling the space left over whenever the grid is
            ' resized. Nothing changes until InitializeDataGrid has registered the "Pages" style.
            Dim myTable As DataGridTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn()
            If Not (dgPages.TableStyles("Pages") Is Nothing) Then
                myTable = CType(dgPages.TableStyles("Pages").GridColumnStyles("Permissions"), DataGridTextBoxColumn)
                ' The width is first reset to the measured width plus padding. The grid then
                ' either stretches it or leaves it as is.
                myTable.Width = _permissionsColWidth + SPACE_AFTER
                ' The column stretches only when the grid is wider than both the minimum layout
                ' and the measured layout. With the grid at 700, the page column at 135 and the
                ' measured width at 450, it becomes 700 - 30 - 135 = 535.
                If (dgPages.Width > SELECT_COL_WIDTH + _currentPagesColWidth + INITIAL_PERM_WIDTH) And (dgPages.Width > myTable.Width + _currentPagesColWidth + SELECT_COL_WIDTH) Then
                    myTable.Width = dgPages.Width - SELECT_COL_WIDTH - _currentPagesColWidth
                End If
                ' A narrow grid never shrinks the column below INITIAL_PERM_WIDTH. The grid
                ' scrolls instead.
                If myTable.Width < INITIAL_PERM_WIDTH Then
                    myTable.Width = INITIAL_PERM_WIDTH
                End If
            End If
        End Sub

        ' When Page step is shown, initialize the tree control.
        Friend Sub OnShowPageStep()
            ' Called each time the step is shown. The table definitions, SharePoint groups, user
            ' table and connection are all given to the roles panel before InitializeRolesList
            ' runs, so the roles query sees them. Only the first call builds the page grid.
            SecuritySettings1.SetTableDefn(Me.UserRolesTableDefinition, Me.RolesTableDefinition)

            'Make sure page linking user interface is diabled on roles security wizard
            'if project has proprietary roles and and user does not specify any role table

            If RoleBasedSecurityType.secType = "ProprietorySecurity" AndAlso Me.UserRolesTableDefinition Is Nothing Then
                EnableDisableSearchControls(False)
            Else
                EnableDisableSearchControls(True)
            End If
            'changes ends

            Dim sPWizard As SecurityWizard
            Dim sPStep As SharePointConfigStep
            ' For SharePoint security, the site groups gathered by the "Step2sp" step are copied
            ' to the SharePoint panel's shared SitesGroups. The copy is skipped if that step is
            ' not found.
            If RoleBasedSecurityType.secType = "SharePoint" Then
                sPWizard = CType(Wizard, SecurityWizard)
                sPStep = CType(sPWizard.GetStep("Step2sp"), SharePointConfigStep)
                If Not sPStep Is Nothing Then
                    SPSecuritySettings.SitesGroups = sPStep.SiteGroupsTable
                End If
            End If

            SecuritySettings1.UserTableDefn = UserTableDefinition


            Me.SecuritySettings1.RoleTableDBConnection = Me.RoleTableDBConnection

            ' Initialize the tree view if the Finish button was not pressed.
            If Me._ForceInitializeOfRolesTree Then
                ' The radio buttons are reset only on a forced initialization, so a return to this
                ' step keeps the user's earlier choice.
                SecuritySettings1.InitializeRadioButtons()
            End If

            ' The force flag is passed before it is cleared. The first show therefore reloads the
            ' roles, and later shows reuse the current list.
            SecuritySettings1.InitializeRolesList(_pageSize, _searchString, False, Me._ForceInitializeOfRolesTree)
            Me._ForceInitializeOfRolesTree = False

            ' Building the grid only once keeps the user's Set and Reset changes across repeated
            ' visits to this step.
            If Not PageTableInitialized Then
                ' Initialize the page grid one time only.
                InitializeDataGrid()
                PageTableInitialized = True
            End If
            ' With Active Directory security while the wizard reports AD as unavailable, the
            ' buttons, pages and roles panels are all disabled, so nothing can be assigned.
            If RoleBasedSecurityType.secType = "ActiveDirectory" And SecurityWizard.ADEnabled = False Then
                pnlButtons.Enabled = False
                pnlPages.Enabled = False
                pnlSecurity.Enabled = False
            End If
            tbxPattern.Focus()
        End Sub

#End Region

#Region "Page Grid Methods"

        ''' <summary>
        ''' Copies the select-all state into column 0 of every loaded row. It then enables Set and
        ''' Reset again, because they depend on whether any row is checked.
        ''' </summary>
        Private Sub chkSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAll.CheckedChanged
            Dim rowCount As Integer
            For rowCount = 0 To pageCount - 1
                dgPages(rowCount, 0) = CObj(chkSelectAll.Checked)
            Next
            Call CheckSetResetEnable()
            dgPages.Update()
        End Sub

        ' When Show folders checkbox is check/unchecked, change the display format of the Pages.
        Private Sub cbxShowFolders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxShowFolders.CheckedChanged
            ' Only one of PageName and FolderName is visible at a time; the other gets width 0.
            ' _currentPagesColWidth is updated too, so later resize and Set calculations subtract
            ' the right width.
            If cbxShowFolders.Checked Then
                If Not (dgPages.TableStyles("Pages") Is Nothing) Then
                    _currentPagesColWidth = _foldersColWidth
                    dgPages.TableStyles("Pages").GridColumnStyles("PageName").Width = 0
                    dgPages.TableStyles("Pages").GridColumnStyles("FolderName").Width = _foldersColWidth
                End If
            Else
                If Not (dgPages.TableStyles("Pages") Is Nothing) Then
                    _currentPagesColWidth = _pagesColWidth
                    dgPages.TableStyles("Pages").GridColumnStyles("PageName").Width = _pagesColWidth
                    dgPages.TableStyles("Pages").GridColumnStyles("FolderName").Width = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the permissions of every checked row with the roles now chosen in the panel,
        ''' and marks those rows changed. It also measures every row, checked or not, to resize the
        ''' Permissions column the same way dgPages_Resize does.
        ''' </summary>
        Private Sub btnSet_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
            Dim row As Integer
            Dim maxPermsWidth As Object = 0
            Dim permColumn As DataGridTextBoxColumn
            Dim myRow As DataRow
            Dim myDataView As DataView
            Dim g As System.Drawing.Graphics
            g = Me.dgPages.CreateGraphics()

            ' The grid is bound to the table's DataView, so this cast reaches the same DataTable
            ' that InitializeDataGrid bound.
            myDataView = CType(dgPages.DataSource, DataView)

            For row = 0 To pageCount - 1
                Dim isChecked As Boolean = CBool(dgPages(row, 0))
                ' Column 2 holds FolderName, the path relative to the application directory.
                ' Rows.Find looks it up against the table's primary key.
                Dim page As String = CStr(dgPages(row, 2))
                myRow = myDataView.Table.Rows.Find(page)
                If isChecked Then
                    Dim permString As String
                    Dim permCode As String

                    ' The panel's selection is read on every checked row. Every checked row
                    ' therefore receives the same coded roles string.
                    permCode = SecuritySettings1.GetRequiredRolesFromUI()

                    ' Convert the coded role to string representation.
                    permCode = SecuritySettings1.GetMyUntaggedRoles(permCode)
                    permString = ConvertCodedRoleToString(permCode)

                    dgPages(row, 3) = permString
                    ' Column 4 is the changed flag that GetChangedPagePermissions checks, and
                    ' column 5 holds the coded roles it returns.
                    dgPages(row, 4) = CObj(True)
                    dgPages(row, 5) = permCode

                    myRow("Permissions") = permString
                    myRow("PermissionsCode") = permCode

                End If
                ' Unchecked rows are measured too, so the column fits the widest string in the
                ' whole grid and not only the rows just set.
                Dim roleString As String = CStr(myRow("Permissions"))
                Dim permsWidth As Integer = CType(g.MeasureString(roleString, Me.dgPages.Font).Width, Integer)

                If permsWidth > maxPermsWidth Then
                    maxPermsWidth = permsWidth
                End If

            Next row
            g.Dispose()

            ' This padding, stretching and flooring is the same sizing rule that dgPages_Resize
            ' uses.
            _permissionsColWidth = CInt(maxPermsWidth)
            permColumn = New DataGridTextBoxColumn
            If Not (dgPages.TableStyles("Pages") Is Nothing) Then
                permColumn = CType(dgPages.TableStyles("Pages").GridColumnStyles("Permissions"), DataGridTextBoxColumn)
                permColumn.Width = _permissionsColWidth + SPACE_AFTER
                If (dgPages.Width > SELECT_COL_WIDTH + _currentPagesColWidth + INITIAL_PERM_WIDTH) And (dgPages.Width > permColumn.Width + _currentPagesColWidth + SELECT_COL_WIDTH) Then
                    permColumn.Width = dgPages.Width - SELECT_COL_WIDTH - _currentPagesColWidth
                End If
                If permColumn.Width < INITIAL_PERM_WIDTH Then
                    permColumn.Width = INITIAL_PERM_WIDTH
                End If
            End If

            ' Rebinding the same view and refreshing repaints the cells written through both the
            ' grid and the DataRow.
            dgPages.DataSource = myDataView
            dgPages.Refresh()
        End Sub

        ''' <summary>
        ''' Turns a built-in permission kind into the label shown in the Permissions column.
        ''' SpecificRole has no fixed label and yields "".
        ''' </summary>
        Private Function GetPermissionDisplayString(ByVal permission As PermissionType) As String
            Select Case permission
                Case PermissionType.Everyone
                    Return "Everyone"
                Case PermissionType.NoOne
                    Return "No one"
                Case PermissionType.SignedIn
                    Return "Signed-in users"
                Case PermissionType.NotSignedIn
                    Return "Not signed-in users"
                Case PermissionType.SpecificRole
                    Return ""
            End Select
        End Function

        Private Sub pnlPages_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPages.Resize
        End Sub

        ' Restore the initial permissions of the selected pages.
        Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
            ' Affects only checked rows. Each display string is rebuilt from the
            ' InitialPermissions column, and the changed flag is cleared so
            ' GetChangedPagePermissions skips that page.
            Dim rowCount As Integer
            For rowCount = 0 To pageCount - 1
                Dim isChecked As Boolean = CBool(dgPages(rowCount, 0))
                If isChecked Then
                    Dim initialCode As String = CStr(dgPages(rowCount, 6))
                    Dim permString As String = ConvertCodedRoleToString(initialCode)
                    dgPages(rowCount, 3) = permString
                    dgPages(rowCount, 4) = CObj(False)
                End If
            Next
        End Sub

        ' Returns the coded permissions of the changed pages, keyed by page path.
        Friend Function GetChangedPagePermissions() As Hashtable
            ' Collects the changed rows, keyed by the .xml path from column 7 and holding the
            ' coded roles from column 5. Rows flagged at load time from layout HTML are included
            ' even if the user never pressed Set.
            Dim rowCount As Integer
            Dim changedPages As New Hashtable()

            For rowCount = 0 To pageCount - 1
                Dim isChanged As Boolean = CBool(dgPages(rowCount, 4))
                If isChanged Then
                    Dim permCode As String = CStr(dgPages(rowCount, 5))
                    Dim pagePath As String = CStr(dgPages(rowCount, 7))
                    changedPages.Add(pagePath, permCode)
                End If
            Next
            Return changedPages
        End Function

        ''' <summary>
        ''' Reloads the roles list with the current query values and forces a refresh.
        ''' </summary>
        Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SecuritySettings1.InitializeRolesList(_pageSize, _searchString, False, True)
        End Sub

        ' Set the search criteria.
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

            ' A blank quantity means no limit was given and becomes ROLES_QTY_NON_SPECIFIED.
            If tbxQty.Text.Trim() = "" Then
                _pageSize = ROLES_QTY_NON_SPECIFIED
            Else
                Dim parsedQty As Integer
                ' Non-numeric, negative or out-of-range input shows an error and returns early.
                ' _pageSize, _searchString and the roles list are then left unchanged.
                If Not Integer.TryParse(tbxQty.Text.Trim(), parsedQty) OrElse parsedQty < 0 Then
                    MessageBox.Show("Please enter a number between 0 and " + Integer.MaxValue.ToString() + ".", "Invalid Maximum Roles", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                _pageSize = parsedQty
            End If
            ' A quantity of 0 is treated the same as a blank box, so the query is never run with a
            ' limit of zero.
            If _pageSize = 0 Then _pageSize = ROLES_QTY_NON_SPECIFIED

            ' A blank pattern becomes "*", which the tooltip describes as showing all roles.
            If tbxPattern.Text.Trim() = "" Then
                _searchString = "*"
            Else
                _searchString = tbxPattern.Text.Trim()
            End If


            ' In SharePoint mode the new limits are first pushed into the SharePoint configuration
            ' step, and that step is validated so its data is current before the roles list
            ' reloads.
            If (RoleBasedSecurityType.secType = "SharePoint") Then
                Dim sPWizard As SecurityWizard = CType(Wizard, SecurityWizard)
                Dim sPStep As SharePointConfigStep = CType(sPWizard.GetStep("Step2sp"), SharePointConfigStep)
                If Not sPStep Is Nothing Then
                    sPStep.InitializeOnShow(_pageSize, _searchString)
                    Dim args As New System.ComponentModel.CancelEventArgs
                    sPStep.OnValidateStep(args)
                End If
            End If
            ' A forced reload, so the new size and pattern apply right away.
            SecuritySettings1.InitializeRolesList(_pageSize, _searchString, False, True)

        End Sub

#End Region

#Region "Designer Settings Methods"

        ''' <summary>
        ''' Saves the current search box values to the designer settings so that
        ''' InitializeUserControls reads them back next time.
        ''' </summary>
        Friend Sub UpdateDesignerSettings()
            Dim tempRoleQty As Integer = _pageSize

            ' TryParse writes 0 to _pageSize when it fails, so the earlier value is kept in
            ' tempRoleQty and restored.
            If Not Integer.TryParse(tbxQty.Text, _pageSize) Then _pageSize = tempRoleQty

            ' The pattern is saved untrimmed and may be "". InitializeUserControls turns a stored
            ' "" back into "*".
            _searchString = tbxPattern.Text
            GalvaVik.Designer.DesignerSettings.Current.SecurityRolesQty = _pageSize.ToString()
            GalvaVik.Designer.DesignerSettings.Current.SecurityRolesSearchPattern = _searchString
        End Sub


        ' If the information is not available to restrict roles, then all controls are disabled.
        Friend Sub EnableDisableSearchControls(ByVal enable As Boolean)
            ' Disabling the group box together with the boxes and the OK button stops any role
            ' query from being changed or started.
            Me.gbxRoleControls.Enabled = enable
            Me.tbxQty.Enabled = enable
            Me.tbxPattern.Enabled = enable
            Me.btnOK.Enabled = enable
        End Sub

#End Region

#Region "Number Entering Methods"

        ''' <summary>
        ''' Indexes of the grid column styles, in the order InitializeDataGrid adds them. Changing
        ''' that order breaks every index-based cell access.
        ''' </summary>
        Private Enum PageGridColumns
            Selected = 0
            PageName = 1
            FolderName = 2
            Permissions = 3
            PermissionsChanged = 4
            PermissionsCode = 5
            InitialPermissions = 6
            PagePath = 7
        End Enum

        Private Sub tbxQty_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxQty.KeyDown
            'Test if the pressed key is a non-numeric key other than Back or Delete
            nonNumberEntered = False
            ' The key counts as numeric if it is a top-row digit or a keypad digit. Back and
            ' Delete are exempt so the user can still edit the box.
            If (e.KeyCode < System.Windows.Forms.Keys.D0 OrElse e.KeyCode > System.Windows.Forms.Keys.D9) AndAlso (e.KeyCode < System.Windows.Forms.Keys.NumPad0 OrElse e.KeyCode > System.Windows.Forms.Keys.NumPad9) Then
                If e.KeyCode <> System.Windows.Forms.Keys.Back AndAlso e.KeyCode <> System.Windows.Forms.Keys.Delete Then
                    ' Keys that produce no character never raise KeyPress, so arrow keys stay
                    ' usable even though the flag is set here.
                    nonNumberEntered = True
                End If
            End If
            'Disable the Shift key
            If Form.ModifierKeys = Keys.Shift Then
                ' If Shift key was pressed, it's not the Back or Delete key,
                ' so don't allow it.
                nonNumberEntered = True
            End If
        End Sub

        'method to handle invalid values entered in the max roles textbox
        Private Sub tbxQty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbxQty.KeyPress
            ' Marking the event handled drops the character, so the box only receives what KeyDown
            ' allowed, and Shift-modified characters never reach it.
            If nonNumberEntered = True Then
                e.Handled = True
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
