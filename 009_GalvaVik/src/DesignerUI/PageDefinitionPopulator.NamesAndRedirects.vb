' Helpers that fill in page definitions for generated pages. They pick search fields, trim column
' lists, build dialog panel headers, resolve the page a button redirects to, make unique control
' names and add a panel column for a child table. Redirect resolution works in two layers. The
' short GetRedirectURL overload retries the full overload with the suffixes "", "Page" and
' "Record". The full overload builds an expected page name and looks for it among layout XML files
' on disk, then in PageList, and otherwise falls back to a shared configuration page.
' GetUniqueName records every name it hands out in the shared _uniqueNameList, so the order of
' calls decides which control keeps the plain name and which one gets a numeric suffix.
Imports System.Collections.Generic
Imports System.Collections
Imports System.Web
Imports System.Web.Caching
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.ApplicationFunctions
Imports Microsoft.VisualBasic

Namespace DesignerUI
    Partial Friend Class PageDefinitionPopulator

        ''' <summary>
        ''' Adds more fields to the first search control. Candidates are string, searchable columns
        ''' that are not in an explicit foreign key in use. The FullText, Index and Not Index
        ''' branches add the same value, so together they accept any column that passes those type
        ''' and key tests. A column is skipped when its display name, with underscores and spaces
        ''' removed, is already a search field. For example, "First Name" is compared as
        ''' "FirstName". SearchControls(0) must exist.
        ''' </summary>
        Private Shared Sub MatchFieldsWithSearchFields(ByVal resultcolList As ArrayList, ByVal panelCtrl As PanelControl, ByVal schemaMgr As SchemaManager)
            Dim searchFieldsLst As ArrayList = New ArrayList()
            searchFieldsLst.AddRange(panelCtrl.SearchControls(0).Fields)
            Dim oLst As ArrayList = New ArrayList()
            For Each i As ColumnDefinition In resultcolList
                Dim columnname As String = i.DisplayName.Replace("_", "").Replace(" ", "")
                If Not searchFieldsLst.Contains(columnname) Then
                    If (i.FullText AndAlso AppWizardUtils.isString(i.Type) AndAlso AppWizardUtils.isSearchable(i.Type) AndAlso i.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0) Then
                        oLst.Add(i.UniqueName)
                    ElseIf (i.Index AndAlso AppWizardUtils.isString(i.Type) AndAlso AppWizardUtils.isSearchable(i.Type) AndAlso i.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0) Then
                        oLst.Add(i.UniqueName)
                    ElseIf (Not i.Index AndAlso AppWizardUtils.isString(i.Type) AndAlso AppWizardUtils.isSearchable(i.Type) AndAlso i.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0) Then
                        oLst.Add(i.UniqueName)
                    End If
                End If
            Next

            ' Candidates are added in column order until the list holds five entries. For example,
            ' with 3 existing fields and candidates A, B and C, only A and B are added. If the
            ' list already holds five or more, nothing is added.
            For Each j As String In oLst
                If (searchFieldsLst.Count >= 5) Then Exit For
                If Not searchFieldsLst.Contains(j) Then searchFieldsLst.Add(j)
            Next
            ' The whole Fields array is replaced with the merged list, so existing entries keep
            ' their place in front.
            panelCtrl.SearchControls(0).Fields = CType(searchFieldsLst.ToArray(GetType(String)), String())
        End Sub
        ''' <summary>
        ''' Cuts the columns down to at most maxCol while keeping their order. The first pass
        ''' removes non-required columns from the end. The second pass removes any remaining columns
        ''' from the end. For example, [A(required), B, C(required), D] with maxCol 2: the first
        ''' pass removes D, skips C, removes B and stops at [A, C]. With [A(required), B(required)]
        ''' and maxCol 1, only the second pass removes B. When maxCol is at least the column count,
        ''' an unchanged copy is returned.
        ''' </summary>
        Public Shared Function GetColumnToInclude(ByVal columnDef As ColumnDefinition(), ByVal maxCol As Integer) As List(Of ColumnDefinition)
            Dim columnDefList As List(Of ColumnDefinition) = New List(Of ColumnDefinition)
            Dim colDefListToRemove As List(Of ColumnDefinition) = New List(Of ColumnDefinition)
            columnDefList.AddRange(columnDef)
            If (maxCol < columnDefList.Count) Then
                ' The scan walks the original array, while the stop test counts what would remain
                ' after the pending removals. Each stop test runs only right after a removal is
                ' queued.
                For i As Integer = columnDef.Count - 1 To 0 Step -1
                    If Not columnDef(i).Required Then
                        colDefListToRemove.Add(columnDef(i))
                        If maxCol = (columnDefList.Count - colDefListToRemove.Count) Then
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Removals wait until the scan ends so that the remaining-count arithmetic inside the
            ' loop is not disturbed.
            For Each col As ColumnDefinition In colDefListToRemove
                columnDefList.Remove(col)
            Next
            colDefListToRemove.Clear()
            If (maxCol < columnDefList.Count) Then
                ' The second pass indexes the already reduced list, so it can also drop required
                ' columns.
                For i As Integer = columnDefList.Count - 1 To 0 Step -1
                    colDefListToRemove.Add(columnDefList(i))
                    If maxCol = (columnDefList.Count - colDefListToRemove.Count) Then
                        Exit For
                    End If
                Next
            End If
            For Each col As ColumnDefinition In colDefListToRemove
                columnDefList.Remove(col)
            Next
            Return columnDefList
        End Function
        ''' <summary>
        ''' Returns True at the first column whose Type is exactly "Image" or "Currency", compared
        ''' case-sensitively. An empty list gives False.
        ''' </summary>
        Friend Shared Function ContainsImageOrCurrencyField(ByVal resultcolList As ArrayList) As Boolean
            For Each colDef As ColumnDefinition In resultcolList
                If colDef.Type = "Image" OrElse colDef.Type = "Currency" Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Both the QuickButtons license feature and the parent-column primary-key test must hold.
        ''' The license check runs first and short-circuits the schema lookup.
        ''' </summary>
        Friend Shared Function HasAddButtonForDropDown(ByVal tableDef As XmlTableDefinition, ByVal columnName As String, ByVal SchmMangr As SchemaManager) As Boolean
            If (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons)) AndAlso (AppWizardUtils.IsParentColumnPKandNonCompositePK(tableDef, columnName, SchmMangr)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a fresh header for panelCtrl from the prototype's header. The title and
        ''' item-count control names are set even when the prototype has no header.
        ''' </summary>
        Private Shared Sub GetDialogHeader(ByVal panelCtrl As PanelControl, ByVal panelPrototype As PanelControl, ByVal AppInfoOptionGroup As String)
            Dim panelHeader As PanelHeader = New PanelHeader()

            If panelPrototype.PanelHeader IsNot Nothing Then
                panelHeader.PanelHeaderDisplayText = panelPrototype.PanelHeader.PanelHeaderDisplayText
                panelHeader.HasExpandCollapseIcon = panelPrototype.PanelHeader.HasExpandCollapseIcon

                ' For Large devices the ExpandCollapse page option overrides the prototype's
                ' setting only when the option is present. Small devices never get the icon. Other
                ' sizes keep the prototype value.
                Select Case panelPrototype.DeviceSizeEnum
                    Case (DeviceSizeEnum.Large)
                        If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ExpandCollapse", AppInfoOptionGroup, DeviceSizeEnum.Large)) Then
                            panelHeader.HasExpandCollapseIcon = CBool(AppInfoSettings.Current.GetPageOptionValue("ExpandCollapse", AppInfoOptionGroup, DeviceSizeEnum.Large))
                        End If
                    Case (DeviceSizeEnum.Small)
                        panelHeader.HasExpandCollapseIcon = False
                End Select

                panelHeader.HasPanelButton = panelPrototype.PanelHeader.HasPanelButton
                ' The prototype's header button is cloned into a new button with its own control
                ' name. The clone redirects to this table's Edit page for the panel's device size.
                If Not panelPrototype.PanelHeader.PanelButton Is Nothing Then
                    Dim panelEditButton As ButtonControl = New ButtonControl()
                    panelEditButton.ButtonActionType = panelPrototype.PanelHeader.PanelButton.ButtonActionType
                    panelEditButton.CausesValidation = panelPrototype.PanelHeader.PanelButton.CausesValidation
                    panelEditButton.CommandName = panelPrototype.PanelHeader.PanelButton.CommandName
                    panelEditButton.Consumers = panelPrototype.PanelHeader.PanelButton.Consumers
                    panelEditButton.ImageURL = panelPrototype.PanelHeader.PanelButton.ImageURL
                    panelEditButton.Name = PageDefinitionPopulator.GetControlName("DialogEditButton", False)
                    panelEditButton.Onmouseover = panelPrototype.PanelHeader.PanelButton.Onmouseover
                    panelEditButton.Onmouseout = panelPrototype.PanelHeader.PanelButton.Onmouseout
                    panelEditButton.RedirectURL = GetRedirectURL(TableDef.TableName, "Edit", panelCtrl.DeviceSizeEnum, False, Nothing, Nothing, False, Nothing)
                    ' All three conditions must be true for the button to show. The
                    ' ShowRecordEditButton option is read for the Large device size whatever size
                    ' the panel has.
                    panelEditButton.IsShown = CBool(panelPrototype.PanelHeader.PanelButton.IsShown And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons) And AppInfoSettings.Current.GetPageOptionValue("ShowRecordEditButton", AppInfoOptionGroup, DeviceSizeEnum.Large))
                    panelEditButton.ToolTip = panelPrototype.PanelHeader.PanelButton.ToolTip
                    ' A hidden button is not attached, and HasPanelButton is cleared so the header
                    ' does not expect one.
                    If panelEditButton.IsShown Then
                        panelHeader.PanelButton = panelEditButton
                    Else
                        panelHeader.HasPanelButton = False
                    End If
                End If
            End If

            panelHeader.PanelTitle = GetControlName("Title", False)
            panelHeader.TotalItems = GetControlName("TotalItems", False)
            panelHeader.TotalItemsText = GetControlName("TotalItemsText", False)

            panelCtrl.PanelHeader = New PanelHeader()
            panelCtrl.PanelHeader = panelHeader

        End Sub

        ''' <summary>
        ''' Tries the full overload with the suffix "", then "Page", then "Record". It stops at the
        ''' first result that does not start with "../Shared/Configure", compared
        ''' case-insensitively. If all three fall back, quick-add callers get "" so they can leave
        ''' out the button. Other callers get the fallback from the "Record" attempt. Import and
        ''' QuickSelector results never start with that prefix, so they return after the first
        ''' attempt.
        ''' </summary>
        Friend Shared Function GetRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal deviceSize As DeviceSizeEnum, Optional ByVal isQuickAdd As Boolean = False, Optional ByVal ParentControlName As ArrayList = Nothing, Optional ByVal ParentPrimaryKey As ArrayList = Nothing, Optional ByVal itemtemp As Boolean = False, Optional ByVal TableDef As XmlTableDefinition = Nothing) As String
            Dim rval As String = GetRedirectURL(tableName, pageAction, "", deviceSize, ParentControlName, ParentPrimaryKey, itemtemp, TableDef)
            If rval.StartsWith("../Shared/Configure", StringComparison.CurrentCultureIgnoreCase) Then
                rval = GetRedirectURL(tableName, pageAction, "Page", deviceSize, ParentControlName, ParentPrimaryKey, itemtemp, TableDef)
                If rval.StartsWith("../Shared/Configure", StringComparison.CurrentCultureIgnoreCase) Then
                    rval = GetRedirectURL(tableName, pageAction, "Record", deviceSize, ParentControlName, ParentPrimaryKey, itemtemp, TableDef)
                    If rval.StartsWith("../Shared/Configure", StringComparison.CurrentCultureIgnoreCase) Then
                        If isQuickAdd Then
                            Return ""
                        End If
                    End If
                End If
            End If
            Return rval
        End Function

        ''' <summary>
        ''' Builds the expected base name of a layout page from an action prefix, the table page
        ''' name, an optional suffix and a mobile marker. It then searches for a matching page
        ''' definition and appends the action's query string when one is found. Otherwise it returns
        ''' a shared configuration page chosen by action. An unrecognised action with no match
        ''' returns Nothing.
        ''' </summary>
        Friend Shared Function GetRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String, ByVal deviceSize As DeviceSizeEnum, ByVal ParentControlName As ArrayList, ByVal ParentPrimaryKey As ArrayList, Optional ByVal itemtemp As Boolean = False, Optional ByVal TableDeff As XmlTableDefinition = Nothing) As String
            Dim fullPageName As String = Nothing
            ' The layout folder comes from the LayoutFileLocation option. If that is empty, it is
            ' derived from the table's unique name. If the schema manager knows a linked
            ' definition for the table, the predefined-page directory for that definition replaces
            ' it.
            Dim folderName As String = AppInfoSettings.Current.GetOptionString("LayoutFileLocation", fullPageName, "", DeviceSizeEnum.Large)
            If folderName = "" Then
                folderName = TableNamingManager.GetFolderNameFromTableUniqueName(tableName)
            End If

            Dim TableDefs As XmlTableDefinition = Nothing
            If Common.SchemaMgr IsNot Nothing Then
                TableDefs = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                If (TableDefs IsNot Nothing) Then
                    folderName = PredefinedPageManger.GetFinalDirectoryName(TableDefs)
                End If
            End If
            Dim split As String

            ' Applications whose original version is below 10.0.0 join name parts with no
            ' separator. Later ones use "-". For example, "Edit", the page name, "Page" and
            ' "Mobile" are joined with "-" on a Small device.
            If (AppInfoSettings.Current.GetOriginalVersionAsVersion < New Version(10, 0, 0)) Then
                split = ""
            Else
                split = "-"
            End If

            Dim pageName As String = NamingPolicy.GetPageName(tableName, split & "{TABLE_NAME}")
            Dim pageName2 As String = NamingPolicy.GetClassName(tableName)
            Dim queryString As String = ""
            Dim fullPageNameString As String
            Dim redirectUrl As String
            ' Every action except the three add variants carries the primary-key placeholder
            ' "?<class name>={PK}". Import replaces this with "?TableName=<class name>", and
            ' QuickSelector carries none.
            If pageAction <> "Add" AndAlso pageAction <> "QuickAdd" AndAlso pageAction <> "QuickAddModern" Then
                queryString = "?" & pageName2 & "={PK}"
            End If
            If pageAction = "Import" Then
                queryString = "?TableName=" & pageName2
            End If
            If pageAction = "QuickSelector" Then
                queryString = ""
            End If

            ' An Add page opened from parent controls gets one query pair for each parent control
            ' and parent key. Each pair maps the key column's code name to a placeholder for that
            ' control's foreign-key column value. For example, a control named
            ' "CustomersRecordControl" with key "CustomerID" yields "?<code
            ' name>={CustomersRecordControl:FV:<foreign key column>}". Controls whose names lack
            ' "RecordControl" produce a pair only when itemtemp is set, and then use "<name>Row".
            ' If no pair is produced, the query string stays "?".
            If pageAction = "Add" AndAlso
                (Not IsNothing(ParentControlName) And Not IsNothing(ParentPrimaryKey)) AndAlso
                ParentControlName.Count > 0 AndAlso
                (ParentControlName.Count > 0 And ParentPrimaryKey.Count > 0) Then
                queryString = "?"
                For j As Integer = 0 To ParentControlName.Count - 1
                    For k As Integer = 0 To ParentPrimaryKey.Count - 1
                        If Not String.IsNullOrEmpty(CStr(ParentControlName(j))) AndAlso Not String.IsNullOrEmpty(CStr(ParentPrimaryKey(k))) Then
                            Dim colDef As ColumnDefinition
                            Dim actualColName As String
                            ' The column lookup uses TableDeff when the caller passes it, and
                            ' otherwise the TableDef member.
                            If TableDeff Is Nothing Then
                                colDef = TableDef.GetColumnByAnyName(CStr(ParentPrimaryKey(k)))
                                actualColName = GetColumnCodeName(tableName, CStr(ParentPrimaryKey(k)), TableDef.Connection)
                            Else
                                colDef = TableDeff.GetColumnByAnyName(CStr(ParentPrimaryKey(k)))
                                actualColName = GetColumnCodeName(tableName, CStr(ParentPrimaryKey(k)), TableDeff.Connection)
                            End If
                            ' The first pair follows "?" directly, and later pairs are joined with
                            ' "&".
                            If queryString = "?" Then
                                If ParentControlName(j).ToString().Contains("RecordControl") Then
                                    queryString = queryString & actualColName & "={" & ParentControlName(j) & ":FV:" & colDef.ForeignKeyColumn & "}"
                                ElseIf itemtemp = True Then
                                    queryString = queryString & actualColName & "={" & ParentControlName(j) & "Row:FV:" & colDef.ForeignKeyColumn & "}"
                                End If
                            Else
                                If ParentControlName(j).ToString().Contains("RecordControl") Then
                                    queryString = queryString & "&" & actualColName & "={" & ParentControlName(j) & ":FV:" & colDef.ForeignKeyColumn & "}"
                                ElseIf itemtemp = True Then
                                    queryString = queryString & "&" & actualColName & "={" & ParentControlName(j) & "Row:FV:" & colDef.ForeignKeyColumn & "}"
                                End If
                            End If
                        End If
                    Next
                Next

            End If

            ' This is the fallback page for each action. Only Import carries its query string
            ' here; the other fallbacks are returned without one.
            If (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "ADD") Or (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "COPY") Then
                fullPageNameString = "../Shared/ConfigureAddRecord.aspx"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKADD") Or (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKADDMODERN") Then
                fullPageNameString = "../Shared/ConfigureAddRecord.aspx"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "EDIT") Then
                fullPageNameString = "../Shared/ConfigureEditRecord.aspx"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "GROUP-BY") Or (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "SHOW") Then
                fullPageNameString = "../Shared/ConfigureViewRecord.aspx"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "IMPORT") Then
                fullPageNameString = "../Shared/SelectFileToImport.aspx" & queryString
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKSELECTOR") Then
                fullPageNameString = "../Shared/ConfigureSelector.aspx"
            End If

            redirectUrl = ""
            ' Copy and both quick-add actions share the "Add" page prefix. Import and
            ' QuickSelector get no prefix.
            If (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "ADD") Or (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "COPY") Or
                (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKADDMODERN") Or (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKADD") Then

                redirectUrl = "Add"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "EDIT") Then
                redirectUrl = "Edit"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "GROUP-BY") Then
                redirectUrl = "Group-By"
            ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "SHOW") Then
                redirectUrl = "Show"
            End If
            redirectUrl = redirectUrl & pageName
            If suffix <> "" Then
                redirectUrl = redirectUrl & split & suffix
            End If
            ' Only Small devices get the "Mobile" marker. Large and any other size add nothing.
            Select Case deviceSize
                Case DeviceSizeEnum.Large
                Case DeviceSizeEnum.Small
                    redirectUrl = redirectUrl & split & "Mobile"
            End Select
            ' Trailing digits are stripped because candidate file names are trimmed the same way
            ' below. A numbered copy such as "EditOrders2.xml" therefore still matches
            ' "EditOrders". A name that genuinely ends in digits loses them on both sides alike.
            redirectUrl = redirectUrl.TrimEnd("1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c)

            ' For QuickAddModern the query string is empty here, so this gives a single "?"
            ' followed by both flags.
            If (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKADDMODERN") Then
                queryString = queryString & "?TabVisible=False&SaveAndNewVisible=False"
            End If

            ' QuickSelector bypasses the file search and returns its own path from the table's
            ' unique name.
            If (BaseClasses.Utils.StringUtils.InvariantUCase(pageAction) = "QUICKSELECTOR") Then
                Return TableNamingManager.GetQSPathFromTableUniqueName(tableName)
            End If

            ' now that we know what the file name contains we need to check if such a file exists. 
            Dim d As New DirectoryInfo(SharedUtils.GetApplicationDirectory & "\" & folderName)
            ' Searches the layout folder for page definitions. The path relative to the
            ' application directory, minus ".xml" and trailing digits, must equal /<table
            ' folder>/<page name>, case-sensitive, where the folder is the one searched. The first
            ' matching file in GetFiles order wins.
            If d.Exists Then
                Dim fil() As FileInfo = d.GetFiles("*.xml")
                Dim fullpath As String
                Dim checkFullPageName As String
                For Each fi As FileInfo In fil
                    fullpath = fi.FullName.Substring(SharedUtils.GetApplicationDirectory().Length).Replace("\", "/").Replace(".xml", "")
                    checkFullPageName = fullpath.TrimEnd("1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c)

                    If checkFullPageName = "/" & folderName.Replace("\", "/") & "/" & redirectUrl Then
                        ' The file path is made relative with "..", and ".xml" is swapped for
                        ' ".aspx". For example, "<app dir>\Orders\EditOrders2.xml" becomes
                        ' "../Orders/EditOrders2.aspx" plus the query string.
                        Return ".." & fi.FullName.Substring(SharedUtils.GetApplicationDirectory().Length).Replace("\", "/").Replace(".xml", ".aspx") & queryString
                    End If
                Next
            End If

            ' The page list is searched when no file matched. For an entry with the same table
            ' name, only the file name is compared, after ".html" and trailing digits are removed,
            ' so the folder is not checked here.
            If PageList IsNot Nothing Then
                For Each item As PreDefinedPageProperties In PageList
                    If item.TableName = tableName Then
                        Dim dirInfo As New FileInfo(item.DestinationLaoutPageFullPath.Replace(".html", "").TrimEnd("1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c))
                        If dirInfo.Name = redirectUrl Then
                            Return ".." & item.DestinationLaoutPageFullPath.Substring(SharedUtils.GetApplicationDirectory().Length).Replace("\", "/").Replace(".html", ".aspx") & queryString
                        End If
                    End If
                Next
            End If

            Return fullPageNameString
        End Function

        ''' <summary>
        ''' Replaces every "{TABLE_NAME}" token with the table name. Null, empty or whitespace-only
        ''' input, or input without the token, is returned unchanged.
        ''' </summary>
        Friend Shared Function ReplaceTableName(ByVal toBeReplacedString As String, ByVal tableName As String) As String
            If toBeReplacedString IsNot Nothing AndAlso toBeReplacedString.Trim <> "" Then
                If toBeReplacedString.IndexOf("{TABLE_NAME}") >= 0 Then
                    Return toBeReplacedString.Replace("{TABLE_NAME}", tableName)
                End If
            End If
            Return toBeReplacedString
        End Function

        ''' <summary>
        ''' Gives the control name for a table by appending "TableControl" and running the result
        ''' through GetFinalName.
        ''' </summary>
        Private Shared Function GetTableName(ByVal tableName As String) As String
            Return GetFinalName(tableName, "TableControl")
        End Function

        ''' <summary>
        ''' Joins the object name and suffix and converts the result to a VB identifier. It then
        ''' applies the reserved-word mapping and appends "1" if the name is still reserved.
        ''' </summary>
        Private Shared Function GetFinalName(ByVal objectName As String, ByVal suffixNames As String) As String
            Dim name As String = objectName & suffixNames
            name = BaseClasses.Data.BaseColumn.GetVbName(name)
            name = ReservedWords.Instance.GetFinalName(name)
            If (ReservedWords.Instance.IsReserved(name)) Then
                name = name & 1
            End If
            Return name
        End Function

        ''' <summary>
        ''' Returns True only when the file exists, its content (read through CacheUtils) parses as
        ''' XML, and the document element is PageDefinition. Any exception while reading or parsing
        ''' gives False.
        ''' </summary>
        Friend Shared Function IsFileOK(ByVal fInfo As System.IO.FileInfo) As Boolean
            If fInfo.Exists = False Then Return False
            Dim fileInString As String
            Dim nd As Xml.XmlNode
            Dim xmlDoc As Xml.XmlDocument
            Try
                fileInString = CacheUtils.GetFile(fInfo.FullName)
                xmlDoc = New Xml.XmlDocument
                xmlDoc.LoadXml(fileInString)
            Catch ex As Exception
                Return False
            End Try
            Dim xPath As String = "/PageDefinition"
            nd = xmlDoc.SelectSingleNode(xPath)
            If Not nd Is Nothing Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Starts the unique-name search with the name itself as both candidate and base, and with
        ''' 1 as the first numeric suffix.
        ''' </summary>
        Friend Shared Function GetUniqueName(ByVal name As String) As String
            Dim index As Integer = 1
            Return GetUniqueName(name, name, index)
        End Function

        ''' <summary>
        ''' Returns a name not yet in the shared _uniqueNameList and registers it there. The check
        ''' is case-insensitive because keys are stored upper-cased. A reserved candidate first gets
        ''' "0" appended. A taken or still reserved candidate is replaced by basename plus the next
        ''' index and retried. For example, if "Title" is taken, "Title1" is tried, then "Title2".
        ''' When the list is Nothing, the name is returned without registration. An exception
        ''' returns the current candidate.
        ''' </summary>
        Friend Shared Function GetUniqueName(ByVal name As String, ByVal basename As String, ByVal index As Integer) As String
            Dim uniqueName As String = name
            Try
                If ReservedWords.Instance.IsReserved(uniqueName) = True Then
                    uniqueName = uniqueName & 0
                End If
                If (_uniqueNameList IsNot Nothing) Then
                    If (_uniqueNameList.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(uniqueName)) OrElse ReservedWords.Instance.IsReserved(uniqueName) = True) Then
                        uniqueName = basename & index.ToString()
                        index = index + 1
                        Return GetUniqueName(uniqueName, basename, index)
                    Else
                        _uniqueNameList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(uniqueName), "")
                    End If
                End If
            Catch ex As Exception
                Return uniqueName
            End Try
            Return uniqueName
        End Function
        ''' <summary>
        ''' Gives a parent panel an extra column that holds a child panel: a value control with an
        ''' empty field name and the "Panel" style. If the panel shows column headers, an
        ''' empty-field label is added to match. The method returns early if such a value control is
        ''' already present, so repeated calls add at most one column.
        ''' </summary>
        Friend Shared Sub AddColumntForSameRowChildPnl(ByVal ParentPanel As PanelControl)
            Dim fvCtrl As FieldValueControl
            If ParentPanel IsNot Nothing Then
                ' A Nothing FieldValues array is treated as empty.
                For Each fv As FieldValueControl In If(ParentPanel.FieldValues, New FieldValueControl() {})
                    If fv.FieldName = "" AndAlso fv.FieldValueStyle = "Panel" Then
                        Return
                    End If
                Next
                If ParentPanel.HasColumnHeaders Then
                    Dim flabelotherColCtrl As New FieldLabelControl()

                    flabelotherColCtrl.Name = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName("ChildTableLabel"))
                    flabelotherColCtrl.OrderSort = False
                    flabelotherColCtrl.Hyperlink = False
                    flabelotherColCtrl.FieldName = ""
                    flabelotherColCtrl.TableName = ParentPanel.TableName
                    If ParentPanel.FieldLabels IsNot Nothing Then
                        Dim currentLength As Integer = 0
                        currentLength = ParentPanel.FieldLabels.Length
                        ' A VB array declared with upper bound currentLength holds currentLength +
                        ' 1 items, which leaves one free slot after the copied labels.
                        Dim newArray(currentLength) As FieldLabelControl
                        Array.Copy(ParentPanel.FieldLabels, 0, newArray, 0, currentLength)
                        newArray(currentLength) = flabelotherColCtrl
                        ParentPanel.FieldLabels = newArray
                    Else
                        Dim newArrayLabel(0) As FieldLabelControl
                        newArrayLabel(0) = flabelotherColCtrl
                        ParentPanel.FieldLabels = newArrayLabel
                    End If

                End If

                ' The value control is appended even when the panel has no column headers, since
                ' only the label depends on HasColumnHeaders.
                fvCtrl = New FieldValueControl()
                fvCtrl.FieldName = ""
                fvCtrl.FieldValueStyle = "Panel"
                If ParentPanel.FieldValues IsNot Nothing Then
                    Dim newArray(ParentPanel.FieldValues.Length) As FieldValueControl
                    Array.Copy(ParentPanel.FieldValues, 0, newArray, 0, ParentPanel.FieldValues.Length)
                    newArray(ParentPanel.FieldValues.Length) = fvCtrl
                    ParentPanel.FieldValues = newArray
                Else
                    Dim newArray(0) As FieldValueControl
                    newArray(0) = fvCtrl
                    ParentPanel.FieldValues = newArray
                End If

            End If

        End Sub

    End Class

End Namespace
