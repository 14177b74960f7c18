' Provides the designer panel for binding a "Use" tag, where the user picks a control type and
' sets that type's options. The constructor fills the type list and the table list, restores saved
' passthrough settings, and then shows the property panel for the current type. _type holds the
' chosen type; it is set from the compositor's "Type" attribute and updated when the combo
' selection changes, and every panel layout branches on it. SaveBindings writes the choices back
' into ComponentDef. When the type has changed, ChangeCompositorType first replaces the compositor
' with a copy that carries the new type and drops its self event bindings.
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils

Namespace DesignerUI
Partial Friend Class UseBinder
    Inherits TagBinderBase

    Private _type As String

    ''' <summary>
    ''' Vertical offsets for pnlUseContent: 24 leaves room for the type selector above it, and 0
    ''' moves the content up to cover the selector once it is hidden.
    ''' </summary>
    Private Const PANEL_X As Integer = 0
    Private Const PANEL_TYPESHOWING_Y As Integer = 24
    Private Const PANEL_TYPEHIDDEN_Y As Integer = 0

    ''' <summary>
    ''' Each item's value is what gets stored and compared with _type. Two items have display text
    ''' that differs from their value ("Range Filter" and "RangeFilter"), so code that searches by
    ''' text and code that searches by value find different strings.
    ''' </summary>
    Private _listItemAny As Object = New ListItem("Any")
    Private _listItemButton As Object = New ListItem("Button")
    Private _listItemFooter As Object = New ListItem("Footer")
    Private _listItemHeader As Object = New ListItem("Header")
    Private _listItemMenu As Object = New ListItem("Menu")
    Private _listItemPagination As Object = New ListItem("Pagination")
    Private _listItemRangeFilter As Object = New ListItem("Range Filter", "RangeFilter")
    Private _listItemSearch As Object = New ListItem("Search")
    Private _listItemUserControl As Object = New ListItem("User Control", "UserControl")

    ''' <summary>
    ''' Keys of passthrough settings on the compositor. HIGHLIGHTSETTINGS is Friend, so other
    ''' classes can read the same key.
    ''' </summary>
    Private Const PASSTHROUGH_INTERNALUSE_TABLECONTROL As String = "InternalUse:TableControl"
    Friend Const PASSTHROUGH_HIGHLIGHTSETTINGS As String = "HiliteSettings"
    Private Const PASSTHROUGH_CURRENTPAGE_CONSUMERS As String = "CurrentPage-Consumers"
    Private Const PASSTHROUGH_FIRSTPAGE_CONSUMERS As String = "FirstPage-Consumers"
    Private Const PASSTHROUGH_LASTPAGE_CONSUMERS As String = "LastPage-Consumers"
    Private Const PASSTHROUGH_NEXTPAGE_CONSUMERS As String = "NextPage-Consumers"
    Private Const PASSTHROUGH_PAGESIZE_CONSUMERS As String = "PageSize-Consumers"
    Private Const PASSTHROUGH_PREVIOUSPAGE_CONSUMERS As String = "PreviousPage-Consumers"
    Private Const PASSTHROUGH_TOTALITEMS_CONSUMERS As String = "TotalItems-Consumers"
    Private Const PASSTHROUGH_TOTALPAGES_CONSUMERS As String = "TotalPages-Consumers"
    Private Const PASSTHROUGH_LASTITEM_CONSUMERS As String = "LastItem-Consumers"
    Private Const PASSTHROUGH_FIRSTITEM_CONSUMERS As String = "FirstItem-Consumers"

    Private Const CURRENT_PAGE As String = "CurrentPage"

    ''' <summary>
    ''' Holds the label built for option-less types, so HidePropertyPanels can remove and dispose
    ''' it. Only one exists at a time, because ShowPropertyPanelForCurrentType always hides first.
    ''' </summary>
    Private _nopropsLabel As System.Windows.Forms.Label

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
        ' The base class gets the node's own tag type, unless the tag is "Use" in any letter case.
        ' In that case the tag's type parameter is converted into a compositor type.
        MyBase.New(node, cbf, CStr(IIf(StringUtils.InvariantLCase(node.TagType) <> StringUtils.InvariantLCase("Use"), node.TagType, BinderUtils.ConvertUseTypeToCompositorType(CStr(node.TypeParam)))))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Put back the property settings from the definition.
        _type = CurrentCompositor.GetAttribute("Type", Nothing)

        Bindings = ComponentDef

        ' The order matters here. The table combo must be filled before RestorePropertySettings
        ' selects an entry in it by text, and the panel layout depends on the _type that the
        ' earlier steps settle.
        PopulateTypeList()
        FindTableControls(cmbTableCompositor)
        RestorePropertySettings()
        ShowPropertyPanelForCurrentType()

        ' Layout is taken from the node's file parameter only when the attribute is empty. This
        ' happens after RestorePropertySettings has already read it for a menu.
        If GetAttribute("Layout") = "" And node.FileParam <> "" Then
            SetAttribute("Layout", node.FileParam)
        End If
    End Sub

    Private Property Bindings() As Cdf.ComponentDefinition

    Private Sub RestorePropertySettings()
        Select Case _type
            Case "Menu"
                PopulateMenuItemList()
                BinderUtils.SetSelectedItemValue(cmbMenuHighlightSetting, GetPassthrough(PASSTHROUGH_HIGHLIGHTSETTINGS), False)
            Case "Button"
            Case "Pagination", "RangeFilter", "Search"
                ' FindStringExact returns -1 when no entry matches the saved text, and that clears
                ' the selection rather than failing.
                cmbTableCompositor.SelectedIndex = cmbTableCompositor.FindStringExact( _
                    GetPassthrough(PASSTHROUGH_INTERNALUSE_TABLECONTROL))
        End Select
    End Sub

    Private Sub PopulateMenuItemList()
        cmbMenuHighlightSetting.Items.Clear()

        Dim layoutFileRelPath As String = GetAttribute("Layout")
        If IsNothing(layoutFileRelPath) Then
            layoutFileRelPath = ""
        End If

        ' There are two possible menu properties files. Follow the path of the most likely one first.
        layoutFileRelPath = layoutFileRelPath.Replace(".html", ".xml").Replace(".ascx", ".xml").Replace(".aspx", ".xml")
        ' For example, the layout "menus/Top.html" is looked up as "menus/Top.xml" under the
        ' binder's layout path. Replace acts on the whole string, not only its extension.
        Dim menuPropFileFullPath As String = FileUtils.GetFullPathFromRelativePath(Binder.FullLayoutPath, layoutFileRelPath)
        Dim menuPropFileInfo As New IO.FileInfo(menuPropFileFullPath)

        Dim menuCdfObj As Cdf.ComponentDefinition
        If menuPropFileInfo.Exists Then
            menuCdfObj = New Cdf.ComponentDefinition(menuPropFileFullPath)
        Else
            ' The fallback takes the file parameter of the tree node currently selected in the
            ' binder, and it converts only ".html" names.
            layoutFileRelPath = GetLayoutPathFromGenTag()
            Dim altMenuPropFileFullPath As String = ""
            If Not layoutFileRelPath Is Nothing Then
                layoutFileRelPath = layoutFileRelPath.Replace(".html", ".xml")
                altMenuPropFileFullPath = FileUtils.GetFullPathFromRelativePath(Binder.FullLayoutPath, layoutFileRelPath)
                menuPropFileInfo = New IO.FileInfo(altMenuPropFileFullPath)
            End If
            ' The check on the alternate path stops a missing node path from being read. In that
            ' case menuPropFileInfo still refers to the first file.
            If menuPropFileInfo.Exists AndAlso altMenuPropFileFullPath <> "" Then
                menuCdfObj = New Cdf.ComponentDefinition(altMenuPropFileFullPath)
                ' The Layout attribute is switched to the path that was found, so the next lookup
                ' succeeds on the first try.
                SetAttribute("Layout", layoutFileRelPath)
            Else
                ' A single path is reported when there was no alternate path or it equals the
                ' first one. Otherwise both paths are reported.
                If menuPropFileFullPath = altMenuPropFileFullPath OrElse altMenuPropFileFullPath = "" Then
                    MessageBox.Show("This menu properties file cannot be found: " + menuPropFileFullPath + ". " + _
                           "Please make sure the menu properties are correct and that the menu properties file exists.", _
                           "Menu Binding File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("These possible menu properties files cannot be found: " + menuPropFileFullPath + _
                           " and " + altMenuPropFileFullPath + ". " + _
                           "Please make sure the menu properties are correct and that the menu properties file exists.", _
                           "Menu Binding File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                ' When neither file is found, the highlight list stays empty.
                Exit Sub
            End If
        End If

        If Not menuCdfObj Is Nothing Then
            Dim attrGroup As Cdf.ComponentAttributeGroup
            ' Only "Button" groups are listed, and those whose Name ends in "Hilited" are skipped.
            ' Given groups "Home" and "HomeHilited", only "Home" is added. It shows its
            ' "Button-Text" property and has the group name as its value.
            For Each attrGroup In menuCdfObj.GetAttributeGroups.Values
                If CStr(attrGroup.GetAttribute("Type", Nothing)) = "Button" Then
                    If Not attrGroup.GetAttribute("Name", Nothing).EndsWith("Hilited") Then
                        Dim t As New ListItem( _
                            attrGroup.GetPropertyString("Button-Text", False, Nothing), _
                            attrGroup.GetAttribute("Name", Nothing))
                        cmbMenuHighlightSetting.Items.Add(t)
                    End If
                End If
            Next
        End If
    End Sub

    Private Function GetLayoutPathFromGenTag() As String
        Dim selectedNode As BinderTreeNode = CType(Binder.treeBinderMain.SelectedNode, BinderTreeNode)
        ' The assertion is checked only in debug builds. In other builds a missing selection fails
        ' on the next line.
        Debug.Assert(Not selectedNode Is Nothing)
        Return selectedNode.FileParam
    End Function

    Private Sub PopulateTypeList()
        cmbType.Items.Add(_listItemAny)
        cmbType.Items.Add(_listItemButton)
        cmbType.Items.Add(_listItemFooter)
        cmbType.Items.Add(_listItemHeader)
        cmbType.Items.Add(_listItemMenu)
        cmbType.Items.Add(_listItemPagination)
        cmbType.Items.Add(_listItemRangeFilter)
        cmbType.Items.Add(_listItemSearch)
        cmbType.Items.Add(_listItemUserControl)

        ' A saved type selects its matching entry by value. With no type, the entry selected is
        ' found by its display text "Any".
        If _type <> "" Then
            BinderUtils.SetSelectedItemValue(cmbType, _type, False)
        Else
            cmbType.SelectedIndex = cmbType.FindStringExact(_listItemAny.text)
        End If

        ' The selector stays visible when no type is saved or the tag asks for "Any", so the user
        ' can still choose. Otherwise the content panel covers it.
        If _type = "" OrElse Node.TypeParam = "Any" Then
            ShowTypeSelector()
        Else
            HideTypeSelector()
        End If
    End Sub
    Private Sub ShowTypeSelector()
        pnlUseContent.Location = New System.Drawing.Point(PANEL_X, PANEL_TYPESHOWING_Y)
    End Sub
    Private Sub HideTypeSelector()
        pnlUseContent.Location = New System.Drawing.Point(PANEL_X, PANEL_TYPEHIDDEN_Y)
    End Sub

    Private Sub cmbType_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbType.SelectedValueChanged
        Me._type = BinderUtils.GetSelectedItemValue(cmbType)
        ' Created is false while the constructor runs, where RestorePropertySettings loads the
        ' menu list itself. The Count check avoids reloading the list, and showing its not-found
        ' messages again, each time the user returns to "Menu".
        If _type = "Menu" AndAlso Me.Created AndAlso cmbMenuHighlightSetting.Items.Count = 0 Then
            PopulateMenuItemList()
        End If
        ShowPropertyPanelForCurrentType()
    End Sub

    ''' <summary>
    ''' Heights are worked out from the bottom of the visible panel. For example, pnlTable at Top 40
    ''' with Height 30 gives pnlUseContent 75; with pnlUseContent at Top 24 the control's height is
    ''' 24 + 75 + 5 = 104. "Any" and unknown types match no case, so they only hide panels and leave
    ''' the heights as they were.
    ''' </summary>
    Private Sub ShowPropertyPanelForCurrentType()
        Dim BOTTOM_PADDING As Integer = 5
        HidePropertyPanels()
        Select Case _type
            Case "Button"
                ButtonPropertiesPanel1.Visible = True
                pnlUseContent.Height = ButtonPropertiesPanel1.Top + ButtonPropertiesPanel1.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
            Case "Menu"
                gbxProperties.Visible = True
                pnlMenuHighlightSettings.Visible = True
                pnlUseContent.Height = pnlMenuHighlightSettings.Top + pnlMenuHighlightSettings.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
            Case "Pagination"
                gbxProperties.Visible = True
                pnlTable.Visible = True
                lblTableLabel.Text = "&Table to paginate:"
                ttpTableSettings.InfoText = "Select the Table compositor this control should paginate."
                pnlUseContent.Height = pnlTable.Top + pnlTable.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
            Case "RangeFilter"
                gbxProperties.Visible = True
                pnlTable.Visible = True
                lblTableLabel.Text = "&Table to filter:"
                ttpTableSettings.InfoText = "Select the Table compositor this control should filter."
                pnlUseContent.Height = pnlTable.Top + pnlTable.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
            Case "Search"
                gbxProperties.Visible = True
                lblTableLabel.Text = "&Table to search:"
                pnlTable.Visible = True
                ttpTableSettings.InfoText = "Select the Table compositor this control should search."
                pnlUseContent.Height = pnlTable.Top + pnlTable.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
            ' A new label is built on each call. The old one was already disposed by
            ' HidePropertyPanels.
            Case "Header", "Footer", "UserControl"
                gbxProperties.Visible = False
                Dim nopropsLabel As New System.Windows.Forms.Label
                nopropsLabel.AutoSize = True
                nopropsLabel.TextAlign = ContentAlignment.MiddleLeft
                nopropsLabel.Location = New System.Drawing.Point(16, PANEL_TYPESHOWING_Y)
                nopropsLabel.Text = "There are no options for " + Node.Text + "."
                pnlUseContent.Controls.Add(nopropsLabel)
                _nopropsLabel = nopropsLabel
                pnlUseContent.Height = nopropsLabel.Top + nopropsLabel.Height + BOTTOM_PADDING
                Me.Height = pnlUseContent.Top + pnlUseContent.Height + BOTTOM_PADDING
        End Select
    End Sub
    Private Sub HidePropertyPanels()
        gbxProperties.Visible = False
        ButtonPropertiesPanel1.Visible = False
        pnlMenuHighlightSettings.Visible = False
        pnlTable.Visible = False
        If Not _nopropsLabel Is Nothing Then
            pnlUseContent.Controls.Remove(_nopropsLabel)
            _nopropsLabel.Dispose()
            _nopropsLabel = Nothing
        End If
    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As DeviceSizeEnum)
        ' The compositor is replaced before the passthroughs are written, so the settings below
        ' land on the compositor with the new type.
        If BinderUtils.GetSelectedItemValue(cmbType) <> GetAttribute("Type") Then
            ChangeCompositorType(CurrentCompositorName, BinderUtils.GetSelectedItemValue(cmbType))
        End If
        Select Case BinderUtils.GetSelectedItemValue(cmbType)
            Case "Pagination", "DatePagination", "Search", "RangeFilter"
                SetPassthrough(PASSTHROUGH_INTERNALUSE_TABLECONTROL, BinderUtils.GetSelectedItemValue(cmbTableCompositor), True)
                ' Labels and events are hooked to a table only when one is selected. The
                ' passthrough is written either way.
                If Not BinderUtils.GetSelectedItemValue(cmbTableCompositor) Is Nothing Then
                    PanelBinder.HookupPaginationLabels(BinderUtils.GetSelectedItemValue(cmbTableCompositor), CurrentCompositorName, ComponentDef, False)
                    PanelBinder.BindEvents(CurrentCompositorName, "Pagination", BinderUtils.GetSelectedItemValue(cmbTableCompositor), "Table", False, ComponentDef)
                End If
            Case "Menu"
                SetPassthrough(PASSTHROUGH_HIGHLIGHTSETTINGS, BinderUtils.GetSelectedItemValue(cmbMenuHighlightSetting), True)
            Case "Button"
                ButtonPropertiesPanel1.SaveBindings()
                ' Invalid button data only moves focus to the panel. Saving still continues into
                ' the base class.
                If Not ButtonPropertiesPanel1.IsDataValid Then
                    ButtonPropertiesPanel1.Focus()
                End If
        End Select

        ' The base save runs last, after every type-specific setting is in place.
        MyBase.SaveBindings(deviceSize)
    End Sub

    ''' <summary>
    ''' Rebuilds the compositor under the same name. Only its attributes are copied, with "Type"
    ''' replaced by newType. A name that does not exist leaves everything unchanged.
    ''' </summary>
    Private Sub ChangeCompositorType(ByVal compName As String, ByVal newType As String)
        ' In some cases, when the type changes for a compositor,
        ' we need to delete and re-add the compositor definition.
        ' That is, whenever we change the type of a compositor,
        ' we are effectively deleting it and adding a new one.

        Dim newCA As New ComponentAttributeGroup(Nothing)

        If Not ComponentDef.IsCompositorExisting(compName) Then
            Exit Sub
        End If

        ' Copy existing tag's attributes to new tag's attributes.
        ' Change the type attribute if necessary.
        Dim attrs As IDictionary = ComponentDef.GetCompositor(compName, False).GetAttributes
        Dim attr As DictionaryEntry
        For Each attr In attrs
            If attr.Key = "Type" Then
                newCA.CreateOrUpdateAttribute("Type", newType)
            Else
                newCA.CreateOrUpdateAttribute(attr.Key, attr.Value)
            End If
        Next


        ' Remove/delete the old compositor. We'll create a new one below.
        Dim srcList As ArrayList = ComponentDef.GetEventBindingsForSelf()
        ' Self event bindings are replaced by this list, which keeps every one that does not name
        ' the compositor (alone or with a '.' member, ignoring case).
        Dim list As New ArrayList
        Dim source As ComponentDefinitionTypes.ProducerConsumerPair
        For Each source In srcList
            ' Adding "." to both sides makes the match cover the whole name. With compName
            ' "Pager1", "Pager1.Click" becomes "PAGER1.CLICK." and is dropped, while
            ' "Pager10.Click" gives "PAGER10.CLICK.", which does not start with "PAGER1." and is
            ' kept.
            If Not (StringUtils.InvariantUCase(source.Producer & ".").StartsWith(StringUtils.InvariantUCase(compName & ".")) OrElse StringUtils.InvariantUCase(source.Consumer & ".").StartsWith(StringUtils.InvariantUCase(compName & "."))) Then
                list.Add(source)
            End If
        Next source
        ' The filtered bindings are stored before the old compositor is removed. The copy is then
        ' added back under the same name.
        ComponentDef.setEventBindingsInSelf(list)
        ComponentDef.RemoveCompositor(compName, False)
        ComponentDef.AddCompositor(compName, newCA)
    End Sub
End Class
End Namespace
