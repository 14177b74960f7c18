' Loads a menu's items from the XML file that sits beside a menu layout file, shows each item as a
' MenuItemRow in pnlContent, and lets the user sort, reorder, insert, edit and delete them.
' menuArrayList is the model and the rows are its on-screen view: each editing action first passes
' CanIRebuildingMenus, then changes the list (usually through UpdateMenu or Add) and the rows
' (directly or through MoveMenuRows). Any change sets IsDirty. Delete, edit and insert rebuild the
' menu at once through BuildMenus. Closing the dialog by OK or otherwise rebuilds if still dirty
' and, if anything was ever changed, raises deferred entity-change events on MainForm. Load and
' FormClosed bracket the dialog's life by setting MainForm.DialogIsOpen and restoring or saving
' the window geometry.
#Region " Imports "

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

#End Region

Namespace DesignerUI.Dialogs

    ''' <summary>
    ''' Rows in pnlContent act as fixed slots: each keeps its RowIndex and Location, and reordering
    ''' swaps the ConfigureMenuItem shown in two slots. A row's RowIndex is expected to match the
    ''' position of its item in menuArrayList, since handlers pass RowIndex straight to UpdateMenu.
    ''' </summary>
    Friend Class MenuEditorDialog

        ''' <summary>
        ''' Two paths. If no XML file exists beside menuPath, the builder's Process(Nothing) runs
        ''' and the panel is set up empty. Otherwise the XML is parsed into menuArrayList and one
        ''' row is built per item. Both paths end with the dirty flag cleared, so loading never
        ''' counts as a change.
        ''' </summary>
        Friend Sub New(ByVal menuPath As String, ByVal menuCompnentName As String, ByVal layoutFilePath As String)
            MyBase.New()

            _MenuPath = menuPath
            _appWizard = MainForm.Instance.LoadAppWizard()
            Dim xmlDoc As New Xml.XmlDocument
            ' The builder is created for the Large device size. GetMenuArrayList later reads its
            ' MenuPropertiesList and MenuTemplate, and CanIRebuildingMenus reads its read-only
            ' state.
            _menuBuilder = New PredefinedMenuBuilder(_MenuPath, menuCompnentName, layoutFilePath, _
                                                     GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            ' The companion XML path comes from swapping the extension. For example "Menu.ascx"
            ' becomes "Menu.xml". Replace acts on every occurrence of ".html" or ".ascx" in the
            ' path, not only the last one.
            Dim strXmlPath As String = _MenuPath.Replace(".html", ".xml").Replace(".ascx", ".xml")
            If Not IO.File.Exists(strXmlPath) Then
                _menuBuilder.Process(Nothing)
                InitializeComponent()
                ' This overload clears the panel and resets scrolling but adds no rows, so on this
                ' path the dialog opens with an empty list.
                InitializeUI(_menuBuilder.MenuPropertiesList, True)
            Else
                'If the menu xml file already exists load it 
                menuArrayList = New ArrayList(0)
                UsedMenusList = New ArrayList(0)
                xmlDoc = New Xml.XmlDocument
                ' With no resolver, the XmlDocument does not fetch external DTDs or entities
                ' referenced by the file.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(strXmlPath)
                ' Besides the item list, GetMenuArrayList also sets IsHorizontal, which BuildMenus
                ' later passes on.
                menuArrayList = Me.GetMenuArrayList(xmlDoc)
                Me.userDescriptionTip = New InfoTip
                Me.userDescriptionTip.AutomaticDelay = 100
                Me.userDescriptionTip.AutoPopDelay = 30000
                Me.userDescriptionTip.InfoText = "Your application will have a menu to navigate between its web " & _
                        "pages.  You may change the order of the menu items, add new ones, edit menu text " & _
                        "and URLs, and delete menu items."
                Me.userDescriptionTip.InitialDelay = 100

                InitializeComponent()
                InitializeUI(True)
                Dim layoutFile As New IO.FileInfo(layoutFilePath)
                ' This swaps a placeholder in the label for the layout file name, then turns
                ' ".xml" into ".ascx". For example, with a layout file "Header.xml" the text
                ' "menu.ascx" becomes "Header.ascx".
                Me.lblRecreateWarning.Text = Me.lblRecreateWarning.Text.Replace("menu.ascx", layoutFile.Name).Replace(".xml", ".ascx")
            End If
            ' Setting false does not touch _wasEverDirty, so OK still reports Cancel unless a
            ' later edit happens.
            Me.IsDirty = False
            ' KeyPreview lets the form's KeyDown handler see F1 before the focused child control
            ' does.
            Me.KeyPreview = True
        End Sub

        ''' <summary>
        ''' Delegates to the main constructor with empty menu path, component name and layout path.
        ''' </summary>
        Friend Sub New()
            MyClass.New("", "", "")
        End Sub

#Region " Class definitions "

        <Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum Actions As Integer
            None = 0
            Top = 1
            Bottom = 2
            Up = 3
            Down = 4
            Delete = 5
            Insert = 6
        End Enum

        ''' <summary>
        ''' Orders ConfigureMenuItem values by upper-cased page name, but forces any item whose
        ''' redirect URL points at a sign-in or signed-out page to the end, sign-in before sign-out.
        ''' </summary>
        Public Class MenuComparer : Implements IComparer

            Private signInURL As String = ""
            Private signOutURL As String = ""
            Private mobileSignInURL As String = ""
            Private mobileSignOutURL As String = ""

            Friend Sub New()
                ' The four page URLs are read once per comparer and upper-cased. A Nothing result
                ' becomes "" so the later IndexOf calls cannot fail on them.
                signInURL = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                signOutURL = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                If signInURL Is Nothing Then
                    signInURL = ""
                End If
                If signOutURL Is Nothing Then
                    signOutURL = ""
                End If

                mobileSignInURL = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small))
                mobileSignOutURL = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small))

                If mobileSignInURL Is Nothing Then
                    mobileSignInURL = ""
                End If
                If mobileSignOutURL Is Nothing Then
                    mobileSignOutURL = ""
                End If
            End Sub

            ''' <summary>
            ''' Both arguments must be ConfigureMenuItem or the CType throws. The sort key is the
            ''' upper-cased PageName unless the redirect URL matches one of the special pages.
            ''' </summary>
            Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim menuItem1 As ConfigureMenuItem
                Dim menuItem2 As ConfigureMenuItem

                menuItem1 = CType(x, ConfigureMenuItem)
                menuItem2 = CType(y, ConfigureMenuItem)

                Dim xString As String = BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageName)
                Dim yString As String = BaseClasses.Utils.StringUtils.InvariantUCase(menuItem2.PageName)

                ' These keys sort after ordinary upper-case page names. The sign-in key ends in Y,
                ' so it comes before the sign-out key, which is all Z.
                Dim signInString As String = "ZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZY"
                Dim signOutString As String = "ZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZ"

                Dim val As Integer = 0

                ' Only URLs of three or more characters are checked. The first two characters are
                ' dropped, and the rest, upper-cased, is searched for inside each special page
                ' URL, so a partial match is enough.
                If Not menuItem1.PageRedirectURL Is Nothing AndAlso menuItem1.PageRedirectURL.Length - 1 >= 2 Then
                    If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageRedirectURL.Substring(2))) >= 0 Then
                        xString = signInString
                    ElseIf signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageRedirectURL.Substring(2))) >= 0 Then
                        xString = signOutString
                    End If
                    ' The small-device checks run after the large-device ones, so a small-device
                    ' match overrides the key chosen above.
                    If mobileSignInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageRedirectURL.Substring(2))) >= 0 Then
                        xString = signInString
                    ElseIf mobileSignOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageRedirectURL.Substring(2))) >= 0 Then
                        xString = signOutString
                    End If
                End If

                If Not menuItem2.PageRedirectURL Is Nothing AndAlso menuItem2.PageRedirectURL.Length - 1 >= 2 Then
                    If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem2.PageRedirectURL.Substring(2))) >= 0 Then
                        yString = signInString
                    ElseIf signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem2.PageRedirectURL.Substring(2))) >= 0 Then
                        yString = signOutString
                    End If
                    If mobileSignInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem2.PageRedirectURL.Substring(2))) >= 0 Then
                        yString = signInString
                    ElseIf mobileSignOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem2.PageRedirectURL.Substring(2))) >= 0 Then
                        yString = signOutString
                    End If
                End If

                ' String.Compare here uses the current culture and is case-sensitive, which is why
                ' both keys were upper-cased first.
                val = String.Compare(xString, yString)
                Return val
            End Function

        End Class

#End Region

#Region " Class members "
        Private Const _refreshMessage As String = "Press the menu refresh button to save and view your menu changes"

        ''' <summary>
        ''' Shared across all instances of the dialog, so the size and location saved on close are
        ''' reused the next time it loads.
        ''' </summary>
        Private Shared _sizeLoc As New SizeLocationUtils

        Private _appWizard As AppWizardDlg = Nothing
        Private _menuBuilder As PredefinedMenuBuilder = Nothing
        ''' <summary>
        ''' Latches to True the first time IsDirty is set True and never resets. The OK handler uses
        ''' it to decide between OK and Cancel and whether to raise change events.
        ''' </summary>
        Private _wasEverDirty As Boolean = False

        ''' <summary>
        ''' Lets the Activated handler set the initial focus only once.
        ''' </summary>
        Private _firstTime As Boolean = True
        Private _isDirty As Boolean = False
        ''' <summary>
        ''' Set when the OK logic has completed with changes, so the Closing handler does not run it
        ''' a second time.
        ''' </summary>
        Private _closeHandled As Boolean = False
        ''' <summary>
        ''' When True, the move buttons use the Top or Bottom list action instead of a one-step Up
        ''' or Down. The key handlers reset it to False.
        ''' </summary>
        Private _doControlMoveOperation As Boolean = False
        Private _menuComponentName As String = ""
        Private _MenuPath As String = ""
        Private _layoutFilePath As String = ""
        ''' <summary>
        ''' The ordered list of ConfigureMenuItem objects that BuildMenus writes out. Row indexes in
        ''' pnlContent are positions in this list.
        ''' </summary>
        Private _menuArrayList As New ArrayList
        Private _menuItem As ConfigureMenuItem = Nothing
        Private _UsedMenusList As New ArrayList
#End Region

#Region " Class properties "
        ''' <summary>
        ''' Defaults to horizontal. GetMenuArrayList overwrites it from the XML layout or from the
        ''' MenuStyle option.
        ''' </summary>
        Friend _IsHorizontal As Boolean = True
        Private Property menuItem() As ConfigureMenuItem
            Get
                Return _menuItem
            End Get
            Set(ByVal Value As ConfigureMenuItem)
                _menuItem = Value
            End Set
        End Property

        Private Property menuArrayList() As ArrayList
            Get
                Return _menuArrayList
            End Get
            Set(ByVal Value As ArrayList)
                _menuArrayList = Value
            End Set
        End Property


        Private Property IsHorizontal() As Boolean
            Get
                Return _IsHorizontal
            End Get
            Set(ByVal Value As Boolean)
                _IsHorizontal = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Setting True also latches _wasEverDirty. Setting False clears only the current flag.
        ''' </summary>
        Private Property IsDirty() As Boolean
            Get
                Return _isDirty
            End Get

            Set(ByVal Value As Boolean)
                _isDirty = Value
                If Value Then _wasEverDirty = True
            End Set
        End Property

        Private Property MenuPath() As String
            Get
                Return _MenuPath
            End Get
            Set(ByVal Value As String)
                _MenuPath = Value
            End Set
        End Property

        Friend Property UsedMenusList() As ArrayList
            Get
                Return _UsedMenusList
            End Get
            Set(ByVal Value As ArrayList)
                _UsedMenusList = Value
            End Set
        End Property

#Region " event handlers "
        Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            HelpMenuHandler.ShowHelp(Me, "MenuEditorDialog")
        End Sub
#End Region

#Region " InitializeUI "

        ''' <summary>
        ''' Rebuilds every row from menuArrayList, stacking them top to bottom and wiring each one's
        ''' selection and click events. Errors are shown to the user rather than thrown, and the
        ''' finally block always restores layout, cursor and focus.
        ''' </summary>
        Private Sub InitializeUI(ByVal bindMenuPages As Boolean)
            Dim firstRow As MenuItemRow = Nothing

            Try
                Me.Cursor = Cursors.WaitCursor
                Me.SuspendLayout()
                Me.pnlContent.SuspendLayout()
                Me.pnlContent.Controls.Clear()
                ' Scrolling back to the top first makes the Location values below be measured from
                ' the panel's true origin rather than from a scrolled position.
                Me.pnlContent.AutoScrollPosition = New Point(0, 0)

                Dim y As Integer = 0
                Dim r As Integer = 0

                For Each menuItem As ConfigureMenuItem In menuArrayList
                    Dim row As New MenuItemRow(menuItem, r)

                    If IsNothing(firstRow) Then
                        firstRow = row
                    End If
                    ' Each row sits below the previous one. For example, rows 24 pixels high are
                    ' placed at y = 0, 24 and 48, with RowIndex 0, 1 and 2.
                    row.Location = New Point(0, y)
                    AddHandler row.RowGotSelected, AddressOf RowGotSelected
                    AddHandler row.RowGotClicked, AddressOf RowGotClicked
                    Me.pnlContent.Controls.Add(row)
                    y += row.Size.Height
                    r += 1
                Next

            Catch ex As Exception
                WizardUtils.ShowError(Me, "Application Wizard", ex.Message)

            Finally
                Me.pnlContent.ResumeLayout()
                ' Passing False resumes layout without forcing an immediate layout pass of the
                ' form.
                Me.ResumeLayout(False)

                If Not IsNothing(firstRow) Then
                    ' Focus goes to the first child control of the first row, if any row was
                    ' created.
                    firstRow.Controls(0).Focus()
                End If

                Me.Cursor = Cursors.Default
            End Try

        End Sub


        ''' <summary>
        ''' This overload performs only the reset half of the other one: it clears the panel and
        ''' scroll position and creates no rows, so firstRow stays Nothing.
        ''' </summary>
        Private Sub InitializeUI(ByVal menuList As ArrayList, ByVal bindMenuPages As Boolean)
            Dim firstRow As MenuItemRow = Nothing

            Try

                Me.Cursor = Cursors.WaitCursor
                Me.SuspendLayout()
                Me.pnlContent.SuspendLayout()
                Me.pnlContent.Controls.Clear()
                Me.pnlContent.AutoScrollPosition = New Point(0, 0)

                Dim y As Integer = 0
                Dim r As Integer = 0

            Catch ex As Exception
                WizardUtils.ShowError(Me, "Application Wizard", ex.Message)

            Finally
                Me.pnlContent.ResumeLayout()
                Me.ResumeLayout(False)

                If Not IsNothing(firstRow) Then
                    firstRow.Controls(0).Focus()
                End If

                Me.Cursor = Cursors.Default
            End Try
        End Sub

        Private WithEvents _tim As System.Windows.Forms.Timer = Nothing

        Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _tim.Tick
            _tim.Stop()
        End Sub
#End Region

#Region " event handlers "

        ''' <summary>
        ''' On the first activation only, focus is moved to the second child of the first child of
        ''' the first row. The count checks make this a no-op when that control tree is not present.
        ''' </summary>
        Private Sub MenuEditorDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
            If _firstTime Then
                _firstTime = False
                Me.Activate()
                If Me.pnlContent.Controls.Count > 0 AndAlso Me.pnlContent.Controls(0).Controls.Count > 0 AndAlso Me.pnlContent.Controls(0).Controls(0).Controls.Count > 1 Then
                    Dim ctrl As Control = Me.pnlContent.Controls(0).Controls(0).Controls(1)
                    ctrl.Focus()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any close that did not already go through a completed OK runs the OK logic, so closing
        ''' the window also saves pending changes and sets DialogResult.
        ''' </summary>
        Private Sub MenuEditorDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            If _closeHandled = True Then Exit Sub
            Me.btnOk_Click(Nothing, Nothing)
        End Sub

#End Region

#Region " helper methods "

        ''' <summary>
        ''' Regenerates the menu output from menuArrayList, the menu path and the current
        ''' orientation. It returns False, after showing the error, if MenuTransform throws.
        ''' </summary>
        Private Function BuildMenus() As Boolean
            Dim saved As Boolean = True

            Try
                Me.Cursor = Cursors.WaitCursor
                Dim menuBuilder1 As PredefinedMenuBuilder = Nothing

                ' The builder argument is deliberately Nothing here. Only the list, path and
                ' orientation from this dialog feed the rebuild.
                MenuTransform.BuildMenu(menuBuilder1, menuArrayList, Me._MenuPath, Me.IsHorizontal, Nothing, False, True)
                saved = True

            Catch ex As Exception
                saved = False
                WizardUtils.ShowError(Me, "Application Wizard", ex.Message)

            Finally
                Me.Cursor = Cursors.Default
            End Try
            Return saved
        End Function

        ''' <summary>
        ''' Asks for confirmation before sorting. Cancel leaves both the list and the rows
        ''' untouched.
        ''' </summary>
        Private Sub btnSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSort.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim response As DialogResult
            response = MessageBox.Show("Sort all of these menus into ascending alphabetical order?", _
                "Confirm Menu Sort", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            If response = DialogResult.Cancel Then
                Return
            End If

            Me.SortMenus()
        End Sub

        ''' <summary>
        ''' Rebuilds the menu from the current list. The delete, edit, insert and OK handlers call
        ''' it directly with Nothing arguments.
        ''' </summary>
        Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            BuildMenus()
        End Sub

        ''' <summary>
        ''' Any key press on the button clears the Top/Bottom mode, so a keyboard-triggered click
        ''' always moves one step.
        ''' </summary>
        Private Sub btnMoveUp_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnMoveUp.KeyDown
            _doControlMoveOperation = False
        End Sub

        ''' <summary>
        ''' Moves every selected row up one place. Rows are visited in control order, which matches
        ''' RowIndex order when rows were added by InitializeUI, so each row swaps with the one
        ''' above before the next selected row is handled.
        ''' </summary>
        Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim selectedMenuRows As MenuItemRow()
            selectedMenuRows = Me.GetSelectedMenuRows()

            Dim rowItem As MenuItemRow
            rowItem = Me.GetSelectedMenuRow()

            If IsNothing(rowItem) Then
                Return
            End If

            ' The first selected row is at the top, so nothing moves. The error is shown only for
            ' a multi-row selection; a single top row is ignored silently.
            If rowItem.RowIndex = 0 Then
                'Put a message box that indicates that the menu cannot move any further
                If selectedMenuRows.Length > 1 Then
                    WizardUtils.ShowError(Me, "Application Wizard", "You cannot move the selected menus up any further " & _
                        "because the topmost menu is selected.")
                End If
                Return
            End If

            Me.SuspendLayout()
            Me.pnlContent.SuspendLayout()

            ' The first pass updates menuArrayList only. The rows are swapped in a separate second
            ' pass over the same selection.
            For Each rowItem In selectedMenuRows
                If rowItem.RowIndex = 0 Then
                    Continue For
                End If

                If Me._doControlMoveOperation Then
                    UpdateMenu(Actions.Top, rowItem.RowIndex)
                Else
                    UpdateMenu(Actions.Up, rowItem.RowIndex)
                End If
            Next

            ' MoveMenuRows swaps the contents of two slots rather than moving controls. rowItem
            ' therefore keeps its RowIndex, and scrolling to it shows the slot the item came from.
            For Each rowItem In selectedMenuRows
                If rowItem.RowIndex = 0 Then
                    Continue For
                End If

                If Me._doControlMoveOperation Then
                    MoveMenuRows(rowItem.RowIndex, rowItem.RowIndex - 1)
                    Me.pnlContent.ScrollControlIntoView(rowItem)
                Else
                    MoveMenuRows(rowItem.RowIndex, rowItem.RowIndex - 1)
                    Me.pnlContent.ScrollControlIntoView(rowItem)
                End If
            Next

            Me.pnlContent.ResumeLayout()
            Me.ResumeLayout()
            Me.IsDirty = True
        End Sub

        Private Sub btnMoveDown_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnMoveDown.KeyDown
            Me._doControlMoveOperation = False
        End Sub

        ''' <summary>
        ''' Moves every selected row down one place, mirroring the move-up logic but visiting rows
        ''' from last to first.
        ''' </summary>
        Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim selectedMenuRows As MenuItemRow()
            selectedMenuRows = Me.GetSelectedMenuRows()

            Dim selectedMenuRow As MenuItemRow
            selectedMenuRow = Me.GetSelectedMenuRow()

            If IsNothing(selectedMenuRow) Then
                Return
            End If

            ' The bottom check uses the last selected row. If its index plus one reaches the row
            ' count, it is already the bottom row.
            If selectedMenuRows(selectedMenuRows.Length - 1).RowIndex + 1 >= Me.pnlContent.Controls.Count Then
                'Put a message box that indicates that the menu cannot move any further
                If selectedMenuRows.Length > 1 Then
                    WizardUtils.ShowError(Me, "Application Wizard", "You cannot move the selected menus down any further because the bottommost menu is selected.")
                End If
                Return
            End If

            Me.SuspendLayout()
            Me.pnlContent.SuspendLayout()

            Dim ovar As Integer = 0

            ' Going from the bottom selection upward lets each row move into the place below
            ' before the row above it moves. For example, selected rows 1 and 2 of four become
            ' rows 2 and 3 instead of exchanging with each other.
            For ovar = selectedMenuRows.Length - 1 To 0 Step -1
                selectedMenuRow = selectedMenuRows(ovar)
                If selectedMenuRows(selectedMenuRows.Length - 1).RowIndex + 1 >= Me.pnlContent.Controls.Count Then
                    Continue For
                End If

                If Me._doControlMoveOperation Then
                    UpdateMenu(Actions.Bottom, selectedMenuRow.RowIndex)
                Else
                    UpdateMenu(Actions.Down, selectedMenuRow.RowIndex)
                End If
            Next

            For ovar = selectedMenuRows.Length - 1 To 0 Step -1
                selectedMenuRow = selectedMenuRows(ovar)
                If selectedMenuRows(selectedMenuRows.Length - 1).RowIndex + 1 >= Me.pnlContent.Controls.Count Then
                    Continue For
                End If

                MoveMenuRows(selectedMenuRow.RowIndex, selectedMenuRow.RowIndex + 1)
                pnlContent.ScrollControlIntoView(selectedMenuRow)
            Next

            Me.pnlContent.ResumeLayout()
            Me.ResumeLayout()
            Me.IsDirty = True
        End Sub

        ''' <summary>
        ''' Deletes all selected rows after a single confirmation, then rebuilds the menu.
        ''' </summary>
        Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim selectedMenuRow As MenuItemRow
            selectedMenuRow = Me.GetSelectedMenuRow()

            If IsNothing(selectedMenuRow) Then
                Return
            End If

            If selectedMenuRow.RowIndex < Me.pnlContent.Controls.Count Then
                If selectedMenuRow.RowIndex < 0 Then Exit Sub
                Dim menuItem1 As ConfigureMenuItem = Me.menuArrayList.Item(selectedMenuRow.RowIndex)

                ' Only the first selected item's URL is examined. It is upper-cased and
                ' relative-parent prefixes in either slash style are removed before the start-page
                ' comparison.
                Dim menuName As String = BaseClasses.Utils.StringUtils.InvariantUCase(menuItem1.PageRedirectURL)
                menuName = menuName.Replace("../", "")
                menuName = menuName.Replace("..\", "")

                Dim startPage As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetStartPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                Dim mobileStartPage As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetStartPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small))

                Dim promptMsg As String = "Delete the selected menu items?"
                ' The note is added when the cleaned URL appears anywhere inside either the large
                ' or the small start page path.
                If startPage.IndexOf(menuName) >= 0 OrElse mobileStartPage.IndexOf(menuName) >= 0 Then
                    promptMsg = promptMsg & " (One of these menu items refers to the start page.)"
                End If
                Dim response As Boolean
                response = WizardUtils.ShowConfirm(Me, "Confirm Menu Item Deletion", promptMsg)

                If response = False Then
                    Return
                End If

                Me.SuspendLayout()

                Me.IsDirty = True

                ' Each pass removes the first selected row still present and closes the gap. The
                ' loop ends when GetSelectedMenuRow finds no selected row left.
                While Not selectedMenuRow Is Nothing
                    Dim rowToDelete As MenuItemRow = Nothing
                    Dim row As MenuItemRow
                    For Each row In Me.pnlContent.Controls
                        If row.RowIndex = selectedMenuRow.RowIndex Then
                            rowToDelete = row
                        ElseIf row.RowIndex > selectedMenuRow.RowIndex Then
                            row.RowIndex -= 1
                            ' Rows below the deleted one move up one index and one row height. For
                            ' example, with 24-pixel rows and row 1 deleted, the row at index 2
                            ' and y = 48 becomes index 1 at y = 24.
                            row.Location = New Point(row.Location.X, row.Location.Y - row.Size.Height)
                        End If
                    Next

                    If Not rowToDelete Is Nothing Then
                        ' The list entry is removed at the same index as the row, keeping
                        ' menuArrayList aligned with the renumbered rows.
                        UpdateMenu(Actions.Delete, selectedMenuRow.RowIndex)
                        Me.pnlContent.Controls.Remove(rowToDelete)
                    End If
                    selectedMenuRow = Me.GetSelectedMenuRow()
                End While

                Me.ResumeLayout()
                ' The menu output is regenerated right away rather than waiting for OK.
                btnRefresh_Click(Nothing, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Opens the editor for the first selected row. The check after the loop stops a dialog
        ''' from opening when no row is selected, because the loop variable then ends on an
        ''' unselected row.
        ''' </summary>
        Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim rowItem As MenuItemRow

            ' The dirty flag is set before the dialog opens, so a cancelled edit still counts as a
            ' change.
            Me.IsDirty = True
            For Each rowItem In pnlContent.Controls
                If rowItem.Selected Then
                    Exit For
                End If
            Next
            If Not rowItem Is Nothing AndAlso rowItem.Selected Then
                Dim dialog As New AddEditMenuItem(rowItem.menuItem, Me.GetPages())

                If dialog.ShowDialog(CType(Me, IWin32Window)) = Windows.Forms.DialogResult.OK Then
                    ' After OK the row is redrawn from its own menuItem reference, and the menu is
                    ' rebuilt. menuArrayList is not touched in this handler.
                    rowItem.InitializeUI(rowItem.menuItem)
                    pnlContent.ScrollControlIntoView(rowItem)
                    Me.btnRefresh_Click(Nothing, Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserts a new item before the first selected row. With no row selected, the loop ends on
        ''' the last row enumerated, so the insert lands before that row. The Else branch is reached
        ''' only when the panel has no rows.
        ''' </summary>
        Private Sub btnInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInsert.Click
            If Not CanIRebuildingMenus() Then
                Return
            End If

            Dim firstRow As MenuItemRow
            For Each firstRow In Me.pnlContent.Controls
                If firstRow.Selected Then
                    Exit For
                End If
            Next

            Me.IsDirty = True

            Dim dialog As New AddEditMenuItem(Nothing, Me.GetPages())
            If dialog.ShowDialog(CType(Me, IWin32Window)) = Windows.Forms.DialogResult.OK Then
                If Not firstRow Is Nothing Then
                    'Insert the rows
                    Dim colRows As New SortedList(50)   ' help re-arranging the rows in pnlControls
                    Dim oRow As MenuItemRow

                    For Each oRow In pnlContent.Controls
                        If oRow.RowIndex >= firstRow.RowIndex Then
                            colRows.Add(oRow.RowIndex, oRow)
                        End If
                    Next

                    ' oRow still holds the last row from the loop above, so the new slot is added
                    ' below it and starts with that row's item. For rows [A,B,C] with B selected,
                    ' a fourth slot holding C is added.
                    Dim newRow As New MenuItemRow(oRow.menuItem, oRow.RowIndex + 1)
                    newRow.Location = New Point(oRow.Location.X, oRow.Location.Y + oRow.Size.Height)
                    AddHandler newRow.RowGotSelected, AddressOf RowGotSelected
                    AddHandler newRow.RowGotClicked, AddressOf RowGotClicked
                    pnlContent.Controls.Add(newRow)

                    Dim pInfo As ConfigureMenuItem = dialog.menuItem
                    Dim pInfo1 As ConfigureMenuItem

                    ' Each slot from the insert point down receives the item that was above it,
                    ' with the new item first. Continuing the example, the slots become
                    ' [A,New,B,C].
                    For Each oRow In colRows.Values
                        pInfo1 = oRow.menuItem
                        oRow.InitializeUI(pInfo)
                        pInfo = pInfo1
                    Next

                    ' The list insert at the selected index gives the same order as the rows. For
                    ' example, [A,B,C] becomes [A,New,B,C].
                    Me.menuArrayList.Insert(firstRow.RowIndex, dialog.menuItem)
                Else
                    Dim newRow As New MenuItemRow(dialog.menuItem, 0)
                    newRow.Location = New Point(0, 0)
                    newRow.Selected = True
                    AddHandler newRow.RowGotSelected, AddressOf RowGotSelected
                    AddHandler newRow.RowGotClicked, AddressOf RowGotClicked
                    Me.pnlContent.Controls.Add(newRow)

                    ' On the empty-panel path the item goes through Add, which may place it before
                    ' trailing sign-in or sign-out items instead of at the end.
                    Me.Add(dialog.menuItem)
                End If
                pnlContent.ScrollControlIntoView(firstRow)
                Me.btnRefresh_Click(Nothing, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Appends an item to menuArrayList but keeps sign-in and signed-out items at the end. A
        ''' new ordinary item is inserted before one or two trailing special items. An item that is
        ''' itself a special page, or any item added to an empty list, is simply appended.
        ''' </summary>
        Friend Sub Add(ByVal menuItem As ConfigureMenuItem)
            If menuArrayList.Count > 0 Then
                Dim itHasSignInOrSignOutPage As Boolean
                Dim signInURL As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                Dim signOutURL As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                If signInURL Is Nothing Then
                    signInURL = ""
                End If
                If signOutURL Is Nothing Then
                    signOutURL = ""
                End If
                Dim mobileSignInURL As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small))
                Dim mobileSignOutURL As String = BaseClasses.Utils.StringUtils.InvariantUCase(GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small))
                If mobileSignInURL Is Nothing Then
                    mobileSignInURL = ""
                End If
                If mobileSignOutURL Is Nothing Then
                    mobileSignOutURL = ""
                End If

                itHasSignInOrSignOutPage = False
                ' Matching drops the first three characters of the URL and searches for the
                ' upper-cased rest inside the large and small special page URLs.
                If Not menuItem.PageRedirectURL Is Nothing AndAlso menuItem.PageRedirectURL.Length - 1 >= 3 Then
                    If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem.PageRedirectURL.Substring(3))) >= 0 OrElse _
                        signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem.PageRedirectURL.Substring(3))) >= 0 Then
                        itHasSignInOrSignOutPage = True
                    End If
                    If mobileSignInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem.PageRedirectURL.Substring(3))) >= 0 OrElse _
                        mobileSignOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuItem.PageRedirectURL.Substring(3))) >= 0 Then
                        itHasSignInOrSignOutPage = True
                    End If
                End If

                If Not itHasSignInOrSignOutPage Then
                    Dim someMenuItem As GalvaVik.Designer.MenuProperties
                    Dim anotherMenuItem As GalvaVik.Designer.MenuProperties

                    Dim itHasLoginOrSignoutPage As Boolean = False
                    Dim desiredPosition As Integer = 0

                    ' Only the last item, and when the list has two or more items the one before
                    ' it, are inspected. These checks use the large-device URLs only.
                    If menuArrayList.Count > 1 Then
                        someMenuItem = CType(menuArrayList(menuArrayList.Count - 1), GalvaVik.Designer.MenuProperties)
                        anotherMenuItem = CType(menuArrayList(menuArrayList.Count - 2), GalvaVik.Designer.MenuProperties)

                        If Not someMenuItem.RedirectURL Is Nothing AndAlso someMenuItem.RedirectURL.Length - 1 >= 3 Then
                            If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(someMenuItem.RedirectURL.Substring(3))) >= 0 OrElse _
                                signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(someMenuItem.RedirectURL.Substring(3))) >= 0 Then
                                itHasLoginOrSignoutPage = True

                                desiredPosition = menuArrayList.Count - 1
                                If Not anotherMenuItem.RedirectURL Is Nothing AndAlso anotherMenuItem.RedirectURL.Length - 1 >= 3 Then
                                    If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(anotherMenuItem.RedirectURL.Substring(3))) >= 0 OrElse _
                                        signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(anotherMenuItem.RedirectURL.Substring(3))) >= 0 Then
                                        ' For example, with [Home, Orders, SignIn, SignOut] the
                                        ' position starts at 3 and drops to 2, giving [Home,
                                        ' Orders, New, SignIn, SignOut].
                                        desiredPosition -= 1
                                    End If
                                End If
                            End If
                        End If
                    Else
                        someMenuItem = CType(menuArrayList(menuArrayList.Count - 1), GalvaVik.Designer.MenuProperties)
                        If Not someMenuItem.RedirectURL Is Nothing AndAlso someMenuItem.RedirectURL.Length - 1 >= 3 Then
                            If signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(someMenuItem.RedirectURL.Substring(3))) >= 0 OrElse _
                                signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(someMenuItem.RedirectURL.Substring(3))) >= 0 Then
                                itHasLoginOrSignoutPage = True
                                desiredPosition = menuArrayList.Count - 1
                            End If
                        End If
                    End If

                    If itHasLoginOrSignoutPage Then
                        menuArrayList.Insert(desiredPosition, menuItem)
                        Exit Sub
                    End If
                End If
            End If
            ' This is reached for an empty list, a special-page item, or when the last item is not
            ' a special page.
            menuArrayList.Add(menuItem)
        End Sub

        ''' <summary>
        ''' Applies one reordering or edit action to menuArrayList at selectedIndex. It changes only
        ''' the list; callers keep the rows in step themselves.
        ''' </summary>
        Friend Sub UpdateMenu(ByVal action As Actions, ByVal selectedIndex As Integer)
            Dim insertIndex As Integer
            ' An out-of-range index makes every action except Insert a silent no-op.
            If (selectedIndex < 0 OrElse selectedIndex >= menuArrayList.Count) AndAlso _
                            action <> Actions.Insert Then
                Exit Sub
            End If

            Dim menuItem As ConfigureMenuItem
            Select Case action
                Case Actions.Bottom
                    If menuArrayList.Count > 0 Then
                        menuItem = CType(menuArrayList(selectedIndex), ConfigureMenuItem)
                        ' The item is appended first and the original then removed. For example,
                        ' [A,B,C] at index 0 becomes [A,B,C,A] and then [B,C,A].
                        menuArrayList.Add(menuItem)
                        menuArrayList.RemoveAt(selectedIndex)
                    End If

                Case Actions.Delete
                    If menuArrayList.Count > 0 Then
                        menuArrayList.RemoveAt(selectedIndex)
                        If menuArrayList.Count > 0 Then
                            Dim index As Integer = selectedIndex
                            If selectedIndex > 0 Then
                                index = selectedIndex - 1
                            End If

                            menuItem = CType(menuArrayList(index), ConfigureMenuItem)
                        End If
                    End If

                Case Actions.Down
                    If menuArrayList.Count > 0 Then
                        If selectedIndex < menuArrayList.Count - 1 Then
                            menuItem = CType(menuArrayList(selectedIndex), ConfigureMenuItem)
                            ' The copy goes two places ahead because the original still occupies
                            ' selectedIndex. For example, [A,B,C] at index 0 becomes [A,B,A,C] and
                            ' then, after removing index 0, [B,A,C]. The last item is left
                            ' unchanged.
                            insertIndex = selectedIndex + 1 + 1
                            Dim sourceIndex As Integer = selectedIndex
                            menuArrayList.Insert(insertIndex, menuItem)
                            menuArrayList.RemoveAt(sourceIndex)
                        End If
                    End If

                Case Actions.Insert
                    ' Inserts a blank item before the selected index, or appends it when the list
                    ' is empty. With a non-empty list, selectedIndex must be a valid position or
                    ' the indexer throws.
                    menuItem = New ConfigureMenuItem(Nothing, Nothing, Nothing, "")

                    If menuArrayList.Count > 0 Then
                        Dim propsOf As MenuProperties = CType(menuArrayList(selectedIndex), MenuProperties)
                        menuArrayList.Insert(selectedIndex, menuItem)
                    Else
                        menuArrayList.Add(menuItem)
                    End If

                Case Actions.Top
                    If menuArrayList.Count > 0 Then
                        If selectedIndex > 0 Then
                            menuItem = CType(menuArrayList(selectedIndex), ConfigureMenuItem)
                            insertIndex = 0
                            Dim sourceIndex As Integer = selectedIndex
                            ' The copy is inserted first, so the original shifts one place right
                            ' and is removed at sourceIndex + 1. Example: [A,B,C] with index 2 becomes
                            ' [C,A,B,C] and then [C,A,B].
                            menuArrayList.Insert(insertIndex, menuArrayList(sourceIndex))
                            menuArrayList.RemoveAt(sourceIndex + 1)
                        End If
                    End If

                Case Actions.Up
                    If menuArrayList.Count > 0 Then
                        If selectedIndex > 0 Then
                            menuItem = CType(menuArrayList(selectedIndex), ConfigureMenuItem)
                            ' The copy goes in just before its neighbour, pushing the original to
                            ' selectedIndex + 1, which is then removed. For example, [A,B,C] at
                            ' index 2 becomes [A,C,B,C] and then [A,C,B].
                            insertIndex = selectedIndex - 1
                            Dim sourceIndex As Integer = selectedIndex
                            menuArrayList.Insert(insertIndex, menuArrayList(sourceIndex))
                            menuArrayList.RemoveAt(sourceIndex + 1)
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Lists the pages offered by the add/edit dialog. It walks only folders directly under the
        ''' presentation layer node and the Aspx nodes directly inside them. Each node's Tag is used
        ''' as a file path, from which the name without extension and the directory are taken.
        ''' </summary>
        Private Function GetPages() As ArrayList
            Dim pages As New ArrayList(30)

            ' Get the list of pages
            Dim pagesFolder As DesignerTreeNode
            For Each pagesFolder In MainForm.Instance.objTreeView.PresentationLayerNode.Nodes
                If pagesFolder.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                    Dim pageFile As DesignerTreeNode
                    For Each pageFile In pagesFolder.Nodes
                        If pageFile.NodeType = DesignerTreeNode.TreeNodeType.Aspx Then
                            Dim pageNode As New GalvaVik.Designer.AlreadyUsedFile
                            pageNode.FileName = System.IO.Path.GetFileNameWithoutExtension(CType(pageFile.Tag, String))
                            pageNode.DirectoryName = System.IO.Path.GetDirectoryName(CType(pageFile.Tag, String))
                            pageNode.ApplicationSourcePath = SharedUtils.GetApplicationDirectory()
                            pages.Add(pageNode)
                        End If
                    Next
                End If
            Next

            Return pages
        End Function


        Private Sub RowGotSelected(ByVal row As MenuItemRow)
        End Sub

        ''' <summary>
        ''' Clicking a row makes it the only selected row and then runs the edit handler, so the
        ''' click goes through the same read-only check and dirty marking as the Edit button.
        ''' </summary>
        Private Sub RowGotClicked(ByVal row As MenuItemRow)
            For Each r As MenuItemRow In Me.pnlContent.Controls
                r.Selected = (r.RowIndex = row.RowIndex)
            Next
            Me.btnEdit.PerformClick()
        End Sub

        ''' <summary>
        ''' Returns the first selected row in control order, or Nothing when none is selected.
        ''' </summary>
        Private Function GetSelectedMenuRow() As MenuItemRow
            Dim r As MenuItemRow
            Dim selectedRow As MenuItemRow = Nothing

            For Each r In Me.pnlContent.Controls
                If r.Selected Then
                    selectedRow = r
                    Exit For
                End If
            Next

            Return selectedRow
        End Function

        ''' <summary>
        ''' Returns all selected rows in control order as a typed array, which is empty when nothing
        ''' is selected.
        ''' </summary>
        Private Function GetSelectedMenuRows() As MenuItemRow()
            Dim r As MenuItemRow
            Dim selectedRows As New ArrayList

            For Each r In Me.pnlContent.Controls
                If r.Selected Then
                    selectedRows.Add(r)
                End If
            Next

            Return CType(selectedRows.ToArray(GetType(MenuItemRow)), MenuItemRow())
        End Function

        ''' <summary>
        ''' Sorts the list with MenuComparer, rebuilds the menu, and then recreates all rows so the
        ''' display matches the new order. Errors are reported with a "Failed to sort menus" prefix.
        ''' </summary>
        Private Sub SortMenus()
            Try
                Me.Cursor = Cursors.WaitCursor
                Me.IsDirty = True

                Me.menuArrayList.Sort(New MenuComparer())
                BuildMenus()
                InitializeUI(True)

                Me.Cursor = Cursors.Default

            Catch ex As Exception
                WizardUtils.ShowError(Me, "Application Wizard", "Failed to sort menus. " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' Swaps the items and selection states of two slots. Controls, RowIndex and Location stay
        ''' put. If either index has no row, nothing changes.
        ''' </summary>
        Private Sub MoveMenuRows(ByVal rowIndexToMove As Integer, ByVal rowIndexToMoveTo As Integer)
            Dim rowToMove As MenuItemRow = Nothing
            Dim rowToMoveTo As MenuItemRow = Nothing

            For Each r As MenuItemRow In Me.pnlContent.Controls
                If r.RowIndex = rowIndexToMove Then
                    rowToMove = r
                ElseIf r.RowIndex = rowIndexToMoveTo Then
                    rowToMoveTo = r
                End If
                If Not rowToMove Is Nothing AndAlso Not rowToMoveTo Is Nothing Then
                    Exit For
                End If
            Next

            If rowToMove Is Nothing Then Exit Sub
            If rowToMoveTo Is Nothing Then Exit Sub

            Dim oTempPageInfo As ConfigureMenuItem = rowToMove.menuItem
            Dim selectedOne As Boolean
            Dim selectedTwo As Boolean

            selectedOne = rowToMove.Selected
            selectedTwo = rowToMoveTo.Selected

            ' The first item is saved before the swap because rowToMove is overwritten first.
            rowToMove.InitializeUI(rowToMoveTo.menuItem)
            rowToMoveTo.InitializeUI(oTempPageInfo)

            rowToMove.Selected = selectedTwo
            rowToMoveTo.Selected = selectedOne
        End Sub

        ''' <summary>
        ''' Sends an entity-change notification through MainForm's handler. When MainForm.Instance
        ''' is Nothing the notification is skipped.
        ''' </summary>
        Private Sub RaiseEntityChangeEvent(ByVal type As EntityChangeEventArgs.EntityType, ByVal action As EntityChangeEventArgs.EntityAction, ByVal name As String, Optional ByVal defer As Boolean = False)
            Dim args As New EntityChangeEventArgs(type, action, name, defer)
            Dim app As MainForm = MainForm.Instance
            If Not app Is Nothing Then
                app.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, args)
            End If
        End Sub

        Private Sub RaiseMenuChangedEvents()
            ' Notify listeners that the menu has changed
            ' It is important to defer these updates since this entity change may cause
            ' the page to regenerate, which should be blocked until the entity change is completed
            RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Menu, EntityChangeEventArgs.EntityAction.Changed, "", True)   ' defer the update
            RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityAction.Changed, "", True)   ' defer the update
            RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Changed, "", False)   ' do not defer the update
        End Sub

        ''' <summary>
        ''' Returns False only when the layout file was changed outside the designer and the user
        ''' declines to overwrite it. Agreeing sets OverwriteReadonly on the builder. Every editing
        ''' handler calls this first.
        ''' </summary>
        Private Function CanIRebuildingMenus() As Boolean

            If _menuBuilder.IsReadonly Then
                If WizardUtils.ShowConfirm(Me, "Overwrite Menus", _
                    "The menu layout file has been modified externally since the last time " & _
                    "it was configured." & vbCrLf & vbCrLf & _
                    "Are you sure you want to overwrite the menu layout file and lose any changes you might have made?") Then
                    _menuBuilder.OverwriteReadonly = True

                Else
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' A pending change is rebuilt first. The dialog result then depends on whether anything
        ''' was ever changed, not only on the current dirty flag.
        ''' </summary>
        Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
            If Me.IsDirty Then
                Me.btnRefresh_Click(Nothing, Nothing)
            End If

            If _wasEverDirty Then
                ' It is important to defer these updates since this entity change may cause
                ' the page to regenerate, which should be blocked until the entity change is completed
                RaiseMenuChangedEvents()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                ' Only this branch sets the flag, so after a close with no changes the Closing
                ' handler would run the OK logic again if asked.
                _closeHandled = True

            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End Sub
#End Region


#Region " helper methods (Menu Item) "


        ''' <summary>
        ''' Clears the application-wide open-dialog flag set in Load and stores this dialog's
        ''' geometry in the shared helper.
        ''' </summary>
        Private Sub MenuEditorDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            MainForm.DialogIsOpen = False
            _sizeLoc.SetValues(Me)
        End Sub

#End Region

#Region "key binding"
        ''' <summary>
        ''' Handles KeyDown for the whole form, which works because KeyPreview is on. Only plain F1
        ''' with no Shift, Alt or Control opens help.
        ''' </summary>
        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If e.Shift OrElse e.Alt OrElse e.Control Then Exit Sub
            If e.KeyData = Keys.F1 Then
                Me.btnHelp.PerformClick()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Finds the menu item components in the layout XML and returns them as ConfigureMenuItem
        ''' values. Four layout references are tried in order: horizontal and vertical .ascx, then
        ''' horizontal and vertical .html. Item order follows the builder's MenuPropertiesList, not
        ''' the XML. On any exception the error is shown and the items collected so far are
        ''' returned.
        ''' </summary>
        Private Function GetMenuArrayList(ByVal XMLDoc As Xml.XmlDocument) As ArrayList
            Dim nsmgr As New Xml.XmlNamespaceManager(XMLDoc.NameTable)
            Dim rootNode As Xml.XmlElement = XMLDoc.DocumentElement
            ' All XPath queries below use the cbf prefix bound to this namespace, which must match
            ' the namespace used in the XML file.
            nsmgr.AddNamespace("cbf", "http://www.galvavik.com/designer")
            Dim xmlnode As System.Xml.XmlNodeList
            Try
                Dim layoutnode As String = "/cbf:ComponentDefinition/cbf:ComposedOf/cbf:ContainedComponent[cbf:Layout='..\Shared\Menu_Item.ascx']"
                Dim layoutnodeVertical As String = "/cbf:ComponentDefinition/cbf:ComposedOf/cbf:ContainedComponent[cbf:Layout='..\Shared\Menu_ItemVertical.ascx']"
                rootNode = XMLDoc.DocumentElement
                xmlnode = rootNode.SelectNodes(layoutnode, nsmgr)

                If xmlnode.Count = 0 Then
                    xmlnode = rootNode.SelectNodes(layoutnodeVertical, nsmgr)
                    IsHorizontal = False
                    ' With no matching nodes at all, orientation falls back to the MenuStyle
                    ' option. "DefaultToTheme" uses the menu template's own setting, and any other
                    ' unrecognised value leaves the False set just above.
                    Dim menuStyle As String = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/WebPageControls", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    If xmlnode.Count = 0 Then
                        If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                            IsHorizontal = _menuBuilder.MenuTemplate.IsHorizontalMenu
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                            IsHorizontal = True
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                            IsHorizontal = False
                        End If
                    End If
                End If

                ' The .html form is searched next, the horizontal layout first, then the vertical one.
                If xmlnode.Count = 0 Then
                    layoutnode = "/cbf:ComponentDefinition/cbf:ComposedOf/cbf:ContainedComponent[cbf:Layout='..\Shared\Menu_Item.html']"
                    layoutnodeVertical = "/cbf:ComponentDefinition/cbf:ComposedOf/cbf:ContainedComponent[cbf:Layout='..\Shared\Menu_ItemVertical.html']"
                    xmlnode = rootNode.SelectNodes(layoutnode, nsmgr)
                    ' In the .html search, orientation depends on whether the horizontal query
                    ' found nodes. When neither query matches, the same MenuStyle fallback
                    ' applies.
                    IsHorizontal = xmlnode.Count > 0
                    If xmlnode.Count = 0 Then xmlnode = rootNode.SelectNodes(layoutnodeVertical, nsmgr)
                    Dim menuStyle As String = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/WebPageControls", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    If xmlnode.Count = 0 Then
                        If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                            IsHorizontal = _menuBuilder.MenuTemplate.IsHorizontalMenu
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                            IsHorizontal = True
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                            IsHorizontal = False
                        End If
                    End If
                End If

                If _menuBuilder.MenuPropertiesList.Count = 0 Then
                ElseIf _menuBuilder.MenuPropertiesList.Count >= 1 Then
                    Dim index As Integer
                    ' Each name in the builder's list is looked up in the selected nodes. Names
                    ' with no matching node produce Nothing and are skipped.
                    For index = 0 To _menuBuilder.MenuPropertiesList.Count - 1 Step 1
                        Dim someMenuItem As GalvaVik.Designer.MenuProperties = CType(_menuBuilder.MenuPropertiesList(index), GalvaVik.Designer.MenuProperties)
                        Me.menuItem = GetMenuInfo(someMenuItem.MenuItemName, xmlnode, nsmgr)
                        ' An item the list already contains is not added again.
                        If Not Me.menuArrayList.Contains(Me.menuItem) AndAlso Not Me.menuItem Is Nothing Then
                            Me.menuArrayList.Add(Me.menuItem)
                        End If
                    Next
                End If

                Return Me.menuArrayList

            Catch ex As Exception
                ' After an error the function returns the items read so far, and the constructor
                ' stores that in menuArrayList.
                WizardUtils.ShowError(Me, "Application Wizard", ex.Message)
                Return Me.menuArrayList
            End Try
        End Function

        ''' <summary>
        ''' Searches the nodes for one whose Name matches MenuItemName without regard to case, and
        ''' builds an item from its text, URL, roles and derived key. Only the first match is used.
        ''' A Nothing name or no match returns Nothing.
        ''' </summary>
        Private Function GetMenuInfo(ByVal MenuItemName As String, ByVal xmlNodes As Xml.XmlNodeList, ByVal nsmgr As Xml.XmlNamespaceManager) As ConfigureMenuItem
            Dim index As Integer = 0
            Dim node As Xml.XmlNode
            Dim menuKey As String
            Dim MenuItemText As String
            Dim CurrentMenuItemName As String
            Dim MenuItemURL As String
            Dim MenuItemRoles As String
            Dim MenuItem As ConfigureMenuItem
            For index = 0 To xmlNodes.Count - 1 Step 1
                MenuItemRoles = ""
                node = xmlNodes.Item(index)
                CurrentMenuItemName = node.SelectSingleNode("./cbf:Name", nsmgr).InnerText
                If Not MenuItemName Is Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(CurrentMenuItemName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(MenuItemName)) Then
                    ' The Button-Text and Button-RedirectURL values must be present. A missing one
                    ' throws, and the caller's handler reports it.
                    MenuItemText = node.SelectSingleNode("./cbf:PassthroughAttributes/cbf:Attribute[cbf:Name='Button-Text']/cbf:Value", nsmgr).InnerText
                    MenuItemURL = node.SelectSingleNode("./cbf:PassthroughAttributes/cbf:Attribute[cbf:Name='Button-RedirectURL']/cbf:Value", nsmgr).InnerText
                    ' RequiredRoles is optional, so a missing value leaves the roles as "".
                    If Not node.SelectSingleNode("./cbf:PassthroughAttributes/cbf:Attribute[cbf:Name='RequiredRoles']/cbf:Value", nsmgr) Is Nothing Then
                        MenuItemRoles = node.SelectSingleNode("./cbf:PassthroughAttributes/cbf:Attribute[cbf:Name='RequiredRoles']/cbf:Value", nsmgr).InnerText
                    End If
                    menuKey = GetMenuKey(CurrentMenuItemName)
                    MenuItem = New ConfigureMenuItem(MenuItemText, MenuItemURL, menuKey, MenuItemRoles)
                    Return MenuItem
                End If
            Next
            Return Nothing

        End Function
        ''' <summary>
        ''' Strips a trailing "MenuItem" or "MenuItemHilited" from the component name. For example,
        ''' "HomeMenuItem" and "HomeMenuItemHilited" both give "Home". Empty names and names with
        ''' neither suffix return the literal text "Null".
        ''' </summary>
        Private Function GetMenuKey(ByVal menuName As String) As String
            If String.IsNullOrEmpty(menuName) OrElse Not menuName.EndsWith("MenuItem") AndAlso Not menuName.EndsWith("MenuItemHilited") Then
                Return "Null"
            End If
            Dim key As String = ""
            If menuName.EndsWith("MenuItem") Then
                key = menuName.Substring(0, menuName.Length - "MenuItem".Length)
            ElseIf menuName.EndsWith("MenuItemHilited") Then
                key = menuName.Substring(0, menuName.Length - "MenuItemHilited".Length)
            End If
            Return key

        End Function

        ''' <summary>
        ''' Marks a dialog as open application-wide and restores the geometry saved by an earlier
        ''' instance through the shared helper.
        ''' </summary>
        Private Sub MenuEditorDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            MainForm.DialogIsOpen = True
            _sizeLoc.InitializeForm(Me)
        End Sub
    End Class

End Namespace
