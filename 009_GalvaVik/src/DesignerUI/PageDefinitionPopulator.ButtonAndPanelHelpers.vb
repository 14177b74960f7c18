' Shared helpers that the page populator uses while it builds page definitions. They add
' filter-consumer names to a panel, count the columns that row buttons take up, find the XML page
' a foreign-key link should open, read detail-table and add-button options from the current
' AppInfoSettings, sort button action types into groups, give them display names, and produce
' unique control and menu-item names. GetSearchFieldArray picks search columns from a table
' definition by a fixed order of full-text, name-like and foreign-key columns.
' GetFileCompanionField picks a companion column for a file field by matching configured companion
' columns against the field name. Most methods keep no state of their own; GetMenuHilteName and
' GetSearchFieldArray also read the TableDef and ForeignKey values that are in scope for the
' populator.
#Region "Imports statements"

Imports System.Collections
Imports GalvaVik.Designer
Imports System.IO
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils

#End Region

Namespace DesignerUI
Partial Friend Class PageDefinitionPopulator

#Region " Generic setting functions "

    ''' <summary>
    ''' Sets a Filtered Button Consumer for the Panel. Throws an exception with the inner exception message if a problem is run into.
    ''' </summary>
    ''' <param name="panelCtrl">PanelControl</param>
    ''' <param name="filterName">string</param>
    ''' <remarks></remarks>
    Friend Shared Sub SetFilterButtonConsumers(ByVal panelCtrl As PanelControl, ByVal filterName As String)
        ' Adds filterName to a comma-separated list; an empty list takes the name alone. For
        ' example, "" then "F1" gives "F1", and then "F2" gives "F1,F2". Names are not checked
        ' against the list, so adding the same name twice puts it in the list twice.
        Try
            If panelCtrl.AbvTblFilterButtonConsumers = "" OrElse panelCtrl.AbvTblFilterButtonConsumers = Nothing Then
                panelCtrl.AbvTblFilterButtonConsumers = filterName
            Else
                panelCtrl.AbvTblFilterButtonConsumers = panelCtrl.AbvTblFilterButtonConsumers & "," & filterName
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message is the inner exception's
            ' text, not the exception that was caught.
            Throw New System.Exception(ex.InnerException.ToString())
        End Try
    End Sub

#End Region

#Region " Panel Span "

    ''' <summary>
    ''' Get the total column count of a panel.
    ''' </summary>
    ''' <param name="panelCtrl">Panel control, which represents the panel</param>
    ''' <remarks></remarks>
    Friend Shared Function GetColumnSpan(ByVal panelCtrl As PanelControl) As Integer
        ' Counts only the row-level buttons that are shown. For example, shown Edit and Delete row
        ' buttons plus a hidden View button give 2. A null panel or an empty button array gives 0.
        Dim columnSpan As Integer = 0
        Dim button As ButtonControl
        If panelCtrl IsNot Nothing AndAlso panelCtrl.Buttons IsNot Nothing AndAlso panelCtrl.Buttons.Length <> 0 Then
            For Each button In panelCtrl.Buttons
                ' The match is on the enum name as text, so a button counts only when
                ' ButtonActionType turns into exactly one of these six names. The same six names
                ' make up IsRowButton.
                Select Case button.ButtonActionType.ToString
                    Case PanelTemplate.ButtonActionTypes.RowCopyButton.ToString, _
                        PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString, _
                        PanelTemplate.ButtonActionTypes.RowEditButton.ToString, _
                        PanelTemplate.ButtonActionTypes.RowViewButton.ToString, _
                        PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton.ToString, _
                        PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton.ToString
                        If button.IsShown Then
                            columnSpan += 1
                        End If
                End Select
            Next
        End If

        'For GRID gallery. Row buttons are in the last column on desktop. But they are not in mobile 
        If panelCtrl IsNot Nothing AndAlso panelCtrl.PanelType = "Show Gallery" Then
            ' On "Show Gallery" panels, any number of row buttons collapse into one column, and a
            ' row-selection checkbox adds one more. For example, three shown row buttons plus a
            ' checkbox give 2. On other panel types the same buttons give 3, because the checkbox
            ' is not counted there.
            If columnSpan > 0 Then
                columnSpan = 1 'No matter how many Row Buttons are there in Show Gallery (GRID), they are always in the last column on Desktop
            End If
            If panelCtrl.HasRowSelectionCheckbox Then
                columnSpan += 1
            End If
        End If
        Return columnSpan
    End Function

#End Region

#Region " Helper functions for row button"
    ''' <summary>
    ''' Return the URL of page in case of link on parent panel  
    ''' </summary>
    ''' <param name="columnDef"></param>
    ''' <param name="pageAction">Page Action</param>
    ''' <param name="parentControl"></param>
    ''' <param name="isTablePanel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetLinkButtonRedirectURL(ByVal columnDef As [Designer].SchemaManagement.ColumnDefinition, ByVal pageAction As String, _
                                               ByVal parentControl As String, ByVal isTablePanel As Boolean, _
                                                   ByVal schemaMgr As SchemaManagement.SchemaManager, _
                                                   ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String

        ' Returns "" unless four things hold: the column's table is not virtual, the column has an
        ' explicit in-use foreign key, InUseDFKA is not Nothing, and the table has a primary key.
        ' When they all hold, it searches the layout folder for a page file of the parent table
        ' that matches pageAction. Any exception also gives "".
        Dim ret As String = Nothing
        Dim newPageName, fkName, PageFolder As String
        Try
            If columnDef.TableDef.Type <> Definition.TABLETYPES.VIRTUAL Then
                If columnDef.GetInUsedFKs(schemaMgr, False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso _
                 columnDef.InUseDFKA(schemaMgr) IsNot Nothing AndAlso _
                 columnDef.TableDef.HasPrimayKey Then

                    Dim parentTable As XmlTableDefinition
                    ' The parent table is looked up on the same server and database as the
                    ' column's table. Its TableName feeds both the page name and the folder used
                    ' in the path comparison.
                    parentTable = schemaMgr.GetCurrentlyLinkedTableDefinition(columnDef.TableDef.Connection.DatabaseServer, columnDef.TableDef.Connection.DatabaseName, columnDef.ForeignKeyTable)
                    newPageName = parentTable.TableName
                    fkName = columnDef.ForeignKeyName

                    ' LayoutFileLocation is always read for the Large device size. An empty value
                    ' falls back to the folder derived from the parent table's unique name.
                    PageFolder = AppInfoSettings.Current.GetOptionString("LayoutFileLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)


                    If PageFolder = "" Then
                        PageFolder = TableNamingManager.GetFolderNameFromTableUniqueName(newPageName)
                    End If

                    newPageName = NamingPolicy.GetPageName(newPageName, "{TABLE_NAME}")

                    'String constructor must have separator, otherwise "Edit" and TableCodeName is joined without any separator.
                    'By Default, in version 8.x file name there is "-" in prefix and "_" in Sufix of Page type, like "Edit_MyTable"
                    'By Default, in version 10.x file name there is "-" both in Prefix and Suffix of Page type, like "Edit-MyTable"
                    'Why there is "_" in V8 and "-" in V10? When an application is imported to V10 from V8, Strings.Replace() replaces "_" with "-"
                    Dim strSeparator As Char
                    ' Applications whose original version is below 10.0.0 join page-name parts
                    ' with "_", and all others use "-". This matches the file naming the existing
                    ' comments describe.
                    If AppInfoSettings.Current.GetOriginalVersionAsVersion < New Version(10, 0, 0) Then
                        strSeparator = "_"c
                    Else
                        strSeparator = "-"c
                    End If

                    ' Only the Small device size adds a suffix. For example, "Edit" with "-" and
                    ' page name "Orders" gives "Edit-Orders-Mobile" on Small and "Edit-Orders" on
                    ' other sizes.
                    Dim deviceSizeForName As String = ""
                    Select Case (deviceSize)
                        Case Cdf.Constants.DeviceSizeEnum.Small
                            deviceSizeForName = strSeparator & "Mobile"
                    End Select


                    Dim pageFileName As String = pageAction & strSeparator & newPageName & deviceSizeForName
                    ' The folder searched is PageFolder under the application directory. If that
                    ' folder does not exist, the method falls through to the final Return "".
                    Dim dirInfo As New DirectoryInfo(SharedUtils.GetApplicationDirectory() & "\" & PageFolder)
                    If dirInfo.Exists Then
                        Dim fileArray As FileInfo() = dirInfo.GetFiles("*.xml")

                        For Each file As FileInfo In fileArray
                            ' remove root directory from path name in order to avoid problems when
                            ' anyone installed the application in a directory containing some of the below
                            ' number in their folder name!  '1234567890
                            Dim currentFilePath As String = file.FullName.Substring(SharedUtils.GetApplicationDirectory().Length).Replace("\", "/").Replace(".xml", "")
                            ' Trailing digits are trimmed so that numbered copies of a page still
                            ' match. For example, "\Orders\Edit-Orders2.xml" becomes
                            ' "/Orders/Edit-Orders2" and then "/Orders/Edit-Orders".
                            Dim currentPageName As String = currentFilePath.TrimEnd("1234567890".ToCharArray)

                            ' The expected path is built from the folder derived from the parent
                            ' table's name, not from PageFolder, and its digits are trimmed the
                            ' same way. The first file in GetFiles order that matches wins.
                            If (currentPageName = ("/" & TableNamingManager.GetFolderNameFromTableUniqueName(parentTable.TableName) & "/" & pageFileName).TrimEnd("1234567890".ToCharArray)) Then
                                ' The result is relative: for example, "/Orders/Edit-Orders2.xml"
                                ' becomes "../Orders/Edit-Orders2.aspx". Note that Replace changes
                                ' every ".xml" in the path, not just the extension.
                                ret = ".." & file.FullName.Substring(SharedUtils.GetApplicationDirectory().Length).Replace("\", "/").Replace(".xml", ".aspx")
                                Return ret
                            End If
                        Next
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch x As Exception
            ' Any exception while resolving tables, options or files gives "" rather than an
            ' error.
            Return ""
        End Try
        Return ""
    End Function

#End Region

#Region "One To Many/ Many To Many"
    ''   '' <summary>
    ''   '' Returns Details Panel Type - Many To Many-Normal or One to Many , whichever is right.
    ''   '' </summary>
    ''   '' <param name="manyToManyCount"></param>
    ''   '' <returns></returns>
    ''   '' <remarks></remarks>
    Friend Shared Function GetDetailPanelType(ByVal manyToManyCount As Integer, Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large) As String
        ' Reads DetailPanelType from the AppInfoPageOptionGroup value in scope; unlike in
        ' GetDetailTableNum, that value is not a parameter here. A missing option leaves result as
        ' "".
        Dim result As String = ""
        If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("DetailPanelType", AppInfoPageOptionGroup, deviceSize)) Then
            result = CStr(AppInfoSettings.Current.GetPageOptionValue("DetailPanelType", AppInfoPageOptionGroup, deviceSize))
        End If
        ' "ManyToMany" is returned only when the option says so and there is at least one
        ' many-to-many relation. For example, the option "ManyToMany" with a count of 0 gives
        ' "OneToMany", and so does any other option value.
        If (result = "ManyToMany") AndAlso (manyToManyCount > 0) Then
            Return "ManyToMany"
        End If
        Return "OneToMany"
    End Function


    ''   '' <summary>
    ''   '' Returns the Detail Table Number
    ''   '' </summary>
    ''   '' <param name="PageType">Page Type</param>
    ''   '' <param name="AppInfoPageOptionGroup">AppInfoPageOptionGroup</param>
    ''   '' <returns></returns>
    ''   '' <remarks></remarks>
    Friend Shared Function GetDetailTableNum(ByVal PageType As String, ByVal AppInfoPageOptionGroup As String, Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large) As Integer
        Dim detailTableNum As Integer
        ' When the NumberOfDetailTables option is missing, the default "Two" applies and the
        ' method returns 2.
        Dim numberDetailTables As String = "Two"
        If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("NumberOfDetailTables", AppInfoPageOptionGroup, deviceSize)) Then
            numberDetailTables = CStr(AppInfoSettings.Current.GetPageOptionValue("NumberOfDetailTables", AppInfoPageOptionGroup, deviceSize))
        End If

        ' Maps the option's word to a count, and "All" maps to 500. A value not listed here leaves
        ' detailTableNum at the Integer default of 0, the same result as "None".
        Select Case numberDetailTables

            Case "One"
                detailTableNum = 1
            Case "Two"
                detailTableNum = 2
            Case "Three"
                detailTableNum = 3

            Case "Four"
                detailTableNum = 4

            Case "Five"
                detailTableNum = 5

            Case "None"
                detailTableNum = 0

            Case "All"
                detailTableNum = 500

        End Select
        Return detailTableNum
    End Function


    ''   '' <summary>
    ''   ''  Returns if Quick Add Button option from 'AddRecordDropDown' from AppInfo
    ''   '' </summary>
    ''   '' <param name="AppInfoPageOptionGroup">AppInfoPageOptionGroup</param>
    ''   '' <returns>Returns if new Button Type is  Quick Add or Normal</returns>
    ''   '' <remarks></remarks>
    Friend Shared Function GetQuickAddButtonOption(ByVal AppInfoPageOptionGroup As String, Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large) As Boolean
        ' AndAlso short-circuits, so CBool runs only when the option exists. A missing option
        ' gives False. The option is read twice, once for the check and once for the conversion.
        Return Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("AddRecordDropDown", AppInfoPageOptionGroup, deviceSize)) AndAlso CBool(AppInfoSettings.Current.GetPageOptionValue("AddRecordDropDown", AppInfoPageOptionGroup, deviceSize))
    End Function
#End Region

    ''   '' <summary>
    ''   '' Get Foreign Key Justification. 8.1 changed the schema of Choice/Justfication in AppInfos.
    ''   '' </summary>
    ''   '' <param name="colDef">Column definition</param>
    ''   '' <param name="pageType">Page Type</param>
    ''   '' <param name="SchMangr">Schema Manager</param>
    ''   '' <returns>Returns LinkTO - Justification for Foreign Key Column</returns>
    ''   '' <remarks></remarks>
    Friend Shared Function ForeignKeyLinkTo(ByVal colDef As [Designer].SchemaManagement.ColumnDefinition, ByVal pageType As String, _
                                     ByVal SchMangr As SchemaManagement.SchemaManager, ByVal AppInfoOptionPath As String) As String
        ' When the ForeignKeyLinks license feature is off, the method returns at once with the
        ' result of StringUtils.InvariantUCase("None") and never touches the schema.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.ForeignKeyLinks) Then
            Return StringUtils.InvariantUCase("None")
        End If
        Dim bIsParentColumnPK As Boolean
        Try
            ' A link is offered only when AppWizardUtils reports that the parent column is a
            ' primary key that is not composite; otherwise the method returns "None".
            bIsParentColumnPK = AppWizardUtils.IsParentColumnPKandNonCompositePK(colDef.TableDef, colDef.UniqueName, SchMangr)
            If Not bIsParentColumnPK Then
                Return "None"
            End If

            ' LinkForeignKey is read under AppInfoOptionPath, always for the Large device size.
            ' Whatever string is stored there is returned as it is.
            If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("LinkForeignKey", AppInfoOptionPath, Cdf.Constants.DeviceSizeEnum.Large)) Then
                Return CStr(AppInfoSettings.Current.GetPageOptionValue("LinkForeignKey", AppInfoOptionPath, Cdf.Constants.DeviceSizeEnum.Large))
            End If
        Catch x As Exception
            ' Any failure is wrapped in a new exception whose message names the table and column;
            ' the original exception is not attached.
            Throw New System.Exception("Failed to get the Justification for " & colDef.TableDef.TableName & "." & colDef.UniqueName & ".")
        End Try

        ' Reached when the parent column qualifies but the LinkForeignKey option is missing.
        Return "None"

    End Function


    ''   '' <summary>
    ''   '' Returns True if the action type is a row button.
    ''   '' </summary>
    ''   '' <param name="ActionType">Row Button Action Type</param>
    ''   '' <returns></returns>
    ''   '' <remarks></remarks>
    Friend Shared Function IsRowButton(ByVal ActionType As String) As Boolean
        ' The same six row action names that GetColumnSpan counts. The input must equal an enum
        ' name exactly to return True.
        Select Case ActionType
            Case PanelTemplate.ButtonActionTypes.RowCopyButton.ToString, _
            PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString, _
            PanelTemplate.ButtonActionTypes.RowEditButton.ToString, _
            PanelTemplate.ButtonActionTypes.RowViewButton.ToString, _
            PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton.ToString, _
            PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton.ToString
                Return True
            Case Else
                Return False
        End Select
    End Function

    Friend Shared Function IsPanelButton(ByVal ActionType As String) As Boolean
        ' Fourteen panel-level action names. None of them is a row action, so no input returns
        ' True from both this method and IsRowButton.
        Select Case ActionType
            Case PanelTemplate.ButtonActionTypes.AddButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.CopyButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.DeleteButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.EditButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.ExportButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.ExportCSVButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.ImportButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.ExportExcelButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.NewButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.PDFButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.RefreshButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.ResetButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.WordButton.ToString, _
                Designer.PanelTemplate.ButtonActionTypes.SaveButton.ToString
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''   '' <summary>
    ''   '' Get Button ActionName string based on the Action Type.
    ''   '' </summary>
    ''   '' <param name="btnType">Action Type</param>
    ''   '' <returns>String returned for the Action Type</returns>
    ''   '' <remarks></remarks>
    Friend Shared Function GetButtonActionNameString(ByVal btnType As ButtonActionName) As String
        ' Gives user-facing labels for common actions. Any other enum member returns its own enum
        ' name as text.
        Select Case btnType
            Case ButtonActionName.NewButton
                Return "New"
            Case ButtonActionName.EditButton
                Return "Edit"
            Case ButtonActionName.CopyButton
                Return "Copy"
            Case ButtonActionName.DeleteButton
                Return "Delete"
            Case ButtonActionName.PDFButton
                Return "PDF Report"
            Case ButtonActionName.WordButton
                Return "Word Report"
            Case ButtonActionName.ExportExcelButton
                Return "Export to Excel"
            Case ButtonActionName.ExportCSVButton
                Return "Export to CSV"
            Case ButtonActionName.ImportButton
                Return "Import"
            Case ButtonActionName.RefreshButton
                Return "Refresh"
            Case ButtonActionName.ResetButton
                Return "Reset"
            Case Else
                Return btnType.ToString
        End Select
    End Function

    ''   '' <summary>
    ''   ''  Get panel control name.
    ''   '' </summary>
    ''   '' <param name="panelTemplate">panel template.</param>
    ''   '' <returns>String: Unique ID for the Panel Control's Control Name </returns>
    ''   '' <remarks></remarks>
    Friend Shared Function GetPanelControlName(ByVal panelTemplate As Designer.PanelTemplate) As String
        ' The table-panel check comes first, so a template that reports both table and record gets
        ' the table control name. Any other template gets a "Panel"-based name.
        If panelTemplate.IsTablePanel Then
            Return GetUniqueName("TableTableControl")
        ElseIf panelTemplate.IsRecordPanel Then
            Return GetUniqueName("RecordRecordControl")
        End If

        Return GetUniqueName("Panel")
    End Function

#Region "For MenuHiliteDefintion"

    ''' <summary>
    ''' Proposes TableCodeName followed by "MenuItem" and checks it against the item names in the
    ''' Large menu layout. If the menu template is multi-level, it returns "" at once.
    ''' </summary>
    Private Shared Function GetMenuHilteName() As String
        Dim TableCodeName As String = TableDef.TableCodeName
        Dim finalMenuItemName As String = TableCodeName & "MenuItem"
        Dim count As Integer = 0

        Dim menuBuilder As New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Large, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Large)

        If menuBuilder.MenuTemplate IsNot Nothing AndAlso menuBuilder.MenuTemplate.IsMultiLevelMenuPanel Then  'Hide Menu Item is not applicable in Mutli Level Menu 
            Return ""
        End If
        If menuBuilder.MenuPropertiesList.Count > 0 Then
            ' Only the keys of the Hashtable are used, as a fast membership set of the existing
            ' menu item names.
            Dim arrlstItemName As New Hashtable
            While count < menuBuilder.MenuPropertiesList.Count
                arrlstItemName.Add(CType(menuBuilder.MenuPropertiesList.Item(count), Designer.MenuProperties).MenuItemName, "")
                count = count + 1
            End While

            ' If the plain name is free it is used. Otherwise numbering starts at 1: for example,
            ' "OrdersMenuItem" taken leads to a try of "Orders1MenuItem".
            If Not arrlstItemName.Contains(finalMenuItemName) Then
                Return finalMenuItemName
            Else
                Dim index As Integer = 1
                Return GetUniqueMenuHilteName(TableCodeName, index, arrlstItemName)
            End If
        Else
            Return finalMenuItemName
        End If
    End Function

    Private Shared Function GetUniqueMenuHilteName(ByVal TableCodeName As String, ByVal index As Integer, ByVal HashTab As Hashtable) As String
        ' Recurses with index plus one until a name is free. For example, if Orders1MenuItem and
        ' Orders2MenuItem are both taken, it returns Orders3MenuItem. Each taken number adds one
        ' level of recursion.
        Dim menuHiliteName As String = TableCodeName & index & "MenuItem"
        If HashTab.ContainsKey(menuHiliteName) Then
            index += 1
            Return GetUniqueMenuHilteName(TableCodeName, index, HashTab)
        Else
            Return menuHiliteName
        End If
    End Function

#End Region


    ''' <summary>
    ''' Passes the suffix straight to GetUniqueName, so the result is whatever that method returns
    ''' for the suffix.
    ''' </summary>
    Private Shared Function GetControlName(ByVal suffix As String, Optional ByVal englishDigitOnly As Boolean = False) As String
        Return GetUniqueName(suffix)
    End Function

    Friend Shared Function GetSearchFieldArray(ByVal TableDef As SchemaManagement.XmlTableDefinition, ByVal schemaMgr As SchemaManagement.SchemaManager) As ArrayList
        ' The fill-up loop further down stops adding foreign-key columns once the list reaches
        ' this count.
        Const NumberOfSearchFields As Integer = 5
        Dim listOfSearchFields As ArrayList = New ArrayList

        Try
            'fulltext preference goes ahead of everything else.
            For Each col As SchemaManagement.ColumnDefinition In TableDef.GetColumns
                ' Full-text pass: a column qualifies when it is a full-text, searchable string
                ' column, has no explicit in-use foreign key, and its name differs from
                ' ForeignKey. Any hit returns at once and skips every later pass.
                If Not String.Equals(col.UniqueName, ForeignKey) _
                    AndAlso col.FullText _
                    AndAlso AppWizardUtils.isString(col.Type) _
                    AndAlso AppWizardUtils.isSearchable(col.Type) _
                    AndAlso col.GetInUsedFKs(schemaMgr, False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                    listOfSearchFields.Add(col.UniqueName)
                End If
            Next

            'fulltext index - if any
            If listOfSearchFields.Count > 0 Then
                Return listOfSearchFields
            End If

            'below tries to find indexed fields - any column name equal to (based in this order) Name, Surname, lastname, etc
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "NAME", False, False)
            ' Each call adds to the same list, so columns found by earlier name patterns come
            ' first. NAME, DESCRIPTION, DESC and TITLE each appear twice, with different flag
            ' pairs, at different points in the order.
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "SURNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "LASTNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "LNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "GIVENNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "FIRSTNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "FNAME", True, True)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "NAME", True, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "KEYWORDS", True, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "KEYWORD", True, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESCRIPTION", False, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESC", False, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "TITLE", False, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESCRIPTION", True, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESC", True, False)
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "TITLE", True, False)
            ' The empty name pattern runs last, after every named pattern has added its columns.
            GetIndexedSearchFields(TableDef.GetColumns, schemaMgr, listOfSearchFields, "", False, False)

            'keep at least 5 search fields
            For Each col As [Designer].SchemaManagement.ColumnDefinition In TableDef.GetColumns
                ' The count is checked at the top of each iteration, so filling stops once five
                ' fields exist. If the indexed passes already found five or more, the list returns
                ' on the first iteration without trimming.
                If listOfSearchFields.Count >= NumberOfSearchFields Then
                    Return listOfSearchFields
                Else
                    ' A foreign-key column qualifies when its name differs from ForeignKey, it has
                    ' an explicit in-use foreign key, it is not excluded from the UI, and its
                    ' InUseDFKA value is not blank.
                    If Not String.Equals(col.UniqueName, ForeignKey) _
                        AndAlso col.GetInUsedFKs(schemaMgr, False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 _
                        AndAlso Not AppWizardUtils.ShouldExcludeFromUI(col) _
                        AndAlso (col.InUseDFKA(schemaMgr) IsNot Nothing AndAlso col.InUseDFKA(schemaMgr).Trim <> "") Then 'look at FK fields.
                        Dim foreignkeyTable As SchemaManagement.XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(TableDef.Connection.DatabaseServer, TableDef.Connection.DatabaseName, col.ForeignKeyTable)

                        ' The parent table must resolve. A display column whose trimmed text
                        ' starts with "=" is skipped rather than looked up.
                        If Not IsNothing(foreignkeyTable) AndAlso Not col.ForeignKeyColumnDisplay.Trim.StartsWith("=") Then
                            Dim foreignKeyDisplayCol As SchemaManagement.ColumnDefinition = foreignkeyTable.GetColumnByAnyName(col.ForeignKeyColumnDisplay)
                            ' The parent's display column must be an indexed, searchable string.
                            ' What gets added is the child's foreign-key column name, not the
                            ' display column.
                            If AppWizardUtils.isString(foreignKeyDisplayCol.Type) AndAlso AppWizardUtils.isSearchable(foreignKeyDisplayCol.Type) AndAlso foreignKeyDisplayCol.Index Then
                                listOfSearchFields.Add(col.UniqueName)
                            End If
                        End If
                    End If
                End If
            Next

            ' The non-indexed passes run only when every earlier pass found nothing. They use the
            ' same name order but have no final empty-pattern call.
            If listOfSearchFields.Count = 0 Then
                'below tries to find NON indexed fields - any column name equal to (based in this order) Name, Surname, lastname, etc
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "NAME", False, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "SURNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "LASTNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "LNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "GIVENNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "FIRSTNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "FNAME", True, True)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "NAME", True, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "KEYWORDS", True, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "KEYWORD", True, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESCRIPTION", False, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESC", False, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "TITLE", False, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESCRIPTION", True, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "DESC", True, False)
                GetNonIndexedSearchField(TableDef.GetColumns, schemaMgr, listOfSearchFields, "TITLE", True, False)
            End If

        Catch
        End Try

        ' The empty Catch means any exception returns the list as built up to that point, which
        ' may be partial or empty.
        Return listOfSearchFields
    End Function


    Friend Shared Function GetFileCompanionField(ByVal Columns() As SchemaManagement.ColumnDefinition, ByVal fileFieldName As String, _
    ByVal UsedFieldNames As ArrayList, ByVal processedCandidates As ArrayList, ByVal schemaMgr As SchemaManagement.SchemaManager) As String
        ' A missing or empty column array, or an empty file field name, gives "" before any
        ' matching happens.
        If Columns Is Nothing OrElse Columns.Length <= 0 OrElse String.IsNullOrEmpty(fileFieldName) Then
            Return ""
        End If
        Try

            Dim xmlTemplate As ArrayList 'list of columnDefinitions (each column definition is the used as a Regular Expression when comparing with our file name).
            Dim candidates As ArrayList 'list of string type columns that are not being used extensively for file companion by other file types.
            Dim bestMatch As SchemaManagement.ColumnDefinition

            'gathers the N list of possible types for companionship.
            xmlTemplate = New ArrayList
            candidates = New ArrayList

            ' A column joins the template when it has a candidate type, has no explicit in-use
            ' foreign key, is a valid CompanionField or CompanionSuffics element in the
            ' configuration, and is not already in UsedFieldNames.
            For Each col As SchemaManagement.ColumnDefinition In Columns
                If AppWizardUtils.isCandidateType(col.Type) AndAlso col.GetInUsedFKs(schemaMgr, False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                    If ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "CompanionField") OrElse ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "CompanionSuffics") Then
                        If Not UsedFieldNames.Contains(col.UniqueName) Then
                            xmlTemplate.Add(col)
                        End If
                    End If
                End If
            Next

            'if none conforms, then exit function
            If xmlTemplate.Count = 0 Then
                Return "" 'no candidate match found
            End If
            ' The candidates list is rebuilt from all Columns and processedCandidates by
            ' GetCandidatesList, and it replaces the empty list created above.
            candidates = GetCandidatesList(Columns, processedCandidates)

            ' GetBestMatch compares the candidates and the template against fileFieldName. If it
            ' finds no match, the method returns "".
            bestMatch = GetBestMatch(candidates, xmlTemplate, fileFieldName)

            If bestMatch Is Nothing Then
                Return "" 'no match found
            End If

            Return bestMatch.UniqueName
        Catch ex As Exception

            ' Any exception while matching gives "", the same result as finding no companion
            ' field.
            Return ""
        End Try
    End Function

End Class
End Namespace
