#Region "Imports statements"

Imports System.Windows.Forms
Imports System.Drawing
Imports GalvaVik.Designer
Imports BaseClasses
Imports System.Resources
#End Region

Namespace DesignerUI
    ''' <summary>
    ''' This is the dialog for choosing a page template from the current theme, along with a page
    ''' name and target folder. It remembers the last size and the last template chosen across
    ''' openings.
    ''' </summary>
    Friend Class AddCustomPage

#Region "Class/Module/Structure level variables"

        ''' <summary>
        ''' This holds the number of columns per row, recomputed on every panel resize. The up, down
        ''' and page keys move the selection by this many indices.
        ''' </summary>
        Private _numCols As Integer = 0
        ''' <summary>
        ''' This makes the scroll and focus in Activated run on the first activation only.
        ''' </summary>
        Private _firstTime As Boolean = True

        'Saves the size of the dialog for the next time it gets open.
        Private Shared _lastSize As New Size

        'Saves the selected page template for the next time the dialog gets opened.
        Private Shared _lastSelectedPage As String = "Page with Header and Menu"

#End Region

        'The constructor of the class.  It initiates the screen.
        Friend Sub New(ByVal pageName As String, _
            ByVal directoryName As String)
            Dim newSize As New Size(0, 0)
            If Not IsNothing(_lastSize) Then
                newSize.Width = _lastSize.Width
                newSize.Height = _lastSize.Height
            End If

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Both dimensions must be positive. On the first open the remembered size is empty,
            ' and the designer size is kept.
            If newSize.Width > 0 And newSize.Height > 0 Then
                Me.Size = newSize
                _lastSize = newSize
            End If

            Me.tbxPageName.Text = pageName
            Me.tbxPageFolder.Text = directoryName

            Dim controlList As New ArrayList(25)
            Dim selectedItem, activeItem As CustomPageItem
            activeItem = Nothing
            selectedItem = Nothing

            ' The theme is read for the Desktop device size.
            Dim currentTheme As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)

            Dim pTemplates() As PanelTemplate = PanelTemplateManager.GetTemplatesByTheme(currentTheme)

            Dim pTemplate As PanelTemplate
            ' Only page, record, table and multiple-template templates are offered.
            For Each pTemplate In pTemplates
                ' Don't add any other templates that are not pages.
                If Not pTemplate.IsPagePanel AndAlso _
                    Not pTemplate.IsRecordPanel AndAlso _
                    Not pTemplate.IsTablePanel AndAlso _
                    Not pTemplate.IsMultipleTemplates Then
                    Continue For
                End If

                Dim item As New CustomPageItem(pTemplate, "", True)
                AddHandler item.PageSelected, AddressOf HandleSelection
                AddHandler item.PageSelectedDoubleClick, AddressOf HandleSelectionDoubleClick
                AddHandler item.PageDownKey, AddressOf HandlePageDownKey
                AddHandler item.PageUpKey, AddressOf HandlePageUpKey
                AddHandler item.MoveDownKey, AddressOf HandleMoveDownKey
                AddHandler item.MoveUpKey, AddressOf HandleMoveUpKey
                AddHandler item.MoveRightKey, AddressOf HandleMoveRightKey
                AddHandler item.MoveLeftKey, AddressOf HandleMoveLeftKey
                AddHandler item.HomeKey, AddressOf HandleHome
                AddHandler item.EndKey, AddressOf HandleEnd
                AddHandler item.GenericKey, AddressOf HandleGenericKey

                pnlTemplatesSelection.Controls.Add(item)

                ' Only the first item is a tab stop. Tab then leaves the grid in one step instead
                ' of visiting every thumbnail.
                If IsNothing(activeItem) Then
                    activeItem = item
                Else
                    item.TabStop = False
                End If

                ' Matching is done on the label text. _lastSelectedPage is set from the template's
                ' DisplayName on OK, so both must be the same text for the choice to be restored.
                If item.lblTemplateName.Text = _lastSelectedPage Then
                    selectedItem = item
                End If
                controlList.Add(item)
            Next

            ' The first item is the fallback when the remembered template is not in this theme.
            ' With no templates at all, nothing gets selected.
            If IsNothing(selectedItem) Then
                selectedItem = activeItem
            End If
            pnlTemplatesSelection.SuspendLayout()
            ' The grid starts with 2 columns. The panel's Resize handler redraws it with the
            ' column count that fits the width.
            Draw_PnlTemplatesSelection(2, controlList)
            If Not IsNothing(selectedItem) Then
                selectedItem.Selected = True
                ScrollControlIntoView(selectedItem)
            End If

            pnlTemplatesSelection.ResumeLayout()
            ' This lets the form's KeyDown see F1 before the focused item does.
            Me.KeyPreview = True
        End Sub

#Region "Public interface to this dialog box"

        Friend ReadOnly Property PageName() As String
            Get
                Return tbxPageName.Text
            End Get
        End Property

        Friend ReadOnly Property DestinationDirectory() As String
            Get
                Return tbxPageFolder.Text
            End Get
        End Property

        Friend ReadOnly Property SelectedTemplate() As PanelTemplate
            Get
                Dim pnlControl As Control
                For Each pnlControl In pnlTemplatesSelection.Controls

                    If TypeOf (pnlControl) Is CustomPageItem Then
                        Dim cpi As CustomPageItem = CType(pnlControl, CustomPageItem)
                        If cpi.Selected Then
                            ' The item's Tag is cast to PanelTemplate. This returns Nothing when
                            ' no item is selected.
                            Dim template As PanelTemplate = CType(cpi.Tag, PanelTemplate)
                            Return template
                        End If
                    End If
                Next
                Return Nothing
            End Get
        End Property

#End Region

        ''' <summary>
        ''' This holds the column count last drawn. Resize compares it to skip redraws that would
        ''' only cause flicker.
        ''' </summary>
        Private _CurrentNumberOfColumns As Integer = 0

#Region "Methods for handling the selection of a page template and displaying the selected and the preview page."

        ' Highlights the page that has been selected.  This redraw all the controls on the page.
        Protected Sub HandleSelection(ByVal page As CustomPageItem)
            Dim control As Control
            For Each control In pnlTemplatesSelection.Controls
                If (TypeOf control Is CustomPageItem) Then
                    CType(control, CustomPageItem).Selected = False
                End If
            Next
            page.Selected = True
        End Sub

        ' Handles a double click event on a page template.
        Protected Sub HandleSelectionDoubleClick(ByVal page As CustomPageItem)
            HandleSelection(page)
            ' btnOk_Click does not use its arguments. A double click therefore runs the full OK
            ' validation, and the dialog stays open if a check fails.
            btnOk_Click(Nothing, Nothing)
        End Sub

#End Region

#Region "Methods for handling the arrow keys or ctrl+letter keyboard shortcuts"

        'Do the scrollcontrolinto view for the first control that is the selected one.
        Private Sub AddCustomPage_Activated(ByVal sender As Object, ByVal e As Global.System.EventArgs) Handles Me.Activated
            If _firstTime Then
                _firstTime = False
                For i As Integer = 0 To pnlTemplatesSelection.Controls.Count - 1

                    Dim selected As Boolean
                    selected = DirectCast(pnlTemplatesSelection.Controls(i), CustomPageItem).Selected
                    If selected Then
                        ' We need to do ScrolControlIntoView on the first item, before changing focus.
                        ScrollControlIntoView(pnlTemplatesSelection.Controls.Item(i))
                        pnlTemplatesSelection.Controls.Item(i).Focus()
                        Exit For
                    End If
                Next
            End If
        End Sub

        'Move the current selection by the relative number of controls.
        Private Sub MoveRelative(ByVal numberOfControlsToMoveBy As Integer)

            ' This assumes every panel control is a CustomPageItem and that exactly one is
            ' selected. The first selected one is used as the starting point.
            Dim indexOfSelected As Integer = 0
            For indexOfSelected = 0 To pnlTemplatesSelection.Controls.Count - 1
                If DirectCast(pnlTemplatesSelection.Controls(indexOfSelected), CustomPageItem).Selected Then
                    Exit For
                End If
            Next
            Dim selectedControl As CustomPageItem = DirectCast(pnlTemplatesSelection.Controls(indexOfSelected), CustomPageItem)
            Dim indexToSelect As Integer = indexOfSelected + numberOfControlsToMoveBy

            ' A target outside the grid keeps the current item. For example, with 4 columns and
            ' index 2 selected, Up gives -2 and nothing moves.
            If indexToSelect >= 0 AndAlso indexToSelect < pnlTemplatesSelection.Controls.Count Then
                Dim controlToSelect As CustomPageItem = DirectCast(pnlTemplatesSelection.Controls(indexToSelect), CustomPageItem)
                ' The old item is cleared before the new one is set, so only one item is ever
                ' selected.
                selectedControl.Selected = False
                pnlTemplatesSelection.ScrollControlIntoView(controlToSelect)
                controlToSelect.Selected = True
            Else
                'Keep it staying on this current selection
                pnlTemplatesSelection.ScrollControlIntoView(selectedControl)
                selectedControl.Selected = True
            End If
        End Sub

        'Move the current selection to the absolute number of control.
        Private Sub MoveAbsolute(ByVal numberOfControlToMoveTo As Integer)

            Dim indexOfSelected As Integer = 0
            For indexOfSelected = 0 To pnlTemplatesSelection.Controls.Count - 1
                If DirectCast(pnlTemplatesSelection.Controls(indexOfSelected), CustomPageItem).Selected Then
                    Exit For
                End If
            Next
            Dim selectedControl As CustomPageItem = DirectCast(pnlTemplatesSelection.Controls(indexOfSelected), CustomPageItem)
            Dim indexToSelect As Integer = numberOfControlToMoveTo

            If indexToSelect >= 0 AndAlso indexToSelect < pnlTemplatesSelection.Controls.Count Then
                Dim controlToSelect As CustomPageItem = DirectCast(pnlTemplatesSelection.Controls(indexToSelect), CustomPageItem)
                selectedControl.Selected = False
                pnlTemplatesSelection.ScrollControlIntoView(controlToSelect)
                controlToSelect.Selected = True
            Else
                'Keep it staying on this current selection
                pnlTemplatesSelection.ScrollControlIntoView(selectedControl)
                selectedControl.Selected = True
            End If
        End Sub

        ' Handles moving up an entire page of controls when the Page Up key is pressed.
        Protected Sub HandlePageUpKey(ByVal page As CustomPageItem)
            ' Doing the RelativeMove twice to work-around a bug where the first control will not be selected and instead it stays on the current control
            MoveRelative(-_numCols)
            ' Each press moves up to two rows. For example, with 3 columns and index 7 selected,
            ' the selection goes to 4 and then to 1. If a step would leave the grid, that step
            ' keeps the current item.
            MoveRelative(-_numCols)
        End Sub

        ' Handles moving down an entire page of controls when the Page Down key is pressed.
        Protected Sub HandlePageDownKey(ByVal page As CustomPageItem)
            ' Doing the RelativeMove twice to work-around a bug where the first control will not be selected and instead it stays on the current control
            MoveRelative(_numCols)
            MoveRelative(_numCols)
        End Sub

        ' Handles moving up a line of controls when the Up arrow key is pressed.
        Protected Sub HandleMoveUpKey(ByVal page As CustomPageItem)
            MoveRelative(-_numCols)
        End Sub

        ' Handles moving down a line of controls when the Down key is pressed.
        Protected Sub HandleMoveDownKey(ByVal page As CustomPageItem)
            MoveRelative(_numCols)
        End Sub

        ' Handles moving left when the Left arrow key is pressed.
        Protected Sub HandleMoveLeftKey(ByVal page As CustomPageItem)
            MoveRelative(-1)
        End Sub

        ' Handles moving right when the Right arrow key is pressed.
        Protected Sub HandleMoveRightKey(ByVal page As CustomPageItem)
            MoveRelative(+1)
        End Sub

        ' Handles End key press by moving to the last control.
        Protected Sub HandleEnd(ByVal page As CustomPageItem)
            MoveAbsolute(pnlTemplatesSelection.Controls.Count - 1)
        End Sub

        ' Handles Home key press by moving to the first control.
        Protected Sub HandleHome(ByVal page As CustomPageItem)
            MoveAbsolute(0)
        End Sub

        'Handles keypress and delegate the selection to the control that start with the expected letter.
        Protected Sub HandleGenericKey(ByVal page As CustomPageItem, ByVal key As KeyEventArgs)

            Dim strKey As String = ""
            Select Case key.KeyCode
                Case Keys.A
                    strKey = "A"
                Case Keys.B
                    strKey = "B"
                Case Keys.C
                    strKey = "C"
                Case Keys.D
                    strKey = "D"
                Case Keys.E
                    strKey = "E"
                Case Keys.F
                    strKey = "F"
                Case Keys.G
                    strKey = "G"
                Case Keys.H
                    strKey = "H"
                Case Keys.I
                    strKey = "I"
                Case Keys.J
                    strKey = "J"
                Case Keys.K
                    strKey = "K"
                Case Keys.L
                    strKey = "L"
                Case Keys.M
                    strKey = "M"
                Case Keys.N
                    strKey = "N"
                Case Keys.O
                    strKey = "O"
                Case Keys.P
                    strKey = "P"
                Case Keys.Q
                    strKey = "Q"
                Case Keys.R
                    strKey = "R"
                Case Keys.S
                    strKey = "S"
                Case Keys.T
                    strKey = "T"
                Case Keys.U
                    strKey = "U"
                Case Keys.V
                    strKey = "V"
                Case Keys.W
                    strKey = "W"
                Case Keys.X
                    strKey = "X"
                Case Keys.Y
                    strKey = "Y"
                Case Keys.Z
                    strKey = "Z"
            End Select

            If strKey <> "" Then
                ' Only letter keys are marked handled. Other keys pass through.
                key.Handled = True
                Dim bStartReached As Boolean = False
                Dim iFirstInSecondSweep As Integer = -1
                Dim iFirstInFirstSweep As Integer = -1

                Dim panelControlIndex As Integer
                For panelControlIndex = 0 To pnlTemplatesSelection.Controls.Count - 1
                    Dim var As Object = pnlTemplatesSelection.Controls.Item(panelControlIndex)
                    If TypeOf var Is CustomPageItem Then
                        Dim columnPage As CustomPageItem = CType(var, CustomPageItem)
                        ' StartsWith is case-sensitive, so only names that begin with the
                        ' uppercase letter match.
                        If columnPage.lblTemplateName.Text.StartsWith(strKey) Then

                            ' The search starts after the selected item and wraps to the first
                            ' match. For example, with "Page A", "Page B" and "Panel", and "Page
                            ' B" selected, P goes to "Panel". With "Panel" selected, P goes back
                            ' to "Page A". If the selected name does not start with the letter,
                            ' the first match wins.
                            If columnPage.Selected Then
                                'if the current control is selected && starts with strKey
                                bStartReached = True
                            Else
                                If iFirstInFirstSweep = -1 Then
                                    iFirstInFirstSweep = panelControlIndex
                                End If
                                If bStartReached Then
                                    iFirstInSecondSweep = panelControlIndex
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                If iFirstInSecondSweep >= 0 Then
                    MoveAbsolute(iFirstInSecondSweep)
                ElseIf iFirstInFirstSweep >= 0 Then
                    MoveAbsolute(iFirstInFirstSweep)
                End If
            End If
        End Sub

        ' Displays a dialog box to browse to the folder where the page will be created.
        Private Sub btnBrowseFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseFolder.Click
            Dim sFolder As String = ""
            sFolder = RoleBasedSecurityWizardUtils.GetTargetFolder("Select a folder for the page to be created.", Me.tbxPageFolder.Text, True)

            ' A Nothing result keeps the folder already typed.
            If Not IsNothing(sFolder) Then
                Me.tbxPageFolder.Text = sFolder
            End If
        End Sub

#End Region

        ' Verifies that the page template is selected and that the page name and folder have valid values.
        Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
            If SelectedTemplate Is Nothing Then
                WizardUtils.ShowError(Me.Parent, "Page Template Not Selected", "You need to select a page template.")
                Return
            End If

            If tbxPageName.Text.Trim().Length = 0 Then
                WizardUtils.ShowError(Me, "Missing Page Name", "The page name is required.")
                tbxPageName.Focus()
                Return
            End If

            Try
                ' ".aspx" is appended to match the fixed suffix label next to the name box. A
                ' rejected name arrives as an exception whose message is shown.
                DesignerUI.Main.MainForm.Instance.objTreeView.ValidatePageName(tbxPageName.Text & ".aspx", True)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Invalid name", MessageBoxButtons.OK)
                Return
            End Try

            If tbxPageFolder.Text.Trim().Length = 0 Then
                WizardUtils.ShowError(Me, "Missing Page Folder", "The page folder is required.")
                tbxPageFolder.Focus()
                Return
            End If

            ' This is a case-insensitive substring test. Any folder path that contains "Shared"
            ' anywhere is rejected.
            If Utils.StringUtils.InvariantUCase(tbxPageFolder.Text.Trim).IndexOf(Utils.StringUtils.InvariantUCase("Shared"), StringComparison.InvariantCulture) >= 0 Then
                WizardUtils.ShowError(Me.Parent, "Invalid Folder", "Restrictions in Visual Studio .NET do not permit pages to be placed in the Shared folder.")
                tbxPageFolder.Focus()
                Return
            End If

            If Not RoleBasedSecurityWizardUtils.ValidateTargetFolder(tbxPageFolder.Text) Then
                'already error message shown from validatetargetfolder, continue to correct
                Return
            End If

            ' The template is remembered only when OK succeeds, so cancelling keeps the previous
            ' choice.
            _lastSelectedPage = SelectedTemplate.DisplayName
            ' Setting DialogResult ends ShowDialog with OK. A failed check above returns without
            ' setting it, which leaves the dialog open.
            Me.DialogResult = DialogResult.OK

            Me.Close()
        End Sub

#Region "Methods for handling dialog resize"
        'Resize the page selection panel by redrawing the control it contains with the number of columns fitting for the new size.
        Private Sub Resize_PnlTemplatesSelection(ByVal sender As Object, ByVal e As EventArgs) Handles pnlTemplatesSelection.Resize
            ' This item is created only to read an item's width.
            Dim dummyItem As New CustomPageItem(Nothing, "", True)
            Dim offset As Integer = dummyItem.Width + 4

            ' Column count is the panel width divided by one item width plus the 4-pixel gap,
            ' rounded down. For instance, items 100 wide give an offset of 104, so a 560-wide
            ' panel holds 5 columns.
            _numCols = CType(Math.Floor(pnlTemplatesSelection.Width / offset), Integer)

            If _CurrentNumberOfColumns <> _numCols Then
                'Redraw only when the new window size changes the number of columns.
                'Otherwise the redraw would change nothing and only make the panels flicker.
                Dim controlList As New ArrayList(25)
                Dim control As Control
                For Each control In pnlTemplatesSelection.Controls
                    controlList.Add(control)
                Next
                Draw_PnlTemplatesSelection(_numCols, controlList)
            End If

            ' The size is remembered on every resize so the next dialog opens at the same size.
            _lastSize = Me.Size()
        End Sub

        'Redraw the pnlTemplatesSelection to fit an other screen resolution using numCols number of columns to draw.
        Private Sub Draw_PnlTemplatesSelection(ByVal numCols As Integer, ByVal controlList As ArrayList)
            pnlTemplatesSelection.SuspendLayout()

            _CurrentNumberOfColumns = numCols
            If pnlTemplatesSelection.Controls.Count > 0 Then
                ' This scrolls back to the first item before the items are re-added. Otherwise the
                ' new Locations would be offset by the current scroll position.
                pnlTemplatesSelection.ScrollControlIntoView(pnlTemplatesSelection.Controls(0))
            End If
            ' The items are re-added in controlList order, so a control's index in the panel
            ' matches its grid position. MoveRelative depends on this: index plus or minus
            ' _numCols is the item directly below or above.
            pnlTemplatesSelection.Controls.Clear()

            Dim control As Control
            Dim X As Integer = 8, Y As Integer = 8, i As Integer = 1
            For Each control In controlList
                control.Location = New Point(X, Y)
                pnlTemplatesSelection.Controls.Add(control)

                ' i counts the items in the current row and wraps after numCols. With numCols of 0
                ' or 1, every item goes on its own row.
                If (i < numCols) Then
                    X += control.Size.Width + 4
                    i += 1
                Else
                    X = 8
                    Y += control.Size.Height + 4
                    i = 1
                End If
            Next
            pnlTemplatesSelection.ResumeLayout()
        End Sub
#End Region

        Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            HelpMenuHandler.ShowHelp(Me, "NewPage")
        End Sub

        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                'Show the help
                btnHelp.PerformClick()
            End If
        End Sub

    End Class


End Namespace
