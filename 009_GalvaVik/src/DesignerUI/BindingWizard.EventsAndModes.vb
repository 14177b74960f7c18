' Holds the binding dialog's event relays, window-close handling, help lookup, size memory, mode
' switching and the code that fills its tabs. Selecting a tree node updates the title and tag
' label and re-applies the current mode. ShowBinderTag rebuilds the visible tab set and puts one
' binder control into the selected tab through CreateTabBinder. The tab MouseDown handler fills
' the tab being shown and empties the others. State is shared through _selfNode, _bindingMode,
' _currentStartTab and the SizesLocations table, and Main.MainForm.DialogIsOpen is set on Load and
' cleared on close.
Option Explicit On

Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils

Namespace DesignerUI
Partial Friend Class BindingWizard
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handlers receive the same CancelEventArgs object, so a Cancel value a handler sets can be
    ''' read by the caller once this returns.
    ''' </summary>
    Protected Overridable Sub OnBinderExiting(ByVal e As System.ComponentModel.CancelEventArgs)
        RaiseEvent BinderExiting(Me, e)
    End Sub

    ''' <summary>
    ''' Binder controls call this to report a change, and it is raised as the form's event. The
    ''' original sender is passed on in place of the form, so listeners can see which control
    ''' changed.
    ''' </summary>
    Friend Overridable Sub OnEventsChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)

        RaiseEvent EventsChanged(sender, btna)

    End Sub

    ''' <summary>
    ''' This and the relays below follow the same pattern: each raises one form event with the
    ''' caller's sender and node arguments unchanged.
    ''' </summary>
    Friend Overridable Sub OnNodeBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)

        RaiseEvent NodeBound(sender, btna)

    End Sub

    Friend Overridable Sub OnNodeUnBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)

        RaiseEvent NodeUnBound(sender, btna)

    End Sub


    Friend Overridable Sub OnComponentDisplayStyleChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)

        RaiseEvent ComponentDisplayStyleChanged(sender, btna)

    End Sub

    Friend Overridable Sub OnComponentTypeChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)

        RaiseEvent ComponentTypeChanged(sender, btna)

    End Sub


    Friend Overridable Sub OnComponentPassthroughAttributesChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs)
        RaiseEvent ComponentPassthroughAttributesChanged(sender, btna)
    End Sub

    ''' <summary>
    ''' The title bar close button and the system menu arrive here as WM_SYSCOMMAND, and they are
    ''' routed through the same cancel handler as the Cancel button. The message is still passed to
    ''' the base afterwards, so normal close processing follows the cancel logic.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND Then
            ' The low four bits of wParam are used internally by Windows, so they are masked off.
            ' A wParam that differs from SC_CLOSE only in those bits still counts as a close.
            Dim that As Integer = m.WParam.ToInt32 And &HFFF0
            If that = SC_CLOSE Then
                Me.btnCancel_Click(Nothing, Nothing)
            End If
        End If
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' This handler runs the same pattern for each of the four data tabs. If a node is selected,
    ''' that tab is the current one and it is empty, the tab gets content. Otherwise the tab's first
    ''' control is removed, so only the tab being viewed holds a binder.
    ''' </summary>
    Private Sub tabctrlBinderMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabctrlBinderMain.MouseDown

        If treeBinderMain.SelectedNode IsNot Nothing AndAlso tabctrlBinderMain.SelectedTab.Name = tabpageBindings.Name Then
            If (tabpageBindings.Controls.Count < 1) Then
                ' The self node is recognised by matching display text with _selfNode, the same
                ' test that ShowBinderTag uses.
                If treeBinderMain.SelectedNode.Text = _selfNode.Text Then ' Self Node Selected
                    ' The self node has no binding properties, so the Bindings tab only shows an
                    ' explanatory label.
                    Dim lblText As New System.Windows.Forms.Label
                    lblText.Text = "There are no Binding properties for " + treeBinderMain.SelectedNode.Text + "."
                    lblText.AutoSize = True
                    lblText.Name = "lblNoRecordBindings"
                    lblText.Location = New Point(25, 25)
                    tabpageBindings.Controls.Add(lblText)
                Else ' Grid node selected...
                    ' ShowBinderTag clears all four data tabs and fills whichever tab is selected,
                    ' so this call fills the tab that was just clicked.
                    ShowBinderTag(treeBinderMain.SelectedNode)
                End If
            End If
        ElseIf (tabpageBindings.Controls.Count > 0) Then
            tabpageBindings.Controls.RemoveAt(0)
        End If


        If treeBinderMain.SelectedNode IsNot Nothing AndAlso tabctrlBinderMain.SelectedTab.Name = tabpageControlType.Name Then
            If (tabpageControlType.Controls.Count < 1) Then
                If treeBinderMain.SelectedNode.Text = _selfNode.Text Then ' Self Node Selected
                    ' Add Self Binder
                    tabpageControlType.Controls.Add(New SelfBinder(_selfNode, Me.ComponentBinding))
                Else ' Grid node selected...
                    ShowBinderTag(treeBinderMain.SelectedNode)
                End If
            End If
        ElseIf (tabpageControlType.Controls.Count > 0) Then
            tabpageControlType.Controls.RemoveAt(0)
        End If


        If treeBinderMain.SelectedNode IsNot Nothing AndAlso tabctrlBinderMain.SelectedTab.Name = tabpageInitialize.Name Then
            If (tabpageInitialize.Controls.Count < 1) Then
                If treeBinderMain.SelectedNode IsNot Nothing AndAlso treeBinderMain.SelectedNode.Text = _selfNode.Text Then ' Self Node Selected
                    ' For the self node the Initialize tab only shows the not-bindable panel.
                    tabpageInitialize.Controls.Add(New NotBindable(_selfNode))
                Else ' Grid node selected...
                    ShowBinderTag(treeBinderMain.SelectedNode)
                End If
            End If
        ElseIf (tabpageInitialize.Controls.Count > 0) Then
            tabpageInitialize.Controls.RemoveAt(0)
        End If

        If treeBinderMain.SelectedNode IsNot Nothing AndAlso tabctrlBinderMain.SelectedTab.Name = tabpageStyles.Name Then
            If (tabpageStyles.Controls.Count < 1) Then
                If treeBinderMain.SelectedNode IsNot Nothing AndAlso treeBinderMain.SelectedNode.Text = _selfNode.Text Then ' Self Node Selected
                    tabpageStyles.Controls.Add(New SelfStyleBinder(_selfNode, Me.ComponentBinding))
                Else ' Grid node selected...
                    ShowBinderTag(treeBinderMain.SelectedNode)
                End If
            End If
        ElseIf (tabpageStyles.Controls.Count > 0) Then
            tabpageStyles.Controls.RemoveAt(0)
        End If

    End Sub

    ''' <summary>
    ''' The topic comes from the selected tab and the node's tag type. "Binder" is the general
    ''' fallback.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Dim HelpTopicMap As String = Me.GetHelpTopicMapSetting
        If HelpTopicMap <> "" Then
            HelpMenuHandler.ShowHelp(Me, HelpTopicMap)
        Else
            HelpMenuHandler.ShowHelp(Me, "Binder")
        End If
    End Sub

    ''' <summary>
    ''' This pairs with the Load handler, which sets DialogIsOpen, so the main form knows when this
    ''' dialog has gone.
    ''' </summary>
    Private Sub BindingWizard_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Main.MainForm.DialogIsOpen = False
    End Sub

    Private Sub helpHandler(ByVal sender As Object, ByVal helpEvent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        'This event is here to stop the app from crashing the pressing of F1.
        Dim HelpTopicMap As String = Me.GetHelpTopicMapSetting
        ' F1 resolves its topic the same way as the Help button.
        If HelpTopicMap <> "" Then
            HelpMenuHandler.ShowHelp(Me, HelpTopicMap)
        Else
            HelpMenuHandler.ShowHelp(Me, "Binder")
        End If
    End Sub
    ''' <summary>
    ''' The topic is chosen first by the selected tab, then by the node's tag type. Both sides are
    ''' lower-cased with the invariant culture, so matching ignores case. For example, the Styles
    ''' tab with TagType "PushButton" yields "ButtonDisplayProperties". Any tab and tag combination
    ''' that is not listed falls through to "Binder".
    ''' </summary>
    Private Function GetHelpTopicMapSetting() As String
        Dim node As BinderTreeNode = treeBinderMain.SelectedNode
        ' With no node selected there is no tag type to look up, so the general topic is returned
        ' at once.
        If node Is Nothing Then Return "Binder"
        ' A Nothing tag type is written back to the node as "". This lets it match the
        ' empty-string cases below, which choose the page-level topics on the Styles and Control
        ' Type tabs.
        If IsNothing(node.TagType) Then node.TagType = ""

        Select Case InvariantLCase(tabctrlBinderMain.SelectedTab.Name)

            Case InvariantLCase(tabpageStyles.Name)
                Select Case InvariantLCase(node.TagType)
                    Case ""
                        Return "PageDisplayProperties"
                    Case InvariantLCase("Menu")
                        Return "Menu"
                    Case InvariantLCase("FieldFilter")
                        Return "FieldFilterDisplayProperties"
                    Case InvariantLCase("FieldLabel")
                        Return "FieldLabelDisplayProperties"
                    Case InvariantLCase("FieldValue")
                        Return "DisplayStyle"
                    Case InvariantLCase("Html")
                        Return "Html"
                    Case InvariantLCase("HyperLink")
                        Return "HyperlinkDisplayProperties"
                    Case InvariantLCase("Image")
                        Return "ImageButton"
                    Case InvariantLCase("ImageButton")
                        Return "ButtonDisplayProperties"
                    Case InvariantLCase("Label")
                        Return "Label"
                    Case InvariantLCase("LinkButton")
                        Return "ButtonDisplayProperties"
                    Case InvariantLCase("Literal")
                        Return "Literal"
                    Case InvariantLCase("PushButton")
                        Return "ButtonDisplayProperties"
                    Case InvariantLCase("SearchFilter")
                        Return "SearchFilterDisplayProperties"
                    Case InvariantLCase("Table")
                        Return "TableDisplayProperties"
                    Case InvariantLCase("TableStatistic")
                        Return "TableStatisticDisplayProperties"
                    Case InvariantLCase("Text")
                        Return "Text"
                    Case InvariantLCase("TabContainer")
                        Return "TabContainerTag"
                    Case InvariantLCase("TabPanel")
                        Return "TabPanelTag"
                End Select

            ' On the Initialize tab only FieldValue has its own topic. Every other tag type ends
            ' at "Binder".
            Case InvariantLCase(tabpageInitialize.Name)
                Select Case InvariantLCase(node.TagType)
                    Case InvariantLCase("FieldValue")
                        Return "FieldValueInitialValueProperties"
                End Select

            Case InvariantLCase(tabpageControlType.Name)
                Select Case InvariantLCase(node.TagType)
                    Case ""
                        Return "PageBindingsPropertiesComponentType"
                End Select

            Case InvariantLCase(tabpageBindings.Name)
                Select Case InvariantLCase(node.TagType)
                    Case InvariantLCase("FieldFilter")
                        Return "FieldFilter"
                    Case InvariantLCase("FieldLabel")
                        Return "FieldLabel"
                    Case InvariantLCase("FieldStatistic")
                        Return "FieldStatistic"
                    Case InvariantLCase("FieldValue")
                        Return "FieldValue"
                    Case InvariantLCase("ImageButton")
                        Return "Button"
                    Case InvariantLCase("LinkButton")
                        Return "Button"
                    Case InvariantLCase("Pagination")
                        Return "Pagination"
                    Case InvariantLCase("PushButton")
                        Return "Button"
                    Case InvariantLCase("SearchFilter")
                        Return "SearchFilter"
                    Case InvariantLCase("Table")
                        Return "Table"
                    Case InvariantLCase("TableStatistic")
                        Return "TableStatistic"
                End Select

            ' The Security tab uses one topic whatever the tag type.
            Case InvariantLCase(tabpageSecurity.Name)
                Return "PageSecurityProperties"

            Case InvariantLCase(tabpageProperties.Name)
                Select Case InvariantLCase(node.TagType)
                    Case InvariantLCase("FieldFilter")
                        Return "FieldFilterPassthroughs"
                    Case InvariantLCase("FieldLabel")
                        Return "FieldLabelPassthroughs"
                    Case InvariantLCase("FieldStatistic")
                        Return "FieldStatisticPassthroughs"
                    Case InvariantLCase("FieldValue")
                        Return "FieldValuePassthroughs"
                    Case InvariantLCase("Html")
                        Return "HTMLPassthroughs"
                    Case InvariantLCase("HyperLink")
                        Return "HyperlinkPassthroughs"
                    Case InvariantLCase("Image")
                        Return "ImagePassthroughs"
                    Case InvariantLCase("ImageButton")
                        Return "ButtonPassthroughs"
                    Case InvariantLCase("Label")
                        Return "LabelPassthroughs"
                    Case InvariantLCase("LinkButton")
                        Return "ButtonPassthroughs"
                    Case InvariantLCase("Literal")
                        Return "LiteralPassthroughs"
                    Case InvariantLCase("PushButton")
                        Return "ButtonPassthroughs"
                    Case InvariantLCase("Record")
                        Return "RecordPassthroughs"
                    Case InvariantLCase("SearchFilter")
                        Return "SearchFilterPassthroughs"
                    Case InvariantLCase("TabContainer")
                        Return "TabContainerPassthroughs"
                    Case InvariantLCase("TabPanel")
                        Return "TabPanelPassthroughs"
                    Case InvariantLCase("Table")
                        Return "TablePassthroughs"
                    Case InvariantLCase("TableStatistic")
                        Return "TableStatisticPassthroughs"
                    Case InvariantLCase("Text")
                        Return "TextPassthroughs"
                    Case InvariantLCase("Use")
                        Return "UsePassthroughs"
                    ' On the Properties tab any tag type not listed, including an empty one, maps
                    ' to the custom passthrough topic, so this tab never falls back to "Binder".
                    Case Else
                        Return "CustomPassthroughAttributes"
                End Select

        End Select

        Return "Binder"
    End Function

    Private Sub OutputLayoutOrCBFError(ByVal fName As String, ByVal errMsg As String, ByVal errCount As Integer, ByVal ftype As FileType)
        ' For errCount 1 and fName "a.xml" this gives "1 error found in a.xml". For 3 it gives "3
        ' errors found in a.xml:", with a colon before the listed messages.
        Dim errorCountString As String = CStr(IIf(errCount = 1, "1 error found in " & fName, CStr(errCount) & " errors found in " & fName & ":"))
        Dim msgboxText As String = errorCountString & vbCrLf & errMsg
        Dim msgboxTitle As String
        Dim errorText As String = CStr(IIf(errCount = 1, "error", "errors"))

        ' Only layout files get the advice to edit and refresh. Every other FileType value is
        ' reported as a component binding file error.
        If (ftype = FileType.LayoutFile) Then
            msgboxText += vbCrLf & vbCrLf + "Please correct the " + errorText + " by editing the file (it may be necessary to reload the file by clicking the ""Refresh"" button on the toolbar)."
            msgboxTitle = "Syntax " + errorText + " in layout file:"
        Else
            'must be syntax errors in the cbf file
            msgboxTitle = "Syntax " + errorText + " in component binding file:"
        End If
        MessageBox.Show(msgboxText, msgboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub

    ' =================================================================================
    '   FUNCTION: RememberPositionAndSize
    '           Add the values of the size to the sizes hash
    ' =================================================================================
    Private Sub RememberPositionAndSize()
        ' The table is created on first use. Each value is keyed by _currentStartTab, so every
        ' starting tab keeps its own remembered geometry.
        If SizesLocations Is Nothing Then
            SizesLocations = New Hashtable
        End If
        ' A missing Hashtable key reads as Nothing. That result decides between adding a new entry
        ' and updating the stored one, because Add on an existing key would throw.
        If SizesLocations(_currentStartTab) Is Nothing Then
            Dim myTempObj As New SizeLocationUtils
            myTempObj.SetValues(Me)
            SizesLocations.Add(_currentStartTab, myTempObj)
        Else
            DirectCast(SizesLocations(_currentStartTab), SizeLocationUtils).SetValues(Me)
        End If

    End Sub

    ' =================================================================================
    '   FUNCTION: LoadInitialSettings
    '           Initialize the size and position of this form from the sizes hash,
    '           for the very first time, save it away in the hash
    ' =================================================================================
    Private Sub LoadInitialSettings()
        ' SizesLocations must already exist before this runs; indexing Nothing would throw. On the
        ' first call for a start tab, a new SizeLocationUtils sets up the form and is stored.
        ' Later calls reuse the stored object.
        If SizesLocations(_currentStartTab) Is Nothing Then
            Dim myTempObj As New SizeLocationUtils
            myTempObj.InitializeForm(Me)
            SizesLocations.Add(_currentStartTab, myTempObj)
        Else
            DirectCast(SizesLocations(_currentStartTab), SizeLocationUtils).InitializeForm(Me)
        End If
    End Sub

    Private Sub BindingWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This is cleared again in the FormClosed handler.
        Main.MainForm.DialogIsOpen = True

    End Sub

    Private Sub BindingWizard_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Not Me.Visible Then Return

    End Sub

    ''' <summary>
    ''' SelectedNode is dereferenced before any null check, so this needs a selected node. Child
    ''' nodes show their TagText and make the form visible, while the root node shows the layout's
    ''' full path.
    ''' </summary>
    Private Sub treeBinderMain_AfterSelectMethod()
        If Not treeBinderMain.SelectedNode.Parent Is Nothing Then
            'set the tag description
            Me.Visible = True
            Me.lblGenTagText.Text = CType(treeBinderMain.SelectedNode, BinderTreeNode).TagText
        Else
            Me.lblGenTagText.Text = Instance.FullLayoutPath
        End If
        If Not IsNothing(treeBinderMain) AndAlso Not IsNothing(treeBinderMain.SelectedNode) Then
            ' The comparison ignores case. For a node "Save" under self "Page1" the title becomes
            ' the prefix followed by "Save in Page1". Selecting the self node shows just its name.
            If Not InvariantUCase(treeBinderMain.SelectedNode.Text).Equals(InvariantUCase(_selfNode.Text)) Then
                Me.Text = DIALOG_TITLE_PREFIX & treeBinderMain.SelectedNode.Text & " in " & _selfNode.Text
            Else
                Me.Text = DIALOG_TITLE_PREFIX & _selfNode.Text
            End If

        End If
        ' Basic and SuperBasic are re-applied after every selection so the tree stays hidden.
        ' Advanced mode is left as it is.
        If (_bindingMode = BindingMode.Basic) Then
            SwitchToBasicMode()
        ElseIf _bindingMode = BindingMode.SuperBasic Then
            SwitchToSuperBasicMode()
        End If
    End Sub


    ''' <summary>
    ''' The work is kept in a separate method so it can run without tree event arguments.
    ''' </summary>
    Private Sub treeBinderMain_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeBinderMain.AfterSelect
        treeBinderMain_AfterSelectMethod()
    End Sub

    ''' <summary>
    ''' This button toggles the mode. From Basic or SuperBasic it goes to Advanced, and from
    ''' Advanced it goes to Basic. Either way the choice is recorded in _defaultStartingMode and the
    ''' form size is adjusted before the switch.
    ''' </summary>
    Private Sub btnBasicAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBasicAdvanced.Click
        If _bindingMode = BindingMode.Basic OrElse _bindingMode = BindingMode.SuperBasic Then
            'user is trying to change the mode to advanced
            Size = AdjustBasicWidthToCurrent(BindingMode.Advanced, Size)
            _defaultStartingMode = BindingMode.Advanced
            SwitchToAdvancedMode()
        Else
            'user is trying to change the mode to basic...
            Size = AdjustWidthToBasic(BindingMode.Advanced, Size)
            ' The width is never allowed below 50. For example, an adjusted width of 30 becomes
            ' 50.
            If Width < 50 Then
                Width = 50
            End If
            _defaultStartingMode = BindingMode.Basic
            SwitchToBasicMode()
        End If
    End Sub

    Private Sub SwitchToAdvancedMode()
        ' The selected tab is refilled for the current node before the tree is shown again.
        ShowBinderTag(treeBinderMain.SelectedNode)
        pnlTagText.Visible = True
        btnBasicAdvanced.Text = "Hide Tree"
        _bindingMode = BindingMode.Advanced
        btnUnbindTag.Visible = True
        ShowTree()
        pnlBinderMain.Refresh()
    End Sub
    ''' <summary>
    ''' Only the tree, the unbind button and the caption change here. Tab content is left untouched.
    ''' </summary>
    Private Sub SwitchToBasicMode()
        btnBasicAdvanced.Text = "Show Tree"
        _bindingMode = BindingMode.Basic
        btnUnbindTag.Visible = False
        HideTree()
        pnlBinderMain.Refresh()
    End Sub
    Private Sub SwitchToSuperBasicMode()
        btnBasicAdvanced.Visible = False
        ' SwitchToBasicMode sets _bindingMode to Basic, so SuperBasic must be assigned after it.
        ' In the other order the mode would end up as Basic.
        SwitchToBasicMode()
        _bindingMode = BindingMode.SuperBasic
        ' The toggle button is hidden above and the tabs are always hidden here, so the user
        ' cannot leave this mode from the dialog.
        tabctrlBinderMain.HideTabsMode = Crownwood.DotNetMagic.Controls.HideTabsModes.HideAlways
    End Sub


    ' =================================================================================
    '   FUNCTION: ShowTabs
    '           Hide or show the different tabs based on the arguments
    ' =================================================================================
    Private Sub ShowTabs(ByVal showControlTypeTab As Boolean, _
                            ByVal showStylesTab As Boolean, _
                            ByVal showInitializeTab As Boolean, _
                            ByVal showBindingsTab As Boolean, _
                            ByVal showRecordTab As Boolean, _
                            ByVal showSecurityTab As Boolean, _
                            ByVal showPropertiesTab As Boolean, _
                            ByVal showEventsTab As Boolean)

        'Clear existing
        Me.tabctrlBinderMain.TabPages.Clear()

        ' The control is cleared first and pages are re-added in a fixed order. Tab order is
        ' therefore always Control Type, Styles, Initialize, Bindings, Security, Properties for
        ' whichever pages are shown.
        If showControlTypeTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageControlType)
        If showStylesTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageStyles)
        If showInitializeTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageInitialize)
        If showBindingsTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageBindings)
        If showSecurityTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageSecurity)
        If showPropertiesTab Then tabctrlBinderMain.TabPages.Add(Me.tabpageProperties)
    End Sub

    ''' <summary>
    ''' Shows the tabs that apply to the node's tag and fills the selected tab with the node's
    ''' binder for that tab (the binder shown before saved itself when the focus left it).
    ''' Security and Properties follow the tree selection themselves. False for a tag whose name is
    ''' not valid; the tab then says it has no properties.
    ''' </summary>
    Friend Function ShowBinderTag(ByVal node As BinderTreeNode) As Boolean
        ' With no node, the tabs are left as they are.
        If node Is Nothing Then Return False
        Dim isSelf As Boolean = node.Text = _selfNode.Text
        Dim tagType As String = InvariantLCase(node.TagType)
        ' The self node is never treated as a use tag, even if its tag type would qualify.
        Dim isUse As Boolean = Not isSelf AndAlso Designer.CodeGenerator.ImlComponentFactory.IsUseTagOrAlias(node.TagType)

        ' The current tab is captured before the pages are rebuilt so the same tab can be
        ' reselected afterwards.
        Dim page As Crownwood.DotNetMagic.Controls.TabPage = tabctrlBinderMain.SelectedTab
        ' Only the four data pages lose their first control. Security and Properties keep theirs.
        For Each dataPage As Crownwood.DotNetMagic.Controls.TabPage In New Crownwood.DotNetMagic.Controls.TabPage() {tabpageControlType, tabpageStyles, tabpageInitialize, tabpageBindings}
            If dataPage.Controls.Count > 0 Then dataPage.Controls.RemoveAt(0)
        Next

        ' Styles, Security and Properties are always shown. Control Type appears for self, use or
        ' FieldValue nodes, Bindings for any non-self node, and Initialize only for a non-self
        ' FieldValue. For example, a Label node gets Styles, Bindings, Security and Properties,
        ' while a FieldValue node gets all six.
        ShowTabs(isSelf OrElse isUse OrElse tagType = "fieldvalue", True, Not isSelf AndAlso tagType = "fieldvalue", Not isSelf, False, True, True, False)
        ' If the previous tab is no longer shown, the first page is selected. That is Control Type
        ' when present and otherwise Styles.
        If page Is Nothing OrElse Not tabctrlBinderMain.TabPages.Contains(page) Then page = tabctrlBinderMain.TabPages(0)
        tabctrlBinderMain.SelectedTab = page
        ' Security and Properties get no content from this method. The result only reports whether
        ' the node is usable.
        If page Is tabpageSecurity OrElse page Is tabpageProperties Then Return node.IsValid OrElse isSelf

        ' An invalid non-self node shows the not-bindable panel on any data tab and returns False,
        ' even when a binder exists for its type.
        If Not isSelf AndAlso Not node.IsValid Then
            page.Controls.Add(New NotBindable(node))
            Return False
        End If
        page.Controls.Add(CreateTabBinder(page, node, isSelf, isUse))
        Return True
    End Function

    ''' <summary>
    ''' The binder of a tab for a tag type; tabs with nothing to set for the tag say so.
    ''' </summary>
    Private Function CreateTabBinder(ByVal page As Crownwood.DotNetMagic.Controls.TabPage, ByVal node As BinderTreeNode, ByVal isSelf As Boolean, ByVal isUse As Boolean) As Control
        ' The binder is chosen by the page first and the lower-cased tag type second. On Control
        ' Type and Styles the self and use checks win over the tag type. For example, "LinkButton"
        ' gets ButtonStylebinder on Styles but the not-bindable panel on Control Type.
        Dim cbf As Designer.Cdf.ComponentDefinition = ComponentBinding
        Dim tagType As String = InvariantLCase(node.TagType)
        If page Is tabpageControlType Then
            If isSelf Then Return New SelfBinder(node, cbf)
            If isUse Then Return New UseBinder(node, cbf)
            If tagType = "fieldvalue" Then Return New FieldValueTypeBinder(node, cbf)
        ElseIf page Is tabpageStyles Then
            If isSelf Then Return New SelfStyleBinder(node, cbf)
            If isUse Then Return New UseStyleBinder(node, cbf)
            Select Case tagType
                Case "fieldvalue" : Return New FieldValueStyleBinder(node, cbf)
                Case "fieldlabel" : Return New FieldLabelStyleBinder(node, cbf)
                Case "fieldfilter" : Return New FieldFilterStyleBinder(node, cbf)
                Case "searchfilter" : Return New SearchFilterStyleBinder(node, cbf)
                Case "table" : Return New TableStyleBinder(node, cbf)
                Case "tablestatistic" : Return New TableStatisticStyleBinder(node, cbf)
                Case "button", "imagebutton", "linkbutton", "pushbutton" : Return New ButtonStylebinder(node, cbf)
                Case "hyperlink" : Return New HyperLinkBinder(node, cbf)
                Case "image" : Return New ImageBinder(node, cbf)
                Case "label" : Return New LabelBinder(node, cbf)
                Case "textbox" : Return New TextBoxBinder(node, cbf)
                ' The original-case TagType is passed so the shared binder can tell text, literal
                ' and html apart.
                Case "text", "literal", "html" : Return New TextLiteralHtmlBinder(node, cbf, node.TagType)
            End Select
        ElseIf page Is tabpageInitialize Then
            If tagType = "fieldvalue" Then Return New InitialValueBinder(node, cbf)
        ElseIf page Is tabpageBindings Then
            Select Case tagType
                Case "fieldvalue" : Return New FieldValueBinder(node, cbf)
                Case "fieldlabel" : Return New FieldLabelBinder(node, cbf)
                Case "fieldfilter" : Return New FieldFilterBinder(node, cbf)
                Case "categoryfilter" : Return New CategoryFilterBinder(node, cbf)
                Case "fieldstatistic" : Return New FieldStatisticBinder(node, cbf)
                Case "searchfilter" : Return New SearchFilterBinder(node, cbf)
                Case "button", "imagebutton", "linkbutton", "pushbutton" : Return New ButtonBinder(node, cbf)
                Case "pagination", "pagingcontrol" : Return New PagingControlBinder(node, cbf)
                ' Table and record share one binder, which is given the original TagType to tell
                ' them apart.
                Case "table", "record" : Return New RecordTabBinder(node, cbf, node.TagType)
                Case "selection" : Return New SelectionBinder(node, cbf)
            End Select
        End If
        ' Any page and tag combination without a specific binder shows the not-bindable panel, so
        ' a tab is never left empty.
        Return New NotBindable(node)
    End Function

End Class
End Namespace
