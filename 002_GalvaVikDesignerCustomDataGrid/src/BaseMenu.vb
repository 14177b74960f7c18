''' <summary>
''' Builds the grid's right-click menu as a ContextMenuStrip and sends each item's click to a
''' matching handler on the grid. The constructor labels the items. It sorts top-level items into
''' ordered groups and records parent-to-children links in subMenuItem. Reset is the step that
''' rebuilds what the user sees. It clears the strip and lets derived hooks set each item's Enabled
''' state. It then lays out the groups with separators, attaches submenus, and prunes parents with
''' no enabled children. In proforma mode it swaps every leaf for a copy that asks the grid to
''' prompt for page recreation. The same item objects are reused across every Reset.
''' </summary>
Public MustInherit Class BaseMenu
    Inherits ContextMenuStrip
    'AU-8616: Add feature modularity to integrate other cell editors
    Protected miGroups As New ArrayList
    ''' <summary>
    ''' Each group holds top-level items that are shown together. AddMenusToThisControl reads only
    ''' the groups listed in miGroups, in that list's order. Groups filled by other setters, such as
    ''' mergeMIGroup, pageDirectiveMIGroup or editorMIGroup, stay off the menu unless an override
    ''' adds them.
    ''' </summary>
    Protected cutMIGroup As New ArrayList
    Protected mergeMIGroup As New ArrayList
    Protected attributeMIGroup As New ArrayList
    Protected layoutMIGroup As New ArrayList
    Protected configureMIGroup As New ArrayList
    Protected pageDirectiveMIGroup As New ArrayList
    Protected propertiesToolBoxMIGroup As New ArrayList
    Protected editorMIGroup As New ArrayList
    Protected configureEditorMIGroup As New ArrayList
    ''' <summary>
    ''' Receives every item's click and every command sent from Reset and EnableDisableInsertRow. It
    ''' is set once, first thing in the constructor.
    ''' </summary>
    Protected _grid As Grid

    ''' <summary>
    ''' Maps a parent item (the key) to an array of its children in display order. Hashtable.Add
    ''' throws on a duplicate key, so each setter that fills this table can run only once per
    ''' instance.
    ''' </summary>
    Protected subMenuItem As New Hashtable

    ''' <summary>
    ''' ResetMIItem calls these hooks after clearing the strip. A subclass uses them to set items'
    ''' Enabled state before the rebuild and pruning.
    ''' </summary>
    Protected MustOverride Sub ResetCutMIGroupItem()
    Protected MustOverride Sub ResetMergeMIGroupItem()
    Protected MustOverride Sub ResetAttributeMIGroupItem()
    Protected MustOverride Sub ResetConfigureMIGroupItem()
    Protected MustOverride Sub ResetLayoutMIGroupItem()
    Protected MustOverride Sub ResetPageDirectiveMIGroupItem()

    ''' <summary>
    ''' _grid is stored before SetEventHandler reads it. The overridable setters called from
    ''' SetMIItem run inside this base constructor, before the derived class's field initializers
    ''' and constructor body have run.
    ''' </summary>
    Public Sub New(ByVal grid As Grid)
        _grid = grid
        SetMIItem()
        SetEventHandler()
    End Sub

    ''' <summary>
    ''' Hands each item's click to the grid's handler for it.
    ''' </summary>
    Private Sub SetEventHandler()
        ' Runs once, from the constructor. Calling it again would attach each handler a second
        ' time, so one click would run the grid action twice. Items that the proforma pass creates
        ' do not carry these handlers.
        AddHandler copyMI.Click, AddressOf _grid.copyMI_Click
        AddHandler cutMI.Click, AddressOf _grid.cutMI_Click
        AddHandler pasteMI.Click, AddressOf _grid.pasteMI_Click
        AddHandler deleteMI.Click, AddressOf _grid.deleteMI_Click
        AddHandler renameMI.Click, AddressOf _grid.renameMI_Click
        AddHandler cellAttributesMI.Click, AddressOf _grid.cellAttributesMI_Click
        AddHandler rowAttributesMI.Click, AddressOf _grid.rowAttributesMI_Click
        AddHandler tableAttributesMI.Click, AddressOf _grid.tableAttributesMI_Click
        AddHandler insertRowAboveMI.Click, AddressOf _grid.insertRowAboveMI_Click
        AddHandler insertRowBelowMI.Click, AddressOf _grid.insertRowBelowMI_Click
        AddHandler insertColLeftMI.Click, AddressOf _grid.insertColLeftMI_Click
        AddHandler insertColRightMI.Click, AddressOf _grid.insertColRightMI_Click
        AddHandler removeRowMI.Click, AddressOf _grid.removeRowMI_Click
        AddHandler removeColMI.Click, AddressOf _grid.removeColMI_Click
        AddHandler mergeMI.Click, AddressOf _grid.mergeMI_Click
        AddHandler unmergeMI.Click, AddressOf _grid.unmergeMI_Click
        AddHandler insertTabMI.Click, AddressOf _grid.insertTabContainerMI_Click
        AddHandler insertAccordMI.Click, AddressOf _grid.insertAccordMI_Click
        AddHandler insertBlankPanelMI.Click, AddressOf _grid.insertBlankPanelMI_Click
        AddHandler removeTabMI.Click, AddressOf _grid.removeTabMI_Click
        AddHandler removeAccordMI.Click, AddressOf _grid.removeAccordMI_Click
        AddHandler leftAlignMI.Click, AddressOf _grid.alignLeftMI_Click
        AddHandler centerAlignMI.Click, AddressOf _grid.alignCenterMI_Click
        AddHandler rightAlignMI.Click, AddressOf _grid.alignRightMI_Click
        AddHandler justifyAignMI.Click, AddressOf _grid.alignJustiyMI_Click
        AddHandler topAlignMI.Click, AddressOf _grid.alignTopMI_Click
        AddHandler middleAlignMI.Click, AddressOf _grid.alignMiddleMI_Click
        AddHandler bottomAlignMI.Click, AddressOf _grid.alignBottomMI_Click
        AddHandler pageDirMI.Click, AddressOf _grid.pageDirMI_Click
        AddHandler propertiesMI.Click, AddressOf _grid.propertiesMI_Click
        AddHandler toolboxMI.Click, AddressOf _grid.toolboxMI_Click
        AddHandler formulasMI.Click, AddressOf _grid.formulasMI_Click
        AddHandler cellEditorMI.Click, AddressOf _grid.cellEditorMI_Click
        AddHandler dataSourcesMI.Click, AddressOf _grid.dataSourcesMI_Click
        AddHandler codeMI.Click, AddressOf _grid.codeMI_Click
    End Sub

    ''' <summary>
    ''' Clear existing MI's, remove invalid items and re-add to this control
    ''' </summary>
    Public Sub Reset()
        ' Order matters here. Clearing and the hooks come first so the pruning in
        ' AddMenusToThisControl sees final Enabled flags. The proforma pass comes last so its
        ' copies take the pruned Enabled state.
        ResetMIItem()

        AddMenusToThisControl()
        UpdateMIForProforma()
    End Sub

    Private Sub SetMIItem()
        ' This list fixes the top-level order: cut, configure, layout, attribute,
        ' configure-editor, then toolbox. A separator goes between each non-empty group.
        miGroups.AddRange(New ArrayList() {cutMIGroup, configureMIGroup, layoutMIGroup, attributeMIGroup, configureEditorMIGroup, propertiesToolBoxMIGroup})

        ' The setters fill the groups and subMenuItem. Their call order does not change menu
        ' order, which comes only from miGroups.
        SetCutMIGroupItem()
        SetAttributeMIGroupItem()
        SetConfigureMIGroupItem()
        SetCBFMIGroupItem()
        SetLayoutMIGroupItem()
        SetConfigureMIGroupItem()
        SetConfigureEditorMIGroupItem()
        SetPropertiesToolBoxGroupItem()
    End Sub

    Protected Overridable Sub SetConfigureEditorMIGroupItem()
        configureEditorMI.Size = New Size(140, 22)
        configureEditorMI.Text = "Configure"
        propertiesMI.Size = New Size(140, 22)
        propertiesMI.Text = "Properties..."
        formulasMI.Size = New Size(140, 22)
        formulasMI.Text = "Formulas..."
        cellEditorMI.Size = New Size(140, 22)
        cellEditorMI.Text = "Cell Editor..."
        dataSourcesMI.Size = New Size(140, 22)
        dataSourcesMI.Text = "Data Sources..."
        codeMI.Size = New Size(140, 22)
        codeMI.Text = "Code..."
        pageDirMI.Name = "pageDirMI"
        pageDirMI.Size = New Size(140, 22)
        pageDirMI.Text = "Page Directives..."

        ' configureEditorMI is the single top-level entry of its group. Its six children reach the
        ' menu only through the subMenuItem entry below.
        configureEditorMIGroup.AddRange(New ToolStripMenuItem() {configureEditorMI})
        subMenuItem.Add(configureEditorMI, New ToolStripItem() {propertiesMI, formulasMI, cellEditorMI, dataSourcesMI, codeMI, pageDirMI})
    End Sub

    Protected Overridable Sub SetPropertiesToolBoxGroupItem()
        toolboxMI.Size = New Size(140, 22)
        toolboxMI.Text = "Toolbox..."

        ' The toolbox item has a group of its own, so a separator always sets it apart from the
        ' configure entry above it.
        propertiesToolBoxMIGroup.AddRange(New ToolStripMenuItem() {toolboxMI})
    End Sub

    ''' <summary>
    ''' Fills editorMIGroup, which miGroups does not list, so AddMenusToThisControl does not read
    ''' it. The same four items are also children of configureEditorMI.
    ''' </summary>
    Protected Overridable Sub SetEditorGroupItem()
        formulasMI.Size = New Size(140, 22)
        formulasMI.Text = "Formulas..."
        cellEditorMI.Size = New Size(140, 22)
        cellEditorMI.Text = "Cell Editor..."
        dataSourcesMI.Size = New Size(140, 22)
        dataSourcesMI.Text = "Data Sources..."
        codeMI.Size = New Size(140, 22)
        codeMI.Text = "Code..."

        editorMIGroup.AddRange(New ToolStripMenuItem() {formulasMI, cellEditorMI, dataSourcesMI, codeMI})
    End Sub

    Protected Overridable Sub SetCutMIGroupItem()
        copyMI.Size = New Size(140, 22)
        copyMI.Text = "Copy"
        cutMI.Size = New Size(140, 22)
        cutMI.Text = "Cut"
        pasteMI.Size = New Size(140, 22)
        pasteMI.Text = "Paste"
        deleteMI.Size = New Size(140, 22)
        deleteMI.Text = "Delete"

        cutMIGroup.AddRange(New ToolStripMenuItem() {copyMI, cutMI, pasteMI, deleteMI})
    End Sub

    ''' <summary>
    ''' mergeMIGroup is not in miGroups. Merge and split reach the menu through layoutMIGroup
    ''' instead.
    ''' </summary>
    Protected Overridable Sub SetMergeMIGroupItem()
        mergeMI.Size = New Size(140, 22)
        mergeMI.Text = "Merge Cells"
        unmergeMI.Size = New Size(140, 22)
        unmergeMI.Text = "Split Cells"

        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})
    End Sub

    Protected Overridable Sub SetAttributeMIGroupItem()
        'Editor Toolbar first item

        stylesMI.Size = New Size(140, 22)
        stylesMI.Text = "Styles"
        cellAttributesMI.Size = New Size(121, 22)
        cellAttributesMI.Text = "Cell..."
        rowAttributesMI.Size = New Size(121, 22)
        rowAttributesMI.Text = "Row..."
        tableAttributesMI.Size = New Size(121, 22)
        tableAttributesMI.Text = "Table..."

        'AlignMI
        alignMI.Size = New Size(140, 22)
        alignMI.Text = "Align"
        leftAlignMI.Size = New Size(144, 22)
        leftAlignMI.Text = "Left"
        centerAlignMI.Size = New Size(144, 22)
        centerAlignMI.Text = "Center"
        rightAlignMI.Size = New Size(144, 22)
        rightAlignMI.Text = "Right"
        justifyAignMI.Size = New Size(144, 22)
        justifyAignMI.Text = "Justify"
        bottomAlignMI.Size = New Size(144, 22)
        bottomAlignMI.Text = "Bottom"
        middleAlignMI.Size = New Size(144, 22)
        middleAlignMI.Text = "Middle"
        topAlignMI.Size = New Size(144, 22)
        topAlignMI.Text = "Top"

        attributeMIGroup.AddRange(New ToolStripMenuItem() {stylesMI, alignMI})
        subMenuItem.Add(stylesMI, New ToolStripItem() {cellAttributesMI, rowAttributesMI, tableAttributesMI})
        ' The separator is created once and kept in this array. The same instance is reattached
        ' under alignMI on every Reset, splitting horizontal from vertical alignment.
        subMenuItem.Add(alignMI, New ToolStripItem() {leftAlignMI, centerAlignMI, rightAlignMI, justifyAignMI, New System.Windows.Forms.ToolStripSeparator(), topAlignMI, middleAlignMI, bottomAlignMI})
    End Sub

    ''' <summary>
    ''' Sets labels and sizes only and adds nothing to configureMIGroup or subMenuItem.
    ''' configureMIGroup therefore stays empty, and so adds no top-level items, unless an override
    ''' fills it. SetMIItem calls this setter twice.
    ''' </summary>
    Protected Overridable Sub SetConfigureMIGroupItem()
        'Editor Toolbar first item
        propertiesMI.Size = New Size(140, 22)
        propertiesMI.Text = "Properties..."
        formulasMI.Size = New Size(140, 22)
        formulasMI.Text = "Formulas..."
        cellEditorMI.Size = New Size(140, 22)
        cellEditorMI.Text = "Cell Editor..."
        dataSourcesMI.Size = New Size(140, 22)
        dataSourcesMI.Text = "Data Sources..."
        codeMI.Size = New Size(140, 22)
        codeMI.Text = "Code..."
        pageDirMI.Name = "pageDirMI"
        pageDirMI.Size = New Size(140, 22)
        pageDirMI.Text = "Page Directives..."
    End Sub

    ''' <summary>
    ''' Empty hook that SetMIItem calls between the configure and layout setters. A subclass can add
    ''' its own items here.
    ''' </summary>
    Protected Overridable Sub SetCBFMIGroupItem()
    End Sub

    Protected Overridable Sub SetLayoutMIGroupItem()
        mergeMI.Size = New Size(140, 22)
        mergeMI.Text = "Merge Cells"
        unmergeMI.Size = New Size(140, 22)
        unmergeMI.Text = "Split Cells"
        insertMI.Size = New Size(140, 22)
        insertMI.Text = "Insert"
        insertRowMI.Size = New Size(120, 22)
        insertRowMI.Text = "Row"
        insertRowAboveMI.Size = New Size(116, 22)
        insertRowAboveMI.Text = "Above"
        insertRowBelowMI.Size = New Size(116, 22)
        insertRowBelowMI.Text = "Below"
        insertColMI.Size = New Size(120, 22)
        insertColMI.Text = "Column"
        insertColLeftMI.Size = New Size(110, 22)
        insertColLeftMI.Text = "Left"
        insertColRightMI.Size = New Size(110, 22)
        insertColRightMI.Text = "Right"
        insertTabMI.Size = New Size(120, 22)
        insertTabMI.Text = "Tabs"
        insertAccordMI.Size = New Size(120, 22)
        insertAccordMI.Text = "Accordions"
        insertBlankPanelMI.Size = New Size(120, 22)
        insertBlankPanelMI.Text = "Blank Panel"
        removeMI.Size = New Size(140, 22)
        removeMI.Text = "Remove"
        removeRowMI.Size = New Size(120, 22)
        removeRowMI.Text = "Row"
        removeColMI.Size = New Size(120, 22)
        removeColMI.Text = "Column"
        removeTabMI.Size = New Size(120, 22)
        removeTabMI.Text = "Tabs"
        removeAccordMI.Size = New Size(120, 22)
        removeAccordMI.Text = "Accordions"

        renameMI.Size = New Size(140, 22)
        renameMI.Text = "Rename..."

        ' insertAccordMI and removeAccordMI are listed here as top-level items and also appear
        ' below as children of insertMI and removeMI.
        layoutMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI, insertMI, insertAccordMI, removeMI, removeAccordMI, renameMI})
        subMenuItem.Add(insertMI, New ToolStripItem() {insertRowMI, insertColMI, insertTabMI, insertAccordMI, insertBlankPanelMI})
        ' insertRowMI is itself a key in the table, which gives a three-level path: Insert > Row >
        ' Above/Below. Pruning recurses through this level.
        subMenuItem.Add(insertRowMI, New ToolStripItem() {insertRowAboveMI, insertRowBelowMI})
        subMenuItem.Add(insertColMI, New ToolStripItem() {insertColLeftMI, insertColRightMI})
        subMenuItem.Add(removeMI, New ToolStripItem() {removeRowMI, removeColMI, removeTabMI, removeAccordMI})
    End Sub

    ''' <summary>
    ''' pageDirectiveMIGroup is not in miGroups. pageDirMI reaches the menu only as a child of
    ''' configureEditorMI.
    ''' </summary>
    Protected Overridable Sub SetPageDirectiveMIGroupItem()
        pageDirMI.Name = "pageDirMI"
        pageDirMI.Size = New Size(140, 22)
        pageDirMI.Text = "Page Directives..."

        pageDirectiveMIGroup.AddRange(New ToolStripMenuItem() {pageDirMI})
    End Sub

    ''' <summary>
    ''' Clear all MI groups
    ''' </summary>
    Private Sub ResetMIItem()
        ' Clearing Items detaches only the top level. Parents keep their old dropdown children
        ' until AddMenusToThisControl clears and refills them.
        Me.Items.Clear()

        ResetCutMIGroupItem()
        ResetMergeMIGroupItem()
        ResetAttributeMIGroupItem()
        ResetLayoutMIGroupItem()
        ResetConfigureMIGroupItem()
    End Sub

    Protected Overridable Sub AddMenusToThisControl()
        'Add the submenu items that are in the 'subMenuItem' hash
        'The parent is the key and all the submenu items are attached to the key as the value
        For Each groups As ArrayList In miGroups
            ' Empty groups add nothing, not even a separator. For example, if only the cut and
            ' layout groups have items, the strip shows Copy, Cut, Paste, Delete, one separator,
            ' then Merge Cells and the rest.
            If groups.Count > 0 Then
                AddSeparator()
                ' Every entry of a group must be a ToolStripMenuItem, or ToArray cannot build the
                ' typed array and throws.
                Me.Items.AddRange(DirectCast(groups.ToArray(GetType(ToolStripMenuItem)), ToolStripMenuItem()))
            End If
        Next
        Dim it As IDictionaryEnumerator = subMenuItem.GetEnumerator()
        While (it.MoveNext())
            Dim parentMI As ToolStripMenuItem = DirectCast(it.Key, ToolStripMenuItem)
            Dim subMI As ToolStripItem() = DirectCast(it.Value, ToolStripItem())
            ' Clearing first keeps repeated Resets from stacking duplicate children. Because the
            ' arrays hold the original items, this also undoes the last Reset's pruning and
            ' proforma copies.
            parentMI.DropDownItems.Clear()
            parentMI.DropDownItems.AddRange(subMI)
        End While

        'Enable all the parents which have childs enabled
        'if any child enabled then dont disable parent
        For Each it2 As ToolStripItem In Me.Items
            ' The exact type check skips separators and any subclass of ToolStripMenuItem. The
            ' enable correction runs before the removal pass, so parents it disables are then
            ' emptied consistently.
            If (it2.GetType() Is GetType(ToolStripMenuItem)) Then
                CorrectEnabledAndRemoveChilds(DirectCast(it2, ToolStripMenuItem))
                RemoveChildrenIfParentDisabled(DirectCast(it2, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works depth-first, so nested parents are settled before their own parent is judged. Example:
    ''' if all seven alignment items under alignMI are disabled, alignMI is disabled and emptied. If
    ''' only topAlignMI is enabled, alignMI stays as it is.
    ''' </summary>
    Private Sub CorrectEnabledAndRemoveChilds(ByVal parentMI As ToolStripMenuItem)
        Dim setParentEnabledToFalse As Boolean = True

        If (parentMI.DropDownItems.Count > 0) Then
            For Each it As ToolStripItem In parentMI.DropDownItems
                If (it.GetType() Is GetType(ToolStripMenuItem)) Then
                    CorrectEnabledAndRemoveChilds(DirectCast(it, ToolStripMenuItem))
                    ' Only ToolStripMenuItem children count. A parent whose dropdown holds only
                    ' separators or other item types is disabled.
                    If it.Enabled Then setParentEnabledToFalse = False
                End If
            Next
            If (setParentEnabledToFalse) Then
                ' This pass only ever sets Enabled to False. In this class only
                ' EnableDisableInsertRow sets a flag back to True, and only for the insert-row
                ' items. Other parents disabled here stay disabled on later Resets unless the
                ' Reset hooks re-enable them.
                parentMI.Enabled = False
                parentMI.DropDownItems.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Covers parents that a Reset hook disabled while a child was still enabled, which the
    ''' previous pass leaves alone. Returning after the clear stops recursion into that branch.
    ''' </summary>
    Private Sub RemoveChildrenIfParentDisabled(ByVal parentMI As ToolStripMenuItem)
        Dim setParentEnabledToFalse As Boolean = True

        If (parentMI.DropDownItems.Count > 0) Then
            If Not parentMI.Enabled Then
                parentMI.DropDownItems.Clear()
                Return
            End If

            For Each it As ToolStripItem In parentMI.DropDownItems
                If (it.GetType() Is GetType(ToolStripMenuItem)) Then
                    RemoveChildrenIfParentDisabled(DirectCast(it, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    Private Sub UpdateMIForProforma()
        ' The grid answers through cmd.ReturnObj. If that is left as Nothing, CBool gives False
        ' and the menu stays as built.
        Dim cmd As New DataGridCommand(CommandType.IsProforma, Nothing)
        _grid.RaiseSendCommand(cmd)
        Dim isProforma As Boolean = CBool(cmd.ReturnObj)

        If isProforma Then
            ' A snapshot is needed because Items is cleared before the entries are added back in
            ' their original order.
            Dim oldMIs As New ArrayList(Me.Items)
            Me.Items.Clear()
            For Each oldMI As ToolStripItem In oldMIs
                'build a new MI (that has no child, has no event handler) if the old one has no child
                If oldMI.GetType() Is GetType(ToolStripMenuItem) AndAlso _
                        DirectCast(oldMI, ToolStripMenuItem).DropDownItems.Count = 0 Then
                    ' The copy keeps the text, image and Enabled state but not the Name or any
                    ' grid handler, so clicking it only prompts for page recreation. The originals
                    ' stay in the groups and in subMenuItem, so the next Reset shows them again.
                    Dim newMI As New ToolStripMenuItem(oldMI.Text, oldMI.Image, AddressOf ShowRecreatePageMessage)
                    newMI.Enabled = oldMI.Enabled
                    Me.Items.Add(newMI)
                Else
                    'recursively replace the MI accordingly
                    UpdateMIForProforma(oldMI)
                    ' Separators and parent items are kept as-is in their place. Parents first
                    ' have their own leaves replaced one level down.
                    Me.Items.Add(oldMI)
                End If
            Next oldMI
        End If
    End Sub

    ''' <summary>
    ''' Applies the same leaf-replacement rule to one parent's dropdown and recurses into nested
    ''' parents. Separators and other item types return at once.
    ''' </summary>
    Private Sub UpdateMIForProforma(ByVal parentMI As ToolStripItem)
        If parentMI.GetType() IsNot GetType(ToolStripMenuItem) Then
            Return
        End If

        Dim parent As ToolStripMenuItem = DirectCast(parentMI, ToolStripMenuItem)

        If parent.DropDownItems.Count > 0 Then
            ' The cast picks the ArrayList(ICollection) constructor, so the children are copied
            ' before the dropdown is cleared.
            Dim oldMIs As New ArrayList(DirectCast(parent.DropDownItems, ICollection))
            parent.DropDownItems.Clear()
            For Each oldMI As ToolStripItem In oldMIs
                'build a new MI (that has no child, has no event handler) if the old one has no child
                If oldMI.GetType() Is GetType(ToolStripMenuItem) AndAlso _
                       DirectCast(oldMI, ToolStripMenuItem).DropDownItems.Count = 0 Then
                    Dim newMI As New ToolStripMenuItem(oldMI.Text, oldMI.Image, AddressOf ShowRecreatePageMessage)
                    newMI.Enabled = oldMI.Enabled
                    parent.DropDownItems.Add(newMI)
                Else
                    'recursively replace the MI accordingly
                    UpdateMIForProforma(oldMI)
                    parent.DropDownItems.Add(oldMI)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a separator only after at least one item, and never right after another separator. This
    ''' keeps the strip from opening with a separator or showing two in a row.
    ''' </summary>
    Protected Sub AddSeparator()
        If Me.Items.Count > 0 _
        AndAlso Me.Items.Item(Me.Items.Count - 1).GetType IsNot GetType(ToolStripSeparator) Then
            Me.Items.Add(New ToolStripSeparator())
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the grid is not yet on a form. It throws ArgumentException when the
    ''' named resource is missing.
    ''' </summary>
    Friend Shared Function LoadImageResource(ByVal imageName As String, ByVal grid As Grid) As Image
        Dim parentForm = grid.FindForm()
        If parentForm Is Nothing Then Return Nothing

        ' The resource is looked up in the assembly that defines the form's type, not this class's
        ' assembly. imageName must be the full manifest resource name in that assembly.
        Dim inputStream As IO.Stream = parentForm.GetType().Assembly.GetManifestResourceStream(imageName)
        If (IsNothing(inputStream)) Then
            Throw New System.ArgumentException("The specified resource does not exist: " + imageName)
        End If

        ' The stream is not closed here. Image.FromStream needs the stream to stay open for as
        ' long as the image is used.
        Return Image.FromStream(inputStream)
    End Function

    ''' <summary>
    ''' Cuts frame number index out of a horizontal strip of equal frames. Example: with size 16x16
    ''' and index 3, the source rectangle starts at x = 48 and is 16 wide, and it is drawn at 0,0 on
    ''' a new 16x16 bitmap.
    ''' </summary>
    Private Function GetSubImage(ByVal images As Image, ByVal index As Integer, ByVal size As Size) As Image
        Dim bigImage As Image = New Bitmap(size.Width, size.Height)
        Dim g As Graphics = Graphics.FromImage(bigImage)
        g.DrawImage(images, 0, 0, New Rectangle(New Point(index * size.Width, 0), size), GraphicsUnit.Pixel)
        ' The Graphics is released here. The caller owns the returned bitmap.
        g.Dispose()
        Return bigImage
    End Function

    ''' <summary>
    ''' Click target for every leaf copy made in proforma mode. It sends the grid a
    ''' PromptRecreatePage command instead of the item's usual action.
    ''' </summary>
    Private Sub ShowRecreatePageMessage(ByVal sender As Object, ByVal e As EventArgs)
        _grid.RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
    End Sub

    'If there's rows in the detail section of an open finish table, disable Row/RowAbove/RowBelow MI
    Public Sub EnableDisableInsertRow()
        ' Only the open-finish layouts disable the items. A detail row in any other layout enables
        ' all three items, and any other section enables all three.
        Dim rowIndex As Integer = _grid.GetSelectedRowIndex()
        ' Rows is indexed directly, so GetSelectedRowIndex must return a valid row index; no range
        ' check is made.
        Dim row As GridRow = _grid.Rows(rowIndex)
        Dim rowSection As RowSectionType = _grid.GetRowSection(row)
        Dim rowsInSection As ArrayList = _grid.GetRowsInSection(rowSection)

        'if the row is in the detail section and there is at least 1 row, disable insert row before/after
        If rowSection = RowSectionType.Detail AndAlso rowsInSection.Count > 0 Then
            ' AU-10134: Cannot insert row in Openfinish Table detail section
            ' In openfinish table, cell can contains only one component. And Data control occupy 2 cell of the default table.
            If (_grid.LayoutManager.DataLayout.Type = LayoutType.OpenFinishMaxHorizTableLayout OrElse _
                            _grid.LayoutManager.DataLayout.Type = LayoutType.OpenFinishMinHorizTableLayout) Then
                ' Example: in an open-finish detail row, insertRowMI is disabled here. On the next
                ' Reset, insertMI stays enabled while insertColMI or another child is enabled, and
                ' RemoveChildrenIfParentDisabled empties insertRowMI so Above and Below do not
                ' show. Reset's pruning sees these flags only if this method runs before it.
                insertRowAboveMI.Enabled = False
                insertRowBelowMI.Enabled = False
                insertRowMI.Enabled = False
            Else
                insertRowAboveMI.Enabled = True
                insertRowBelowMI.Enabled = True
                insertRowMI.Enabled = True
            End If
        Else
            insertRowAboveMI.Enabled = True
            insertRowBelowMI.Enabled = True
            insertRowMI.Enabled = True
        End If
    End Sub
End Class
