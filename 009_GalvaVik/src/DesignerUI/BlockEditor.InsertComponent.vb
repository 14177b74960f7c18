' Turns parsed markup tags into component attribute groups and gives unbound tags unique names for
' the block editor. InsertComponent reads the current panel, table definition, component
' definition and schema manager from the main form's current design page. It then picks a branch
' by each tag's name prefix and builds one group per tag: asp, text, order-sort, textbox, literal
' or label. GetInternalTreatAs decides whether a control is treated as a field value or a field
' filter, using the parent layout and the panel type. The two uniquify routines rename tags
' through GetUniqueName and record each identifier in masterDictionary.
' InsertAndUniquifyUnboundTag also writes each tag into the first cell of the current data layout
' and adds it to the page object tree.
Option Strict Off
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer
Imports BaseClasses.Utils.StringUtils

Imports TSWizards
Imports System.Collections.Generic
Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.DesignerUI.Main
Imports System.Text.RegularExpressions

Namespace DesignerUI
Partial Friend Class BlockEditor
    Inherits UserControl


    ''' <summary>
    ''' Adds a component attribute group for each tag to the component definition of the current panel.
    ''' </summary>
    Friend Shared Sub InsertComponent(ByVal tags() As Parser.Tag, ByVal insideItemTemplate As Boolean)

        ' The method is Shared, so it works on the block editor of the main form's current page
        ' rather than on Me. These values are read once, before the loop, so every tag uses the
        ' same panel, table and component definition.
        Dim panelName As String = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
        Dim protoPanel As PanelControl = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType
        Dim tableDef As XmlTableDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition
        Dim compDefinition As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef

        Dim schemaMgr As SchemaManager = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.SchemaManager

        For Each tag As Parser.Tag In tags

            ' The group name is the tag identifier, so a tag with an empty Identifier produces no
            ' group at all.
            If tag.Identifier = "" Then
                Continue For ' we are not intersted in the control which doesn't have an ID
            End If

            ' Substring(4) strips the "asp:" prefix, so "asp:TextBox" looks up the type name
            ' "TextBox". The lookup tries the System.Web assembly's WebControls namespace first.
            If tag.Name.StartsWith("asp:", StringComparison.InvariantCultureIgnoreCase) Then

                Dim webControl As Object
                webControl = CommonUtils.CreateObject(Reflection.Assembly.GetAssembly(GetType(System.Web.UI.WebControls.TextBox)), _
                                                                            "System.Web.UI.WebControls", _
                                                                            tag.Name.Substring(4), Nothing)
                ' Only when the WebControls lookup returns Nothing is the same short name tried in
                ' AjaxControlToolkit.
                If (webControl Is Nothing) Then
                    webControl = CommonUtils.CreateObject(Reflection.Assembly.GetAssembly(GetType(AjaxControlToolkit.TabContainer)), _
                                                                            "AjaxControlToolkit", _
                                                                            tag.Name.Substring(4), Nothing)
                End If
                If (Not webControl Is Nothing) Then
                    ' A created object that is not a System.Web.UI.Control subclass is skipped
                    ' without adding any group.
                    If webControl.GetType().IsSubclassOf(GetType(System.Web.UI.Control)) Then
                        Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "Aspx")
                        ' ControlClass stores the full type name, for example
                        ' System.Web.UI.WebControls.TextBox.
                        attrGroup.CreateOrUpdateAttribute("ControlClass", webControl.GetType().FullName)

                        ' InsideControl is written only when the block editor has a current panel
                        ' name.
                        If panelName <> "" Then
                            attrGroup.CreateOrUpdateAttribute("InsideControl", panelName)
                        End If

                        ' An empty result from GetInternalTreatAs means no TreatAs passthrough is
                        ' written.
                        Dim internalTreatAs As String = GetInternalTreatAs(insideItemTemplate, tag.Name)
                        If internalTreatAs <> "" Then
                            attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
                            ' For list controls the query and static list are both switched off,
                            ' but only when a TreatAs value was written.
                            If InvariantEquals(tag.Name, "asp:dropdownlist", True) _
                                OrElse InvariantEquals(tag.Name, "asp:listbox", True) _
                                OrElse InvariantEquals(tag.Name, "asp:radiobuttonlist", True) Then
                                attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyQuery", "False")
                                attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyStaticList", "False")
                            End If
                        End If

                        ' Boolean.ToString writes "True" or "False".
                        attrGroup.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())

                        ' asp, textbox, literal and label groups go into the block editor's
                        ' component definition, keyed by the group name.
                        compDefinition.AddCompositor(attrGroup.Name, attrGroup)

                    End If
                End If
            ElseIf tag.Name.StartsWith("GEN:TEXT", StringComparison.InvariantCultureIgnoreCase) _
                AndAlso Not tag.Name.StartsWith("gen:textbox", StringComparison.InvariantCultureIgnoreCase) Then
                ' "gen:textbox" also starts with "GEN:TEXT" when case is ignored, so the exclusion
                ' in the condition is needed. Without it textboxes would land here instead of in
                ' the TextBox branch below.
                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "Text")


                Dim GENTextName = tag.Identifier
                Dim insideControl As String
                ' InsideControl comes from the text of the node selected in the page object tree,
                ' not from panelName. This expects a node to be selected.
                insideControl = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
                If Not insideControl Is Nothing AndAlso insideControl.Trim <> "" Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", insideControl)
                End If
                ' This three-argument form sets Text to the Txt:SortBy resource reference.
                attrGroup.CreateOrUpdatePassthroughAttribute("Text", "Txt:SortBy", "ResourceReference")

                If protoPanel.DeviceSizeEnum = DeviceSizeEnum.Large Then
                End If
                ' Text groups are registered on the state manager's CDF under the identifier, not
                ' on compDefinition.
                MainForm.Instance.CurrentStateManager.CDF.AddCompositor(GENTextName, attrGroup)
            ElseIf tag.Name.StartsWith("GEN:ORDERSORT", StringComparison.InvariantCultureIgnoreCase) Then

                ' highestP gathers the PriorityNo values of existing OrderSort groups that belong
                ' to the same table as tableDef.
                Dim highestP As New ArrayList
                Dim combinedColumns As New ArrayList

                'before placing the new sortby, will check if there are existing sortby, if so will increment the priority number.
                For Each entry As DictionaryEntry In compDefinition.subComponentAttributeGroups
                    If CType(entry.Value, ComponentAttributeGroup).Type.Equals("OrderSort") Then
                        For Each pEntry As DictionaryEntry In CType(entry.Value, ComponentAttributeGroup).PassthroughList
                            If pEntry.Key.ToString = "PriorityNo" AndAlso tableDef.TableName = CType(entry.Value, ComponentAttributeGroup).TableName Then
                                highestP.Add(Convert.ToInt32(CType(pEntry.Value, PassthroughValue).Value))
                            End If
                        Next
                    End If
                Next

                ' Sorting the boxed integers and taking the last one gives the maximum. For
                ' example, existing 1, 3, 2 sort to 1, 2, 3, so highest is 3 and priorityNo is 4.
                ' With no existing sorts, highest is 0 and priorityNo is 1.
                highestP.Sort()
                Dim rowCount As Integer = highestP.Count
                Dim highest As Integer
                If rowCount > 0 Then
                    Integer.TryParse(highestP.Item(rowCount - 1).ToString, highest)
                Else
                    highest = 0
                End If
                Dim priorityNo As Integer = highest + 1

                ' The sort limit is kept as a string with a default of "10". It is parsed with
                ' Integer.Parse for each candidate column below.
                Dim maxSortsStr As String = AppInfoSettings.Current.GetOptionString("ModernMaxSorts", "NewPageOptions/PageCommonOptions", "10", DeviceSizeEnum.Small)

                Dim counter As Integer = 1
                Dim tmpColumns() = tableDef.GetColumns
                Dim visibleColumns As New ArrayList
                Dim FileCompFld As String = ""

                Dim tempColumnList As New ArrayList
                Dim pcFlips As New ArrayList

                Dim isPanelGallery As Boolean = False
                Dim isAddPanel As Boolean = False
                Dim isEditPanel As Boolean = False

                Dim panelOptionPath As String = AppInfoSettings.Current.GetPanelOptionPath(protoPanel.StyleName.ToString)
                Dim parentPanel As PanelControl = New PanelControl()

                ' A fresh PanelControl is passed in, and the returned panel supplies the PanelType
                ' used by the flags below.
                parentPanel = PageDefinitionPopulator.GetPanelCntrl(tmpColumns, parentPanel, protoPanel, panelOptionPath, tableDef)
                Dim isGallery As Boolean = False

                ' isGallery is True only for the Gallery style combined with the "Show Gallery"
                ' type.
                If (protoPanel.PanelStyle = "Gallery" AndAlso protoPanel.PanelType = "Show Gallery") Then
                    isGallery = True
                End If


                Dim isEditable As Boolean = PanelTemplateManager.IsPanelEditable(parentPanel.PanelType)

                Dim withPanelLabel As Boolean = True
                ' Table panels hide field labels, except for "Edit Multiple Records".
                If (PanelTemplateManager.IsTablePanel(parentPanel.PanelType)) AndAlso Not parentPanel.PanelType = "Edit Multiple Records" Then
                    withPanelLabel = False
                Else
                    withPanelLabel = True
                End If

                ' The gallery, add and edit flags are set only for Large device panels. On other
                ' devices they stay False.
                If protoPanel.DeviceSizeEnum = DeviceSizeEnum.Large Then
                    If protoPanel.PanelType = "Show Multiple Records" Then
                        isPanelGallery = True
                    End If

                    If protoPanel.PanelType = "Add One Record" Then
                        isAddPanel = True
                    End If

                    If protoPanel.PanelType = "Edit One Record" Then
                        isEditPanel = True
                    End If
                End If

                Dim panelDirection As PageDefinitionPopulator.FieldDirection = PageDefinitionPopulator.FieldDirection.Down


                ' tempColumnList collects the file companion field of each column shown in the UI.
                ' Those companion names are later removed from the sort choices.
                For Each column As ColumnDefinition In tableDef.GetColumns
                    If AppWizardUtils.ShouldExcludeFromUI(column) Then
                        Continue For
                    End If

                    FileCompFld = PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns, column.UniqueName, tempColumnList, pcFlips, schemaMgr)
                    If FileCompFld <> "" Then
                        tempColumnList.Add(FileCompFld)
                    End If
                Next


                Dim isPageStandard As Boolean = False

                If protoPanel.DeviceSizeEnum = DeviceSizeEnum.Large Then
                    isPageStandard = True
                End If

                'FB26748.
                Dim filterRightsSuffix As String = ""

                ' When the panel's compositor has queries, filterRightsSuffix takes the left
                ' content's Suffix of each query that has both a left and a right content. The
                ' last such query wins. A column whose DisplayName equals that suffix is left out
                ' of the sort list.
                If Not IsNothing(MainForm.Instance.CurrentStateManager.CDF) AndAlso Not IsNothing(MainForm.Instance.CurrentStateManager.CDF.GetCompositor(panelName, False)) AndAlso Not IsNothing(MainForm.Instance.CurrentStateManager.CDF.GetCompositor(panelName, False).querys) AndAlso MainForm.Instance.CurrentStateManager.CDF.GetCompositor(panelName, False).querys.Count > 0 Then
                    Dim queryObj As Cdf.Generated.QueryType
                    For Each queryObj In MainForm.Instance.CurrentStateManager.CDF.GetCompositor(panelName, False).querys

                        If queryObj.RightQueryContent IsNot Nothing AndAlso queryObj.LeftQueryContent IsNot Nothing Then
                            Dim rightQueryObj As Cdf.Generated.QueryContentType
                            Dim leftQueryObj As Cdf.Generated.QueryContentType

                            rightQueryObj = queryObj.RightQueryContent
                            leftQueryObj = queryObj.LeftQueryContent
                            filterRightsSuffix = leftQueryObj.Suffix
                        End If

                    Next
                End If

                ' Gets the panel's default visible columns, which may include duplicates, using
                ' the layout flags worked out above.
                Dim visibleColWithDup As ArrayList = PageDefinitionPopulator.GetDefaultFieldValueColumns(tableDef, parentPanel, panelOptionPath, isPanelGallery, isAddPanel, isEditPanel, isGallery, withPanelLabel, isEditable, schemaMgr, panelDirection)

                tmpColumns = visibleColWithDup.ToArray(GetType(ColumnDefinition))
                Dim maxCols As Integer = DesignerSettings.Current.MaxColsOnParentPanel
                ' The panel with ID 1 uses the parent-panel column cap. Every other panel uses the
                ' child-panel cap.
                If protoPanel.ID <> 1 Then
                    maxCols = DesignerSettings.Current.MaxColsOnChildPanel
                End If
                Dim tmpColFiltered As List(Of ColumnDefinition) = PageDefinitionPopulator.GetColumnToInclude(tmpColumns, maxCols)

                Dim enumList As New ArrayList

                ' The placeholder entry is always first, so it comes before the sorted column
                ' entries.
                enumList.Add(New DictionaryEntry("--PLEASE_SELECT--", "{Txt:PleaseSelect}"))
                For Each column As ColumnDefinition In tmpColFiltered

                    ' Image, binary, file, very large string, password and OLE columns cannot be
                    ' sort keys. Both DatabaseType and Type are checked.
                    If Not column.DatabaseType.Equals("Image") _
                        AndAlso Not column.DatabaseType.Equals("Binary") _
                        AndAlso Not column.Type.Equals("Image") _
                        AndAlso Not column.Type.Equals("Binary") _
                        AndAlso Not column.DatabaseType.Equals("File") _
                        AndAlso Not column.Type.Equals("VeryLargeString") _
                        AndAlso Not column.Type.Equals("Very Large String") _
                        AndAlso Not column.Type.Equals("File") _
                        AndAlso Not column.Type.Equals("Password") _
                        AndAlso Not column.DatabaseType.Equals("Ole Object") _
                        AndAlso Not column.Type.Equals("Ole Object") Then
                        ' counter starts at 1 and only rises when a column is accepted. With
                        ' maxSortsStr "10", the first ten qualifying columns in filtered order are
                        ' kept. Later ones fail the check, but the loop still runs through them.
                        If ((AppWizardUtils.DisplayInUi(column))) _
                            AndAlso _
                            (counter <= Integer.Parse(maxSortsStr)) _
                            AndAlso _
                            Not tempColumnList.Contains(column.DisplayName) _
                            AndAlso _
                            column.DisplayName <> filterRightsSuffix Then
                            counter = counter + 1
                            visibleColumns.Add(column.DisplayName)

                        End If
                    End If
                Next

                ' The alphabetical sort happens after the cap, so the cap picks columns by their
                ' filtered order, not by name.
                visibleColumns.Sort()

                For Each name As String In visibleColumns
                    ' Each column gives two entries. For example, "City" yields key "City Asc"
                    ' with text "<UI name> {Txt:Ascending}", and the matching "City Desc" entry.
                    ' Double quotes are stripped from the UI name.
                    Dim dispFldName As String = CommonUtils.GetColumnUIName(name, tableDef)
                    dispFldName = dispFldName.Replace("""", "")
                    enumList.Add(New DictionaryEntry(name & " Asc", dispFldName & " {Txt:Ascending}"))
                    enumList.Add(New DictionaryEntry(name & " Desc", dispFldName & " {Txt:Descending}"))
                Next

                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "OrderSort")


                Dim GenOrderSortName = tag.Identifier
                attrGroup.CreateOrUpdatePassthroughAttribute("AutoPostBack", "True")

                ' Only whether this result is empty matters. The TreatAs value written is always
                ' FieldFilter.
                Dim grpOrdInternalTreatAs As String = GetInternalTreatAs(insideItemTemplate, tag.Name)

                If grpOrdInternalTreatAs <> "" Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", "FieldFilter")
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyQuery", "False")
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyStaticList", "True")
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:GenerateSpecificItems", "True")
                    ' PriorityNo is written only inside this block. A group made without TreatAs
                    ' has no PriorityNo, so the scan above never counts it.
                    attrGroup.CreateOrUpdatePassthroughAttribute("PriorityNo", priorityNo.ToString)
                End If

                ' Large device panels get the mobileFilterInput class. All other panels get
                ' Filter_Input.
                If protoPanel.DeviceSizeEnum = DeviceSizeEnum.Large Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("CssClass", "mobileFilterInput")
                Else
                    attrGroup.CreateOrUpdatePassthroughAttribute("CssClass", "Filter_Input")
                End If

                ' The ascending and descending entries built above become the dropdown's fixed
                ' value list.
                attrGroup.CreateOrUpdateFVEnumerations(enumList)

                attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:Table", tableDef.TableName)
                Dim insideControl As String
                ' As in the Text branch, InsideControl comes from the node selected in the page
                ' object tree.
                insideControl = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
                If Not insideControl Is Nothing AndAlso insideControl.Trim <> "" Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", insideControl)
                End If
                ' Order-sort groups are added to the state manager's CDF under the tag identifier.
                MainForm.Instance.CurrentStateManager.CDF.AddCompositor(GenOrderSortName, attrGroup)
            ElseIf tag.Name.StartsWith("gen:textbox", StringComparison.InvariantCultureIgnoreCase) Then
                ' Follows the asp branch without a ControlClass attribute and without the
                ' list-control overrides.
                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "TextBox")

                If panelName <> "" Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", panelName)
                End If

                Dim internalTreatAs As String = GetInternalTreatAs(insideItemTemplate, tag.Name)
                If internalTreatAs <> "" Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
                End If
                attrGroup.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
                compDefinition.AddCompositor(attrGroup.Name, attrGroup)
            ElseIf tag.Name.StartsWith("gen:literal", StringComparison.InvariantCultureIgnoreCase) Then
                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "Literal")

                If panelName <> "" Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", panelName)
                End If

                Dim internalTreatAs As String = GetInternalTreatAs(insideItemTemplate, tag.Name)
                If internalTreatAs <> "" Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
                End If
                attrGroup.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
                compDefinition.AddCompositor(attrGroup.Name, attrGroup)
            ElseIf tag.Name.StartsWith("gen:label", StringComparison.InvariantCultureIgnoreCase) Then
                Dim attrGroup As New ComponentAttributeGroup(tag.Identifier, "Label")

                If panelName <> "" Then
                    attrGroup.CreateOrUpdateAttribute("InsideControl", panelName)
                End If
                ' The check is case-sensitive, so only identifiers containing "SortByLabel"
                ' exactly get the Txt:SortBy text.
                If tag.Identifier.Contains("SortByLabel") Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("Text", "Txt:SortBy", "ResourceReference")
                End If

                Dim internalTreatAs As String = GetInternalTreatAs(insideItemTemplate, tag.Name)
                If internalTreatAs <> "" Then
                    attrGroup.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", internalTreatAs)
                End If
                attrGroup.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
                compDefinition.AddCompositor(attrGroup.Name, attrGroup)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns "FieldValue", "FieldFilter" or "". When no parent layout exists, isInsideIT stays
    ''' "", neither comparison below matches, and the result is "". An item template, or a
    ''' RepeaterItem parent, always gives FieldValue. Otherwise literal and label controls give
    ''' FieldValue, and other controls give FieldFilter only on workflow or table panels.
    ''' </summary>
    Friend Shared Function GetInternalTreatAs(ByVal insideItemTemplate As Boolean, ByVal ctrlType As String) As String
        ' panelName is not used again. The guard below reads CurrentPanelName directly.
        Dim panelName As String = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
        Dim isInsideIT As String = ""

        If MainForm.Instance.CurrentDesignAndPreviewPage.GetPanelParentLayout() IsNot Nothing Then
            If insideItemTemplate OrElse MainForm.Instance.CurrentDesignAndPreviewPage.GetPanelParentLayout().Type = LayoutType.RepeaterItem Then
                isInsideIT = "True"
            Else
                isInsideIT = "False"
            End If
        End If

        If Not String.IsNullOrEmpty(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName) Then 'Should always terminate if CurrentPanelName is empty

            If InvariantEquals(isInsideIT, "true", True) Then
                Return "FieldValue"
            ElseIf InvariantEquals(isInsideIT, "false", True) Then
                ' ctrlType is the full tag name, compared case-insensitively. So "asp:Label" and
                ' "GEN:LITERAL" both match here.
                If (InvariantEquals(ctrlType, "gen:literal", True) OrElse InvariantEquals(ctrlType, "gen:label", True)) Then
                    Return "FieldValue"
                ElseIf (InvariantEquals(ctrlType, "literal", True) OrElse InvariantEquals(ctrlType, "label", True)) Then
                    Return "FieldValue"
                ElseIf (InvariantEquals(ctrlType, "asp:literal", True) OrElse InvariantEquals(ctrlType, "asp:label", True)) Then
                    Return "FieldValue"
                ElseIf MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType IsNot Nothing Then
                    ' A workflow data source type or a table panel type makes the control a
                    ' filter. Any other panel falls through to "".
                    If PanelTemplateManager.IsWorkFlowPanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelDataSourceType) OrElse PanelTemplateManager.IsTablePanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
                        Return "FieldFilter"
                    End If
                End If
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' For each tag it derives a name, makes it unique and renames the tag, then records the
    ''' identifier. It appends the tag's markup to the first cell of CurrentDataLayout and inserts a
    ''' tree node under the selected node.
    ''' </summary>
    Private Sub InsertAndUniquifyUnboundTag(ByVal ParamArray tagsToInsert() As Parser.Tag)
        Dim currentCell As ColumnControl
        Dim controlName As String
        Dim nameparts() As String
        Dim dictionaryKey As String
        Dim newNode As TreeNode
        For Each tag As Parser.Tag In tagsToInsert
            ' Tell the data layout about this control (and add to viewstate)
            'Special case for gen:panel tags. Use just the name part of the id.
            controlName = Nothing
            If tag.HasIdentifier Then
                controlName = tag.Identifier
            ElseIf tag.Name.StartsWith("gen:", StringComparison.InvariantCultureIgnoreCase) Then
                nameparts = tag.Name.Split(":"c)
                If nameparts.Length > 0 Then
                    tag.UpdateAttribute("NAME", nameparts(nameparts.Length - 1))
                    controlName = tag.Identifier
                End If
            End If

            If controlName IsNot Nothing Then
                ' The unique name replaces the name attribute if it holds the current identifier.
                ' Otherwise it replaces the id attribute.
                controlName = GetUniqueName(controlName, False, False)

                If tag.GetAttribute("name") = tag.Identifier Then
                    tag.UpdateAttribute("name", controlName)
                ElseIf tag.GetAttribute("id") = tag.Identifier Then
                    tag.UpdateAttribute("id", controlName)
                End If

                ' The key is taken after the rename and stored in invariant upper case. Any lookup
                ' against masterDictionary must use the same casing.
                dictionaryKey = InvariantUCase(tag.Identifier)
                masterDictionary.Add(dictionaryKey, "")
            End If


            ' A layout with no rows gets one row holding one empty cell, so Row(0).Cell(0) exists
            ' below.
            If (CurrentDataLayout.Row Is Nothing) OrElse (CurrentDataLayout.Row.Length = 0) Then
                CurrentDataLayout.Row = New RowControl() {New RowControl()}
                CurrentDataLayout.Row(0).Cell = New ColumnControl() {New ColumnControl()}
            End If
            currentCell = CurrentDataLayout.Row(0).Cell(0)

            If currentCell.Value = "" Then
                ' Each tag is prefixed with the literal "junk". For example, inserting tag X then
                ' tag Y into an empty cell gives "junkX", then "junkXjunkY".
                currentCell.Value = "junk" & tag.ToString()
            Else
                currentCell.Value += "junk" & tag.ToString()
            End If
            'after insert it, need to change the tag in the cell value into a junk text since tag with no identifier not needed.
            If tag.CloseTag IsNot Nothing Then
                ' The close tag is appended right after its opening tag, so paired markup stays
                ' together in the cell text.
                currentCell.Value += tag.CloseTag.ToString()
            End If

            newNode = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
            ' The node is labelled with the identifier after the rename, so the tree shows the
            ' unique name.
            DesignAndPreviewPage.InsertNewNodeToTree(newNode, CurrentDataLayout, Nothing, tag.Identifier)

        Next

    End Sub
    ''' <summary>
    ''' Applies the same renaming and masterDictionary recording to every tag in
    ''' GetAllTagsRecursively. It leaves the data layout and the page object tree unchanged.
    ''' </summary>
    Private Sub UniquifyUnboundTag(ByVal ParamArray tagToUniquify() As Parser.Tag)

        Dim tagChildren As ArrayList
        Dim nameparts() As String
        Dim dictionaryKey As String

        For Each myTag As Parser.Tag In tagToUniquify
            tagChildren = myTag.GetAllTagsRecursively

            For Each tag As Parser.Tag In tagChildren
                'Special case for gen:panel tags. Use just the name part of the id.
                Dim controlName As String = Nothing
                If tag.HasIdentifier Then
                    controlName = tag.Identifier
                ElseIf tag.Name.StartsWith("gen:", StringComparison.InvariantCultureIgnoreCase) Then
                    nameparts = tag.Name.Split(":"c)
                    If nameparts.Length > 0 Then
                        tag.UpdateAttribute("NAME", nameparts(nameparts.Length - 1))
                        controlName = tag.Identifier
                    End If
                End If

                If controlName IsNot Nothing Then
                    ' Renaming follows the same name-then-id order as in
                    ' InsertAndUniquifyUnboundTag.
                    controlName = GetUniqueName(controlName, False, False)
                    If tag.GetAttribute("name") = tag.Identifier Then
                        tag.UpdateAttribute("name", controlName)
                    ElseIf tag.GetAttribute("id") = tag.Identifier Then
                        tag.UpdateAttribute("id", controlName)
                    End If

                    dictionaryKey = InvariantUCase(tag.Identifier)
                    masterDictionary.Add(dictionaryKey, "")
                End If


            Next


        Next


    End Sub
End Class
End Namespace
