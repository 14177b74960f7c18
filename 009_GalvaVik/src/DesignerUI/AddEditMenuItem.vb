' Dialog for adding or editing one menu entry. The constructor stores the item and a list of page
' files. InitializeUI builds a tree of those files, grouped by leaf directory, and preselects the
' file whose redirect URL begins the item's URL. Selecting a page fills the URL box and, unless
' the user has typed a name, derives a menu name through GetMenuName and GetAutoMenuName. OK
' validates both boxes, creates a ConfigureMenuItem when none was passed in, writes the name and
' URL into it, and closes with DialogResult OK, so callers read menuItem afterwards.
#Region "Imports statements"

Imports CustomDataGridView
Imports GalvaVik.Design
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Dialogs
Imports BaseClasses.Utils
Imports System.Windows.Forms

#End Region

Namespace DesignerUI

    Friend Class AddEditMenuItem

#Region "Class Level Member Variables"

        ''' <summary>
        ''' Nothing when adding; btnOK_Click creates it on confirmation, so after an OK result it
        ''' always holds the edited item.
        ''' </summary>
        Private _menuItem As ConfigureMenuItem
        Private _menuEditorDialog As MenuEditorDialog
        ''' <summary>
        ''' True once page selection must no longer overwrite the menu name. It is set in edit mode
        ''' and on any key-up in the name box, and cleared when a selection auto-fills the name.
        ''' </summary>
        Private _UserEdittedMenuName As Boolean = False
        ''' <summary>
        ''' AlreadyUsedFile entries offered as link targets; when Nothing, InitializeUI returns at
        ''' once and the form stays empty.
        ''' </summary>
        Private _FileList As ArrayList

        Friend Property menuItem() As ConfigureMenuItem
            Get
                Return Me._menuItem
            End Get

            Set(ByVal Value As ConfigureMenuItem)
                Me._menuItem = Value
            End Set
        End Property

        Friend Property menuEditorDialog() As MenuEditorDialog
            Get
                Return Me._menuEditorDialog
            End Get

            Set(ByVal Value As MenuEditorDialog)
                Me._menuEditorDialog = Value
            End Set
        End Property


        Private Property UserEdittedMenuName() As Boolean
            Get
                Return Me._UserEdittedMenuName
            End Get
            Set(ByVal Value As Boolean)
                Me._UserEdittedMenuName = Value
            End Set
        End Property


#End Region

        Friend Sub New(ByVal menuItem As ConfigureMenuItem, ByVal fileList As ArrayList)
            MyBase.New()

            ' This call is required by the WinForm Designer.
            InitializeComponent()

            If menuItem Is Nothing Then
                Me.Text = "New Menu Item"
            Else
                Me.Text = "Edit Menu Item"
                ' An existing item already has a name, so selecting a page must not replace it.
                Me.UserEdittedMenuName = True
            End If

            Me._menuItem = menuItem
            Me._FileList = fileList

            Me.InitializeUI()
        End Sub

        Private Sub InitializeUI()
            If Me._FileList Is Nothing Then Exit Sub

            If Not menuItem Is Nothing Then
                Me.txtMenuName.Text = menuItem.PageName
            End If

            ' Keys are upper-cased leaf directory names, so directories differing only in case
            ' share one root node, labelled with the first spelling met.
            Dim map As New Hashtable(100, 0.75)
            Dim selectNode As TreeNode = Nothing
            For Each file As AlreadyUsedFile In Me._FileList
                ' User controls (.ascx) and the four named helper pages are left out of the tree,
                ' compared case-insensitively.
                If Not file.FileNameWithExtension.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith(".ascx".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
                   Not StringUtils.InvariantUCase(file.FileName).Equals(StringUtils.InvariantUCase("DateSelector")) AndAlso _
                   Not StringUtils.InvariantUCase(file.FileName).Equals(StringUtils.InvariantUCase("LargeListSelector")) AndAlso _
                   Not StringUtils.InvariantUCase(file.FileName).Equals(StringUtils.InvariantUCase("SelectFileToImport")) AndAlso _
                   Not StringUtils.InvariantUCase(file.FileName).Equals(StringUtils.InvariantUCase("ImportData")) Then
                    Dim root As TreeNode = CType(map.Item(StringUtils.InvariantUCase(file.LeafDirectory)), TreeNode)
                    If root Is Nothing Then
                        root = New TreeNode(file.LeafDirectory)
                        map.Add(StringUtils.InvariantUCase(file.LeafDirectory), root)
                        Me.userFiles.Nodes.Add(root)
                    End If
                    Dim child As New TreeNode(file.FileNameWithExtension)
                    ' The tag carries the file so AfterSelect can read its RedirectURL; root nodes
                    ' have no tag, which is why the handlers skip parentless nodes.
                    child.Tag = file
                    root.Nodes.Add(child)
                    If Not Me.menuItem Is Nothing Then
                        ' Both sides are upper-cased and the match must sit at index 0, so this
                        ' tests that the item's URL starts with the file's URL, e.g.
                        ' "Orders/ShowOrder.aspx?Id=5" matches "Orders/ShowOrder.aspx". If several
                        ' files match, the last one in the list is selected.
                        If StringUtils.InvariantUCase(Me.menuItem.PageRedirectURL).IndexOf(StringUtils.InvariantUCase(file.RedirectURL), System.StringComparison.InvariantCulture) = 0 Then
                            root.Expand()
                            selectNode = child
                        End If
                    End If
                End If
            Next

            If Not selectNode Is Nothing Then
                Me.userFiles.SelectedNode = selectNode
            End If

            ' This runs after the preselection, so the item's full URL, including anything past
            ' the matched file's URL, replaces the value AfterSelect wrote.
            If Not menuItem Is Nothing Then
                txtRedirectURL.Text = menuItem.PageRedirectURL
            End If

            ' Lets the form's KeyDown handler see F1 before the focused control does.
            Me.KeyPreview = True
        End Sub

        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            If Me.txtMenuName.Text.Trim() = "" Then
                WizardUtils.ShowError(Me, "Application Wizard", _
                    "Please type a menu name.")
                Return
            End If
            If Me.txtRedirectURL.Text.Trim() = "" Then
                WizardUtils.ShowError(Me, "Application Wizard", _
                    "Please select the page pointed to by the menu.")
                Return
            End If

            If menuItem Is Nothing Then
                ' The class name is derived from the typed menu name only when the item is first
                ' created; later renames keep it.
                Dim className As String = NamingPolicy.GetClassName((Me.txtMenuName.Text.Trim))
                menuItem = New ConfigureMenuItem(Nothing, Nothing, className, "")
            End If
            menuItem.PageName = Me.txtMenuName.Text.Trim()
            ' Ordinal comparison; the URL is assigned only when it actually differs.
            If Not String.Equals(menuItem.PageRedirectURL, Me.txtRedirectURL.Text) Then
                menuItem.PageRedirectURL = Me.txtRedirectURL.Text
            End If

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub


        Private Sub userFiles_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles userFiles.AfterSelect
            Dim selectedNode As TreeNode = Me.userFiles.SelectedNode
            If Not selectedNode Is Nothing Then
                If selectedNode.Parent Is Nothing Then Return
                Dim af As AlreadyUsedFile = CType(selectedNode.Tag, AlreadyUsedFile)
                Me.txtRedirectURL.Text = af.RedirectURL
                ' Auto-naming runs while the name is untouched or blank, then clears the flag so
                ' the next selection may rename again.
                If Not Me.UserEdittedMenuName OrElse Me.txtMenuName.Text.Trim() = "" Then
                    Dim menuName As String = Me.GetMenuName(selectedNode.Text)
                    menuName = menuName.Replace(".aspx", "")
                    Me.txtMenuName.Text = menuName
                    Me.UserEdittedMenuName = False
                End If
            End If
        End Sub

        Private Sub TxtMenuName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMenuName.KeyUp
            Me.UserEdittedMenuName = True
        End Sub

        ''' <summary>
        ''' Turns a page file name into a readable menu label by prefix and suffix patterns. The
        ''' patterns are checked in order, so the longer Table and Record forms win over the bare
        ''' prefixes. For example, "ShowOrdersRecord.aspx" gives "Show " plus GetAutoMenuName's
        ''' "Orders" as passed through CapitalizeMenuWords. "ViewOrders.aspx" gives "View
        ''' Orders.aspx", whose extension the callers strip.
        ''' </summary>
        Private Function GetMenuName(ByVal oldMenuName As String) As String
            Dim menuName As String = oldMenuName
            If menuName.StartsWith("Edit") And menuName.EndsWith("Table.aspx") Then
                menuName = Me.GetAutoMenuName(menuName, "Edit", "Table.aspx")
            ElseIf menuName.StartsWith("Show") And menuName.EndsWith("Table.aspx") Then
                menuName = Me.GetAutoMenuName(menuName, "Show", "Table.aspx")
            ElseIf menuName.StartsWith("Show") And menuName.EndsWith("Record.aspx") Then
                menuName = "Show " + Me.GetAutoMenuName(menuName, "Show", "Record.aspx")
            ElseIf menuName.StartsWith("Add") And menuName.EndsWith("Record.aspx") Then
                menuName = "Add " + Me.GetAutoMenuName(menuName, "Add", "Record.aspx")
            ElseIf menuName.StartsWith("Edit") And menuName.EndsWith("Record.aspx") Then
                menuName = "Edit " + Me.GetAutoMenuName(menuName, "Edit", "Record.aspx")
            ElseIf menuName.StartsWith("TableEdit") Then
                menuName = menuName.Substring("TableEdit".Length)
            ElseIf menuName.StartsWith("Table") Then
                menuName = menuName.Substring("Table".Length)
            ElseIf menuName.StartsWith("View") Then
                menuName = "View " + menuName.Substring("View".Length)
            ElseIf menuName.StartsWith("Add") Then
                menuName = "Add " + menuName.Substring("Add".Length)
            ElseIf menuName.StartsWith("Edit") Then
                menuName = "Edit " + menuName.Substring("Edit".Length)
            End If
            Return menuName
        End Function

        ''' <summary>
        ''' Strips the given prefix and suffix, e.g. "EditOrdersTable.aspx" with "Edit" and
        ''' "Table.aspx" leaves "Orders".
        ''' </summary>
        Private Function GetAutoMenuName(ByVal menuName As String, ByVal prefix As String, ByVal suffix As String) As String
            Dim newMenuName As String = menuName
            If newMenuName.StartsWith(prefix) Then
                newMenuName = newMenuName.Substring(prefix.Length)
            End If
            If newMenuName.EndsWith(suffix) Then
                newMenuName = newMenuName.Substring(0, newMenuName.Length - suffix.Length)
            End If
            ' When nothing is left, e.g. "EditTable.aspx", the whole name minus its extension
            ' ("EditTable") is used instead.
            If newMenuName.Trim() = "" Then
                newMenuName = menuName.Replace(".aspx", "")
            Else
                PredefinedPageManger.CapitalizeMenuWords(newMenuName, True)
            End If
            Return newMenuName
        End Function

        Private Sub userFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles userFiles.DoubleClick
            Dim selectedNode As TreeNode = Me.userFiles.SelectedNode
            If Not selectedNode Is Nothing Then
                If selectedNode.Parent Is Nothing Then Return
                If Me.txtMenuName.Text = "" Then
                    Dim menuName As String = Me.GetMenuName(selectedNode.Text)
                    menuName = menuName.Replace(".aspx", "")
                    Me.txtMenuName.Text = menuName
                End If
                ' Reuses OK's validation and closing. A double-click fills the name only when the
                ' box is empty, ignoring the edited flag.
                Me.btnOK_Click(Nothing, Nothing)
            End If
        End Sub

        Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            HelpMenuHandler.ShowHelp(Me, "AddEditMenuItem")
        End Sub

        Private Sub Dialog_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            ' KeyData includes modifier bits, so equality with Keys.F1 already means a bare F1.
            If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                Me.btnHelp.PerformClick()
            End If
        End Sub

    End Class

End Namespace
