' Lets the user edit a static list of display-text and value pairs in a two-column grid, for the
' component attribute group passed to LoadComp. Refresh fills the grid and keeps a snapshot in
' _prevStaticList. The grid is filled from stored enumerations when
' InternalUse:GenerateSpecificItems is "true", and otherwise from defaults built from the
' component type and the schema column constraint. Save compares the grid with that snapshot by
' position and writes the enumerations back only when they differ, so LoadComp and Refresh must
' run before Save. The move, delete and restore buttons edit the rows, and the grid events refresh
' button states and report edits through hasChanges and DummyButton. For "OrderSort" components,
' each edit sets a ChangesMade passthrough attribute, and Restore rebuilds the Asc/Desc sort
' entries through UpdateFVEnum.
#Region "Imports directives"
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports System.Collections.Generic
#End Region

Namespace DesignerUI

Friend Class StaticListPopulatePanel
    Inherits System.Windows.Forms.UserControl
    Implements IFormulaPanel

    Private std16 As Image = DesignerUI.Main.MainForm.LoadImageResource("Standard16.gif")
    Private _Comp As ComponentAttributeGroup   'What the property editor is displaying
    ''' <summary>
    ''' Property key that chooses the source of the list: when it is "true", PopulateStaticList
    ''' shows the stored enumerations. Save sets it to "True" whenever it writes, and Restore
    ''' removes it for types other than OrderSort.
    ''' </summary>
    Private UseSpecificItemsConst As String = "InternalUse:GenerateSpecificItems"
    ''' <summary>
    ''' True only inside the constructor, so that column widths set while building and restoring the
    ''' grid are not recorded back into _prevColWidth.
    ''' </summary>
    Private IsInitializing As Boolean = False
    ''' <summary>
    ''' True while PopulateStaticList fills the grid, so the CellValueChanged, RowsAdded and
    ''' RowsRemoved handlers do not treat rows added by code as user edits.
    ''' </summary>
    Private populating As Boolean = False
    ''' <summary>
    ''' Snapshot of the list as loaded by Refresh or as last saved, in the same Key=value,
    ''' Value=display-text orientation as GetCurrentStaticList; Save and ChangesMade compare against
    ''' it by position.
    ''' </summary>
    Private _prevStaticList As List(Of DictionaryEntry)
    ''' <summary>Clicked on each edit of the list, so a PropertyDialog hosting the panel can enable Cancel.</summary>
    Friend DummyButton As New GenericFormulaPanel.ChangeButton
    ''' <summary>
    ''' Set by NoteChange from ChangesMade after every user edit to the rows or cells.
    ''' </summary>
    Friend hasChanges As Boolean
    ''' <summary>
    ''' Shared across every instance of the panel and keyed by column name, so a width the user sets
    ''' is reapplied the next time a panel is constructed.
    ''' </summary>
    Private Shared _prevColWidth As New Dictionary(Of String, Integer)

#Region "Implemenation for IFormulaPanel "

    Public Sub New()
        MyBase.New()
        Try

            ' Set before InitializeComponent so that the width events raised during designer setup
            ' and the restore loop below are ignored by dataViewStaticList_ColumnWidthChanged.
            IsInitializing = True
            InitializeComponent()
            Dim tips As New ToolTip
            tips.SetToolTip(btnMoveUp, "Up")
            tips.SetToolTip(btnMoveDown, "Down")
            tips.SetToolTip(btnMoveTop, "Top")
            tips.SetToolTip(btnMoveBottom, "Bottom")
            tips.SetToolTip(btnDelete, "Delete")
            tips.SetToolTip(btnRestore, "Restore")
            dataViewStaticList.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            dataViewStaticList.ScrollBars = ScrollBars.Both

            Me.Dock = DockStyle.Fill
            'Remember column width
            For Each column As DataGridViewColumn In dataViewStaticList.Columns
                ' Only columns the user has resized before have an entry; all other columns keep
                ' their designer width.
                If _prevColWidth.ContainsKey(column.Name) Then
                    column.Width = _prevColWidth(column.Name)
                End If
            Next

        Catch ex As Exception
        Finally
            ' Cleared in Finally so width tracking starts even when setup throws.
            IsInitializing = False
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the reference; nothing is shown until Refresh calls PopulateStaticList.
    ''' </summary>
    Public Sub LoadComp(ByVal comp As ComponentAttributeGroup) Implements IFormulaPanel.LoadComp
        _Comp = comp
    End Sub


    ''' <summary>
    ''' Fills the grid and then snapshots it, so a freshly loaded list counts as unchanged for Save
    ''' and ChangesMade.
    ''' </summary>
    Public Shadows Sub Refresh() Implements IFormulaPanel.Refresh
        PopulateStaticList()
        _prevStaticList = GetCurrentStaticList()
    End Sub

    ''' <summary>
    ''' Has two branches. The stored branch copies the component's enumerations into the grid. The
    ''' default branch adds placeholder rows chosen by type, plus one row per value in the linked
    ''' column's schema constraint. It also decides whether Restore is offered.
    ''' </summary>
    Private Sub PopulateStaticList()
        ' Restore starts enabled; the checks below turn it off when there is nothing customized to
        ' restore.
        btnRestore.Enabled = True
        dataViewStaticList.Rows.Clear()
        Try

            populating = True
            Dim constrain As String = _Comp.GetPropertyString(UseSpecificItemsConst, True, "")
            Dim tabDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(_Comp.TableName)
            Dim Type As String = _Comp.GetAttribute("Type", String.Empty)
            Dim fieldStyle As String = _Comp.GetAttribute("FieldValueStyle", String.Empty)
            ' May be Nothing when the attribute was never written; every use below checks for that
            ' first.
            Dim changesMade As Cdf.PassthroughValue = _Comp.GetRawPassthroughAttributeValueWithType("ChangesMade", True)

            ' For OrderSort, the grid is rebuilt with the DisplayText column and the ComboValue
            ' drop-down column, so the value column becomes a choice of sort expressions.
            If _Comp.Type = "OrderSort" Then
                dataViewStaticList.Columns.Clear()
                dataViewStaticList.Columns.AddRange(New DataGridViewColumn() {DisplayText, ComboValue})
            End If

            ' Stored branch: shows the list saved earlier instead of generating defaults.
            If BaseClasses.Utils.StringUtils.InvariantEquals(constrain, "true", True) Then
                ' s1 counts rows whose value is a show-all or show-included marker, and s2 counts
                ' rows whose text is the matching label; both are used by the check at the end of
                ' this branch.
                Dim s1 As Integer = 0 'Count of ShowAll Options
                Dim s2 As Integer = 0
                Dim FVEnum As ArrayList = _Comp.GetFVEnumerations
                Dim columns As New ArrayList
                ' When no enumerations are stored, the grid is left empty, because the default
                ' branch is the Else of the outer If.
                If FVEnum IsNot Nothing Then
                    dataViewStaticList.Rows.Clear()
                    ' Each entry's Key goes to the value column and its Value goes to the text
                    ' column. This mirrors GetCurrentStaticList, so a saved list reads back
                    ' unchanged.
                    For Each column As DictionaryEntry In FVEnum
                        Dim itemValue As String = ""
                        Dim _key As String = ""
                        If column.Key IsNot Nothing Then
                            itemValue = column.Key
                            If itemValue = "--ANY--" OrElse itemValue = "--Included--" Then
                                s1 = s1 + 1
                            End If
                        End If
                        If column.Value IsNot Nothing Then
                            _key = column.Value
                            If _key = "{Txt:ShowAll}" OrElse _key = "{Txt:ShowIncluded}" Then
                                s2 = s2 + 1
                            End If
                        End If
                        dataViewStaticList.Rows.Add(New Object() {_key, itemValue})
                    Next
                    ' Drop-down choices are built only once per panel (Items.Count = 0) and only
                    ' when the list has rows; later refreshes reuse them.
                    If _Comp.Type = "OrderSort" AndAlso dataViewStaticList.Rows.Count <> 0 AndAlso ComboValue.Items.Count = 0 Then
                        ComboValue.Items.Add("--PLEASE_SELECT--")
                        For Each column As ColumnDefinition In tabDef.GetColumns
                            ' Leaves out columns whose type or database type is image, binary,
                            ' file, very large string, password or OLE object.
                            If Not column.DatabaseType.Equals("Image") AndAlso Not column.DatabaseType.Equals("Binary") AndAlso
                            Not column.Type.Equals("Image") AndAlso Not column.Type.Equals("Binary") AndAlso Not column.DatabaseType.Equals("File") AndAlso
                                Not column.Type.Equals("VeryLargeString") AndAlso Not column.Type.Equals("Very Large String") AndAlso
                                Not column.Type.Equals("File") AndAlso Not column.Type.Equals("Password") AndAlso
                                Not column.DatabaseType.Equals("Ole Object") AndAlso Not column.Type.Equals("Ole Object") Then
                                columns.Add(column.DisplayName)
                            End If
                        Next
                        ' Names are sorted, and each yields an ascending and a descending choice.
                        ' For example, columns Name and Age give --PLEASE_SELECT--, Age Asc, Age
                        ' Desc, Name Asc, Name Desc.
                        columns.Sort()
                        For Each column As String In columns
                            ComboValue.Items.Add(column & " Asc")
                            ComboValue.Items.Add(column & " Desc")
                        Next
                        ' For OrderSort, Restore stays enabled only when ChangesMade exists and is
                        ' not "False".
                        If changesMade Is Nothing Then
                            btnRestore.Enabled = False
                        Else
                            If changesMade.Value.Equals("False") Then
                                btnRestore.Enabled = False
                            End If
                        End If
                    End If

                    ' Applies the same ChangesMade rule to every component type: an explicit
                    ' "False" means there is nothing to restore.
                    If changesMade IsNot Nothing Then
                        If changesMade.Value.Equals("False") Then
                            btnRestore.Enabled = False
                        End If
                    End If

                    ' A Selection drop-down whose list has exactly two marker values and two
                    ' marker labels matches the pair the default branch would generate, so Restore
                    ' is turned off.
                    If Type = "Selection" AndAlso fieldStyle = "DropDownList" AndAlso s1 = 2 AndAlso s1 = s2 Then
                        btnRestore.Enabled = False
                    End If
                    ' Skips the default branch; the Finally block still refreshes the buttons and
                    ' clears populating.
                    Return
                End If
            Else

                ' Default branch: the list is generated here, so there is no customization to
                ' restore.
                btnRestore.Enabled = False
                Type = _Comp.GetAttribute("Type", String.Empty)
                Dim ControlClass As String = ""
                ' For Aspx components, the effective type comes from InternalUse:TreatAs, and the
                ' control class loses its namespace prefix, for example
                ' "System.Web.UI.WebControls.RadioButtonList" becomes "RadioButtonList".
                If Type = "Aspx" Then
                    ControlClass = _Comp.GetAttribute("ControlClass", String.Empty)
                    Type = _Comp.GetPropertyString("InternalUse:TreatAs", True, "")
                    ControlClass = _Comp.GetAttribute("ControlClass", String.Empty).Replace("System.Web.UI.WebControls.", "")
                Else
                    ControlClass = _Comp.GetAttribute("RadioButtonList", String.Empty)
                End If

                ' Only used below when the effective type is OrderSort.
                Dim SpecifiedItems As ArrayList = _Comp.GetAttributes.Item("SpecifiedItems")
                ' Field values get a leading please-select row, except when the control class is a
                ' radio button list.
                If Type = "FieldValue" Then
                    If Not ControlClass = "RadioButtonList" Then
                        dataViewStaticList.Rows.Add(New Object() {"{Txt:PleaseSelect}", "--PLEASE_SELECT--"})
                    End If
                ElseIf Type = "FieldFilter" Then
                    ' Field filters look up the compositor named by InsideControl in the component
                    ' definition of the open block editor. No row is added when that compositor
                    ' does not exist.
                    Dim comp As Cdf.ComponentDefinition = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    Dim insideControl As String = _Comp.GetAttribute("InsideControl", "")
                    If comp.IsCompositorExisting(insideControl) Then
                        Dim compositor As Cdf.ComponentAttributeGroup = comp.GetCompositor(insideControl, False)
                        Dim hiddenData As String = compositor.GetPropertyString("HideDataUntilSearched", True, "")
                        ' Compared after ToLower, so "True" and "TRUE" also give the please-select
                        ' row; any other value gives an all/--ANY-- row.
                        If hiddenData.ToLower = "true" Then
                            dataViewStaticList.Rows.Add(New Object() {"{Txt:PleaseSelect}", "--PLEASE_SELECT--"})
                        Else
                            dataViewStaticList.Rows.Add(New Object() {"{Txt:All}", "--ANY--"})
                        End If
                    End If

                ElseIf Type = "Selection" AndAlso fieldStyle = "DropDownList" Then

                    ' These two rows are the pair that the stored branch's s1/s2 check recognises.
                    dataViewStaticList.Rows.Add(New Object() {"{Txt:ShowAll}", "--ANY--"})
                    dataViewStaticList.Rows.Add(New Object() {"{Txt:ShowIncluded}", "--Included--"})
                End If

                If Type = "OrderSort" Then
                    ' Specified items are added with Key in the text column and Value in the value
                    ' column.
                    For Each column As DictionaryEntry In SpecifiedItems
                        dataViewStaticList.Rows.Add(New Object() {column.Key, column.Value})
                    Next
                End If
                ' Adds one row per comma-separated value of the field's schema constraint, with
                ' quotes removed and spaces trimmed, and uses it as both text and value. For
                ' example, "'Red', 'Green'" gives Red/Red and Green/Green.
                If tabDef IsNot Nothing Then
                    Dim colDef As ColumnDefinition = tabDef.GetColumnByAnyName(_Comp.FieldName)
                    If colDef IsNot Nothing AndAlso colDef.Constraint <> "" Then
                        If colDef.Constraint.Contains(",") Then
                            Dim constraints() As String = colDef.Constraint.Split(",")
                            For Each constraint As String In constraints
                                dataViewStaticList.Rows.Add(New Object() {constraint.Replace("'", String.Empty).Trim(), constraint.Replace("'", String.Empty).Trim()})
                            Next
                        Else
                            ' A constraint without a comma becomes a single row.
                            dataViewStaticList.Rows.Add(New Object() {colDef.Constraint.Replace("'", String.Empty).Trim(), colDef.Constraint.Replace("'", String.Empty).Trim()})
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            ' Runs after the early Return and after exceptions too, so the buttons always match
            ' the grid and populating never stays set.
            EnabledDisableButtons()
            populating = False
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the component and empties the grid, so a later Refresh needs a new LoadComp first.
    ''' </summary>
    Public Sub Initialize() Implements IFormulaPanel.Initialize
        _Comp = Nothing
        dataViewStaticList.Rows.Clear()
        btnRestore.Enabled = False

    End Sub

    ''' <summary>
    ''' Must have the "DataGridViewRow.IsNewRow" case NOT included
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCurrentStaticList() As List(Of DictionaryEntry)

        ' Builds entries with Key from the value column (cell 1) and Value from the text column
        ' (cell 0); empty cells become "". The user's new-row placeholder is skipped, so it never
        ' reaches Save.
        Dim fvItems As New List(Of DictionaryEntry)
        For Each row As DataGridViewRow In dataViewStaticList.Rows
            If row.IsNewRow Then Continue For
            Dim displayValue As String = ""
            If row.Cells(1).Value IsNot Nothing Then
                displayValue = row.Cells(1).Value.ToString()
            End If

            Dim itemValue As String = ""
            If row.Cells(0).Value IsNot Nothing Then
                itemValue = row.Cells(0).Value.ToString()
            End If
            fvItems.Add(New DictionaryEntry(displayValue, itemValue))
        Next

        Return fvItems

    End Function

    ''' <summary>
    ''' Sort to the same order as they appear in the grid 
    ''' </summary>
    ''' <param name="includeNewRow">Will include the New Row (row at the bottom) 
    ''' if this is set to true.  False, excludes it.</param>
    ''' <returns></returns>
    Private Function GetSelectedRows(ByVal includeNewRow As Boolean) As List(Of DataGridViewRow)
        ' Walks Rows rather than SelectedRows, so the result is in grid order from top to bottom.
        ' The move handlers depend on that order.
        Dim selectedRows As New List(Of DataGridViewRow)
        For Each row As DataGridViewRow In dataViewStaticList.Rows
            If row.Selected Then
                If includeNewRow Then
                    selectedRows.Add(row)
                Else
                    If Not row.IsNewRow Then
                        selectedRows.Add(row)
                    End If
                End If
            End If
        Next
        Return selectedRows
    End Function

    Public Function Save(ByVal comp As ComponentAttributeGroup) As Boolean Implements IFormulaPanel.Save
        Dim somethingHasChanged As Boolean = False
        ' A missing component saves nothing and reports no change.
        If comp Is Nothing Then Return False

        ' Commits a cell still being edited, so text typed but not yet confirmed is included in
        ' the comparison.
        If dataViewStaticList.IsCurrentCellDirty Then
            dataViewStaticList.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

        Dim currentStaticList As List(Of DictionaryEntry) = GetCurrentStaticList()
        Dim fvItems As New ArrayList
        If currentStaticList.Count > 0 Then
            fvItems.AddRange(currentStaticList.ToArray)
        End If

        ' Same length: rows are compared by position, so any reordering counts as a change. Each
        ' differing position rewrites the same full list and sets the flag.
        If _prevStaticList.Count = currentStaticList.Count Then
            For i As Integer = 0 To currentStaticList.Count - 1
                If currentStaticList(i).Key.ToString = _prevStaticList(i).Key.ToString Then
                    If currentStaticList(i).Value.ToString = _prevStaticList(i).Value.ToString Then
                        Continue For
                    End If
                End If
                'There is a change 
                comp.CreateOrUpdateFVEnumerations(fvItems)
                comp.CreateOrUpdatePassthroughAttribute(UseSpecificItemsConst, "True")
                somethingHasChanged = True
            Next
        Else
            ' A different length, including an emptied grid, always writes the list, even when it
            ' is empty.
            comp.CreateOrUpdateFVEnumerations(fvItems)
            comp.CreateOrUpdatePassthroughAttribute(UseSpecificItemsConst, "True")
            somethingHasChanged = True
        End If

        ' Moves the snapshot forward, so a second Save with no edits in between returns False.
        _prevStaticList = currentStaticList

        Return somethingHasChanged
    End Function

    ''' <summary>True when the list shown differs from the one loaded or last saved (rows compared by position).</summary>
    Friend Function ChangesMade() As Boolean
        Dim current As List(Of DictionaryEntry) = GetCurrentStaticList()
        ' A missing snapshot counts as changed.
        If _prevStaticList Is Nothing OrElse _prevStaticList.Count <> current.Count Then Return True
        For i As Integer = 0 To current.Count - 1
            If current(i).Key.ToString <> _prevStaticList(i).Key.ToString OrElse current(i).Value.ToString <> _prevStaticList(i).Value.ToString Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Updates hasChanges and then raises a click on DummyButton, so a hosting dialog can react to
    ''' each edit.
    ''' </summary>
    Private Sub NoteChange()
        hasChanges = ChangesMade()
        DummyButton.RaiseClick()
    End Sub

    ReadOnly Property ApplyAttributeName() As String Implements IFormulaPanel.ApplyAttributeName
        Get
            Return "InternalUse:ApplyStaticList"
        End Get
    End Property

    Public ReadOnly Property DefaultValueOfApply() As Boolean Implements IFormulaPanel.DefaultValueOfApply
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Checks SelectedRows, so it is true only when the new-row placeholder is part of the
    ''' selection; EnabledDisableButtons then disables every move button.
    ''' </summary>
    Public Function NewRowSelected() As Boolean
        For Each row As DataGridViewRow In dataViewStaticList.SelectedRows()
            If row.IsNewRow Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the default OrderSort list from the open block editor's panel prototype and table
    ''' definition. The list starts with a please-select entry, followed by an ascending and a
    ''' descending entry for each included column. Columns are limited by the ModernMaxSorts option
    ''' and by the panel column limit, and the list leaves out file companion fields and the
    ''' relation suffix column.
    ''' </summary>
    Public Function UpdateFVEnum() As ArrayList
        Dim CrudName As String = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
        Dim masterPanelProtoType As PanelControl
        Dim SchManger As SchemaManager = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.SchemaManager
        Dim TableDefinition As SchemaManagement.XmlTableDefinition = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition

        masterPanelProtoType = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType
        ' Parsed with Integer.Parse in the loop below, so an empty or non-numeric option throws
        ' there.
        Dim maxFieldsPerColumn As String = AppInfoSettings.Current.GetOptionString("ModernMaxSorts", "NewPageOptions/PageCommonOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
        ' Starts at 1 and is compared with <=. With ModernMaxSorts = 3, the counts 1, 2 and 3 are
        ' accepted, so at most three columns are used.
        Dim fieldCount As Integer = 1
        Dim columns() As ColumnDefinition = TableDefinition.GetColumns
        Dim sortColumns As New ArrayList
        Dim OrderedSort As String = Nothing
        Dim VaildDefs As New ArrayList
        Dim ArrayOfFileCompFields As ArrayList
        ArrayOfFileCompFields = New ArrayList
        Dim isList = False
        Dim isAdd = False
        Dim isView = False
        Dim ColumnList As ArrayList = New ArrayList
        Dim panelEditable As Boolean
        Dim inlineMaxFields As Boolean
        Dim FvEnumList As New ArrayList
        Dim galleryStyle As Boolean = False

        Dim path As String = AppInfoSettings.Current.GetPanelOptionPath(masterPanelProtoType.StyleName.ToString)
        Dim PanelCntrlMaster As New PanelControl()
        PanelCntrlMaster = PageDefinitionPopulator.GetPanelCntrl(columns, PanelCntrlMaster, masterPanelProtoType, path, TableDefinition)
        galleryStyle = False
        ' Gallery handling applies only to a Gallery-style panel of type Show Gallery.
        If masterPanelProtoType.PanelStyle = "Gallery" Then
            If masterPanelProtoType.PanelType = "Show Gallery" Then
                galleryStyle = True
            End If
        End If
        panelEditable = PanelTemplateManager.IsPanelEditable(PanelCntrlMaster.PanelType)
        ' Table panels count toward the inline field limit, except Edit Multiple Records.
        inlineMaxFields = PanelTemplateManager.IsTablePanel(PanelCntrlMaster.PanelType) AndAlso
        PanelCntrlMaster.PanelType <> "Edit Multiple Records"
        ' The list, add and view flags are set only for Large device layouts.
        If masterPanelProtoType.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
            If (masterPanelProtoType.PanelType = "Show Multiple Records") Then
                isList = True
            End If
            If (masterPanelProtoType.PanelType = "Add One Record") Then
                isAdd = True
            End If
            If (masterPanelProtoType.PanelType = "Edit One Record") Then
                isView = True
            End If
        End If
        Dim fieldDir = PageDefinitionPopulator.FieldDirection.Down
        'Code To Get Columns From DefinationFile
        For Each col As ColumnDefinition In TableDefinition.GetColumns
            If Not AppWizardUtils.ShouldExcludeFromUI(col) Then
                Dim fileCompField As String = PageDefinitionPopulator.GetFileCompanionField(TableDefinition.GetColumns, col.UniqueName, VaildDefs, ArrayOfFileCompFields, SchManger)
                If fileCompField <> "" Then
                    VaildDefs.Add(fileCompField)
                End If
            End If
        Next
        Dim IntilaFields As Boolean = False
        If masterPanelProtoType.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
            IntilaFields = True
        End If
        ' When the compositor has query relations, each relation holding both left and right
        ' content overwrites OrderedSort. The last such relation's left suffix is therefore the
        ' column excluded below.
        If Not IsNothing(Main.MainForm.Instance.CurrentStateManager.CDF) _
            AndAlso Not IsNothing(Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(CrudName, False)) _
            AndAlso Not IsNothing(Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(CrudName, False).querys) Then
            If Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(CrudName, False).querys.Count > 0 Then
                For Each RelationTab As Hashtable In Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(CrudName, False).GetQuerys()
                    If RelationTab.Contains("RightQueryContent") AndAlso RelationTab.Contains("LeftQueryContent") Then
                        Dim RightQueryContent As Hashtable = RelationTab("RightQueryContent")
                        Dim LeftQueryContent As Hashtable = RelationTab("LeftQueryContent")
                        OrderedSort = LeftQueryContent("Suffix").ToString
                    End If
                Next
            End If
        End If
        ' Replaces the raw schema columns with the default field-value columns for this panel
        ' layout.
        ColumnList = PageDefinitionPopulator.GetDefaultFieldValueColumns(TableDefinition, PanelCntrlMaster, path, isList, isAdd, isView, galleryStyle, inlineMaxFields, panelEditable, SchManger, fieldDir)
        columns = CType(ColumnList.ToArray(GetType(GalvaVik.Designer.SchemaManagement.ColumnDefinition)), ColumnDefinition())

        Dim maxFieldsPerColumnFromDB As Integer = DesignerSettings.Current.MaxColsOnParentPanel

        ' A prototype whose ID is not 1 uses the child-panel column limit instead of the parent
        ' one.
        If masterPanelProtoType.ID <> 1 Then
            maxFieldsPerColumnFromDB = DesignerSettings.Current.MaxColsOnChildPanel
        End If

        Dim colSet As List(Of ColumnDefinition) = PageDefinitionPopulator.GetColumnToInclude(columns, maxFieldsPerColumnFromDB)

        ' Key is the value and Value is the display text, the same orientation PopulateStaticList
        ' expects.
        FvEnumList.Add(New DictionaryEntry("--PLEASE_SELECT--", "{Txt:PleaseSelect}"))

        For Each sortCol As ColumnDefinition In colSet
            ' Uses the same type exclusions as the drop-down built in PopulateStaticList.
            If Not sortCol.DatabaseType.Equals("Image") AndAlso Not sortCol.DatabaseType.Equals("Binary") AndAlso Not sortCol.Type.Equals("Image") AndAlso Not sortCol.Type.Equals("Binary") AndAlso Not sortCol.DatabaseType.Equals("File") AndAlso Not sortCol.Type.Equals("VeryLargeString") AndAlso Not sortCol.Type.Equals("Very Large String") AndAlso Not sortCol.Type.Equals("File") AndAlso Not sortCol.Type.Equals("Password") AndAlso Not sortCol.DatabaseType.Equals("Ole Object") AndAlso Not sortCol.Type.Equals("Ole Object") Then
                If GalvaVik.Designer.AppWizardUtils.DisplayInUI(sortCol) Then
                    If fieldCount <= Integer.Parse(maxFieldsPerColumn) AndAlso (Not VaildDefs.Contains(sortCol.DisplayName)) AndAlso sortCol.DisplayName <> OrderedSort Then

                        fieldCount += 1
                        sortColumns.Add(sortCol.DisplayName)
                    End If
                End If
            End If
        Next

        ' Sorted by display name before expansion. For example, "Price" with UI name "Unit Price"
        ' gives ("Price Asc", "Unit Price {Txt:Ascending}") and ("Price Desc", "Unit Price
        ' {Txt:Descending}").
        sortColumns.Sort()

        'Order Sort Reppeating
        For Each col As String In sortColumns
            Dim FVmember As String = Designer.CommonUtils.GetColumnUIName(col, TableDefinition)
            ' Double quotes returned by GetColumnUIName are removed.
            FVmember = FVmember.Replace(Chr(34), "")

            FvEnumList.Add(New DictionaryEntry(col & " Asc", FVmember & " {Txt:Ascending}"))
            FvEnumList.Add(New DictionaryEntry(col & " Desc", FVmember & " {Txt:Descending}"))
        Next
        Return FvEnumList

    End Function

    ''' <summary>
    ''' Sets the delete and move buttons from the selection. For OrderSort, it also keeps the text
    ''' column in step with the sort chosen in the drop-down cell. Choosing "Price Desc" splits off
    ''' "Desc", matches "Price" to a column display name, and writes "&lt;UI name&gt;
    ''' {Txt:Descending}" into column 0.
    ''' </summary>
    Public Sub EnabledDisableButtons()
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        Dim tabDef As SchemaManagement.XmlTableDefinition
        ' Without a component, tabDef stays Nothing and the OrderSort rewrite below is not
        ' reached.
        If _Comp IsNot Nothing Then
            tabDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(_Comp.TableName)
        End If
        Dim vaildColmn As Boolean = False
        ' Delete is enabled when any data row is selected or the current cell holds a non-empty
        ' value.
        If selectedRows.Count > 0 OrElse (dataViewStaticList.CurrentCell IsNot Nothing AndAlso Not dataViewStaticList.CurrentCell.Value Is Nothing AndAlso dataViewStaticList.CurrentCell.Value <> "") Then
            If dataViewStaticList.CurrentCell IsNot Nothing AndAlso Not dataViewStaticList.CurrentCell.Value Is Nothing AndAlso dataViewStaticList.CurrentRow IsNot Nothing AndAlso dataViewStaticList.CurrentCell.Value <> "" Then
                If _Comp IsNot Nothing Then
                    ' Only the drop-down cell qualifies; text cells are edited freely.
                    If _Comp.Type = "OrderSort" AndAlso Not dataViewStaticList.CurrentCell.GetType.Name.Equals("DataGridViewTextBoxCell") Then
                        Dim rowValue As String = dataViewStaticList.CurrentCell.Value
                        Dim _splitValue() As String = Split(rowValue, " ")
                        If rowValue = "--PLEASE_SELECT--" Then
                            If dataViewStaticList.CurrentCell IsNot Nothing Then dataViewStaticList.CurrentRow.Cells(0).Value = "{Txt:PleaseSelect}"
                        Else
                            ' Removes the last space-separated word. For example, "Order Date Asc"
                            ' leaves "Order Date".
                            rowValue = rowValue.Substring(0, rowValue.Length - _splitValue(_splitValue.Length - 1).Length).TrimEnd
                            For Each column As ColumnDefinition In tabDef.GetColumns
                                If column.DisplayName = rowValue Then
                                    vaildColmn = True
                                    Dim UniqueName As String = CommonUtils.GetColumnUIName(rowValue, tabDef)
                                    UniqueName = UniqueName.Replace(Chr(34), "")
                                    If _splitValue(_splitValue.Length - 1).ToString.Equals("Asc") Then
                                        rowValue = UniqueName & " {Txt:Ascending}"
                                    ElseIf _splitValue(_splitValue.Length - 1).ToString.Equals("Desc") Then
                                        rowValue = UniqueName & " {Txt:Descending}"
                                    End If
                                End If
                            Next
                            If dataViewStaticList.CurrentCell IsNot Nothing Then
                                ' Writes only when the text differs. The write raises
                                ' CellValueChanged, which calls this method again, and the second
                                ' pass finds equal text and stops.
                                If vaildColmn AndAlso Not (dataViewStaticList.CurrentRow.Cells(0).Value = rowValue) Then dataViewStaticList.CurrentRow.Cells(0).Value = rowValue
                            End If
                        End If
                    End If
                End If
            End If
            btnDelete.Enabled = True
        Else
            btnDelete.Enabled = False
        End If
        ' Moving needs at least one data row selected and no placeholder row in the selection.
        If selectedRows.Count = 0 OrElse NewRowSelected() Then
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
            btnMoveTop.Enabled = False
            btnMoveBottom.Enabled = False
            Return
        End If

        ' selectedRows is in grid order, so index 0 of the first selected row means the selection
        ' already touches the top.
        If selectedRows(0).Index = 0 Then
            btnMoveUp.Enabled = False
            btnMoveTop.Enabled = False
        Else
            btnMoveUp.Enabled = True
            btnMoveTop.Enabled = True
        End If

        ' The last row is treated as the new-row placeholder, so Count - 2 is the last data row.
        ' For example, five rows including the placeholder give index 3.
        If selectedRows(selectedRows.Count - 1).Index = dataViewStaticList.Rows.Count - 2 Then
            btnMoveDown.Enabled = False
            btnMoveBottom.Enabled = False
        Else
            btnMoveDown.Enabled = True
            btnMoveBottom.Enabled = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' After confirmation, types other than OrderSort drop the stored list, so PopulateStaticList
    ''' takes the default branch. OrderSort instead regenerates its enumerations and sets
    ''' ChangesMade to "False", which turns Restore off.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        If MessageBox.Show("Do you want to reset the static list?  This will restore the original list entries.", _
                           "Confirm Restore", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            If _Comp.Type <> "OrderSort" Then
                _Comp.RemoveProperty(UseSpecificItemsConst, True)
                _Comp.RemoveAttribute("SpecifiedItems", True)
            Else
                _Comp.RemoveAttribute("SpecifiedItems", True)
                Dim FvEnumLis As ArrayList = UpdateFVEnum()
                _Comp.CreateOrUpdateFVEnumerations(FvEnumLis)
                _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "False")
                ' Clears the sort arrow, because the regenerated order no longer follows a column
                ' sort.
                If dataViewStaticList.SortedColumn IsNot Nothing Then
                    dataViewStaticList.SortedColumn.HeaderCell.SortGlyphDirection = SortOrder.None
                End If
            End If
            PopulateStaticList()
            ' Only OrderSort resets the snapshot. For other types, Save then compares the
            ' regenerated defaults against the earlier list.
            If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
                _prevStaticList = GetCurrentStaticList()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected rows to the top in their current order, placing them at indexes 0, 1, 2
    ''' and so on. For example, rows selected at 2 and 4 end at 0 and 1. CurrentCell must be set,
    ''' because its row is looked up first.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveTop.Click
        Dim insertedRows As Integer = 0
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        Dim copySelectedRows As New List(Of DataGridViewRow)
        Dim currRow As DataGridViewRow = dataViewStaticList.Rows(dataViewStaticList.CurrentCell.RowIndex)
        For i As Integer = 0 To selectedRows.Count - 1
            Dim row As DataGridViewRow = selectedRows(i)
            Dim SelectRowIndex As Integer = dataViewStaticList.Rows.IndexOf(row)
            dataViewStaticList.Rows.Remove(row)
            dataViewStaticList.Rows.Insert(insertedRows, row)
            ' Remove and Insert lose the selection, so the moved rows are collected and selected
            ' again after the loop.
            copySelectedRows.Add(dataViewStaticList.Rows(insertedRows))

            ' The current cell follows its row, so the grid's focus stays on the moved item.
            If row Is currRow Then dataViewStaticList.CurrentCell = dataViewStaticList.Rows(insertedRows).Cells(0)

            insertedRows = insertedRows + 1

        Next
        For Each row As DataGridViewRow In copySelectedRows
            row.Selected = True
        Next

        ' Records the reorder, so the next population offers Restore.
        If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then

            _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
        End If
    End Sub

    ''' <summary>
    ''' Shifts each selected row up by one, working top to bottom, so a block selected at 2 and 3
    ''' ends at 1 and 2. This relies on the button being disabled when the first selected row is at
    ''' index 0.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        Dim currRow As DataGridViewRow = dataViewStaticList.Rows(dataViewStaticList.CurrentCell.RowIndex)
        Dim copySelectedRows As New List(Of DataGridViewRow)
        For i As Integer = 0 To selectedRows.Count - 1
            Dim row As DataGridViewRow = selectedRows(i)
            Dim SelectRowIndex As Integer = dataViewStaticList.Rows.IndexOf(row)
            dataViewStaticList.Rows.Remove(row)
            dataViewStaticList.Rows.Insert(SelectRowIndex - 1, row)
            copySelectedRows.Add(dataViewStaticList.Rows(SelectRowIndex - 1))

            If row Is currRow Then dataViewStaticList.CurrentCell = dataViewStaticList.Rows(SelectRowIndex - 1).Cells(0)

        Next

        For Each row As DataGridViewRow In copySelectedRows
            row.Selected = True
        Next

        If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
            _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
        End If
    End Sub

    ''' <summary>
    ''' Shifts each selected row down by one, working bottom to top, so a lower row moves before the
    ''' row above it. A block at 2 and 3 ends at 3 and 4. This relies on the button being disabled
    ''' at the last data row.
    ''' </summary>
    Private Sub prevNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        Dim currRow As DataGridViewRow = dataViewStaticList.Rows(dataViewStaticList.CurrentCell.RowIndex)
        Dim copySelectedRows As New List(Of DataGridViewRow)
        For i As Integer = selectedRows.Count - 1 To 0 Step -1
            Dim row As DataGridViewRow = selectedRows(i)
            Dim SelectRowIndex As Integer = dataViewStaticList.Rows.IndexOf(row)
            dataViewStaticList.Rows.Remove(row)
            dataViewStaticList.Rows.Insert(SelectRowIndex + 1, row)
            copySelectedRows.Add(dataViewStaticList.Rows(SelectRowIndex + 1))

            If row Is currRow Then dataViewStaticList.CurrentCell = dataViewStaticList.Rows(SelectRowIndex + 1).Cells(0)

        Next

        For Each row As DataGridViewRow In copySelectedRows
            row.Selected = True
        Next

        If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
            _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
        End If
    End Sub

    ''' <summary>
    ''' Fills positions upward from the last data row, just above the placeholder, working bottom to
    ''' top to keep the order. With rows a b c d e and the placeholder, selecting b and d gives a c
    ''' e b d.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveBottom.Click
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        If selectedRows IsNot Nothing Then
            Dim insertRowIndex As Integer = dataViewStaticList.Rows.Count - 2
            Dim currRow As DataGridViewRow = dataViewStaticList.Rows(dataViewStaticList.CurrentCell.RowIndex)
            Dim copySelectedRows As New List(Of DataGridViewRow)
            For i As Integer = selectedRows.Count - 1 To 0 Step -1
                Dim row As DataGridViewRow = selectedRows(i)
                Dim SelectRowIndex As Integer = dataViewStaticList.Rows.IndexOf(row)
                dataViewStaticList.Rows.Remove(row)
                dataViewStaticList.Rows.Insert(insertRowIndex, row)
                copySelectedRows.Add(dataViewStaticList.Rows(insertRowIndex))

                If row Is currRow Then dataViewStaticList.CurrentCell = dataViewStaticList.Rows(insertRowIndex).Cells(0)

                insertRowIndex = insertRowIndex - 1
            Next

            For Each row As DataGridViewRow In copySelectedRows
                row.Selected = True
            Next

            If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
                _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the current cell and then removes the selected data rows. Each removal raises
    ''' RowsRemoved, which records the change.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows(False)
        If dataViewStaticList.CurrentCell IsNot Nothing Then dataViewStaticList.CurrentCell.Value = Nothing

        If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
            _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
        End If

        If selectedRows IsNot Nothing Then
            For Each row As DataGridViewRow In selectedRows
                dataViewStaticList.Rows.Remove(row)
            Next
        End If
    End Sub

    ''' <summary>
    ''' User edits enable Restore, mark OrderSort changes, refresh the buttons (which may rewrite
    ''' the OrderSort text) and report the change to the host.
    ''' </summary>
    Private Sub dataViewStaticList_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataViewStaticList.CellValueChanged
        If Not populating Then
            btnRestore.Enabled = True
            If _Comp IsNot Nothing AndAlso _Comp.Type = "OrderSort" Then
                _Comp.CreateOrUpdatePassthroughAttribute("ChangesMade", "True")
            End If
            EnabledDisableButtons()
            NoteChange()
        End If
    End Sub

    ''' <summary>
    ''' Widths are stored by column name in the shared dictionary, so later panels reopen with the
    ''' same layout.
    ''' </summary>
    Private Sub dataViewStaticList_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dataViewStaticList.ColumnWidthChanged
        If IsInitializing Then Return
        If Not _prevColWidth.ContainsKey(e.Column.Name) Then _prevColWidth(e.Column.Name) = 0
        _prevColWidth(e.Column.Name) = e.Column.Width
    End Sub

    ''' <summary>
    ''' Button states follow the current cell, which the OrderSort text rewrite also depends on.
    ''' </summary>
    Private Sub dataViewStaticList_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataViewStaticList.CurrentCellChanged
        EnabledDisableButtons()
    End Sub

    ''' <summary>
    ''' Rows added by the user count as edits. Every row, including those added while populating, is
    ''' locked against height resizing.
    ''' </summary>
    Private Sub dataViewStaticList_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dataViewStaticList.RowsAdded
        If Not populating Then
            btnRestore.Enabled = True
            EnabledDisableButtons()
            NoteChange()
        End If
        dataViewStaticList.Rows(e.RowIndex).Resizable = DataGridViewTriState.[False]
    End Sub

    ''' <summary>
    ''' Removing rows through delete, moves or the keyboard is treated like any other edit.
    ''' </summary>
    Private Sub dataViewStaticList_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dataViewStaticList.RowsRemoved
        If Not populating Then
            btnRestore.Enabled = True
            EnabledDisableButtons()
            NoteChange()
        End If
    End Sub

    ''' <summary>
    ''' Selection changes decide which move buttons apply.
    ''' </summary>
    Private Sub dataViewStaticList_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataViewStaticList.SelectionChanged
        EnabledDisableButtons()
    End Sub

End Class

End Namespace
