' Keeps a tree view of telescope nodes and an embedded web browser in step, so that a selected
' node can show a matching description page. A node's type, and sometimes its text or value, is
' turned into a lookup key. GetUrl finds that key among the children of the codeTelescope root in
' htmlMap.xml and returns the page to show, or nopage.html when no entry matches. The tree is
' built at the NTier level once per application: the _initialized flag and IsFirstTime, which
' compares the stored application name, control when that happens. RefreshCodeTelescope rebuilds
' the tree and then moves to the layer of the file selected in the main form. While the tree is
' being filled, _treeUpdateInProgress makes the selection handlers ignore the events that filling
' raises.
Imports CodeTelescope
Imports GalvaVik.DesignerUI.TelescopeShared
Imports GalvaVik.Designer
Imports System.Xml
Imports System.IO
Imports BaseClasses.Utils
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Genghis.Windows.Forms

Namespace DesignerUI
Partial Friend Class codeTelescopeUserControl
    Inherits UserControl

    'Returns true if the selection type is present in the htmlMap.xml file
    ' if not present then just use current node value as the url on the telescope
    Private Function PresentInHtmlMap(ByVal selectionType As String) As Boolean
        ' Reads htmlMap.xml from disk again on every call, so any edit to the file counts at the
        ' next lookup.
        Dim htmlXmlDocument As XmlDocument
        Dim selectionTypeNode As XmlNode
        Dim prevSelectionTypeNodeList As XmlNodeList
        Dim rootNode As XmlNode
        Dim typeContents As String
        Dim xmlDoneStr As String
        Dim rootElementName As String
        rootElementName = "/codeTelescope"
        ' Writes the shared fields codeTelescopeApplicationFolder and totalPathToXMLfile as a side
        ' effect, and GetUrl reads the folder field later.
        codeTelescopeApplicationFolder = GalvaVik.Designer.SharedUtils.GetDesignerPath("", "")
        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\htmlMap.xml"
        htmlXmlDocument = New XmlDocument()
        ' With no resolver, external references in the document, such as a DTD, are not fetched
        ' while it loads.
        htmlXmlDocument.XmlResolver = Nothing
        htmlXmlDocument.Load(totalPathToXMLfile)
        ' The XPath picks the document element only if it is named codeTelescope; otherwise
        ' rootNode is Nothing and reading ChildNodes raises an exception.
        rootNode = htmlXmlDocument.SelectSingleNode(rootElementName)
        prevSelectionTypeNodeList = rootNode.ChildNodes
        xmlDoneStr = ""
        PresentInHtmlMap = False

        ' The loop has no early exit, so every child is visited, and the result is True if any of
        ' them matches. Both sides are upper-cased in the invariant culture, so "recordcontrol"
        ' matches an entry of "RecordControl".
        For Each selectionTypeNode In prevSelectionTypeNodeList
            typeContents = GetTypeContentsInItem(selectionTypeNode)
            If typeContents.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(selectionType.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                PresentInHtmlMap = True
            End If
        Next
    End Function

    ''' <summary>
    ''' Works out a lookup key called str from the node. Some member-level and table-type nodes are
    ''' handed to other methods instead, and those calls return early. The key then goes to GetUrl
    ''' to find a page for the browser.
    ''' </summary>
    Private Sub PopulateBrowserControl(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal node As TelescopeTreeNode)
        ' When the settings turn browser updates off, the browser is left unchanged and the
        ' htmlMap file is not read.
        If Not Telescope.Settings.UpdateWebBrowser Then
            Return
        End If

        Dim htmlWasFound As Boolean = False
        Dim str As String
        Dim nodeType As NodeTypes = node.Type
        Dim text As String = node.Text
        Dim value As String = node.Value
        ' For grouping nodes, a DirectoryGroupings node uses the selection value that
        ' Telescope.Settings recorded for the node. The other grouping types use their enum member
        ' name as the key.
        If (nodeType = NodeTypes.DirectoryGroupings) _
            Or (nodeType = NodeTypes.ClassGroupings) _
            Or (nodeType = NodeTypes.ControlGroupings) _
            Or (nodeType = NodeTypes.GeneralGroupings) _
            Or (nodeType = NodeTypes.OverridesEventsGroupings) Then
            If nodeType = NodeTypes.DirectoryGroupings Then
                str = Telescope.Settings.TreeSelectionValue
            Else
                str = nodeType.ToString
            End If
        Else
            ' Event, override, property, function and dynamic node types are handed over with the
            ' node's Value and return at once, so the htmlMap lookup at the end of this method is
            ' skipped for them.
            If (nodeType = NodeTypes.EventsRC) _
                Or (nodeType = NodeTypes.EventsTC) _
                Or (nodeType = NodeTypes.EventsRecordControl) _
                Or (nodeType = NodeTypes.EventsTableControl) _
                Or (nodeType = NodeTypes.EventsPage) _
                Or (nodeType = NodeTypes.EventsFieldValue) _
                Or (nodeType = NodeTypes.EventsButton) _
                Or (nodeType = NodeTypes.EventsCategoryFilter) _
                Or (nodeType = NodeTypes.EventsSearchFilter) _
                Or (nodeType = NodeTypes.EventsLabels) _
                Or (nodeType = NodeTypes.EventsLiterals) _
                Or (nodeType = NodeTypes.EventsFieldSort) _
                Or (nodeType = NodeTypes.EventsFieldValueLiteral) _
                Or (nodeType = NodeTypes.EventsHtml) _
                Or (nodeType = NodeTypes.EventsMenu) _
                Or (nodeType = NodeTypes.EventsRadioButton) _
                Or (nodeType = NodeTypes.EventsFieldFilter) _
                Or (nodeType = NodeTypes.OverridesRC) _
                Or (nodeType = NodeTypes.OverridesTC) _
                Or (nodeType = NodeTypes.OverridesPage) _
                Or (nodeType = NodeTypes.PropertyRC) _
                Or (nodeType = NodeTypes.PropertyTC) _
                Or (nodeType = NodeTypes.PropertyButton) _
                Or (nodeType = NodeTypes.PropertyCategoryFilter) _
                Or (nodeType = NodeTypes.PropertyFieldFilter) _
                Or (nodeType = NodeTypes.PropertyFieldSort) _
                Or (nodeType = NodeTypes.PropertyFieldValue) _
                Or (nodeType = NodeTypes.PropertyHtml) _
                Or (nodeType = NodeTypes.PropertyLabels) _
                Or (nodeType = NodeTypes.PropertyLiterals) _
                Or (nodeType = NodeTypes.PropertyMenu) _
                Or (nodeType = NodeTypes.PropertyPage) _
                Or (nodeType = NodeTypes.PropertyRadioButton) _
                Or (nodeType = NodeTypes.PropertySearchFilter) _
                Or (nodeType = NodeTypes.CommonlyCalledFunctions) _
                Or (nodeType = NodeTypes.Functions) _
                Or (nodeType = NodeTypes.PropertyPage) _
                Or (nodeType = NodeTypes.Noninsertable) _
                Or (nodeType = NodeTypes.DynamicEventPage) _
                Or (nodeType = NodeTypes.DynamicEventRC) _
                Or (nodeType = NodeTypes.DynamicEventTC) _
                Or (nodeType = NodeTypes.DynamicOverridePage) _
                Or (nodeType = NodeTypes.DynamicOverrideRC) _
                Or (nodeType = NodeTypes.DynamicOverrideTC) _
                Or (nodeType = NodeTypes.DynamicNonInsertablePage) _
                Or (nodeType = NodeTypes.DynamicNonInsertableRC) _
                Or (nodeType = NodeTypes.DynamicNonInsertableTC) Then

                PopulateBroswerControlOverridesEventsProperties(browser, value, node)
                Return
            ElseIf (nodeType = NodeTypes.Views) Then
                ' Views, Queries and DATable nodes go to the table/view/query handler and return
                ' without an htmlMap lookup.
                PopulateBrowserControlForTablesViewQueries(browser, node)
                Return
            ElseIf (nodeType = NodeTypes.Queries) Then
                PopulateBrowserControlForTablesViewQueries(browser, node)
                Return
            ElseIf (nodeType = NodeTypes.DATable) Then
                PopulateBrowserControlForTablesViewQueries(browser, node)
                Return
            ElseIf (nodeType = NodeTypes.RecordControl) Then
                ' When isFrameWork20 is set, "2.0" is added to the key, for example
                ' "RecordControl2.0". This lets htmlMap.xml hold a separate entry for each
                ' framework setting.
                If Telescope.Settings.isFrameWork20 Then
                    str = nodeType.ToString & "2.0"
                Else
                    str = nodeType.ToString
                End If
            ElseIf (nodeType = NodeTypes.Record) Then
                ' A Record node borrows the control entry: the key becomes "RecordCONTROL" or
                ' "RecordCONTROL2.0". Because GetUrl compares upper-cased text, this matches an
                ' entry such as "RECORDCONTROL".
                If Telescope.Settings.isFrameWork20 Then
                    str = nodeType.ToString & "CONTROL2.0"
                Else
                    str = nodeType.ToString & "CONTROL"
                End If
            ElseIf (nodeType = NodeTypes.BaseTable) Then
                ' From here on, most branches use the enum member name as the key. Enum ToString
                ' gives the member name, for example "BaseTable".
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseApplicationTableControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseTableControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATableClassWithPK) _
                Or (nodeType = NodeTypes.DATableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DARecordClassWithPK) _
                Or (nodeType = NodeTypes.DARecordClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DASqlTableClassWithPK) _
                Or (nodeType = NodeTypes.DASqlTableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewRecordClassWithPK) _
                Or (nodeType = NodeTypes.DAViewRecordClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewTableClassWithPK) _
                Or (nodeType = NodeTypes.DAViewTableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewSqlTableClassWithPK) _
                Or (nodeType = NodeTypes.DAViewSqlTableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryRecordClassWithPK) _
                Or (nodeType = NodeTypes.DAQueryRecordClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryTableClassWithPK) _
                Or (nodeType = NodeTypes.DAQueryTableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQuerySqlTableClassWithPK) _
                Or (nodeType = NodeTypes.DAQuerySqlTableClassWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DARecordClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DARecordClassGenWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATableClassGenWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryRecordClassGenWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryRecordClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryTableClassGenWithoutPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.TableControl) Then
                If Telescope.Settings.isFrameWork20 Then
                    str = nodeType.ToString & "2.0"
                Else
                    str = nodeType.ToString
                End If
            ElseIf (nodeType = NodeTypes.Table) Then
                If Telescope.Settings.isFrameWork20 Then
                    str = nodeType.ToString & "CONTROL2.0"
                Else
                    str = nodeType.ToString & "CONTROL"
                End If
            ElseIf (nodeType = NodeTypes.ButtonBase) Then
                ' The base button and base user control use fixed keys rather than their enum
                ' names.
                str = "BASEBUTTON"
            ElseIf (nodeType = NodeTypes.Button) Then
                ' If the recorded selection value is "BUTTON" in any letter case, the generic enum
                ' name is used. Otherwise the selection value itself becomes the key, so a
                ' specific button kind can have its own htmlMap entry.
                If StringUtils.InvariantUCase(Telescope.Settings.TreeSelectionValue).Equals(StringUtils.InvariantUCase("BUTTON")) Then
                    str = nodeType.ToString
                Else
                    str = Telescope.Settings.TreeSelectionValue
                End If
            ElseIf (nodeType = NodeTypes.UserControlBase) Then
                str = "BASEUSERCONTROL"
            ElseIf (nodeType = NodeTypes.ButtonDotNet) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.LabelDotNet) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.LabelGalvaVik) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.SystemObject) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.SystemControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.SystemWebControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.SystemBaseRecord) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.SystemBaseTable) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BasePageClass) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.PageClass) Then
                If Telescope.Settings.isFrameWork20 Then
                    str = nodeType.ToString & "2.0"
                Else
                    str = nodeType.ToString
                End If
            ElseIf nodeType = NodeTypes.HyperLink Then
                str = nodeType.ToString
            ElseIf nodeType = NodeTypes.RadioButton Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.Page) Then
                ' Page nodes share the entry of the ClassGroupings grouping.
                str = NodeTypes.ClassGroupings.ToString
            ElseIf (nodeType = NodeTypes.BasePage) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.CustomBasePage) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.ApplicationName) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATables) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseTable) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.PhysicalTable) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DATableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DATableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.MyTable) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseRecord) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseApplicationRecordControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.BaseRecordControl) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DARecordClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DARecordClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DASqlTableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DASqlTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewRecordClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAViewRecordClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewTableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAViewTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAViewSqlTableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAViewSqlTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryRecordClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAQueryRecordClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQueryTableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAQueryTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DAQuerySqlTableClassGenWithoutPK) _
                Or (nodeType = NodeTypes.DAQuerySqlTableClassGenWithPK) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.DynamicSQLServerAdapter) _
                Or (nodeType = NodeTypes.MicrosoftDynamicSQLAdapter) _
                Or (nodeType = NodeTypes.StoredProceduresSQLServerAdapter) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.MyRecord) Then
                str = nodeType.ToString
            ElseIf (nodeType = NodeTypes.StoredProcedures) Then
                ' The key depends on how the node text ends, ignoring case, and the tests run in
                ' this order, so the first match wins. For example, "CustomersGetList" reaches the
                ' GETLIST test before the GET test and gives "spGetList". "CustomersDeleteRecord"
                ' gives "spDelete", "CustomersGetStats" gives "spGetStats", and a text that
                ' matches none of the suffixes, such as "CustomersSave", gives "spUpdate".
                If (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("ADD")) _
                    OrElse StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("ADDRECORD"))) Then
                    str = "spAdd"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("DELETERECORDS"))) Then
                    str = "spDeleteRecords"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("GETLIST"))) Then
                    str = "spGetList"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("DELETE")) _
                    OrElse StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("DELETERECORD"))) Then
                    str = "spDelete"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("DELETERECORDS"))) Then
                    str = "spDeleteRecords"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("DRILLDOWN"))) Then
                    str = "spDrillDown"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("EXPORT"))) Then
                    str = "spExport"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("GETSTATS"))) Then
                    str = "spGetStats"
                ElseIf (StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("GET")) _
                    OrElse StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("GETLIST")) _
                    OrElse StringUtils.InvariantUCase(text).EndsWith(StringUtils.InvariantUCase("GETRECORD"))) Then
                    str = "spGet"
                Else
                    str = "spUpdate"
                End If
            ElseIf PresentInHtmlMap(nodeType.ToString) Then
                str = nodeType.ToString
            Else
                str = nodeType.ToString & value
            End If
        End If

        ' These checks run after the chain above and override its key. A MyPage node whose value
        ' is "MYPAGE" uses the PageClass key, without the "2.0" suffix that the PageClass branch
        ' would add.
        If nodeType = NodeTypes.MyPage And StringUtils.InvariantUCase(value).Equals(StringUtils.InvariantUCase("MYPAGE")) Then
            nodeType = NodeTypes.PageClass
            str = nodeType.ToString
        End If
        If nodeType = NodeTypes.DotNetPage And StringUtils.InvariantUCase(value).Equals(StringUtils.InvariantUCase("DOTNETPAGE")) Then
            str = nodeType.ToString
        End If

        ' Layer nodes and the stored-procedures adapter always use their bare enum name. This
        ' replaces any key built earlier, including the fallback that adds the value.
        If (nodeType = NodeTypes.Layer) _
            Or (nodeType = NodeTypes.PresentationLayer) _
            Or (nodeType = NodeTypes.DataAccessLayer) _
            Or (nodeType = NodeTypes.BusinessLayer) _
            Or (nodeType = NodeTypes.StoredProceduresSQLServerAdapter) Then

            str = nodeType.ToString
        End If

        'Get the new url
        codeTelescopeApplicationFolder = GalvaVik.Designer.SharedUtils.GetDesignerPath("", "")
        ' The folder is refreshed here because GetUrl puts codeTelescopeApplicationFolder in front
        ' of relative page paths.
        totalPathToXMLfile = codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\htmlMap.xml"
        ' htmlWasFound starts as False, and GetUrl sets it only on a match, so it shows whether
        ' any entry fit the key.
        Dim url As String = GetUrl(totalPathToXMLfile, "codeTelescope", str, htmlWasFound)

        ' When the key is "PAGE" in any letter case, the browser is not navigated. The cursor is
        ' only switched to the wait cursor and straight back.
        If (StringUtils.InvariantUCase(str).Equals(StringUtils.InvariantUCase("PAGE"))) Then
            Try
                Me.Cursor = Cursors.WaitCursor
            Finally
                Me.Cursor = Cursors.Default
            End Try
        Else
            If htmlWasFound = False Then
                ' A key with no entry shows the nopage.html placeholder, found by combining the
                ' "Main" and "bin" path parts.
                url = GalvaVik.Designer.SharedUtils.GetCombinedPath("Main", "bin", "nopage.html")
            End If
            Me.Telescope.ShowDescription(browser, url)
        End If

    End Sub

    ''' <summary>
    ''' Returns "" when nothing matches. The loop never exits early, so if several entries share a
    ''' key, the URL of the last one wins. itemFound is only ever set to True, never reset, so the
    ''' caller has to start it at False.
    ''' </summary>
    Private Function GetUrl(ByVal xmlFilePath As String, ByVal rootElementName As String, ByVal itemName As String, ByRef itemFound As Boolean) As String
        Dim htmlXmlDocument As XmlDocument
        Dim selectionTypeNode As XmlNode
        Dim prevSelectionTypeNodeList As XmlNodeList
        Dim rootNode As XmlNode
        Dim typeContents As String
        Dim nodeName As String
        nodeName = "/" & rootElementName
        htmlXmlDocument = New XmlDocument()
        htmlXmlDocument.XmlResolver = Nothing
        htmlXmlDocument.Load(xmlFilePath)
        rootNode = htmlXmlDocument.SelectSingleNode(nodeName)
        prevSelectionTypeNodeList = rootNode.ChildNodes
        GetUrl = ""
        For Each selectionTypeNode In prevSelectionTypeNodeList
            typeContents = GetTypeContentsInItem(selectionTypeNode)
            If typeContents.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(itemName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                GetUrl = GetURLContentsInItem(selectionTypeNode)
                ' A URL that contains "HTTP" anywhere (ignoring case) or starts with
                ' "DynamicContent:" (matching case) is returned as it is. Anything else is treated
                ' as a relative file: "x.html" becomes the application folder, then
                ' codeTelescopeHTMLfolder, then "x.html". This is plain joining of strings, so any
                ' path separators must come from the two folder fields.
                If GetUrl.ToUpper(System.Globalization.CultureInfo.InvariantCulture).IndexOf("HTTP") < 0 AndAlso _
                    GetUrl.StartsWith("DynamicContent:") = False _
                Then
                    'Create the full path
                    GetUrl = codeTelescopeApplicationFolder & codeTelescopeHTMLfolder & GetUrl
                End If
                itemFound = True
            End If
        Next
    End Function

    ''' <summary>
    ''' Runs the same guards as TreeView1_AfterSelect, records the selection in the settings, and
    ''' then fills the browser directly from the selected node.
    ''' </summary>
    Private Sub MyTreeViewAfterSelect()
        If _treeUpdateInProgress Then
            Return
        End If

        If IsNothing(TreeView1.SelectedNode) Then
            Return
        End If
        Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
        Telescope.Settings.SetTreeSelection(node)
        Dim value As String = node.Value
        PopulateBrowserControl(AxWebBrowser1, node)
        TreeView1.Focus()
    End Sub

    ''' <summary>
    ''' Compares the node only by Text against TopNode, the first visible node, so any node whose
    ''' text equals the top node's text also counts as the root.
    ''' </summary>
    Private Function IsRootNode(ByVal node As System.Windows.Forms.TreeNode) As Boolean
        If TreeView1.TopNode.Text = node.Text Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub ActionForCannotZoomIn()
        Beep()
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect

        ' Exceptions are dropped. The Finally block still runs on each early Return, so the button
        ' states are refreshed after every selection attempt.
        Try
            If _treeUpdateInProgress Then
                Return
            End If

            If IsNothing(TreeView1.SelectedNode) Then
                Return
            End If

            ' need to get the treeview selection all the time.
            ' the reason is that the textdiff needs to know which node is currently selected 
            ' so that it can tag it as client or server text.
            Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
            Telescope.Settings.SetTreeSelection(node)
            ' The selection is stored before this check because other code, such as the text diff,
            ' reads it even when the node type is Invalid. An Invalid type stops before
            ' UpdateNodeSelection.
            If Telescope.Settings.TreeSelectionType = NodeTypes.Invalid Then
                Return
            End If

            UpdateNodeSelection()

            TreeView1.Visible = True
            TreeView1.Focus()
        Catch ex As Exception
            'Just drop it
        Finally
            EnableOrDisableBtns()
        End Try
    End Sub

    Private Sub EnableOrDisableBtns()

        ' The Insert button follows the menu item. It is enabled only when miInsertCode exists and
        ' is both Visible and Enabled.
        If IsNothing(miInsertCode) Then
            btnInsertCode.Enabled = False
        Else

            btnInsertCode.Enabled = miInsertCode.Visible And miInsertCode.Enabled
        End If

        ' GetNodeCount(False) counts only the direct children of the top node. Expand is enabled
        ' only when the top node has at least one of them.
        If Not IsNothing(TreeView1) AndAlso _
            Not IsNothing(TreeView1.TopNode) AndAlso _
            TreeView1.TopNode.GetNodeCount(False) > 0 Then

            btnExpand.Enabled = True
        Else
            btnExpand.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Builds the first tree level. The tree stays hidden while it is built, the magnification
    ''' depth is reset to -1, and the tree is filled only when zooming to NTier succeeds. Any
    ''' failure is dropped, and the Finally block always shows the tree again and restores the
    ''' cursor.
    ''' </summary>
    Private Sub InitializeTreeControl()
        Try
            TreeView1.Visible = False


            Cursor = Cursors.WaitCursor
            Telescope.Settings.MagnificationDepth = -1

            If Telescope.Settings.Zoom(TelescopeLevels.NTier, Nothing) Then
                ' The flag makes AfterSelect ignore the selections raised while nodes are added.
                ' The inner Finally clears it even if PopulateTree throws, so later selections are
                ' not blocked.
                _treeUpdateInProgress = True
                Try
                    Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.Invalid)
                Finally
                    _treeUpdateInProgress = False
                End Try
            End If

            UpdateAll()
        Catch ex As Exception
            'Drop it
        Finally
            TreeView1.Visible = True
            TreeView1.Focus()
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs only once until _initialized is cleared, which SetTelescopeTabSelected does when the
    ''' application changes. The order is tree, then menu, then a blank placeholder page in the
    ''' browser.
    ''' </summary>
    Private Sub Initialize()
        If _initialized Then
            Return
        End If

        InitializeTreeControl()
        InitializeMenu()

        Dim str As String = GalvaVik.Designer.SharedUtils.GetCombinedPath("Main", "bin", "nopage.html")
        AxWebBrowser1.Navigate(str)

        _initialized = True
    End Sub

    ''' <summary>
    ''' Gives Friend callers the one-time initialization without making Initialize itself visible.
    ''' </summary>
    Friend Sub CallInitialize()
        'Expose the private method carefully
        Initialize()
    End Sub

    ''' <summary>
    ''' Returns True when no application name has been stored yet, or when the stored name differs
    ''' from the current one, ignoring case. So "Orders" and "ORDERS" count as the same application.
    ''' </summary>
    Private Function IsFirstTime() As Boolean
        Dim prevAppName As String
        Dim currentAppName As String

        prevAppName = Telescope.Settings.ApplicationName
        currentAppName = ApplicationFunctions.GetApplicationName()

        'If prevAppName is blank then this is a new designer session for this app

        If IsNothing(prevAppName) Then Return True

        'If the App names are same then do not initialize again

        If prevAppName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(currentAppName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then Return False

        'user switched apps, initialize the tree again
        Return True
    End Function

    ''' <summary>
    ''' Passes the path straight to the presentation-level navigation, without the Nothing and
    ''' file-exists checks that the other layer methods make.
    ''' </summary>
    Private Function GoToPresentationLayer(ByVal filePath As String) As Boolean
        Return NavigateToClassesAndControlsLevel(filePath)
    End Function

    Private Function GoToBusinessLayer(ByVal filePath As String) As Boolean
        If IsNothing(filePath) Then
            Return False
        End If

        If Not File.Exists(filePath) Then
            Return False
        End If
        ' The file name without its extension is used as the class name: "Orders.vb" becomes
        ' "Orders". The Invalid node type is passed as the third argument.
        Return NavigateToMethodsInBusinessLayer(filePath, Path.GetFileNameWithoutExtension(filePath), NodeTypes.Invalid)
    End Function

    Private Function GoToDataAccessLayer(ByVal filePath As String) As Boolean
        If IsNothing(filePath) Then
            Return False
        End If

        If Not File.Exists(filePath) Then
            Return False
        End If
        Return NavigateToMethodsInDataAccessLayer(filePath, Path.GetFileNameWithoutExtension(filePath), NodeTypes.Invalid)
    End Function

    Private Function GoToStoredProceduresLayer(ByVal filePath As String) As Boolean
        If IsNothing(filePath) Then
            Return False
        End If

        If Not File.Exists(filePath) Then
            Return False
        End If
        Return NavigateToStoredProceduresLevel(filePath)
    End Function

    ''' <summary>
    ''' Hides and empties the tree, flushes CodeManager and resets the magnification depth to -1,
    ''' then always returns True. The tree stays hidden here, and the later rebuild steps show it
    ''' again.
    ''' </summary>
    Private Function ResetCodeTelescope() As Boolean
        TreeView1.Visible = False
        TreeView1.Nodes.Clear()
        CodeManager.FlushAll()

        Telescope.Settings.MagnificationDepth = -1

        Return True
    End Function

    ''' <summary>
    ''' When True, RefreshCodeTelescope stops after rebuilding the NTier level and does not move to
    ''' the layer of the file selected in the main form.
    ''' </summary>
    Friend Property StopAtNTier() As Boolean
        Get
            Return _stopAtNTier
        End Get
        Set(ByVal value As Boolean)
            _stopAtNTier = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing while the control is hidden. Layout is suspended on the control, the browser
    ''' and the tree for the whole rebuild and resumed in the reverse order in the Finally block.
    ''' That block also runs UpdateAll and restores the cursor after the early Returns below and
    ''' after any dropped exception.
    ''' </summary>
    Friend Sub RefreshCodeTelescope()

        If Not Visible Then
            Return
        End If

        Try
            Cursor = Cursors.WaitCursor
            SuspendLayout()

            AxWebBrowser1.SuspendLayout()
            TreeView1.SuspendLayout()

            If Not IsNothing(Me.Telescope) Then
                ResetCodeTelescope()
                NavigateToNTierLevel()

                ' The Tag of the main form's selected tree node is read as a file path. If it is
                ' Nothing, the tree is left at the NTier level.
                Dim layerName As String = _
                    CType(GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.CurrentSelectedNode.Tag, String)

                If IsNothing(layerName) Then
                    Return
                End If

                If StopAtNTier Then
                    Return
                End If

                ' The first file-kind test that matches picks the layer to open. The Boolean
                ' results of the GoTo methods are not used.
                If DesignerMainTabControl.IsPresentationLayerFile(layerName) Then
                    Call GoToPresentationLayer(layerName)
                ElseIf DesignerMainTabControl.IsBusinessFile(layerName) Then
                    Call GoToBusinessLayer(layerName)
                ElseIf DesignerMainTabControl.IsDataAccessFile(layerName) Then
                    Call GoToDataAccessLayer(layerName)
                ElseIf DesignerMainTabControl.IsStoredProceduresFile(layerName) Then
                    Call GoToStoredProceduresLayer(layerName)
                End If

            End If
        Catch ex As Exception
            'drop it
        Finally
            UpdateAll()
            TreeView1.ResumeLayout()
            AxWebBrowser1.ResumeLayout()
            ResumeLayout()
            TreeView1.Focus()
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' When the application has changed, the cached settings are cleared and _initialized is reset
    ''' so that Initialize rebuilds everything. The name is stored afterwards, so the next call
    ''' returns False from IsFirstTime. The tree is then refreshed, and tab index 2 of tabsNavigator
    ''' is selected.
    ''' </summary>
    Friend Sub SetTelescopeTabSelected()

        If IsFirstTime() Then
            Me.Telescope.Settings.ClearCache()
            _initialized = False
            Initialize()

            'started up with new app
            Me.Telescope.Settings.ApplicationName = ApplicationFunctions.GetApplicationName()
        End If

        RefreshCodeTelescope()
        tabsNavigator.SelectedIndex = 2

    End Sub

    Friend Property EditedFilePath As String
        Get
            Return _editedFilePath
        End Get
        Set(ByVal value As String)
            _editedFilePath = value
        End Set
    End Property
End Class
End Namespace
