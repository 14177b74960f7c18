' Part of a user control that drives a tree-based code browser: it reads child elements of item
' XML nodes, looks up controls in the component definition, moves the tree's magnification level
' in and out from double-clicks and keys, and fills an embedded web browser with help pages.
' Navigation and display both work from TreeView1.SelectedNode and from Telescope.Settings, which
' holds the selection type, its text and the magnification depth. The browser-filling methods
' share the fields codeTelescopeApplicationFolder and totalPathToXMLfile. Only
' PopulateBrowserControlForTablesViewQueries assigns the folder, so the properties, events and
' overrides lookups rely on it being set first.
Option Explicit On

Imports GalvaVik.Designer
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DesignerUI
Partial Class codeTelescopeUserControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Scans only the direct children of item and returns the inner text of the first one named
    ''' exactly "depth" (case-sensitive). With no children or no match, control falls off the end,
    ''' so the String result is Nothing.
    ''' </summary>
    Private Function GetDepthContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("depth")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Returns the child list of the first direct "items" child, which can be an empty list. It
    ''' returns Nothing only when item has no children or has no "items" element. GetItemsListInItem
    ''' differs because it also returns Nothing for an empty "items".
    ''' </summary>
    Private Function GetChildItemsInItem(ByVal item As Xml.XmlNode) As Xml.XmlNodeList
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("items")) Then

                    Return node.ChildNodes
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Same first-match scan as the other getters, for the "heading" element; a miss yields
    ''' Nothing.
    ''' </summary>
    Private Function GetHeadingContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("heading")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Looks up the "levels" element; a missing element yields Nothing rather than an empty string.
    ''' </summary>
    Private Function GetLevelContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("levels")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Looks up the "parent" element; a missing element yields Nothing.
    ''' </summary>
    Private Function GetParentContentsInItem(ByVal item As Xml.XmlNode) As String

        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("parent")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Looks up the "type" element; a missing element yields Nothing.
    ''' </summary>
    Private Function GetTypeContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("type")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Unlike the getters above, a miss returns "" rather than Nothing. The browser-filling methods
    ''' call ToUpper on this result directly, and that only works because the value is never
    ''' Nothing.
    ''' </summary>
    Private Function GetNameContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("name")) Then
                    Return node.InnerText
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the "mode" element, returning "" when it is absent.
    ''' </summary>
    Private Function GetModeContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("mode")) Then
                    Return node.InnerText
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the "occurs" element, returning "" when it is absent.
    ''' </summary>
    Private Function GetOccursContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("occurs")) Then
                    Return node.InnerText
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the "url" element, returning "" when it is absent. Callers pass the result straight
    ''' to Telescope.ShowDescription.
    ''' </summary>
    Private Function GetURLContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("url")) Then
                    Return node.InnerText
                End If
            Next

        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the "source" element; a miss falls through to Nothing.
    ''' </summary>
    Private Function GetSourceContentsInItem(ByVal item As Xml.XmlNode) As String
        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("source")) Then
                    Return node.InnerText
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Finds the first "items" child and returns its children, but maps an "items" element with no
    ''' children to Nothing. Callers can therefore test for Nothing instead of checking Count.
    ''' Absence of "items" also yields Nothing.
    ''' </summary>
    Private Function GetItemsListInItem(ByVal item As Xml.XmlNode) As Xml.XmlNodeList

        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("items")) Then

                    If (node.HasChildNodes) Then
                        Return node.ChildNodes
                    Else
                        Return Nothing
                    End If
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Only the first "type" child decides the result: "image" gives False and any other text gives
    ''' True. An item with no children or no "type" element reaches the end without a Return, so it
    ''' gets the Boolean default False.
    ''' </summary>
    Private Function CanItemBeAdded(ByVal item As Xml.XmlNode) As Boolean

        If (item.HasChildNodes) Then
            Dim xmlNodeList As Xml.XmlNodeList = item.ChildNodes
            For Each node As Xml.XmlNode In xmlNodeList
                If (node.Name.Equals("type")) Then
                    Dim type As String = node.InnerText
                    'images do not need to be telescoped upon.
                    If (type.Equals("image")) Then
                        Return False
                    End If
                    Return True
                End If
            Next

        End If

    End Function

    ''' <summary>
    ''' Collects the "Name" attribute of every attribute group in ComponentDefinition, in the
    ''' enumeration order of the groups' Values collection. Each group adds one entry, whatever
    ''' GetAttribute returns for it.
    ''' </summary>
    Private Function GetControls() As ArrayList
        Dim controlList As New ArrayList()
        For Each attributeGroup As Cdf.ComponentAttributeGroup In Me.ComponentDefinition.GetAttributeGroups().Values()
            controlList.Add(attributeGroup.GetAttribute("Name", Nothing))
            Dim controlType As String = attributeGroup.GetAttribute("Type", Nothing)

        Next
        Return controlList
    End Function

    ''' <summary>
    ''' Linear search for the first attribute group whose "Name" equals controlName, using ordinal,
    ''' case-sensitive String.Equals. Returns that group's "Type" attribute, or "" when no group
    ''' matches.
    ''' </summary>
    Private Function GetTypeOfControl(ByVal controlName As String) As String

        For Each attributeGroup As Cdf.ComponentAttributeGroup In Me.ComponentDefinition.GetAttributeGroups().Values()
            If (controlName.Equals(attributeGroup.GetAttribute("Name", Nothing))) Then
                Dim controlType As String = attributeGroup.GetAttribute("Type", Nothing)
                Return controlType
            End If

        Next
        Return ""
    End Function

    ''' <summary>
    ''' Counts only immediate children, because GetNodeCount(False) excludes grandchildren. A
    ''' Nothing node is treated as having no children.
    ''' </summary>
    Private Function HasChildNodes(ByVal node As TreeNode) As Boolean
        Dim numChildNodes As Integer
        Dim hasNodes As Boolean = False
        If (Not IsNothing(node)) Then
            numChildNodes = node.GetNodeCount(False)
            If numChildNodes > 0 Then
                hasNodes = True
            Else
                hasNodes = False
            End If
        Else
            hasNodes = False
        End If
        Return hasNodes
    End Function

    ''' <summary>
    ''' Zooming in is refused for the listed node types, for a selection whose text matches the
    ''' stored-procedures label case-insensitively, and for a selected node that already has child
    ''' nodes in the tree. VB's Or does not short-circuit, so every comparison runs, including
    ''' ToUpper on TreeSelectionText. Any exception, such as from a Nothing text, lands in the Catch
    ''' and is treated as "not allowed".
    ''' </summary>
    Private Function IsZoomInAllowed() As Boolean
        'we will disable zoom in for stored procedures, app name and leaf level nodes. 
        Try
            If (Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Image Or _
                Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Header _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Footer _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.UserControl _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Menu _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Text _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Pagination _
            Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.RadioButton _
            Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.GeneralGroupings _
            Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.ClassGroupings _
            Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.ControlGroupings _
            Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.ApplicationName _
            Or Telescope.Settings.TreeSelectionText.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("Stored Procedures (Enterprise only)".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) _
                Or Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Html) Then
                Return False
            End If
            ' Only reached when the selection type passed the checks above. A selected node that
            ' already shows children is not zoomed into.
            If (HasChildNodes(TreeView1.SelectedNode)) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' A double-click either zooms in on the selection, zooms out when the top node is the "..."
    ''' entry, or falls through to ActionForCannotZoomIn.
    ''' </summary>
    Private Sub TreeViewDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        'When the tree is programatically created for the first time right click and use the option to set the root level.
        'this event is also fired, so we try to avoid the progam flow from entering this method.

        If _treeUpdateInProgress Then
            Return
        End If


        ' Cleared before any zoom decision, so every handled double-click starts with the prompt
        ' flag reset.
        Telescope.Settings.BuildPromptDisplayed = False

        If (IsZoomInAllowed()) Then
            ' Records the selected node against the MagnificationDepth value read before ZoomIn
            ' runs. MagnificationChanged is called only when ZoomIn reports True, so a refused
            ' zoom leaves the displayed tree untouched.
            Telescope.Settings.SetSelectedNodeAtThisLevel(Telescope.Settings.MagnificationDepth, TreeView1.SelectedNode)
            If (Telescope.Settings.ZoomIn()) Then

                MagnificationChanged()
            End If

        ElseIf (TreeView1.SelectedNode Is TreeView1.TopNode AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(TreeView1.SelectedNode.Text).StartsWith(BaseClasses.Utils.StringUtils.InvariantUCase("..."))) Then
            If (Telescope.Settings.ZoomOut()) Then
                MagnificationChanged()
            End If
        Else
            ActionForCannotZoomIn()
        End If

    End Sub

    ''' <summary>
    ''' Exposes the _isDoubleClicked field to other code in the assembly without adding any logic.
    ''' </summary>
    Friend Property IsDoubleClicked() As Boolean
        Get
            Return _isDoubleClicked
        End Get
        Set(ByVal value As Boolean)
            _isDoubleClicked = value
        End Set
    End Property

    ''' <summary>
    ''' Walks from TopNode, the first visible node, down through FirstNode until it reaches a node
    ''' with no children, and selects that node. For example, if TopNode A has first child B and B
    ''' has first child C with no children, C is selected. An empty tree leaves the selection alone.
    ''' </summary>
    Private Sub SelectItemInTree()
        'if the tree has items. then put the first items in focus.
        If (TreeView1.GetNodeCount(False) > 0) Then
            Dim node As TreeNode = Me.TreeView1.TopNode
            ' Move down to the leaf node
            Dim childNodeCount As Integer = node.GetNodeCount(False)
            While childNodeCount > 0
                node = node.FirstNode
                childNodeCount = node.GetNodeCount(False)
            End While
            Me.TreeView1.SelectedNode = node
        End If
    End Sub

    ''' <summary>
    ''' Exposes the _selectedTier field with a plain get and set.
    ''' </summary>
    Friend Property SelectedTier() As String
        Get
            Return _selectedTier
        End Get
        Set(ByVal value As String)
            _selectedTier = value
        End Set
    End Property

    ''' <summary>
    ''' Backspace zooms out and Enter zooms in by reusing the button click handlers. Setting Handled
    ''' stops the TreeView from also processing the key itself.
    ''' </summary>
    Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
        Select Case e.KeyCode
            Case Keys.Back
                e.Handled = True
                ZoomOut_Click(sender, e)
            Case Keys.Enter
                e.Handled = True
                ZoomIn_Click(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' Reloads OverridesEventsProperties.xml on every call and selects the "properties" section
    ''' that matches the node type; unlisted types fall back to the page section. The selected node
    ''' must have a parent class node, or nothing is shown.
    ''' </summary>
    Private Sub PopulateBrowserControlForProperties(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal selectedItemText As String, ByVal selectedItemType As TelescopeShared.NodeTypes, ByVal selectedItemValue As String)
        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\OverridesEventsProperties.xml"
        Dim theTelescopeNode As TelescopeShared.TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
        Dim parentGroupNode As TelescopeShared.TelescopeTreeNode = TelescopeSettings.GetParentClassNode(theTelescopeNode)

        If (IsNothing(parentGroupNode)) Then
            Return
        End If

        Dim methodDefinition As Xml.XmlNode
        Dim methodDefinitionList As Xml.XmlNodeList
        Dim values As Xml.XmlNode
        Dim properties As Xml.XmlNode
        Dim groups As Xml.XmlNode
        Dim document As Xml.XmlDocument
        document = New Xml.XmlDocument()
        ' With XmlResolver set to Nothing, Load does not fetch external resources such as DTDs or
        ' entities referenced by the file.
        document.XmlResolver = Nothing
        document.Load(totalPathToXMLfile)
        Dim dependentXpath As String = ""
        If (selectedItemType = TelescopeShared.NodeTypes.PropertyPage) Then
            dependentXpath = "/codeTelescope/page/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyTC) Then
            dependentXpath = "/codeTelescope/tablecontrol/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyRC) Then
            dependentXpath = "/codeTelescope/recordcontrol/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyButton) Then
            dependentXpath = "/codeTelescope/button/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyCategoryFilter) Then
            dependentXpath = "/codeTelescope/categoryfilter/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyFieldFilter) Then
            dependentXpath = "/codeTelescope/fieldfilter/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyFieldValue) Then
            ' For field values the element name joins the parent class node's enum name and its
            ' Value, both lower-cased. For example, Type "X" with Value "Y" gives
            ' "/codeTelescope/xy/properties", so the file needs a matching element for each such
            ' pair.
            dependentXpath = "/codeTelescope/" & parentGroupNode.Type.ToString.ToLower & parentGroupNode.Value.ToLower & "/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyHtml) Then
            dependentXpath = "/codeTelescope/html/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyLabels) Then
            dependentXpath = "/codeTelescope/labels/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyLiterals) Then
            dependentXpath = "/codeTelescope/literals/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyMenu) Then
            dependentXpath = "/codeTelescope/menu/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertyRadioButton) Then
            dependentXpath = "/codeTelescope/radiobutton/properties"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.PropertySearchFilter) Then
            dependentXpath = "/codeTelescope/searchfilter/properties"
        Else
            dependentXpath = "/codeTelescope/page/properties"
        End If

        ' SelectSingleNode returns Nothing when the section is absent. The next line then throws,
        ' so every XPath built above must exist in the file.
        properties = document.SelectSingleNode(dependentXpath)

        methodDefinitionList = properties.ChildNodes
        For Each methodDefinition In methodDefinitionList
            Dim name As String = GetNameContentsInItem(methodDefinition)
            Dim url As String = GetURLContentsInItem(methodDefinition)
            ' The name comparison ignores case under the invariant culture. ShowDescription runs
            ' for every matching entry, not just the first, so duplicate names load the browser
            ' more than once.
            If (name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(selectedItemText.ToUpper(System.Globalization.CultureInfo.InvariantCulture))) Then
                Telescope.ShowDescription(browser, url)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors PopulateBrowserControlForProperties, but chooses the "events" section of the same
    ''' file for each node type. Unlisted types fall back to the page events.
    ''' </summary>
    Private Sub PopulateBrowserControlForEvents(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal selectedItemText As String, ByVal selectedItemType As TelescopeShared.NodeTypes, ByVal selectedItemValue As String)

        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\OverridesEventsProperties.xml"
        Dim theTelescopeNode As TelescopeShared.TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
        Dim parentGroupNode As TelescopeShared.TelescopeTreeNode = TelescopeSettings.GetParentClassNode(theTelescopeNode)

        If (IsNothing(parentGroupNode)) Then
            Return
        End If

        Dim document As Xml.XmlDocument
        document = New Xml.XmlDocument()
        Dim events As Xml.XmlNode
        Dim eventsList As Xml.XmlNodeList
        Dim methodDefinition As Xml.XmlNode
        document.XmlResolver = Nothing
        document.Load(totalPathToXMLfile)
        Dim dependentXpath As String = ""
        If (selectedItemType = TelescopeShared.NodeTypes.EventsPage) Then
            dependentXpath = "/codeTelescope/page/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsTC) Then
            dependentXpath = "/codeTelescope/tablecontrol/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsRC) Then
            dependentXpath = "/codeTelescope/recordcontrol/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsButton) Then
            dependentXpath = "/codeTelescope/button/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsCategoryFilter) Then
            dependentXpath = "/codeTelescope/categoryfilter/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsFieldFilter) Then
            dependentXpath = "/codeTelescope/fieldfilter/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsFieldValue) Then
            ' Field-value events use the same lower-cased parent type-plus-value element name as
            ' the properties lookup.
            dependentXpath = "/codeTelescope/" & parentGroupNode.Type.ToString.ToLower & parentGroupNode.Value.ToLower & "/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsHtml) Then
            dependentXpath = "/codeTelescope/html/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsLabels) Then
            dependentXpath = "/codeTelescope/labels/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsLiterals) Then
            dependentXpath = "/codeTelescope/literals/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsMenu) Then
            dependentXpath = "/codeTelescope/menu/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsRadioButton) Then
            dependentXpath = "/codeTelescope/radiobutton/events"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.EventsSearchFilter) Then
            dependentXpath = "/codeTelescope/searchfilter/events"
        Else
            dependentXpath = "/codeTelescope/page/events"
        End If

        ' The chosen events section must exist in the file, because its ChildNodes is read without
        ' a check.
        events = document.SelectSingleNode(dependentXpath)

        eventsList = events.ChildNodes
        For Each methodDefinition In eventsList
            Dim name As String = GetNameContentsInItem(methodDefinition)
            Dim url As String = GetURLContentsInItem(methodDefinition)
            If (name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(selectedItemText.ToUpper(System.Globalization.CultureInfo.InvariantCulture))) Then
                Telescope.ShowDescription(browser, url)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors the properties and events lookups for the "overrides" sections. The brackets around
    ''' the overrides variable name let a VB keyword be used as an identifier.
    ''' </summary>
    Private Sub PopulateBrowserControlForOverrides(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal selectedItemText As String, ByVal selectedItemType As TelescopeShared.NodeTypes, ByVal selectedItemValue As String)
        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\OverridesEventsProperties.xml"
        Dim theTelescopeNode As TelescopeShared.TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
        Dim parentGroupNode As TelescopeShared.TelescopeTreeNode = TelescopeSettings.GetParentClassNode(theTelescopeNode)

        If (IsNothing(parentGroupNode)) Then
            Return
        End If


        Dim [overrides] As Xml.XmlNode
        Dim overridesList As Xml.XmlNodeList
        Dim methodDefinition As Xml.XmlNode
        Dim document As Xml.XmlDocument
        document = New Xml.XmlDocument()
        document.XmlResolver = Nothing
        document.Load(totalPathToXMLfile)
        Dim dependentXpath As String = ""
        If (selectedItemType = TelescopeShared.NodeTypes.OverridesPage) Then
            dependentXpath = "/codeTelescope/page/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesTC) Then
            dependentXpath = "/codeTelescope/tablecontrol/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesRC) Then
            dependentXpath = "/codeTelescope/recordcontrol/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesButton) Then
            dependentXpath = "/codeTelescope/button/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesCategoryFilter) Then
            dependentXpath = "/codeTelescope/categoryfilter/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesFieldFilter) Then
            dependentXpath = "/codeTelescope/fieldfilter/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesFieldValue) Then
            ' Field-value overrides use the same lower-cased parent type-plus-value element name
            ' as the other two lookups.
            dependentXpath = "/codeTelescope/" & parentGroupNode.Type.ToString.ToLower & parentGroupNode.Value.ToLower & "/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesHtml) Then
            dependentXpath = "/codeTelescope/html/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesLabels) Then
            dependentXpath = "/codeTelescope/labels/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesLiterals) Then
            dependentXpath = "/codeTelescope/literals/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesMenu) Then
            dependentXpath = "/codeTelescope/menu/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesRadioButton) Then
            dependentXpath = "/codeTelescope/radiobutton/overrides"
        ElseIf (selectedItemType = TelescopeShared.NodeTypes.OverridesSearchFilter) Then
            dependentXpath = "/codeTelescope/searchfilter/overrides"
        Else
            dependentXpath = "/codeTelescope/page/overrides"
        End If

        [overrides] = document.SelectSingleNode(dependentXpath)

        overridesList = [overrides].ChildNodes
        For Each methodDefinition In overridesList
            Dim name As String = GetNameContentsInItem(methodDefinition)
            Dim url As String = GetURLContentsInItem(methodDefinition)
            If (name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(selectedItemText.ToUpper(System.Globalization.CultureInfo.InvariantCulture))) Then
                Telescope.ShowDescription(browser, url)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds the schema manager that PopulateBrowserControlForTablesViewQueries replaces on every
    ''' call.
    ''' </summary>
    Friend Property SchemaManager() As GalvaVik.Designer.SchemaManagement.SchemaManager
        Get
            Return _schemaManager
        End Get
        Set(ByVal value As GalvaVik.Designer.SchemaManagement.SchemaManager)
            _schemaManager = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a table's schema definition. The node's Value is used as the path to find the linked
    ''' table definition, whose XML is copied with a stylesheet instruction added and then loaded
    ''' into the browser. This method also sets codeTelescopeApplicationFolder and
    ''' totalPathToXMLfile, which the other browser-filling methods read.
    ''' </summary>
    Private Sub PopulateBrowserControlForTablesViewQueries(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal node As TelescopeShared.TelescopeTreeNode)
        Dim schemaPath As String = ""
        Dim xmlDocument As Xml.XmlDocument
        Dim xslLocation As String
        Dim headerSectionOfXML As String
        Dim totalSectionOfXML As String
        Dim nameOfFileWithXsl As String
        Dim outputFileName As String
        Dim filePath As String
        Dim nodeType As TelescopeShared.NodeTypes = node.Type
        Dim nodeName As String = node.Text
        Dim nodeValue As String = node.Value
        Dim nodeTypeAsString As String = nodeType.ToString

        'show on the browser.

        Dim x1 As String = "/codeTelescope"
        codeTelescopeApplicationFolder = SharedUtils.GetDesignerPath("", "")
        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Html\schemaDefinition.htm"
        Dim doc As String = ""
        filePath = totalPathToXMLfile
        If (IO.File.Exists(filePath)) Then
            doc = CommonUtils.ReadTextFile(filePath)
            ' In the pattern, "\$" and "\}" are escaped, so it matches the literal text
            ' "${TableName}", and each occurrence is replaced by the node's text.
            doc = System.Text.RegularExpressions.Regex.Replace(doc, "\${TableName\}", nodeName)
        Else
            'something wrong with the installation.
            'if the file is not available.
        End If
        Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
        Dim totalPath As String = ""
        totalPath = nodeValue
        ' A new SchemaManager for the current application replaces any earlier one each time this
        ' runs.
        Me.SchemaManager = New GalvaVik.Designer.SchemaManagement.SchemaManager(ApplicationFunctions.GetApplicationName())
        Dim linkedTableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        linkedTableDefinition = SchemaManager.GetCurrentlyLinkedTableDefinition(totalPath)
        ' When no table definition is linked to the path, the method returns and the browser keeps
        ' whatever it showed before.
        If (IsNothing(linkedTableDefinition)) Then
            Return
        End If

        xslLocation = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\CodeTelescopeDisplayFields.xsl"
        headerSectionOfXML = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>"
        ' The output header is the original XML declaration followed by an xml-stylesheet
        ' instruction that points at the local XSL file, so the browser renders the file through
        ' that stylesheet.
        totalSectionOfXML = headerSectionOfXML & "<?xml-stylesheet type=""text/xsl"" href=""" & xslLocation & """?>"
        filePath = linkedTableDefinition.FilePath
        outputFileName = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\xslFile.xml"
        ' Any earlier output file is removed before the new copy is saved under the same fixed
        ' name.
        If (IO.File.Exists(outputFileName)) Then
            IO.File.Delete(outputFileName)
        End If

        Dim myXmlDoc = New Xml.XmlDocument()
        myXmlDoc.XmlResolver = Nothing
        myXmlDoc.Load(filePath)
        nameOfFileWithXsl = myXmlDoc.InnerXml
        ' The replacement only takes effect when InnerXml contains exactly this declaration text,
        ' with double quotes and standalone="no". Otherwise the copy is saved without the
        ' stylesheet instruction.
        nameOfFileWithXsl = nameOfFileWithXsl.Replace(headerSectionOfXML, totalSectionOfXML)
        myXmlDoc.InnerXml = nameOfFileWithXsl
        myXmlDoc.Save(outputFileName)
        Telescope.ShowDescription(browser, outputFileName)

    End Sub

    'IMP---used only for OEP
    Private Sub PopulateBroswerControlOverridesEventsProperties(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal filePath As String, ByVal node As TelescopeShared.TelescopeTreeNode)
        ' Shows help for an overrides, events or properties entry described by a small XML file
        ' with "url", "useInternalComment" and "comment" elements under CodeTelescope. A Nothing
        ' path shows nothing.
        If IsNothing(filePath) Then
            Return
        End If


        Dim xmlDoc = New Xml.XmlDocument()
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(filePath)
        Dim commentNodeXpath, urlNodeXpath, useInternalCommentNodeXpath As String
        Dim useInternalComment As Boolean
        Dim useInternalCommentNode As Xml.XmlNode
        urlNodeXpath = "/CodeTelescope/url"
        useInternalCommentNodeXpath = "/CodeTelescope/useInternalComment"
        commentNodeXpath = "/CodeTelescope/comment"
        useInternalCommentNode = xmlDoc.SelectSingleNode(useInternalCommentNodeXpath)
        useInternalComment = False
        If Not IsNothing(useInternalCommentNode) Then
            ' Only the text "true" in any letter case turns on the internal comment. A missing
            ' element or any other text keeps the url route.
            If useInternalCommentNode.InnerText.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TRUE") Then
                useInternalComment = True
            End If
        End If

        If Not useInternalComment Then
            Dim urlNode As Xml.XmlNode
            ' On the url route, a missing url element means nothing is shown and the browser keeps
            ' its previous page.
            urlNode = xmlDoc.SelectSingleNode(urlNodeXpath)
            If Not IsNothing(urlNode) Then
                Dim fileName = urlNode.InnerText

                Telescope.ShowDescription(browser, fileName)
            End If
        Else
            ' String.Replace changes every ".xml" in the path, case-sensitively, to get the
            ' companion HTML file name.
            Dim fileName = filePath.Replace(".xml", ".html")
            Dim doc As String = ""
            If IO.File.Exists(fileName) Then


                Dim pageComponentDefinition As Cdf.ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(Telescope.Settings.Filepath)
                Dim groupName As String
                ' The group name comes from the node's AdditionalInfo when that is set. Otherwise
                ' it is the Value of the node's parent class node.
                If (node.AdditionalInfo = "") Then
                    groupName = CType(TelescopeSettings.GetParentClassNode(node), TelescopeShared.TelescopeTreeNode).Value
                Else
                    groupName = CType(node.AdditionalInfo, String)
                End If

                doc = CodeTabs.SubstituteDocContent(filePath, pageComponentDefinition, groupName)
                ' Puts a base element right after "<head>" so relative links in the page resolve
                ' against the designer's HTML folder. Backslashes are turned into forward slashes
                ' for the URL. Every literal lowercase "<head>" gets the base element.
                doc = doc.Replace("<head>", "<head><base href=""" & (SharedUtils.GetDesignerPath("", "") & codeTelescopeHTMLfolder).Replace("\", "/") & """>")
            End If
            ' Runs whether or not the HTML file exists. When it is absent, doc keeps its initial
            ' value and that is what gets written to the browser.
            Main.MainForm.WriteToIEDoc(browser, doc)

        End If
    End Sub

End Class
End Namespace
