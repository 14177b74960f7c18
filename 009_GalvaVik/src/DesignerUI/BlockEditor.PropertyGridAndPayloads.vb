' Backs the block editor's property grid and the dialogs opened from it, and defines the data
' classes those dialogs use. ShowPagePropertyDialog and the query wizard menu handlers first save
' through Save, which commits pending edits and writes the state manager's files, and then open
' modal wizards on the panel. PropertyGrid_PropertyValueChanged sends each edited value to one
' place: the page's own attributes, a compositor's passthrough attributes in CompDef, or a tag
' attribute in DataGridEditor1. It then records an undo step. The dropdown handler keeps the
' grid's current tag in step with the control picked in the property sheet, and a flag stops it
' from running again while it is already working. SumsAndCountsPayload and ChartsPayload hold
' alternative chains of Join objects plus the one chain that is selected, and ToolBoxPanelStyles
' judges whether a style suits a table.
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Common
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Common
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    Partial Friend Class BlockEditor
        Inherits System.Windows.Forms.UserControl

#Region " Page Properties Dialog "


        ''' <summary>
        ''' Saves first so the wizard reads up-to-date files, then opens BindingWizard on the state
        ''' manager's XML file. On OK it records one undo step named "Properties Changes", marks the
        ''' page dirty, refreshes the tree and re-raises the current tag change so the grid's views
        ''' follow the wizard's edits. On cancel nothing is recorded.
        ''' </summary>
        Friend Sub ShowPagePropertyDialog(ByVal genTagName As String, ByVal startTab As BindingWizard.StartingTab,
                                            Optional ByVal pageNode As Boolean = False, Optional ByVal mode As BindingWizard.BindingMode = BindingWizard.BindingMode.Advanced,
                                            Optional ByVal dialogHeight As Integer = 650)

            ' The path is read before Save runs, so the wizard opens the file that was current
            ' when the method was entered.
            Dim enclosingFilePath As String = MainForm.Instance.CurrentStateManager.XMLFilePath

            Try
                ' A False result means writing the state files failed, and the dialog is not
                ' shown. When ContextManager has saving disabled, Save returns True without
                ' writing, and the wizard still opens.
                If Save() = False Then
                    Return
                End If
                Dim dlg As New BindingWizard

                ' A second store just before the wizard opens; if it fails the method leaves
                ' without showing the dialog.
                If MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") = False Then
                    Return
                End If

                ' A Nothing, empty or blank name such as " " falls back to CurrentPanelName.
                If genTagName Is Nothing OrElse genTagName.Trim() = "" Then
                    genTagName = CurrentPanelName
                End If
                ' pageNode overrides the fallback above: even a given name becomes Nothing, so the
                ' wizard works on the page rather than on a tag.
                If pageNode Then
                    genTagName = Nothing
                End If

                dlg.Open(enclosingFilePath, dialogHeight, genTagName, mode, startTab, False)
                If dlg.DialogResult = DialogResult.OK Then
                    Dim s As String = "Properties Changes"
                    ' The undo entry keeps the grid's current position so that undoing returns the
                    ' grid there.
                    Dim p As New Position(DataGridEditor1.CurrentGrid.Position)
                    MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(s, p, True, False, False)
                    DesignAndPreviewPage.IsDirty = True
                    MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)
                    If DataGridEditor1 IsNot Nothing Then
                        DataGridEditor1.CurrentGrid.RaiseCurrentTagChangedIfNecessary(True)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            Finally
                ' The cursor is reset in Finally, so the early returns and the OK path all leave
                ' it at the default.
                Me.Cursor = Cursors.Default
            End Try
        End Sub

#End Region

        '// Open QueryWizard
        Private Sub selectMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Each menu item carries its panel name in Tag. The four handlers differ only in the
            ' wizard step they open: SelectStep here, then TablesStep, QueryStep and OrderByStep.
            Dim panelname As String = CType(sender, ToolStripMenuItem).Tag.ToString()
            ShowQueryWizardDialog(panelname, "SelectStep")
        End Sub
        Private Sub fromMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim panelname As String = CType(sender, ToolStripMenuItem).Tag.ToString()
            ShowQueryWizardDialog(panelname, "TablesStep")
        End Sub
        Private Sub whereMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim panelname As String = CType(sender, ToolStripMenuItem).Tag.ToString()
            ShowQueryWizardDialog(panelname, "QueryStep")
        End Sub
        Private Sub orderByMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim panelname As String = CType(sender, ToolStripMenuItem).Tag.ToString()
            ShowQueryWizardDialog(panelname, "OrderByStep")
        End Sub

        ''' <summary>
        ''' Shared, so it reaches the editor through MainForm.Instance's current page instead of Me.
        ''' A panel with no compositor yet gets the wizard so one can be built. An existing
        ''' compositor is refused when its linked table is VIRTUAL or its PanelStyle is one of five
        ''' many-to-many styles; in every other case the wizard opens. Each dialog is shown modally
        ''' and disposed as soon as it closes.
        ''' </summary>
        Friend Shared Sub ShowQueryWizardDialog(ByVal panelname As String, ByVal stepname As String)
            ' Both values are looked up by panel name and only passed on to the wizard
            ' constructor.
            Dim pageName As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControl(panelname)
            Dim repeatedPanelInsideItemTemplate As Boolean = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideItemTemplate(panelname)
            If Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.IsCompositorExisting(panelname) Then
                Dim dlg1 As New PageBuilderWizardDialog(stepname, panelname, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, pageName, repeatedPanelInsideItemTemplate)
                dlg1.ShowDialog()
                dlg1.Dispose()
            Else
                Dim datacontrol As Cdf.ComponentAttributeGroup = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositor(panelname, False)
                ' tableDef is Nothing when the compositor's table has no linked definition; the
                ' VIRTUAL test then fails and the PanelStyle test decides.
                Dim tableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(datacontrol.TableName)
                If tableDef IsNot Nothing AndAlso tableDef.Type = TABLETYPES.VIRTUAL Then
                    MessageBox.Show("This data source is corresponded to a custom query and cannot be edited.", "Query Wizard", MessageBoxButtons.OK)
                ElseIf datacontrol.IsAttributePresent("PanelStyle") AndAlso Not IsNothing(datacontrol.GetAttribute("PanelStyle", Nothing)) Then
                    ' Example: a PanelStyle of ShowManyToMany_Record matches the last comparison
                    ' and is refused, while a style such as ShowTableRelated matches none and
                    ' opens the wizard.
                    If datacontrol.GetAttribute("PanelStyle", Nothing).Equals(StyleNameEnum.ShowManyToMany_Child.ToString()) OrElse
                        datacontrol.GetAttribute("PanelStyle", Nothing).Equals(StyleNameEnum.ShowManyToMany_EditRecord.ToString()) OrElse
                        datacontrol.GetAttribute("PanelStyle", Nothing).Equals(StyleNameEnum.ShowManyToMany_GroupBy.ToString()) OrElse
                        datacontrol.GetAttribute("PanelStyle", Nothing).Equals(StyleNameEnum.ShowManyToMany_EnhancedWithDetailBelow.ToString()) OrElse
                        datacontrol.GetAttribute("PanelStyle", Nothing).Equals(StyleNameEnum.ShowManyToMany_Record.ToString()) Then
                        MessageBox.Show("This data source cannot be edited.", "Query Wizard", MessageBoxButtons.OK)
                    Else
                        Dim dlg1 As New PageBuilderWizardDialog(stepname, panelname, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, pageName, repeatedPanelInsideItemTemplate)
                        dlg1.ShowDialog()
                        dlg1.Dispose()
                    End If
                Else
                    ' A compositor without a PanelStyle is edited like any other existing panel.
                    Dim dlg1 As New PageBuilderWizardDialog(stepname, panelname, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, pageName, repeatedPanelInsideItemTemplate)
                    dlg1.ShowDialog()
                    dlg1.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True at once when ContextManager has saving disabled. Otherwise it commits
        ''' pending edits, writes the state files and returns False if that write fails. On success
        ''' it updates the buttons, marks the page dirty and refreshes the tree. The cursor seen on
        ''' entry is restored in Finally on every path.
        ''' </summary>
        Friend Function Save() As Boolean
            Dim saveCursor As System.Windows.Forms.Cursor = Me.Cursor
            Try
                If ContextManager.SaveContext = ContextManager.SaveState.Disabled Then
                    Return True
                End If

                ' Committing must come before StoreStateToFiles so that edits still pending in the
                ' editor are in the files written.
                CommitChanges()

                If MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") = False Then
                    Return False
                End If

                ' The wait cursor is set only after the files are stored, so it covers the button
                ' update and tree refresh.
                Me.Cursor = Cursors.WaitCursor

                MainForm.Instance.CurrentStateManager.UpdateButtons(True)

                DesignAndPreviewPage.IsDirty = True
                MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)
                Return True
            Catch ex As Exception
                Throw ex
            Finally
                Me.Cursor = saveCursor
            End Try
        End Function

        ''' <summary>
        ''' Looks through the current code tabs, at every depth, for controls named "codeEditor" and
        ''' sets the line number margin on the first one found. Any exception, including when no
        ''' such control exists, is swallowed, so the call never fails for the caller.
        ''' </summary>
        Friend Sub ShowLineNumberForCode(ByVal Show As Boolean)
            Try
                If _CurrentCodeTabs IsNot Nothing AndAlso _CurrentCodeTabs.Controls.Find("codeEditor", True) IsNot Nothing Then
                    Dim CodeEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(_CurrentCodeTabs.Controls.Find("codeEditor", True)(0), ActiproSoftware.SyntaxEditor.SyntaxEditor)
                    CodeEditor.LineNumberMarginVisible = Show
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Runs in two phases. The first turns the old and new values into strings, leaves when
        ''' they match, and on a proforma page restores the old value and leaves. The second sends
        ''' the new value to the page, to a compositor's passthrough attributes or to a tag
        ''' attribute, and then records an undo step. Only the second phase is inside the Try whose
        ''' Finally sets the save context.
        ''' </summary>
        Private Sub PropertyGrid_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropertySheet.PropertyValueChanged
            '// Try to detect if we have a property grid mismatch condition, in which case we clean up and exit
            Dim newValue As String = ""
            Dim oldValue As String = ""
            Dim ptName As String
            Try
                ' ptName names the attribute the edited grid item maps to; it is used both to
                ' write the new value and to restore the old one.
                ptName = PropertyGridUtils.GetPassthroughAttributeName(e.ChangedItem)

                If e.OldValue IsNot Nothing Then
                    oldValue = e.OldValue.ToString()
                End If
                If e.ChangedItem.Value IsNot Nothing Then
                    newValue = e.ChangedItem.Value.ToString()
                End If

                ' The comparison is between string forms, so Nothing and "" count as equal and no
                ' change is recorded.
                If oldValue = newValue Then Exit Sub

                ' On a proforma page the edit is not kept: the recreate step runs and the old
                ' string is written back to the selected object.
                If MainForm.Instance.CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
                    MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
                    PropertyGridUtils.SetProperty(PropertySheet.SelectedObject, ptName, oldValue)
                    Exit Sub
                End If
            Catch ex As Exception
            End Try


            Try
                ' Starts False and is set True only for visual tags. Branches that have already
                ' stored the value set it back to False, which skips the tag attribute write at
                ' the end.
                Dim TagLevelAction As Boolean = False 'data/format condition
                Dim selectedTag As Parser.Tag = PropertySheet.SelectedTag
                Dim attributes As Cdf.ComponentAttributeGroup

                ' An ID edit is handled alone: only a control on the layout can be renamed, and
                ' only through the grid editor. A refused rename writes the old ID back. The
                ' method exits before the undo step, but the Finally still runs.
                If ptName = "ID" Then
                    If PropertySheet.SelectedControlOnLayout = False Then
                        GalvaVik.Designer.WizardUtils.ShowInfo(MainForm.Instance, "Error", "This control cannot be renamed.")
                        PropertyGridUtils.SetProperty(PropertySheet.SelectedObject, "ID", oldValue)
                    Else    '//today we have only one Id. 
                        If DataGridEditor1.RenameSelectedTag(newValue) = False Then
                            PropertyGridUtils.SetProperty(PropertySheet.SelectedObject, "ID", oldValue)
                        End If
                    End If
                    Exit Sub
                End If
                ' CustomProperties of a chart control is checked first; a non-empty message
                ' rejects the edit and restores the old text.
                If PropertySheet.SelectedObject.GetType().IsSubclassOf(GetType(System.Web.UI.DataVisualization.Charting.Chart)) AndAlso ptName = "CustomProperties" Then
                    Dim msg As String = CommonUtils.ValidateChartsCustomProperty(newValue)
                    If Not String.IsNullOrEmpty(msg) Then
                        GalvaVik.Designer.WizardUtils.ShowInfo(MainForm.Instance, "Error", msg)
                        PropertyGridUtils.SetProperty(PropertySheet.SelectedObject, "CustomProperties", oldValue)
                        Exit Sub
                    End If
                End If

                ' Color values are replaced by GetColorInString's form, so both the stored value
                ' and the default comparison below use that form.
                If e.ChangedItem.PropertyDescriptor.PropertyType Is GetType(Color) Then
                    Dim propertyColor As Color = CType(e.ChangedItem.Value, Color)
                    newValue = PropertyGridUtils.GetColorInString(propertyColor)
                End If

                'Note design specific properties have property name in upper case.
                If selectedTag.Name.StartsWith("GEN:", StringComparison.InvariantCultureIgnoreCase) Then 'non visual tags
                    ' GEN: tags are the non-visual ones. GEN:PAGE writes to CompDef's own
                    ' attributes. Any other GEN: tag writes a passthrough attribute only when its
                    ' compositor exists and the property has no SpecialNamingAttribute.
                    If selectedTag.Name = "GEN:PAGE" Then
                        CompDef.CreateOrUpdateSelfAttribute(ptName, newValue)
                    Else
                        'page, dataStore, parameterList, field
                        If CompDef.IsCompositorExisting(selectedTag.Identifier) Then
                            If e.ChangedItem.PropertyDescriptor.Attributes(GetType(SpecialNamingAttribute)) Is Nothing Then
                                attributes = CompDef.GetCompositor(selectedTag.Identifier, False)
                                PropertyGridUtils.UpdatePassthroughAttributes(attributes, ptName, newValue)
                            End If
                        End If
                    End If
                Else
                    ' A visual tag: the value is stored at tag level unless a branch below has
                    ' already stored it as a passthrough attribute.
                    TagLevelAction = True
                    If CompDef.IsCompositorExisting(selectedTag.Identifier) Then
                        attributes = CompDef.GetCompositor(selectedTag.Identifier, False)
                        ' ControlClass names the web control type. An instance is created by that
                        ' name from the System.Web controls assembly, then AjaxControlToolkit,
                        ' then the charting assembly, stopping at the first one that gives an
                        ' object. HasProperty can then tell the control's real properties from
                        ' passthrough ones.
                        Dim asspName As String = attributes.GetAttribute("ControlClass", "")

                        Dim obj As Object
                        If obj Is Nothing Then
                            obj = CommonUtils.CreateObject(System.Reflection.Assembly.GetAssembly(GetType(System.Web.UI.WebControls.TextBox)), asspName)
                        End If
                        If obj Is Nothing Then
                            obj = CommonUtils.CreateObject(System.Reflection.Assembly.GetAssembly(GetType(AjaxControlToolkit.TabContainer)), asspName)
                        End If
                        If obj Is Nothing Then
                            obj = CommonUtils.CreateObject(System.Reflection.Assembly.GetAssembly(GetType(System.Web.UI.DataVisualization.Charting.Chart)), asspName)
                        End If
                        ' Example routes: a property in the "[Application generation]" category
                        ' becomes a passthrough attribute. One with SpecialNamingAttribute is not
                        ' stored here. A name the control class lacks becomes a passthrough
                        ' attribute. A real property of the control, or any property when no
                        ' instance was created, is written at tag level below.
                        If CType(e.ChangedItem.PropertyDescriptor.Attributes(GetType(System.ComponentModel.CategoryAttribute)), CategoryAttribute).Category = "[Application generation]" Then
                            PropertyGridUtils.UpdatePassthroughAttributes(attributes, ptName, newValue)
                            TagLevelAction = False  '// skip the data/format step
                        ElseIf Not obj Is Nothing Then
                            If e.ChangedItem.PropertyDescriptor.Attributes(GetType(SpecialNamingAttribute)) IsNot Nothing Then
                                TagLevelAction = False  '// skip the data/format step
                            ElseIf Not PropertyGridUtils.HasProperty(obj, ptName) Then
                                PropertyGridUtils.UpdatePassthroughAttributes(attributes, ptName, newValue)
                                TagLevelAction = False  '// skip the data/format step
                            End If
                        End If
                        ' Properties marked ShowRereshDataSource make the data source tab reset
                        ' for this compositor the next time it is visited.
                        If e.ChangedItem.PropertyDescriptor.Attributes(GetType(ShowRereshDataSource)) IsNot Nothing Then
                            'need to refresh the data source tack since multiple selection require this setting on entry
                            DataSourceTab.ResetOnNextVisit(attributes, True)
                        End If

                        ' Properties marked ShowRereshFormula make the formula tab reset on its
                        ' next visit, and the block below reloads the property grid so that
                        ' dependent properties are shown afresh.
                        If e.ChangedItem.PropertyDescriptor.Attributes(GetType(ShowRereshFormula)) IsNot Nothing Then
                            Dim cd As PanelControl = PanelProtoType
                            Dim tagType As String = ""
                            If cd IsNot Nothing Then
                                tagType = cd.PanelType
                            End If
                            'need to refresh the formula tab
                            FormulaTab.ResetOnNextVisit(attributes)
                        End If

                        If e.ChangedItem.PropertyDescriptor.Attributes(GetType(ShowRereshFormula)) IsNot Nothing Then
                            PropertySheet.RefreshPropertyGrid(PropertySheet.SelectedTag, CompDef)
                        End If

                    End If

                    ' The attribute name is lower-cased. A value equal to the property's
                    ' DefaultValue, or "" when there is none, is removed by passing Nothing.
                    ' Example: with DefaultValue False, a new value "False" clears the attribute
                    ' and "True" stores it.
                    If TagLevelAction Then
                        Dim attr As DefaultValueAttribute = CType(e.ChangedItem.PropertyDescriptor.Attributes(GetType(DefaultValueAttribute)), DefaultValueAttribute)
                        Dim defval As String = ""
                        If attr Is Nothing OrElse attr.Value Is Nothing Then
                            defval = ""
                        Else
                            defval = attr.Value.ToString()
                        End If

                        If newValue = defval Then
                            DataGridEditor1.UpdateTagAttribute(selectedTag.Identifier, ptName.ToLower(), Nothing)
                        Else
                            DataGridEditor1.UpdateTagAttribute(selectedTag.Identifier, ptName.ToLower(), newValue)
                        End If
                    End If
                End If
                ' Reached after every successful routing. The undo step is named from the tag and
                ' attribute, for example "Change on Panel1.Width", and keeps the grid position.
                Dim pos As New Position(DataGridEditor1.CurrentGrid.Position)

                Dim ns As String = "Change on " & selectedTag.Identifier & "." & ptName

                MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(ns, pos, False, False, False)

            Catch e1 As Exception
                Throw e1
            Finally
                ' Runs whenever the second phase ends, even when it throws. The exits in the first
                ' phase are outside this Try and leave the save context unchanged.
                ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
            End Try
        End Sub

        ''' <summary>
        ''' True while PropertySheet_DropdownSelectionChanged is running.
        ''' </summary>
        Friend ReadOnly Property PropertyGridSelectedControlChanging() As Boolean
            Get
                Return _PropertyGridSelectedControlChanging
            End Get
        End Property

        ''' <summary>
        ''' SyncLock on DataGridEditor1 together with the flag makes selection events raised during
        ''' the work, for example by SetTagSelected, leave at once. The grid is refreshed first.
        ''' Syncing happens only when a control is named and no tag change is already under way.
        ''' </summary>
        Private Sub PropertySheet_DropdownSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertySheet.DropdownSelectionChanged

            SyncLock DataGridEditor1
                If _PropertyGridSelectedControlChanging Then Exit Sub
                Try
                    _PropertyGridSelectedControlChanging = True

                    Dim selectedTag As Parser.Tag = PropertySheet.SelectedTag
                    Dim cname As String = PropertySheet.SelectedControlName

                    '// we need to refresh the property grid to reflect any changed format and data properties
                    PropertySheet.RefreshPropertyGrid(PropertySheet.SelectedTag, CompDef)

                    If PropertySheet.SelectedControlName <> "" AndAlso currrentTagChanging = False Then
                        ' Nothing needs to be synced when the grid's current tag already is the
                        ' control picked in the dropdown.
                        If DataGridEditor1.CurrentGrid.CurrentTagID <> PropertySheet.SelectedControlName Then 'render necessity
                            Dim paylo As href.Controls.PropGridEx.PayLoad = PropertySheet.GetPayLoad(DataGridEditor1.CurrentGrid.CurrentTagID)
                            Dim selPaylo As href.Controls.PropGridEx.PayLoad = PropertySheet.GetPayLoad(PropertySheet.SelectedControlName)
                            ' Example: grid on a layout tag and dropdown on the page, which is off
                            ' the layout. sel is True and selnew is False, so the grid selects the
                            ' page and the code tabs are updated by name. When both are off the
                            ' layout, only the code tabs are updated.
                            Dim sel As Boolean = ((Not paylo Is Nothing) AndAlso (paylo.OnLayout = True))
                            Dim selnew As Boolean = ((Not selPaylo Is Nothing) AndAlso (selPaylo.OnLayout = True))
                            If (sel OrElse selnew) Then
                                DataGridEditor1.CurrentGrid.SetTagSelected(PropertySheet.SelectedControlName, True)
                            End If
                            ' A control off the layout (the page) is not the grid's tag: its tabs are asked by name.
                            If Not selnew Then DataGridEditor1.UpdateCodeTabs(PropertySheet.SelectedControlName, False)
                        End If
                        PropertySheet.SelectedControlName = PropertySheet.SelectedControlName
                    End If
                Catch
                Finally
                    ' The flag is cleared in Finally, and the Catch swallows errors, so a failure
                    ' does not block later selections.
                    _PropertyGridSelectedControlChanging = False
                End Try
            End SyncLock
        End Sub


        '// First step upward to combine parent property grid category name with 
        '// child property grid label (parent name+'-'+child name)
        '// Aug 2012 added postfix for scalability (recursive) added safety net
        Private Function GetPassthroughAttributeName(ByVal item As GridItem, Optional ByVal postfix As String = "") As String
            ' Walks up to the nearest Category, putting each label and a dash in front. Example:
            ' Width under Size under category Layout gives "Size-Width-", trailing dash included.
            ' An item with no Category ancestor gives "".
            If item.GridItemType = GridItemType.Category Then
                Return postfix
            End If
            If Not item.Parent Is Nothing Then
                Return GetPassthroughAttributeName(item.Parent, item.Label & "-" & postfix)
            End If
            Return ""
        End Function

        '// Get the category name in the PGrid
        Private Function GetGridItemCategory(ByVal item As GridItem) As String
            ' Returns the label of the nearest Category ancestor, or the item's own label if it is
            ' a Category; "" when there is none.
            If item.GridItemType = GridItemType.Category Then
                Return item.Label
            End If
            If Not item.Parent Is Nothing Then
                Return GetGridItemCategory(item.Parent)
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Describes an aggregate over TargetField reached through one of several alternative join
        ''' chains. Each inner list in _Joins is one chain, and SelectedPathIndex picks which one is
        ''' in use. The constructor that takes a join makes a single one-join chain and takes the
        ''' target table from that join's ToTable.
        ''' </summary>
        Friend Class SumsAndCountsPayload
            ''' <summary>
            ''' The aggregate applied to the target field; GetActionString gives its text form, with
            ''' Average written as "Avg".
            ''' </summary>
            <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
            Friend Enum Actions
                Sum
                Count
                Average
                Min
                Max
            End Enum

            ''' <summary>
            ''' Leaves _Joins Nothing and the index at -1; Clone starts from this and adds copied
            ''' chains.
            ''' </summary>
            Friend Sub New()
            End Sub
            Friend Sub New(ByVal j As Join, ByVal tField As String, ByVal action As Actions)
                If j IsNot Nothing Then
                    _Joins = New List(Of List(Of Join))
                    Dim l As New List(Of Join)
                    l.Add(j)
                    _Joins.Add(l)
                    _TargetTable = j.ToTable
                End If
                _TargetField = tField
                _Action = action
            End Sub

            ''' <summary>
            ''' A Nothing argument is ignored. The list is kept by reference, so later changes made
            ''' through the caller's list show up in the payload.
            ''' </summary>
            Friend Sub AddJoinList(ByVal j As List(Of Join))
                If j IsNot Nothing Then
                    If _Joins Is Nothing Then
                        _Joins = New List(Of List(Of Join))
                    End If
                    _Joins.Add(j)
                End If
            End Sub

            ''' <summary>
            ''' The getter corrects the stored value: an index at or beyond Count is reset to 0 and
            ''' stored, and with no chains it becomes -1. Example with 3 chains: set 5 and the
            ''' getter returns 0; set 2 and it returns 2. A negative value set from outside is
            ''' returned as it is.
            ''' </summary>
            Friend Property SelectedPathIndex() As Integer
                'This is very important. 
                'If there are some elements in List(_Joins), we should only return integer larger than 0 or less than _Joins.Count
                'If there is no element in List(_Joins), return -1
                Get
                    If _Joins IsNot Nothing AndAlso _Joins.Count > 0 Then
                        If _SelectedPathIndex < _Joins.Count Then
                            Return _SelectedPathIndex
                        Else
                            _SelectedPathIndex = 0
                            Return _SelectedPathIndex
                        End If
                    Else
                        _SelectedPathIndex = -1
                        Return _SelectedPathIndex
                    End If
                End Get
                Set(ByVal value As Integer)
                    _SelectedPathIndex = value
                End Set
            End Property
            ''' <summary>
            ''' Also resets an out-of-range index, negatives included, to 0, so the initial -1
            ''' resolves to the first chain. Returns Nothing when there are no chains.
            ''' </summary>
            Friend Function GetSelectedPath() As List(Of Join)
                If _Joins Is Nothing OrElse _Joins.Count = 0 Then Return Nothing
                If _SelectedPathIndex < 0 OrElse _SelectedPathIndex >= _Joins.Count Then
                    _SelectedPathIndex = 0
                End If
                Return _Joins(_SelectedPathIndex)
            End Function
            ''' <summary>
            ''' Example: with 2 chains, index 2 or more gives Nothing.
            ''' </summary>
            Friend Function GetPath(ByVal index As Integer) As List(Of Join)
                If _Joins Is Nothing OrElse _Joins.Count <= index Then
                    Return Nothing
                End If
                Return _Joins(index)
            End Function

            ''' <summary>
            ''' Maps each action to its text: Sum, Count, Min and Max keep their names and Average
            ''' becomes "Avg".
            ''' </summary>
            Friend Shared Function GetActionString(ByVal action As Actions) As String
                Select Case action
                    Case Actions.Average
                        Return "Avg"
                    Case Actions.Count
                        Return "Count"
                    Case Actions.Max
                        Return "Max"
                    Case Actions.Min
                        Return "Min"
                    Case Actions.Sum
                        Return "Sum"
                End Select
            End Function

            ''' <summary>
            ''' When no table is set, it is taken from the ToTable of the last join in the selected
            ''' chain and cached. Example: a chain Orders to Customers to Regions gives Regions.
            ''' Once cached, it is not worked out again when SelectedPathIndex changes unless
            ''' Nothing is set first.
            ''' </summary>
            Friend Property TargetTable() As SchemaManagement.XmlTableDefinition
                Get
                    If _TargetTable Is Nothing AndAlso _Joins IsNot Nothing AndAlso _Joins.Count > 0 Then
                        _TargetTable = GetSelectedPath(GetSelectedPath.Count - 1).ToTable
                    End If
                    Return _TargetTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _TargetTable = value
                End Set
            End Property
            Friend Property TargetField() As String
                Get
                    Return _TargetField
                End Get
                Set(ByVal value As String)
                    Me._TargetField = value
                End Set
            End Property
            Friend Property Joins() As List(Of List(Of Join))
                Get
                    Return _Joins
                End Get
                Set(ByVal value As List(Of List(Of Join)))
                    _Joins = value
                End Set
            End Property
            Friend Property Action() As Actions
                Get
                    Return _Action
                End Get
                Set(ByVal value As Actions)
                    _Action = value
                End Set
            End Property

            ''' <summary>
            ''' Each chain is rebuilt from Join.Clone copies, so table definitions stay shared while
            ''' the lists are new. Action, field and target table are copied over. The selected
            ''' index is not, so the clone's selection resolves to the first chain.
            ''' </summary>
            Friend Function Clone() As SumsAndCountsPayload
                Dim clonedPayload As New SumsAndCountsPayload
                If Me._Joins IsNot Nothing AndAlso Me._Joins.Count > 0 Then
                    For Each l As List(Of Join) In Me._Joins
                        Dim clonedList As New List(Of Join)
                        For Each j As Join In l
                            clonedList.Add(j.Clone)
                        Next
                        clonedPayload.AddJoinList(clonedList)
                    Next
                End If
                clonedPayload.Action = Me._Action
                clonedPayload.TargetField = Me._TargetField
                clonedPayload.TargetTable = Me._TargetTable
                Return clonedPayload
            End Function

            ''' <summary>
            ''' May be Nothing after the parameterless constructor; every member here checks for
            ''' that before using it.
            ''' </summary>
            Private _Joins As List(Of List(Of Join))
            Private _TargetTable As SchemaManagement.XmlTableDefinition
            Private _TargetField As String
            Private _Action As Actions
            ''' <summary>
            ''' -1 means no chain is selected.
            ''' </summary>
            Private _SelectedPathIndex As Integer = -1
        End Class

        ''' <summary>
        ''' Holds the same join-chain selection as SumsAndCountsPayload, plus a from-side table and
        ''' field, an aggregate action and chart properties. Its members read _Joins.Count without a
        ''' Nothing check, so they need _Joins to be set, as the parameterless constructor does.
        ''' </summary>
        Friend Class ChartsPayload
            Friend Sub New()
                _Joins = New List(Of List(Of Join))
            End Sub
            ''' <summary>
            ''' A given join becomes a single one-join chain, and its ToTable becomes the target
            ''' table; the from side is taken from the arguments.
            ''' </summary>
            Friend Sub New(ByVal j As Join, ByVal toField As String, ByVal fromTable As SchemaManagement.XmlTableDefinition, ByVal fromField As String, ByVal action As SumsAndCountsPayload.Actions)
                If j IsNot Nothing Then
                    _Joins = New List(Of List(Of Join))
                    Dim l As New List(Of Join)
                    l.Add(j)
                    _Joins.Add(l)
                    _TargetTable = j.ToTable
                End If
                _TargetField = toField
                _FromTable = fromTable
                _FromField = fromField
                _Action = action
            End Sub
            Friend Property Action() As SumsAndCountsPayload.Actions
                Get
                    Return _Action
                End Get
                Set(ByVal value As SumsAndCountsPayload.Actions)
                    _Action = value
                End Set
            End Property
            Friend Property ChartProperties() As SpecialChartProperties
                Get
                    Return _chartProperties
                End Get
                Set(ByVal value As SpecialChartProperties)
                    Me._chartProperties = value
                End Set
            End Property
            Friend Sub AddJoinList(ByVal j As List(Of Join))
                If j IsNot Nothing Then
                    If _Joins Is Nothing Then
                        _Joins = New List(Of List(Of Join))
                    End If
                    _Joins.Add(j)
                End If
            End Sub
            ''' <summary>
            ''' Corrects the index in the same way as SumsAndCountsPayload: at or beyond Count gives
            ''' 0, no chains gives -1.
            ''' </summary>
            Friend Property SelectedPathIndex() As Integer
                'This is very important. 
                'If there are some elements in List(_Joins), we should only return integer larger than 0 or less than _Joins.Count
                'If there is no element in List(_Joins), return -1
                Get
                    If _Joins.Count > 0 Then
                        If _SelectedPathIndex < _Joins.Count Then
                            Return _SelectedPathIndex
                        Else
                            _SelectedPathIndex = 0
                            Return _SelectedPathIndex
                        End If
                    Else
                        _SelectedPathIndex = -1
                        Return _SelectedPathIndex
                    End If
                End Get
                Set(ByVal value As Integer)
                    _SelectedPathIndex = value
                End Set
            End Property
            ''' <summary>
            ''' Out-of-range values, including the initial -1, are reset to 0 before indexing.
            ''' </summary>
            Friend Function GetSelectedPath() As List(Of Join)
                If _Joins.Count = 0 Then Return Nothing
                If _SelectedPathIndex < 0 OrElse _SelectedPathIndex >= _Joins.Count Then
                    _SelectedPathIndex = 0
                End If
                Return _Joins(_SelectedPathIndex)
            End Function

            Friend Function GetPath(ByVal index As Integer) As List(Of Join)
                If _Joins.Count <= index Then
                    Return Nothing
                End If
                Return _Joins(index)
            End Function

            ''' <summary>
            ''' Cached from the last join's ToTable in the selected chain when not set.
            ''' </summary>
            Friend Property TargetTable() As SchemaManagement.XmlTableDefinition
                Get
                    If _TargetTable Is Nothing AndAlso _Joins.Count > 0 Then
                        _TargetTable = GetSelectedPath(GetSelectedPath.Count - 1).ToTable
                    End If
                    Return _TargetTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _TargetTable = value
                End Set
            End Property
            Friend Property TargetField() As String
                Get
                    Return _TargetField
                End Get
                Set(ByVal value As String)
                    Me._TargetField = value
                End Set
            End Property
            ''' <summary>
            ''' Cached from the last join's FromTable when not set. Example: with the chain A to B,
            ''' B to C, FromTable is B and TargetTable is C.
            ''' </summary>
            Friend Property FromTable() As SchemaManagement.XmlTableDefinition
                Get
                    If _FromTable Is Nothing AndAlso _Joins.Count > 0 Then
                        _FromTable = GetSelectedPath(GetSelectedPath.Count - 1).FromTable
                    End If
                    Return _FromTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _FromTable = value
                End Set
            End Property
            Friend Property FromField() As String
                Get
                    Return _FromField
                End Get
                Set(ByVal value As String)
                    Me._FromField = value
                End Set
            End Property
            Friend Property Joins() As List(Of List(Of Join))
                Get
                    Return _Joins
                End Get
                Set(ByVal value As List(Of List(Of Join)))
                    _Joins = value
                End Set
            End Property
            ''' <summary>
            ''' The new payload starts with an empty chain list, to which copied chains are
            ''' appended. Unlike SumsAndCountsPayload, it also copies the selected index and the
            ''' chart properties.
            ''' </summary>
            Friend Function Clone() As ChartsPayload
                Dim clonedPayload As New ChartsPayload
                If Me._Joins IsNot Nothing AndAlso Me._Joins.Count > 0 Then
                    For Each l As List(Of Join) In Me._Joins
                        Dim clonedList As New List(Of Join)
                        For Each j As Join In l
                            clonedList.Add(j.Clone)
                        Next
                        clonedPayload.AddJoinList(clonedList)
                    Next
                End If
                clonedPayload.TargetField = Me._TargetField
                clonedPayload.TargetTable = Me._TargetTable
                clonedPayload.FromField = Me._FromField
                clonedPayload.FromTable = Me._FromTable
                clonedPayload.Action = Me._Action
                clonedPayload.ChartProperties = Me._chartProperties
                clonedPayload.SelectedPathIndex = Me._SelectedPathIndex
                Return clonedPayload
            End Function
            ''' <summary>
            ''' These three are Friend, so they can be set directly, which skips the lazy lookup in
            ''' TargetTable.
            ''' </summary>
            Friend _Joins As List(Of List(Of Join))
            Friend _TargetTable As SchemaManagement.XmlTableDefinition
            Friend _TargetField As String
            Private _FromTable As SchemaManagement.XmlTableDefinition
            Private _FromField As String
            Private _Action As SumsAndCountsPayload.Actions
            Private _SelectedPathIndex As Integer = -1
            Private _chartProperties As SpecialChartProperties

        End Class

        ''' <summary>
        ''' What a toolbox panel style (a toolboxstyle name of the wizard options, such as
        ''' ShowTableRelated or EditRecordUnRelated) asks of its table and which control it drops.
        ''' </summary>
        Friend Class ToolBoxPanelStyles
            ''' <summary>
            ''' A style that shows or edits one record, or edits or adds rows, finds its records by the
            ''' primary key, so a table without one only allows the styles that show a table of
            ''' records. With no table definition no style is allowed.
            ''' </summary>
            Friend Shared Function IsStyleAllowedForTableDefinition(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal styleName As String) As Boolean
                If tableDef Is Nothing OrElse String.IsNullOrEmpty(styleName) Then Return False
                ' Every style is allowed once the table has a primary key. Without one, for
                ' example, ShowTableRelated is allowed, EditTableRelated is refused by its prefix
                ' and ShowRecordRelated is refused as a RecordControl.
                If tableDef.HasPrimayKey() Then Return True
                Return GetControlType(styleName) = "TableControl" AndAlso _
                    Not styleName.StartsWith("Edit", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                    Not styleName.StartsWith("Add", StringComparison.InvariantCultureIgnoreCase)
            End Function

            ''' <summary>
            ''' The kind of control a style drops, which ends the dropped panel's name: TableControl
            ''' for a style with "Table" or "ManyToMany" in its name (the related records of a
            ''' many-to-many panel are listed in a table), RecordControl for one with "Record", else "".
            ''' </summary>
            Friend Shared Function GetControlType(ByVal styleName As String) As String
                If styleName Is Nothing Then Return ""
                ' Table and ManyToMany are tested before Record and without regard to case, so a
                ' name such as ShowManyToMany_Record gives TableControl.
                If styleName.IndexOf("Table", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                    styleName.IndexOf("ManyToMany", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    Return "TableControl"
                End If
                If styleName.IndexOf("Record", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    Return "RecordControl"
                End If
                Return ""
            End Function
        End Class

#Region "Property Grid helper classes"
        '// Helper classes to represent Join during property editing
        Partial Friend Class Join
            ''' <summary>
            ''' One link of a join chain, from a field of FromTable to a field of ToTable. Both
            ''' aliases start as "", so GetJoinCdf writes "" when none has been set.
            ''' </summary>
            Private _FromTable As SchemaManagement.XmlTableDefinition
            Private _FromTableAlias As String = ""
            Private _ToTable As SchemaManagement.XmlTableDefinition
            Private _ToTableAlias As String = ""
            Private _ToField As String
            Private _FromField As String
            Friend Property FromTable() As SchemaManagement.XmlTableDefinition
                Get
                    Return _FromTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _FromTable = value
                End Set
            End Property
            ''' <summary>
            ''' The last link's ToTable is what the payloads take as their target table.
            ''' </summary>
            Friend Property ToTable() As SchemaManagement.XmlTableDefinition
                Get
                    Return _ToTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _ToTable = value
                End Set

            End Property
            Friend Property ToField() As String
                Get
                    Return _ToField
                End Get
                Set(ByVal value As String)
                    _ToField = value
                End Set
            End Property
            Friend Property FromField() As String
                Get
                    Return _FromField
                End Get
                Set(ByVal value As String)
                    _FromField = value
                End Set
            End Property
            Friend Property FromTableAlias() As String
                Get
                    Return _FromTableAlias
                End Get
                Set(ByVal value As String)
                    _FromTableAlias = value
                End Set
            End Property
            Friend Property ToTableAlias() As String
                Get
                    Return _ToTableAlias
                End Get
                Set(ByVal value As String)
                    _ToTableAlias = value
                End Set
            End Property
            ''' <summary>
            ''' The CDF form of this join at place position of its chain: the from side on the left
            ''' and the to side, the table joined in, on the right, each with its alias. A join that
            ''' misses either table has no CDF form and gives Nothing.
            ''' </summary>
            Friend Function GetJoinCdf(ByVal position As Integer) As Cdf.Generated.JoinType
                ' Example: position 2 joining Orders.CustomerID to Customers.ID gives Position
                ' "2", TableToJoin Customers, the left side Orders with CustomerID and the right
                ' side Customers with ID.
                If _FromTable Is Nothing OrElse _ToTable Is Nothing Then Return Nothing
                Dim leftContent As New Cdf.Generated.JoinContentType
                leftContent.Table = _FromTable.TableName
                leftContent.TableAlias = _FromTableAlias
                leftContent.Field = _FromField
                Dim rightContent As New Cdf.Generated.JoinContentType
                rightContent.Table = _ToTable.TableName
                rightContent.TableAlias = _ToTableAlias
                rightContent.Field = _ToField
                Dim joinCdf As New Cdf.Generated.JoinType
                ' Position is stored as text in the CDF type.
                joinCdf.Position = position.ToString()
                joinCdf.TableToJoin = _ToTable.TableName
                joinCdf.LeftJoinContent = leftContent
                joinCdf.RightJoinContent = rightContent
                Return joinCdf
            End Function
            Friend Function GetJoinImage() As GalvaVik.DesignerUI.Controls.Image
            End Function
            Friend Function GetFromTableTextBox() As System.Windows.Forms.TextBox
            End Function
            Friend Function GetToTableTextBox() As System.Windows.Forms.TextBox
            End Function
            ''' <summary>
            ''' Table definitions are shared by reference and the field names are copied. The
            ''' aliases are copied as well.
            ''' </summary>
            Friend Function Clone() As Join
                Dim clonedJoin As New Join
                clonedJoin.FromTable = Me._FromTable
                clonedJoin.ToTable = Me._ToTable
                clonedJoin._FromTableAlias = Me._FromTableAlias
                clonedJoin._ToTableAlias = Me._ToTableAlias
                clonedJoin._ToField = Me._ToField
                clonedJoin._FromField = Me._FromField
                Return clonedJoin
            End Function
        End Class
#End Region
    End Class
End Namespace
