Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer

    ''' <summary>
    ''' What a drop onto the layout grid changes besides the HTML it inserts: the names of the
    ''' dropped tree object are reserved in the block editor's master dictionary, and each tag of
    ''' its prototype with a name gets its component in the page's component definition (CBF),
    ''' inside the panel the drop went into.
    ''' </summary>
    Friend Class BlockEditorUpdate

        Private _curTreeObject As DragNDropObject
        Private _masterDict As Hashtable
        Private _panelProtoType As PanelControl
        Private _panelName As String

        Friend Sub New(ByVal treeObject As DragNDropObject, ByVal masterDict As Hashtable, ByVal panelProtoType As PanelControl, ByVal panelName As String)
            _curTreeObject = treeObject
            _masterDict = masterDict
            _panelProtoType = panelProtoType
            _panelName = panelName
        End Sub

        ''' <summary>The dropped tree object whose prototype the drop inserts.</summary>
        Friend ReadOnly Property CurTreeObject() As DragNDropObject
            Get
                Return _curTreeObject
            End Get
        End Property

        ''' <summary>
        ''' Adds the components of the dropped object to the CBF. asp: controls and the GEN text,
        ''' literal, label, text box and order sort tags take the block editor's own rules
        ''' (BlockEditor.InsertComponent); every other named GEN tag becomes a component of the type
        ''' its tag names (GEN:FIELDVALUE a FieldValue, GEN:IMAGEBUTTON an ImageButton...), on the
        ''' object's table and field (a field label also with its text). A name the CBF already holds is left as it is. A blank panel
        ''' dropped into a blank panel header also gets its blank layout.
        ''' </summary>
        Friend Sub AddCtrlToCBF(ByVal insideItemTemplate As Boolean, ByVal sectionType As RowSectionType)
            If _curTreeObject Is Nothing OrElse _curTreeObject.GetGenTagPrototype Is Nothing Then Return
            Dim cdf As ComponentDefinition = MainForm.Instance.CurrentStateManager.CDF
            Dim page As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage

            ' The blank panel takes its unique name first, so its components and HTML carry it.
            If sectionType = RowSectionType.BlankPanelHeader AndAlso TypeOf _curTreeObject Is PanelsTreeObject Then
                AddBlankPanelLayout(CType(_curTreeObject, PanelsTreeObject), page.blockEditor.CurrentDataLayout, _panelName)
            End If

            Dim tags As New List(Of Parser.Tag)
            For Each prototype As String In _curTreeObject.GetGenTagPrototype
                If String.IsNullOrEmpty(prototype) Then Continue For
                Dim aspx As New Parser.ASPXParser()
                aspx.Parse(prototype)
                For Each tag As Parser.Tag In aspx.GetRoot().ChildTags
                    If tag.HasIdentifier Then tags.Add(tag)
                Next
            Next
            If tags.Count = 0 Then Return

            For Each tag As Parser.Tag In tags
                PageUtils.AddToCustomNames(tag.Identifier, _masterDict)
            Next

            BlockEditor.InsertComponent(tags.ToArray(), insideItemTemplate)

            ' As in the field and filter tabs, the components sit in the control hosting the node
            ' selected in the page object tree; without a selection, in the current panel.
            Dim insideControl As String = _panelName
            If page.pageObjectTree.SelectedNode IsNot Nothing Then
                insideControl = page.GetInsideControlFromParent(page.pageObjectTree.SelectedNode.Text)
            End If

            For Each tag As Parser.Tag In tags
                If cdf.IsCompositorExisting(tag.Identifier) Then Continue For
                If Not String.Equals(tag.Prefix, "GEN", StringComparison.InvariantCultureIgnoreCase) Then Continue For
                Dim componentType As Generated.ComponentType
                If Not [Enum].TryParse(tag.LocalName, True, componentType) Then Continue For

                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, componentType.ToString())
                ' A page or grand total takes its type and scope (the tag's) as PanelBinder.BindFieldStatistic writes them; it is no filter.
                If componentType = Generated.ComponentType.FieldStatistic Then
                    attrGroup.CreateOrUpdateAttribute("FieldStatisticType", "Sum")
                    attrGroup.CreateOrUpdateAttribute("FieldStatisticScope", tag.GetAttribute("Scope"))
                End If
                If Not String.IsNullOrEmpty(insideControl) Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", insideControl)
                End If
                If Not String.IsNullOrEmpty(_curTreeObject.TableName) Then
                    attrGroup.TableName = _curTreeObject.TableName
                End If
                If Not String.IsNullOrEmpty(_curTreeObject.FieldName) Then
                    attrGroup.FieldName = _curTreeObject.FieldName
                End If
                ' A field label also takes its table, field and text where its binders read them (the
                ' passthroughs PanelBinder.BindFieldLabel writes for a label).
                If componentType = Generated.ComponentType.FieldLabel AndAlso Not String.IsNullOrEmpty(_curTreeObject.TableName) Then
                    Dim column As ColumnDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(_curTreeObject.TableName).GetColumnByAnyName(_curTreeObject.FieldName)
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:Table", column.TableDef.TableName)
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:Field", column.UniqueName)
                    attrGroup.CreateOrUpdatePassthroughAttribute("Text", PanelBinder.GetDisplayName(column, Nothing))
                End If
                ' A column filter is shown in the style its tree object gives it (a range's From and To text boxes).
                If componentType = Generated.ComponentType.FieldFilter AndAlso TypeOf _curTreeObject Is AboveColumnFiltersTreeObject Then
                    attrGroup.CreateOrUpdateAttribute("FieldDisplayStyle", CType(_curTreeObject, AboveColumnFiltersTreeObject).FilterStyle)
                End If
                ' Its Selected filters is the check box it is served as, whose property sheet offers the Selection binder (Control type).
                If componentType = Generated.ComponentType.Selection AndAlso TypeOf _curTreeObject Is AboveColumnFiltersTreeObject Then attrGroup.CreateOrUpdateAttribute("FieldValueStyle", "CheckBox")
                attrGroup.InsideItemTemplate = insideItemTemplate
                Dim internalTreatAs As String = BlockEditor.GetInternalTreatAs(insideItemTemplate, tag.Name)
                If internalTreatAs <> "" AndAlso componentType <> Generated.ComponentType.FieldStatistic Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
                End If
                cdf.AddCompositor(tag.Identifier, attrGroup)
            Next
        End Sub

        ''' <summary>
        ''' Adds a blank panel to a layout: the dropped panel takes a name not yet used on the page
        ''' (so its prototype carries it), and its blank layout goes into the page object tree under
        ''' the selected node, held by the given panel or by the control hosting that node.
        ''' </summary>
        Friend Shared Sub AddBlankPanelLayout(ByVal panelTree As PanelsTreeObject, ByVal currentLayout As DataLayout, ByVal panelName As String)
            Dim page As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage
            Dim masterDict As Hashtable = page.blockEditor.MasterDict
            Dim blankName As String = PageUtils.GetUniqueCustomName(1, panelTree.Name, masterDict)
            PageUtils.AddToCustomNames(blankName, masterDict)
            panelTree.Name = blankName

            Dim parentNode As System.Windows.Forms.TreeNode = page.pageObjectTree.SelectedNode
            Dim blankLayout As DataLayout = New BlankPanelLayout(currentLayout, page.blockEditor.DeviceSize()).GetPrototype()
            blankLayout.Name = blankName
            If Not String.IsNullOrEmpty(panelName) Then
                blankLayout.PanelControlName = panelName
            ElseIf parentNode IsNot Nothing Then
                blankLayout.PanelControlName = page.GetInsideControlFromParent(parentNode.Text)
            End If
            DesignAndPreviewPage.InsertNewNodeToTree(parentNode, currentLayout, New DataLayout() {blankLayout}, blankName)
        End Sub

        ''' <summary>
        ''' Registers a map dropped from the map tab: an asp:literal whose value is the map formula,
        ''' applied when the page initializes, in the control hosting the selected node.
        ''' </summary>
        Friend Shared Sub AddGoogleMapToCBF(ByVal name As String, ByVal formula As String, ByVal insideItemTemplate As Boolean)
            Dim page As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage
            PageUtils.AddToCustomNames(name, page.blockEditor.MasterDict)

            Dim attrGroup As New ComponentAttributeGroup(name, "Literal")
            Dim insideControl As String = page.blockEditor.CurrentPanelName
            If page.pageObjectTree.SelectedNode IsNot Nothing Then
                insideControl = page.GetInsideControlFromParent(page.pageObjectTree.SelectedNode.Text)
            End If
            If Not String.IsNullOrEmpty(insideControl) Then
                attrGroup.CreateOrUpdateAttribute("InsideControl", insideControl)
            End If
            attrGroup.InsideItemTemplate = insideItemTemplate
            attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:InitializeFormula", formula)
            attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyInitializeFormula", "True")
            Dim internalTreatAs As String = BlockEditor.GetInternalTreatAs(insideItemTemplate, "asp:literal")
            If internalTreatAs <> "" Then
                attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
            End If
            MainForm.Instance.CurrentStateManager.CDF.AddCompositor(name, attrGroup)
        End Sub

        ''' <summary>
        ''' The filter a field of the table would get in the panel, by the rules of the configure
        ''' wizard: the panel's FieldFilterType option (under filterOptionPath/Filters), text boxes
        ''' for dates and ranges, list boxes only with the multi-select feature, quick selectors
        ''' where the column takes one. Names are found free in the master dictionary but not
        ''' reserved.
        ''' </summary>
        Friend Shared Function GenerateFilterControl(ByVal filterObj As FilterObject, ByVal panel As PanelControl, ByVal tableDef As XmlTableDefinition, ByVal filterOptionPath As String) As FilterControl
            If filterObj Is Nothing OrElse tableDef Is Nothing Then Return Nothing
            Dim blockEditor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim lookup As Hashtable = blockEditor.MasterDict
            Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(filterObj.FieldName)

            Dim filter As New FilterControl()
            filter.FieldName = filterObj.FieldName
            filter.TableName = filterObj.TableName
            filter.ParentName = panel.Name
            filter.Format = filterObj.FormatType
            filter.FilterLabel = PageUtils.GetUniqueCustomName(1, BaseClasses.Data.BaseColumn.GetVbName(filterObj.FieldName & "Label"), lookup)
            filter.Name = PageUtils.GetUniqueCustomName(1, BaseClasses.Data.BaseColumn.GetVbName(filterObj.FieldName & "Filter"), lookup)
            filter.FilterType = "FieldFilter"
            filter.FilterStyle = "DropDownList"
            Dim optionStyle As String = AppInfoSettings.Current.GetPageOptionValue("FieldFilterType", filterOptionPath & "/Filters", Cdf.Constants.DeviceSizeEnum.Large)
            If Not IsNothing(optionStyle) Then
                filter.FilterStyle = optionStyle
            End If
            If columnDef IsNot Nothing AndAlso AppWizardUtils.isDate(columnDef.Type) AndAlso Not BaseClasses.Data.DataTypes.IsDbTypeTime(columnDef.DatabaseType) Then
                filter.FilterStyle = "TextBox"
                filter.FilterType = "DateFilter"
            End If

            Select Case filter.FilterStyle
                Case "Dropdown list"
                    filter.FilterStyle = "DropDownList"
                Case "Multi-select list box", "Single-select list box"
                    If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiSelectListBoxFilter) Then
                        filter.ListBoxMode = If(filter.FilterStyle = "Multi-select list box", "Multiple", "Single")
                        filter.FilterStyle = "ListBox"
                    Else
                        filter.FilterStyle = "DropDownList"
                    End If
            End Select

            If columnDef IsNot Nothing AndAlso AppWizardUtils.CanHaveRangeFilter(tableDef, columnDef) Then
                filter.IsRangeFilter = True
                filter.FilterStyle = "TextBox"
            End If
            If columnDef IsNot Nothing AndAlso AppWizardUtils.ShouldGenerateQuickSelector(columnDef, panel.DeviceSizeEnum, blockEditor.SchemaManager) Then
                filter.FilterStyle = "QuickSelector"
                filter.ListBoxMode = "Single"
            End If
            Return filter
        End Function

    End Class

End Namespace
