' Converts the markup of a layout cell into an accordion or a tab container and back, renames a
' component across the page tree, the component definition and the name dictionary, and rebinds a
' field control through a selection dialog. The add functions first handle an empty cell: they
' make three uniquely named blank panels, call themselves again on the generated panel markup,
' append the result to the first cell of the current layout and add the panels to the page object
' tree. A non-empty cell is parsed with an ASPXParser, and each new container tag gets a
' compositor in the component definition held by the current state manager. The remove functions
' do the reverse: they unwrap the container tags, move their children up and drop the matching
' compositors. Rename captures the old identifier first, because every later lookup uses it.
Imports System.Collections.Generic

Namespace DesignerUI
Partial Friend Class BlockEditor
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns accordion markup built from the cell's markup, registering compositors for the
    ''' accordion and its panes. An empty cell takes the blank-panel path. A whitespace-only or
    ''' Nothing cell is returned unchanged.
    ''' </summary>
    Private Function AddAccordion(ByVal cellvalue As String, ByVal rowType As Designer.RowSectionType) As String
        If cellvalue = "" Then
            ' Three names are requested, so the generated accordion starts with three panes.
            Dim blankName1 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankName2 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankName3 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankPanels As String() = New String() {blankName1, blankName2, blankName3}
            Dim cell As String = ""
            For Each blankPanel As String In blankPanels
                ' Each name becomes a self-closing GEN:PANEL tag. With three names, the cell holds
                ' three sibling tags, and each one later becomes a pane.
                cell &= "<GEN:PANEL NAME=""" + blankPanel + """/>"
            Next

            ' The cell is now non-empty, so the recursive call takes the parsing branch below and
            ' cannot recurse again.
            Dim newAccordianDefn As String = AddAccordion(cell, rowType)

            ' Row(0).Cell(0) is indexed next, so a layout with no rows gets one row holding one
            ' cell.
            If CurrentDataLayout.Row Is Nothing OrElse CurrentDataLayout.Row.Length = 0 Then
                CurrentDataLayout.Row = New Designer.RowControl() {New Designer.RowControl()}
                CurrentDataLayout.Row(0).Cell = New Designer.ColumnControl() {New Designer.ColumnControl()}
            End If

            Dim thisCol As Designer.ColumnControl = CurrentDataLayout.Row(0).Cell(0)
            If thisCol.Value Is Nothing Then
                thisCol.Value = "junk" + newAccordianDefn
            Else
                thisCol.Value &= "junk" + newAccordianDefn
            End If

            ' Each blank panel gets its own DataLayout prototype and tree node under the node
            ' selected in the page object tree. If the prototype is Nothing, the array passed to
            ' the tree holds Nothing.
            For Each blankPanel As String In blankPanels
                Dim parentNode As System.Windows.Forms.TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
                Dim blp As New Designer.BlankPanelLayout(CurrentDataLayout, DeviceSize)
                Dim blankDl As Designer.DataLayout = blp.GetPrototype
                If Not (blankDl Is Nothing) Then
                    blankDl.Name = blankPanel
                    ' The panel control name is derived from the text of the selected tree node,
                    ' which is the accordion's parent.
                    blankDl.PanelControlName = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
                    blankDl.Type = Designer.LayoutType.Blank
                End If
                DesignerUI.DesignAndPreviewPage.InsertNewNodeToTree(parentNode, CurrentDataLayout, New Designer.DataLayout() {blankDl}, blankPanel)
            Next

            ' The breadcrumb is refreshed once, after all three nodes have been inserted.
            DesignerUI.DesignAndPreviewPage.RefreshBreadCrumb()

            Return newAccordianDefn
        End If

        Dim cd As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentStateManager.CDF
        ' Records whether the current layout sits inside an item template for this row type. The
        ' value is stored as the text of the InsideItemTemplate attribute on every compositor
        ' created below.
        Dim iin As Boolean = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(rowType)
        Dim aspx As New Parser.ASPXParser()

        If (Not cellvalue Is Nothing) AndAlso cellvalue.Trim <> "" Then
            aspx.Parse(cellvalue)

            ' The accordion id is the current panel name plus "Accordion", so the panel "Orders"
            ' gives "OrdersAccordion". An empty panel name gives plain "Accordion".
            Dim accordionIDStr As String = CurrentPanelName + "Accordion"
            ' In these AjaxControlToolkit Accordion settings, selectedindex -1 with
            ' requireopenedpane false starts the accordion with every pane collapsed.
            Dim outputStr As String = "<asp:accordion id=""" + accordionIDStr + _
                                    """ runat=""server"" requireopenedpane=""false"" suppressheaderpostbacks=""true"" selectedindex=""-1"">" + _
                                    "<panes>"

            ' The root's direct children are captured before the content is replaced, so the
            ' original child tags stay reachable for the second loop.
            Dim children As ArrayList = CType(aspx.GetRoot(), Parser.Tag).ChildTags.ToArrayList()
            For i As Integer = 0 To children.Count - 1
                Dim child As Parser.Tag = CType(children.Item(i), Parser.Tag)
                If child.TagType = Parser.TagType.CData Then
                    Continue For
                End If

                If child.Value.Trim = "" Then
                    Continue For
                End If
                ' Placeholders are keyed by the child's position i in the full child list, not by
                ' a pane count. For children [CData, panel, panel], panes use indexes 1 and 2.
                outputStr &= "<asp:accordionpane id=""AccordionPane"" runat=""server"">"
                ' The header and content placeholders are replaced with real markup only after
                ' pretty-printing, so the inserted markup keeps its own formatting.
                outputStr = outputStr & "<header>{Header of " & i & "}</header>"
                outputStr = outputStr & "<content>{Content of " & i & "}</content>"
                outputStr &= "</asp:accordionpane>"
            Next

            outputStr &= "</panes></asp:accordion>"

            Dim firstTagInserted As Parser.Tag
            Dim lastTagInserted As Parser.Tag
            ' The parser's content is replaced with the accordion markup. The first and last
            ' inserted tags are returned through the ByRef arguments.
            aspx.ReplaceContentWithTag(outputStr, firstTagInserted, lastTagInserted)
            UniquifyUnboundTag(New Parser.Tag() {firstTagInserted})
            Dim parsedCode As String = aspx.PrettyPrint(True)

            ' This loop applies the same CData and blank-value filters as the first loop, so it
            ' substitutes exactly the placeholders that loop wrote.
            For i As Integer = 0 To children.Count - 1
                Dim child As Parser.Tag = CType(children.Item(i), Parser.Tag)
                If child.TagType = Parser.TagType.CData Then
                    Continue For
                End If

                If child.Value.Trim = "" Then
                    Continue For
                End If
                Dim accordionHeaderStr1 As String = "accordionHeader"
                Dim accordionHeaderStr2 As String = "accordionHeaderTitle"

                ' Small device sizes switch both header CSS classes to their mobile variants.
                If (DeviceSize() = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                    accordionHeaderStr1 = "mobileAccordionHeader"
                    accordionHeaderStr2 = "mobileAccordionHeaderTitle"
                End If
                ' The visible title numbers from one, so the child at index 2 is titled "Accordion
                ' Title 3".
                parsedCode = parsedCode.Replace("{Header of " & i & "}", _
                    "<br /><table border=""0"" cellpadding=""0"" cellspacing=""0"" style=""width: 100%;"">" + _
                    "<tr><td class=""" + accordionHeaderStr1 + """><span class=""" + accordionHeaderStr2 + """>&nbsp;&nbsp;Accordion Title " + _
                    (i + 1).ToString() + "</span></td></tr></table>")

                ' Takes the child's complete markup, including nested tags, as the pane content.
                Dim accordionContent As String = child.GetFullTagValueWithChild()
                ' The placeholder must be present, because its index is passed straight to
                ' Substring.
                Dim idxOfContentStartTag As Integer = parsedCode.IndexOf("{Content of " & i & "}")
                Dim accordionContentIntend = parsedCode.Substring(0, idxOfContentStartTag)
                ' Trimming spaces from both ends of the text before the placeholder leaves the
                ' count of spaces around it. If that text ends in eight spaces and starts with
                ' "<", intendLength is 8.
                Dim intendLength As Integer = accordionContentIntend.Length - accordionContentIntend.Trim(" "c).Length
                Dim intendStr As String = ""
                For j As Integer = 0 To intendLength - 1
                    intendStr &= " "
                Next
                ' Each line feed in the content is followed by the indent, so that continuation
                ' lines line up under the placeholder's column.
                accordionContent = accordionContent.Replace(vbLf.ToString, vbLf.ToString + intendStr)
                parsedCode = parsedCode.Replace("{Content of " & i & "}", accordionContent)
            Next

            ' The accordion compositor is keyed by the identifier of the first inserted tag, which
            ' is the accordion open tag after uniquifying.
            Dim accComponentAttrGroup As New Designer.Cdf.ComponentAttributeGroup(firstTagInserted.Identifier, "Aspx")
            accComponentAttrGroup.CreateOrUpdateAttribute("ControlClass", "AjaxControlToolkit.Accordion")
            If CurrentPanelName <> "" Then
                accComponentAttrGroup.CreateOrUpdateAttribute("InsideControl", CurrentPanelName)
            End If
            accComponentAttrGroup.CreateOrUpdateAttribute("InsideItemTemplate", iin.ToString)
            cd.AddCompositor(firstTagInserted.Identifier, accComponentAttrGroup)

            ' The final text is re-parsed so the pane tags carry identifiers. Panes that already
            ' have a compositor are skipped, so no pane is registered twice.
            aspx.Parse(parsedCode)
            Dim allPanes As ArrayList = aspx.GetAllTagsByTypeFromRoot(Parser.TagType.Open)
            For Each paneTag As Parser.Tag In allPanes
                If paneTag.Name = "asp:accordionpane" Then
                    If Not cd.IsCompositorExisting(paneTag.Identifier) Then
                        Dim tempComponentAttributeGroup As New Designer.Cdf.ComponentAttributeGroup(paneTag.Identifier, "Aspx")
                        tempComponentAttributeGroup.CreateOrUpdateAttribute("ControlClass", "AjaxControlToolkit.AccordionPane")
                        If CurrentPanelName <> "" Then
                            tempComponentAttributeGroup.CreateOrUpdateAttribute("InsideControl", CurrentPanelName)
                        End If
                        tempComponentAttributeGroup.CreateOrUpdateAttribute("InsideItemTemplate", iin.ToString)
                        cd.AddCompositor(paneTag.Identifier, tempComponentAttributeGroup)
                    End If
                End If
            Next

            Return parsedCode
        End If

        Return cellvalue
    End Function

    ''' <summary>
    ''' Wraps each open tag of the cell in a GEN:TABPANEL, wraps all of them in one
    ''' GEN:TABCONTAINER, and registers compositors for the container and each panel. An empty cell
    ''' takes the same blank-panel path as AddAccordion.
    ''' </summary>
    Private Function AddTabContainer(ByVal cellvalue As String, ByVal rowType As Designer.RowSectionType) As String
        If cellvalue = "" Then
            Dim blankName1 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankName2 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankName3 As String = GetUniqueName("BlankPanel", True, True)
            Dim blankPanels As String() = New String() {blankName1, blankName2, blankName3}
            Dim cell As String = ""
            For Each blankPanel As String In blankPanels
                cell &= "<GEN:PANEL NAME=""" + blankPanel + """/>"
            Next

            ' The cell now holds three panel tags, so the recursive call returns a container with
            ' three tab panels.
            Dim newTabCont As String = AddTabContainer(cell, rowType)
            If CurrentDataLayout.Row Is Nothing OrElse CurrentDataLayout.Row.Length = 0 Then
                CurrentDataLayout.Row = New Designer.RowControl() {New Designer.RowControl()}
                CurrentDataLayout.Row(0).Cell = New Designer.ColumnControl() {New Designer.ColumnControl()}
            End If

            Dim thisCol As Designer.ColumnControl = CurrentDataLayout.Row(0).Cell(0)
            If thisCol.Value Is Nothing Then
                thisCol.Value = "junk" + newTabCont
            Else
                thisCol.Value &= "junk" + newTabCont
            End If

            ' This mirrors the accordion path: each blank panel is added as a child node of the
            ' selected tree node.
            For Each blankPanel As String In blankPanels
                Dim parentNode As System.Windows.Forms.TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
                Dim blp As New Designer.BlankPanelLayout(CurrentDataLayout, DeviceSize)
                Dim blankDl As Designer.DataLayout = blp.GetPrototype
                If Not (blankDl Is Nothing) Then
                    blankDl.Name = blankPanel
                    blankDl.PanelControlName = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
                    blankDl.Type = Designer.LayoutType.Blank
                End If
                DesignerUI.DesignAndPreviewPage.InsertNewNodeToTree(parentNode, CurrentDataLayout, New Designer.DataLayout() {blankDl}, blankPanel)
            Next

            DesignerUI.DesignAndPreviewPage.RefreshBreadCrumb()
            Return newTabCont
        End If

        Dim aspx As New Parser.ASPXParser()

        If (Not cellvalue Is Nothing) AndAlso cellvalue.Trim <> "" Then
            'Format the existing contents of the tab container
            aspx.Parse(cellvalue)

            'Create the tab container tag
            Dim genTagStartTagInserted As Parser.Tag
            Dim genTagEndTagInserted As Parser.Tag
            Dim tabContainerIDString As String = CurrentPanelName + "TabContainer"
            ' CreateTag returns the container's start and end tags through the ByRef arguments.
            ' They are used to wrap the panels after everything else is built.
            aspx.CreateTag("GEN:TABCONTAINER", tabContainerIDString, genTagStartTagInserted, genTagEndTagInserted)
            InsertAndUniquifyUnboundTag(New Parser.Tag() {genTagStartTagInserted})

            'Fetch the id of the tab container that is generated by uniquifying the tag
            tabContainerIDString = genTagStartTagInserted.GetAttribute("Name")
            Dim componentDef As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentStateManager.CDF

            'Now create tab panels containing each of the children elements
            Dim allChildTags As ArrayList = CType(aspx.GetRoot(), Parser.Tag).ChildTags.ToArrayList()
            ' This counter numbers only the panels that fall back to a generic title, so named
            ' panels do not use up numbers.
            Dim tabPanelIndex As Integer = 1
            For i As Integer = 0 To allChildTags.Count() - 1

                Dim currentChildTag As Parser.Tag = CType(allChildTags.Item(i), Parser.Tag)

                'Only add tab panel for open tags
                If currentChildTag.TagType <> Parser.TagType.Open Then
                    Continue For
                End If

                'Create the tab panel tag. Dont insert it into the text editor
                Dim tabPanelIDString As String = "TabPanel"
                Dim closeTagPanel As Parser.Tag
                Dim openTalPanel As Parser.Tag
                ' Every panel is requested with the same base id "TabPanel". The distinct name
                ' comes from uniquifying and is read back on the next lines.
                aspx.CreateTag("GEN:TABPANEL", tabPanelIDString, openTalPanel, closeTagPanel)
                InsertAndUniquifyUnboundTag(New Parser.Tag() {openTalPanel})
                tabPanelIDString = openTalPanel.GetAttribute("Name")

                Dim newTabPanelComponentAttributeGroup As New Designer.Cdf.ComponentAttributeGroup(tabPanelIDString, "TabPanel")
                If CurrentPanelName <> "" Then
                    newTabPanelComponentAttributeGroup.CreateOrUpdateAttribute("InsideControl", CurrentPanelName)
                End If
                ' ParentTabContainer links the panel to the container's uniquified name, not to
                ' the requested id.
                newTabPanelComponentAttributeGroup.AddOrModifyProperty("ParentTabContainer", tabContainerIDString, False)

                'Name the tab panel as the name of the table based on the table name of the control inside the tab panel
                Dim assignedTabName As Boolean = False
                ' A tab is titled from the child's compositor. A Table or Record child uses its
                ' table name, and a FieldValue child uses its field name, or the column's UI name
                ' when the schema lookup succeeds.
                If currentChildTag.Identifier <> "" AndAlso componentDef.IsCompositorExisting(currentChildTag.Identifier) Then
                    Dim currentCompositor As Designer.Cdf.ComponentAttributeGroup = componentDef.GetCompositor(currentChildTag.Identifier, False)
                    If currentCompositor.IsAttributePresent("Type") Then
                        Dim controlType As String = currentCompositor.GetAttribute("Type", Nothing)

                        If controlType = "Table" OrElse controlType = "Record" Then
                            If currentCompositor.TableName <> "" Then
                                newTabPanelComponentAttributeGroup.AddOrModifyProperty("Text", Designer.TableNamingManager.GetTableNameFromTableUniqueName(currentCompositor.TableName), False)
                                assignedTabName = True
                            End If
                        ElseIf controlType = "FieldValue" Then
                            If currentCompositor.FieldName <> "" Then
                                Dim tabValue As String = currentCompositor.FieldName
                                ' Any failure in the schema lookup leaves tabValue as the raw
                                ' field name, so the tab still gets a title.
                                Try
                                    Dim tbld As Designer.SchemaManagement.XmlTableDefinition = SchemaManager.GetCurrentlyLinkedTableDefinition(currentCompositor.TableName)
                                    Dim colDef As Designer.SchemaManagement.ColumnDefinition = tbld.GetColumnByAnyName(currentCompositor.FieldName)
                                    If colDef.UniqueName <> "" Then
                                        tabValue = Designer.CommonUtils.ConvertDBNameToUIName(colDef.UniqueName, True)
                                    End If
                                Catch excp As Exception
                                    'Looks like the schema has changed since the last time the page was saved.
                                End Try
                                newTabPanelComponentAttributeGroup.AddOrModifyProperty("Text", tabValue, False)
                                assignedTabName = True
                            End If
                        End If
                    End If
                End If

                'If a tab name could not be assigned to the tab panel then name the tab panel as Tab Panel 1, Tab Panel 2 etc
                If Not assignedTabName Then
                    ' For three children where only the second is a bound Table, the titles are
                    ' "Tab Panel 1", the table's name, and "Tab Panel 2".
                    newTabPanelComponentAttributeGroup.AddOrModifyProperty("Text", "Tab Panel " & tabPanelIndex, False)
                    tabPanelIndex = tabPanelIndex + 1
                End If
                componentDef.AddCompositor(tabPanelIDString, newTabPanelComponentAttributeGroup)

                'Now wrap the current child inside the tab panel tag
                Dim tagsToWrap As New ArrayList()
                tagsToWrap.Add(currentChildTag)
                If currentChildTag.CloseTag IsNot Nothing Then
                    tagsToWrap.Add(currentChildTag.CloseTag)
                End If
                aspx.WrapTagsByOpenAndCloseTag(openTalPanel, closeTagPanel, tagsToWrap)
            Next

            'Now add the tab container compositor and set its attributes
            Dim newTabContCompositorAttrGroup As New Designer.Cdf.ComponentAttributeGroup(tabContainerIDString, "TabContainer")
            If CurrentPanelName <> "" Then
                newTabContCompositorAttrGroup.CreateOrUpdateAttribute("InsideControl", CurrentPanelName)
            End If
            newTabContCompositorAttrGroup.AddOrModifyProperty("PanelLayout", "Tabbed", False)
            newTabContCompositorAttrGroup.AddOrModifyProperty("InternalUse:VisibleFormula", "URL(""TabVisible"")", False)
            newTabContCompositorAttrGroup.AddOrModifyProperty("InternalUse:ApplyVisibleFormula", "True", False)
            Dim iin As Boolean = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(rowType)
            newTabContCompositorAttrGroup.CreateOrUpdateAttribute("InsideItemTemplate", iin.ToString)
            componentDef.AddCompositor(tabContainerIDString, newTabContCompositorAttrGroup)

            'At that point we should have the new code inserted however the newly added code will not be parsed
            'So the new parser will not pick up the added tags in the dom.
            'So force a parse so that the parser is in sync with the added data
            aspx.Parse(aspx.ToString())

            'Now wrap the tab panels inside the tab container
            aspx.WrapTagsByOpenAndCloseTag(genTagStartTagInserted, genTagEndTagInserted, CType(aspx.GetRoot(), Parser.Tag).ChildTags.ToArrayList())
            Return aspx.PrettyPrint(True)
        End If

        ' A whitespace-only or Nothing cell is returned unchanged, with no tags or compositors
        ' created.
        Return cellvalue

    End Function

    ''' <summary>
    ''' Undoes AddAccordion. It unwraps accordion, panes, accordionpane and content tags so their
    ''' children move up, and deletes header tags together with everything inside them.
    ''' </summary>
    Private Function RemoveAccordion(ByVal cellvalue As String) As String
        Dim aspxp As New Parser.ASPXParser()
        aspxp.Parse(cellvalue)

        ' The list of open tags is captured once before any removal, so the loop walks a fixed
        ' snapshot while the parser changes.
        Dim allTags As ArrayList = aspxp.GetAllTagsByTypeFromRoot(Parser.TagType.Open)
        Dim cd As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentStateManager.CDF
        Dim forceCDFSave As Boolean = False

        For Each currentTag As Parser.Tag In allTags
            ' The identifier is read before the tag is removed, then used to drop its compositor.
            Dim tagIdentifier As String = currentTag.Identifier

            If BaseClasses.Utils.StringUtils.InvariantEquals(currentTag.Name, "asp:accordion", True) OrElse _
               BaseClasses.Utils.StringUtils.InvariantEquals(currentTag.Name, "panes", True) OrElse _
               BaseClasses.Utils.StringUtils.InvariantEquals(currentTag.Name, "asp:accordionpane", True) OrElse _
               BaseClasses.Utils.StringUtils.InvariantEquals(currentTag.Name, "content", True) Then
                If currentTag.TagType = Parser.TagType.Open Then
                    ' The tag is removed in the parser first, then from the editor through
                    ' RemoveTag, and then its compositor is dropped.
                    aspxp.RemoveTagAndMoveChildrenUp(currentTag)
                    RemoveTag(New Parser.Tag() {currentTag})
                    cd.RemoveCompositor(tagIdentifier, True)
                End If
            End If

            If BaseClasses.Utils.StringUtils.InvariantEquals(currentTag.Name, "header", True) Then
                If currentTag.TagType = Parser.TagType.Open Then
                    ' A header holds only generated title markup, so the compositors of all its
                    ' nested tags are removed before the nested tags and the header itself are
                    ' deleted.
                    For Each innerTag As Parser.Tag In currentTag.GetAllTagsRecursively
                        cd.RemoveCompositor(innerTag.Identifier, True)
                    Next
                    RemoveTag(CType(currentTag.GetAllTagsRecursively.ToArray(GetType(Parser.Tag)), Parser.Tag()))
                    aspxp.Remove(currentTag, True)
                    RemoveTag(New Parser.Tag() {currentTag})
                    cd.RemoveCompositor(tagIdentifier, True)
                End If
            End If
        Next

        ' Returns the pretty-printed markup of the cell with the accordion structure gone and its
        ' content moved up.
        Return aspxp.PrettyPrint(True)
    End Function
    ''' <summary>
    ''' Undoes AddTabContainer. It unwraps every GEN:TABCONTAINER and GEN:TABPANEL open tag, keeps
    ''' the tags' children in place, and removes each tag's compositor when one exists.
    ''' </summary>
    Private Function RemoveTabContainer(ByVal cellvalue As String) As String
        Dim aspxp As New Parser.ASPXParser()
        aspxp.Parse(cellvalue)
        ' The open tags are collected once before any unwrapping, as in RemoveAccordion.
        Dim allTabTags As ArrayList = aspxp.GetAllTagsByTypeFromRoot(Parser.TagType.Open)
        Dim compDefinition As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentStateManager.CDF
        Dim forceCDFSave As Boolean = False
        For Each currentTabTag As Parser.Tag In allTabTags
            If BaseClasses.Utils.StringUtils.InvariantEquals(currentTabTag.Name, "gen:tabcontainer", True) OrElse _
               BaseClasses.Utils.StringUtils.InvariantEquals(currentTabTag.Name, "gen:tabpanel", True) Then
                If currentTabTag.TagType = Parser.TagType.Open Then
                    aspxp.RemoveTagAndMoveChildrenUp(currentTabTag)
                    RemoveTag(New Parser.Tag() {currentTabTag})
                    Dim tagIdentifier As String = currentTabTag.Identifier
                    ' Removal is guarded, so a tag that never had a compositor is skipped without
                    ' error.
                    If compDefinition.IsCompositorExisting(tagIdentifier) Then
                        compDefinition.RemoveCompositor(tagIdentifier, False)
                    End If
                End If
            End If
        Next
        Return aspxp.PrettyPrint(True)
    End Function

    ''' <summary>
    ''' A control counts as bound when the component definition has a compositor under its name.
    ''' </summary>
    Friend Function IsControlBound(ByVal controlName As String) As Boolean
        Return Main.MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(controlName)
    End Function

    ''' <summary>
    ''' When newname is Nothing, the user is prompted for the name through a dialog. Otherwise
    ''' RenameComponent.Rename checks and applies the given name. If the dialog is cancelled or the
    ''' rename is refused, the function returns False before anything changes.
    ''' </summary>
    Friend Function Rename(ByVal rightClickedGenTag As Parser.Tag, ByVal newname As String) As Boolean
        If newname Is Nothing Then
            Dim dlg As New RenameComponent(rightClickedGenTag.Identifier, Me.masterDictionary)

            If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Return False
            End If
            newname = dlg.NewName
        Else
            If Not RenameComponent.Rename(MasterDict, rightClickedGenTag.Identifier, newname, Main.MainForm.Instance) Then
                Return False
            End If
        End If
        ' The old id is captured before the tag's Identifier is overwritten, because the tree
        ' lookups, the compositor rename and the dictionary key all use it.
        Dim oldId As String = rightClickedGenTag.Identifier
        Dim oldNode As System.Windows.Forms.TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(oldId)
        ' Every layout in the renamed node's subtree is checked, so child panels that name the old
        ' component as their panel control follow the rename.
        Dim allAffectedNodes As List(Of System.Windows.Forms.TreeNode) = Designer.CommonUtils.GetChildAndGrandChildNodes(oldNode, True)
        For Each nd As Windows.Forms.TreeNode In allAffectedNodes
            Dim pl As Designer.DataLayout = GalvaVik.DesignerUI.DesignAndPreviewPage.GetDataLayoutFromNode(nd)
            If Not (pl Is Nothing) Then
                If pl.PanelControlName = oldId Then
                    pl.PanelControlName = newname
                End If
            End If
        Next
        rightClickedGenTag.Identifier = newname
        ' The node is looked up again by the old id after the layouts of its subtree have been
        ' updated.
        Dim nod As System.Windows.Forms.TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(oldId)
        Dim dl As Designer.DataLayout = GalvaVik.DesignerUI.DesignAndPreviewPage.GetDataLayoutFromNode(nod)
        If Not (dl Is Nothing) Then
            dl.Name = newname
        End If
        ' The PageTreeObject held in the node's Tag has its tag identifier updated as well,
        ' keeping the tree in step with the parser tag.
        CType(nod.Tag, LayoutChangeUtils.PageTreeObject).Tag.Identifier = newname
        nod.Text = newname
        ' Only bound components have a compositor to rename.
        If Main.MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(oldId) Then
            Global.GalvaVik.Designer.PanelBinder.RenameCompositor(oldId, newname, CompDef)
        End If
        ' masterDictionary is keyed by the invariant upper-case name. The old key is dropped and
        ' the new name is added with an empty value.
        If Me.masterDictionary.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(oldId)) = True Then
            Me.masterDictionary.Remove(BaseClasses.Utils.StringUtils.InvariantUCase(oldId))
        End If
        Me.masterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(newname), "")

        DesignerUI.DesignAndPreviewPage.RefreshBreadCrumb()

        Return True
    End Function

    ''' <summary>
    ''' Lets the user pick the table and field that a bound control is populated from, then stores
    ''' the choice as passthrough attributes on its compositor. If no table is bound, the method
    ''' returns without doing anything.
    ''' </summary>
    Friend Sub ShowFieldDialog(ByVal ctrlName As String)
        Dim compAttrGr As Designer.Cdf.ComponentAttributeGroup = CompDef.GetCompositor(ctrlName, False)

        Dim bindingTableDefinition As Designer.SchemaManagement.XmlTableDefinition = Nothing
        Dim bindingColDefinition As Designer.SchemaManagement.ColumnDefinition = Nothing

        GalvaVik.DesignerUI.QueryWizardFieldStep.GetSelectedTableDefAndColDef(bindingTableDefinition, bindingColDefinition, compAttrGr, SchemaManager)

        If bindingTableDefinition Is Nothing Then
            Return
        End If

        Dim dbcl As New Designer.DatabaseConnectionList()
        ' The dialog lists every configured database connection and opens on the currently bound
        ' table and column.
        Dim dlg As New Designer.FieldSelectionDialog(CType(dbcl.GetArrayList.ToArray(GetType(BaseClasses.Configuration.DatabaseConnection)), BaseClasses.Configuration.DatabaseConnection()), bindingTableDefinition.TableName, bindingColDefinition.DisplayName)

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim selectedTableDefinition As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(dlg.TableName)
            Dim message As String = ""
            ' Marks the chosen table as in use. A non-empty message is shown as an error and ends
            ' the method, before any attribute is changed.
            Designer.SchemaManagement.XmlTableDefinition.SetInUse(selectedTableDefinition, Nothing, message, True)
            If message <> "" Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, "Feature Message", message)
                Return
            End If
            ' A different table makes the stored RedirectURL property invalid, so that property is
            ' removed. Choosing the same table keeps it.
            If bindingTableDefinition.TableName <> dlg.TableName Then
                compAttrGr.RemoveProperty("RedirectURL", True)
            End If

            compAttrGr.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", dlg.TableName)
            ' The populate value and the display value are both taken from the first selected
            ' field.
            compAttrGr.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", dlg.FieldName1.Value)
            compAttrGr.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateDisplayAs", dlg.FieldName1.Value)

            '------------------------------------------------------------------------
            ' Add this entry into the undobuffer.
            '------------------------------------------------------------------------
            Dim summaryOfChanges As String = "Properties Changes"
            ' The grid's current position is saved with the undo entry, so that undoing the change
            ' returns to the same cell.
            Dim newPosition As New Designer.CustomDataGrid.Position(DataGridEditor1.CurrentGrid.Position)
            GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(summaryOfChanges, newPosition, True, False, False)

            ' Marking the page dirty and setting the save state to editing makes the change count
            ' as an unsaved edit.
            DesignAndPreviewPage.IsDirty = True
            ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
            GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)

            ' After the tree refresh, the grid is told its current tag may have changed, so views
            ' bound to the tag pick up the new attributes.
            If Not DataGridEditor1 Is Nothing Then
                DataGridEditor1.CurrentGrid.RaiseCurrentTagChangedIfNecessary(True)
            End If
        End If
    End Sub
End Class
End Namespace
