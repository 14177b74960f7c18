' Decides whether each designer button is shown and, for buttons that navigate, where it
' redirects. It also collects candidate search columns for a table. The main
' PopulateButtonProperties starts from a prototype button's visibility, the table's create, edit,
' delete and view rights, and licensed features. A saved page option under the table-button or
' row-button group can replace the prototype's say, and GetRedirectURL builds the redirect URLs.
' The short overload sends the button tabs and wizard into it with the button as its own prototype
' and no panel. The two search-field helpers walk the table's columns and append the unique names
' of qualifying string columns to a caller's list, up to a small cap.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Expressions
Imports GalvaVik.Designer.SchemaManagement
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel

Namespace DesignerUI
    Partial Class PageDefinitionPopulator


#Region "Populate Buttons"


        ''' <summary>
        ''' Sets btnCtrl.IsShown, and for buttons that navigate also RedirectURL, from btnPrototype,
        ''' the TableDef rights, license features and saved options. Querys and parentfield are
        ''' filled in place, so a caller that passes its own lists sees the added prefixes and
        ''' column names afterwards. Order matters: the query collection below reads a New button's
        ''' incoming IsShown before the Select recomputes it.
        ''' </summary>
        Friend Shared Sub PopulateButtonProperties(ByVal btnCtrl As ButtonControl, ByVal btnPrototype As ButtonControl, ByVal panelControl As PanelControl, ByVal TableDef As XmlTableDefinition, _
                                                   ByVal AppInfoOptionGroup As String, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum, ByVal schemaMgr As SchemaManager, Optional ByVal itemtemp As Boolean = False, Optional ByVal ParentName As String = "", _
                                                   Optional ByVal Querys As ArrayList = Nothing, Optional ByVal parentfield As ArrayList = Nothing)

            ' Toolbar buttons and per-row buttons keep their options in sibling groups. For
            ' example, group "X" gives "X/TableButtons" and "X/TableRowButtons".
            Dim AppInfoTableButtonOptionGroup As String = AppInfoOptionGroup + "/TableButtons"
            Dim AppInfoTableRowButtonOptionGroup As String = AppInfoOptionGroup + "/TableRowButtons"
            ' Callers that know no panel hand over the queries' parent controls and key columns.
            If Querys Is Nothing Then Querys = New ArrayList()
            ' Both lists must be non-null, because the New-button loop adds to them and the Count
            ' test below reads parentfield.
            If parentfield Is Nothing Then parentfield = New ArrayList()


            ' Only a New button that is currently shown, on a panel with at least one query,
            ' gathers link data for its Add redirect.
            If btnCtrl.ButtonActionType = ButtonActionName.NewButton AndAlso btnCtrl.IsShown AndAlso panelControl IsNot Nothing AndAlso Not IsNothing(panelControl.Querys) AndAlso (Aggregate qt In panelControl.Querys Into Count()) > 0 Then
                For Each qt In panelControl.Querys
                    ' A query counts only when both of its sides exist and the left suffix and
                    ' right prefix are set. Its right prefix is then recorded as a parent control.
                    If Not IsNothing(qt.LeftQueryContent) AndAlso Not IsNothing(qt.RightQueryContent) AndAlso Not IsNothing(qt.LeftQueryContent.Suffix) AndAlso Not IsNothing(qt.RightQueryContent.Prefix) Then
                        Querys.Add(qt.RightQueryContent.Prefix)
                        ' The column scan runs once for each qualifying query, so with two such
                        ' queries each matching display name is added twice. A column matches when
                        ' its foreign-key table equals ParentName and it has a foreign key.
                        For Each Coulmns As ColumnDefinition In TableDef.GetColumns
                            If Coulmns.ForeignKeyTable = ParentName Then
                                If Coulmns.ForeignKey IsNot Nothing Then
                                    parentfield.Add(Coulmns.DisplayName)
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' Any collected parent column turns itemtemp on, even if the caller passed False, so
            ' the Add redirect is built in that mode.
            If parentfield.Count > 0 Then
                itemtemp = True

            End If


            ' On small devices every button except New and RowView is hidden and the method
            ' returns at once. No redirect or popup property is set for those buttons.
            If deviceSize = DeviceSizeEnum.Small AndAlso Not (New List(Of System.Enum) From {ButtonActionName.NewButton, ButtonActionName.RowViewButton}).Contains(btnCtrl.ButtonActionType) Then
                btnCtrl.IsShown = False
                Exit Sub
            End If
            ' Most cases follow one pattern: shown = required table rights And prototype
            ' visibility, plus a license feature where one applies. When a saved page option
            ' exists for the button, it takes the prototype's place, while the rights and license
            ' still gate it. Options are always read with DeviceSizeEnum.Large, whatever
            ' deviceSize is.
            Select Case btnCtrl.ButtonActionType
                Case ButtonActionName.NewButton
                    btnCtrl.IsShown = (TableDef.CanCreateRecords And btnPrototype.IsShown)
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("NewButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        ' The option value is combined with And as a Boolean, so from here on the
                        ' prototype's IsShown no longer counts.
                        btnCtrl.IsShown = (TableDef.CanCreateRecords And AppInfoSettings.Current.GetPageOptionValue("NewButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                    If btnCtrl.IsShown Then
                        ' Only the New button passes the collected query prefixes, parent columns
                        ' and itemtemp to GetRedirectURL, under the "Add" action.
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Add", deviceSize, False, Querys, parentfield, itemtemp, Nothing)
                    End If
                ' Add gets a visibility decision only; no RedirectURL is set for it here.
                Case ButtonActionName.AddButton
                    btnCtrl.IsShown = (TableDef.CanCreateRecords And btnPrototype.IsShown)
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("AddButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanCreateRecords And AppInfoSettings.Current.GetPageOptionValue("AddButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.EditButton
                    btnCtrl.IsShown = (TableDef.CanEditRecords And btnPrototype.IsShown)
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("EditButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanEditRecords And AppInfoSettings.Current.GetPageOptionValue("EditButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                    If btnCtrl.IsShown Then
                        ' Edit, Copy, Import and the row redirects pass Nothing for query data and
                        ' False for itemtemp, so they never carry parent links.
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Edit", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.CopyButton
                    ' Copy needs both edit and create rights plus the QuickButtons license
                    ' feature.
                    btnCtrl.IsShown = (TableDef.CanEditRecords And TableDef.CanCreateRecords And btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("CopyButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanEditRecords And TableDef.CanCreateRecords And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons)) And AppInfoSettings.Current.GetPageOptionValue("CopyButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)
                    End If
                    If btnCtrl.IsShown Then
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Copy", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.ImportButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Import))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ImportButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        ' With a saved option, Import also requires create rights, which the
                        ' prototype-based value does not check.
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Import) And AppInfoSettings.Current.GetPageOptionValue("ImportButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large) And TableDef.CanCreateRecords)
                    End If
                    If btnCtrl.IsShown Then
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Import", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.DeleteButton
                    ' Virtual tables never show Delete, whatever the rights or the option say.
                    btnCtrl.IsShown = (TableDef.CanDeleteRecords And btnPrototype.IsShown And Not (TableDef.Type = TABLETYPES.VIRTUAL))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("DeleteButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = ((TableDef.CanDeleteRecords And AppInfoSettings.Current.GetPageOptionValue("DeleteButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) And Not (TableDef.Type = TABLETYPES.VIRTUAL))
                    End If
                Case ButtonActionName.PDFButton
                    ' PDF, Word and Excel export are all gated by the same Reporting license
                    ' feature.
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("PDFButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting) And AppInfoSettings.Current.GetPageOptionValue("PDFButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.WordButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("WordButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting) And AppInfoSettings.Current.GetPageOptionValue("WordButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.ExportExcelButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ExportExcelButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting) And AppInfoSettings.Current.GetPageOptionValue("ExportExcelButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.ExportCSVButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Export))
                    ' The CSV button reads its option under the key "ExportButton", not under its
                    ' own case name.
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ExportButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Export) And AppInfoSettings.Current.GetPageOptionValue("ExportButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.RefreshButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RefreshButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton) And AppInfoSettings.Current.GetPageOptionValue("RefreshButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.ResetButton
                    ' Reset is gated by the RefreshButton license feature, the same one Refresh
                    ' uses.
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ResetButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton) And AppInfoSettings.Current.GetPageOptionValue("ResetButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.SaveButton
                    ' Save has no rights or license check; only the prototype or the saved option
                    ' decides.
                    btnCtrl.IsShown = (btnPrototype.IsShown)
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("SaveButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (AppInfoSettings.Current.GetPageOptionValue("SaveButton", AppInfoTableButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                Case ButtonActionName.RowViewButton
                    btnCtrl.IsShown = (TableDef.CanViewRecords And btnPrototype.IsShown)
                    ' Row buttons read their options from the TableRowButtons group instead of
                    ' TableButtons.
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowViewButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanViewRecords And AppInfoSettings.Current.GetPageOptionValue("RowViewButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                    If btnCtrl.IsShown Then
                        ' RowView redirects to the "Show" action, not to an action of its own
                        ' name.
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Show", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.RowEditButton
                    btnCtrl.IsShown = (TableDef.CanEditRecords And btnPrototype.IsShown)
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowEditButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanEditRecords And AppInfoSettings.Current.GetPageOptionValue("RowEditButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large))
                    End If
                    If btnCtrl.IsShown Then
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Edit", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.RowCopyButton
                    btnCtrl.IsShown = (TableDef.CanEditRecords And TableDef.CanCreateRecords And btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowCopyButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (TableDef.CanEditRecords And TableDef.CanCreateRecords And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons)) And AppInfoSettings.Current.GetPageOptionValue("RowCopyButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)
                    End If
                    If btnCtrl.IsShown Then
                        btnCtrl.RedirectURL = GetRedirectURL(TableDef.TableName, "Copy", deviceSize, False, Nothing, Nothing, False, Nothing)
                    End If
                Case ButtonActionName.RowExpandCollapseRowButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.ExpandCollapseRow))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowExpandCollapseRowButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.ExpandCollapseRow) And AppInfoSettings.Current.GetPageOptionValue("RowExpandCollapseRowButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large))
                    Else
                        ' Unlike most cases, a missing saved option hides this button instead of
                        ' keeping the prototype's visibility.
                        btnCtrl.IsShown = False
                    End If
                    ' Outside the modern family this parent style never shows the button. For
                    ' every other style except TableTable_DSepRow_Parent, the table needs at least
                    ' one column with an explicit in-use foreign key. In the modern family it also
                    ' needs at least one column without one. A table with no columns therefore
                    ' hides the button. Without a panel only the key checks apply.
                    If panelControl IsNot Nothing AndAlso panelControl.StyleName = StyleNameEnum.RecInTable_RISepC_Parent AndAlso Not SharedUtils.IsModernFamily Then
                        btnCtrl.IsShown = False
                    ElseIf btnCtrl.IsShown AndAlso (panelControl Is Nothing OrElse panelControl.StyleName <> StyleNameEnum.TableTable_DSepRow_Parent) Then
                        ' The two flags record whether any column has, and any column lacks, an
                        ' explicit in-use foreign key. For example, columns Id (none) and
                        ' CustomerId (one) set both flags, so the button survives in either
                        ' family.
                        Dim hasFK As Boolean = False
                        Dim hasNoFK As Boolean = False
                        For Each col In TableDef.GetColumns
                            ' Only explicit foreign keys in use count, looked up through the
                            ' schema manager the caller passed.
                            Dim FKlist As ArrayList = col.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                            If FKlist.Count > 0 Then
                                hasFK = True
                            Else
                                hasNoFK = True
                            End If
                        Next

                        If Not hasFK Then
                            btnCtrl.IsShown = False
                        End If
                        If SharedUtils.IsModernFamily AndAlso Not hasNoFK Then
                            btnCtrl.IsShown = False
                        End If
                    End If
                Case ButtonActionName.RowUpdatePanelsButton
                    btnCtrl.IsShown = (btnPrototype.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.UpdatePanels))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowUpdatePanelsButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.UpdatePanels) And AppInfoSettings.Current.GetPageOptionValue("RowUpdatePanelsButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large))
                    Else
                        ' As with expand/collapse, no saved option means the button is hidden, so
                        ' the update-panels button shows only when an option is saved.
                        btnCtrl.IsShown = False
                    End If
                Case ButtonActionName.RowDeleteButton
                    ' The row delete button follows the same rule as the toolbar Delete: virtual
                    ' tables never show it.
                    btnCtrl.IsShown = (TableDef.CanDeleteRecords And btnPrototype.IsShown And Not (TableDef.Type = TABLETYPES.VIRTUAL))
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("RowDeleteButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) Then
                        btnCtrl.IsShown = ((TableDef.CanDeleteRecords And AppInfoSettings.Current.GetPageOptionValue("RowDeleteButton", AppInfoTableRowButtonOptionGroup, DeviceSizeEnum.Large)) And Not (TableDef.Type = TABLETYPES.VIRTUAL))
                    End If
            End Select
            ' Runs after the Select for a New button whose redirect is non-empty, turning it into
            ' a popup link. For example, "a.aspx" becomes
            ' "a.aspx?TabVisible=False&SaveAndNewVisible=False", while "a.aspx?x=1" gets "&"
            ' before the flags.
            If btnCtrl.ButtonActionType = ButtonActionName.NewButton AndAlso btnCtrl.RedirectURL <> "" Then
                Dim Param1 As String = "?"
                If btnCtrl.RedirectURL.Contains("?") Then
                    Param1 = "&"
                End If
                btnCtrl.RedirectURL += Param1 + "TabVisible=False&SaveAndNewVisible=False"

                ' The popup updates the panel named here; without a panel it names none.
                btnCtrl.CreateOrUpdateCustomProperty("RedirectStyle", "Popup")
                If panelControl IsNot Nothing Then btnCtrl.CreateOrUpdateCustomProperty("ControlToUpdate", panelControl.Name)

            End If
        End Sub

        ''' <summary>
        ''' The form the button tabs and the configure wizard use: the button is its own prototype and
        ''' no panel or saved panel option applies. The caller hands over the parent controls and key
        ''' columns of the panel's queries, which the New button's redirect carries.
        ''' </summary>
        Friend Shared Sub PopulateButtonProperties(ByVal btnCtrl As ButtonControl, ByVal TableDef As XmlTableDefinition, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum, _
                                                   Optional ByVal ParentControlName As ArrayList = Nothing, Optional ByVal ParentPrimaryKey As ArrayList = Nothing, _
                                                   Optional ByVal itemtemp As Boolean = False, Optional ByVal ParentName As String = "")
            ' Passing btnCtrl as both button and prototype makes its current IsShown the starting
            ' visibility. An empty option group makes the lookups use "/TableButtons" and
            ' "/TableRowButtons". Because no panel is given, the query loop is skipped and
            ' ParentControlName and ParentPrimaryKey reach GetRedirectURL as given. A non-empty
            ' ParentPrimaryKey still forces itemtemp on.
            PopulateButtonProperties(btnCtrl, btnCtrl, Nothing, TableDef, "", deviceSize, SchemaManagement.Common.SchemaMgr, itemtemp, ParentName, ParentControlName, ParentPrimaryKey)
        End Sub

        ''' <summary>
        ''' Appends the unique names of indexed, searchable string columns that have no explicit
        ''' in-use foreign key and whose UniqueName differs from ForeignKey. It stops at five
        ''' entries, or six when allowExtraField is set. Columns come from TableDef.GetColumns(),
        ''' not from the columns argument.
        ''' </summary>
        Private Shared Sub GetIndexedSearchFields(ByVal columns() As ColumnDefinition, ByVal schemaMgr As SchemaManager, ByVal searchField As System.Collections.ArrayList, _
                                    ByVal fieldName As String, Optional ByVal contains As Boolean = False, Optional ByVal allowExtraField As Boolean = False)
            ' Normalizes the wanted name by upper-casing it and dropping underscores and spaces.
            ' For example, "first_name" becomes "FIRSTNAME", which matches a display name "First
            ' Name".
            Dim columnName As String = fieldName.ToUpperInvariant.Replace("_", "").Replace(" ", "")
            For Each columnDef As ColumnDefinition In TableDef.GetColumns()
                ' The cap is checked before each column and counts entries already in the list.
                ' With allowExtraField False the loop stops at 5; with True it stops only past 5,
                ' so a sixth name can be added. A list already at the cap on entry gains nothing.
                If searchField.Count >= 5 AndAlso (Not allowExtraField OrElse searchField.Count > 5) Then
                    'Only add up to MaxSearchField.  This is true for both a comboBox and a panel
                    Exit For
                End If
                If Not String.Equals(columnDef.UniqueName, ForeignKey) _
                        AndAlso columnDef.Index AndAlso AppWizardUtils.isString(columnDef.Type) AndAlso AppWizardUtils.isSearchable(columnDef.Type) _
                        AndAlso columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                    ' Names already present are skipped, so repeated calls with different
                    ' fieldName values don't add duplicates.
                    If searchField.Contains(columnDef.UniqueName) Then
                        Continue For
                    End If
                    ' An empty fieldName skips the name test, so every qualifying column is taken
                    ' until the cap.
                    If fieldName <> "" Then
                        Dim columnDN As String = columnDef.DisplayName.ToUpperInvariant.Replace("_", "").Replace(" ", "")
                        ' In contains mode, "NAME" matches both "FIRSTNAME" and "LASTNAME". In
                        ' exact mode, only an identical normalized display name passes.
                        If contains Then
                            If columnDN.Contains(columnName) Then
                                'Add field to searchField
                            Else
                                Continue For
                            End If
                        Else
                            If columnDN.Equals(columnName) Then
                                'Continue for loop to add field to searchField
                            Else
                                'Continue to next column in the for loop
                                Continue For
                            End If
                        End If
                    End If
                    searchField.Add(columnDef.UniqueName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Performs the same scan as GetIndexedSearchFields, but for non-indexed columns and
        ''' without the ForeignKey name test. It is capped at one entry, or two with
        ''' allowExtraField, and also reads TableDef.GetColumns() instead of the columns argument.
        ''' </summary>
        Private Shared Sub GetNonIndexedSearchField(ByVal columns() As ColumnDefinition, ByVal schemaMgr As SchemaManager, ByVal searchField As System.Collections.ArrayList, _
                                    ByVal fieldName As String, Optional ByVal contains As Boolean = False, Optional ByVal allowExtraField As Boolean = False)
            Dim columnName As String = fieldName.ToUpperInvariant.Replace("_", "").Replace(" ", "")
            For Each columnDef As ColumnDefinition In TableDef.GetColumns()
                ' For example, with one name already in the list and allowExtraField True, Count 1
                ' is not above 1, so one more column can be added. Count 2 then stops the loop.
                If searchField.Count >= 1 AndAlso (Not allowExtraField OrElse searchField.Count > 1) Then
                    Exit For
                End If

                If Not columnDef.Index AndAlso AppWizardUtils.isString(columnDef.Type) AndAlso AppWizardUtils.isSearchable(columnDef.Type) _
                    AndAlso columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                    ' Skipping names already present lets this run after the indexed helper on the
                    ' same list without repeating a column.
                    If searchField.Contains(columnDef.UniqueName) Then
                        Continue For
                    End If
                    ' Matching uses the same normalized display-name test as the indexed helper:
                    ' contains or exact, skipped when fieldName is empty.
                    If fieldName <> "" Then
                        Dim columnDN As String = columnDef.DisplayName.ToUpperInvariant.Replace("_", "").Replace(" ", "")
                        If contains Then
                            If columnDN.Contains(columnName) Then
                                'Add field to searchField
                            Else
                                Continue For
                            End If
                        Else
                            If columnDN.Equals(columnName) Then
                                'Continue for loop to add field to searchField
                            Else
                                'Continue to next column in the for loop
                                Continue For
                            End If
                        End If
                    End If
                    searchField.Add(columnDef.UniqueName)
                End If
            Next
        End Sub
#End Region

    End Class
End Namespace
