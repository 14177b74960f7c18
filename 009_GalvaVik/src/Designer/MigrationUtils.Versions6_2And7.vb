' Migration steps that bring an application project up to designer version 6.2.0 and then through
' 7.0.0 to 7.1.1, editing web.config, app info options, theme stylesheets, shared pages, menu
' panels and panel layout rows. Each Migrate_ method compares the shared _appVersion with its own
' target and runs its sub-steps only when the application is older, so a step is skipped for an
' app already at or past it. When TestMode is set, several steps only check write access and add
' unwritable files to ReadOnlyFiles instead of changing them. The layout helpers rebuild the cell
' arrays of a panel's layout rows and report through the caller's isChanged flag, which they only
' ever set to True.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Management
Imports GalvaVik.Configuration
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports System.Collections

Namespace Designer
Partial Friend Class MigrationUtils

#Region "6.2.0"

    ''' <summary>
    ''' Prepends label and checkbox cells to each row of the non-repeating totals layout. The new
    ''' cells go in front of the row's existing cells, so the first data column moves right by the
    ''' label column and, on row 0, the checkbox column.
    ''' </summary>
    Private Sub AddRBtoTotals(ByVal pnl As PanelControl, ByRef curBelNonRepeater As DataLayout, ByRef isChanged As Boolean)
        Dim row As RowControl
        Dim cell As ColumnControl
        For k As Integer = 0 To curBelNonRepeater.Row.Length - 1
            row = curBelNonRepeater.Row(k)

            ' The block count does not depend on k, so every row sees the same totalCount; it sets
            ' the rowspans that let a cell on an upper row cover the rows below it.
            Dim totalCount As Integer = curBelNonRepeater.GetNumOfBlockInRow()
            Dim list As New ArrayList

            Dim colSpan As Integer = pnl.ColumnSpan
            ' A panel with totals but no column span still gets a one-column label cell; without
            ' totals, a zero span means no label cells are added at all.
            If (colSpan = 0) Then
                If (pnl.HasPageTotals OrElse pnl.HasGrandTotals) Then
                    colSpan = 1
                End If
            End If

            ' Only the first three rows get a label cell; rows below row 2 are covered by the
            ' rowspan given to row 2's blank cell. With both page and grand totals, row 0 holds
            ' the page label and row 1 the grand label; with only one kind, row 0 holds that label
            ' and row 1 is blank.
            If (colSpan > 0) AndAlso k <= 2 Then
                If k = 0 Then
                    If pnl.HasPageTotals Then
                        cell = LayoutDefinition.CreateCell("<GEN:Text Name=""" & pnl.PageTotalLabel & """ />")
                    ElseIf pnl.HasGrandTotals Then
                        cell = LayoutDefinition.CreateCell("<GEN:Text Name=""" & pnl.GrandTotalLabel & """ />")
                    Else
                        cell = LayoutDefinition.CreateCell("&nbsp;")
                    End If
                ElseIf k = 1 Then
                    If pnl.HasPageTotals AndAlso pnl.HasGrandTotals Then
                        cell = LayoutDefinition.CreateCell("<GEN:Text Name=""" & pnl.GrandTotalLabel & """ />")
                    Else
                        cell = LayoutDefinition.CreateCell("&nbsp;")
                    End If
                ElseIf k = 2 Then
                    cell = LayoutDefinition.CreateCell("&nbsp;")
                    ' Example: with totalCount 5 the blank cell on row 2 spans 3 rows, covering
                    ' rows 2 to 4. With 3 or fewer blocks no rowspan is set.
                    If (totalCount > 3) Then
                        cell.AddAttribute("rowspan", (totalCount - 2).ToString())
                    End If
                End If
                cell.AddAttribute("class", "totals_cell")
                cell.AddAttribute("scope", "row")
                cell.AddAttribute("colspan", colSpan)
                list.Add(cell)
            End If

            ' The checkbox header cell exists only once, on row 0, and spans every block row; it
            ' sits after the label cell, so row 0 reads label, checkbox, then the original cells.
            If (pnl.HasRowSelectionCheckbox And k = 0) Then
                cell = LayoutDefinition.CreateCell("&nbsp;")
                cell.AddAttribute("class", "thcwb")
                cell.AddAttribute("rowspan", totalCount.ToString())
                list.Add(cell)
            End If

            ' Rows that got no new cells are left untouched, and isChanged is raised only when at
            ' least one row was rebuilt.
            If (list.Count > 0) Then
                For Each existingCell As ColumnControl In row.Cell
                    list.Add(existingCell)
                Next
                row.Cell = CType(list.ToArray(GetType(ColumnControl)), ColumnControl())
                isChanged = True
            End If

        Next
    End Sub

    ''' <summary>
    ''' Rebuilds only the first row of the pagination section, wrapping its existing cells in edge
    ''' and button-bar images. The resulting order is left edge; then, if the panel has buttons or
    ''' the row already has cells, button-bar edge, left divider, the original cells, right divider,
    ''' right button-bar edge and a 100% wide spacer; then the pagination control if any; then the
    ''' right edge.
    ''' </summary>
    Private Sub AddPagination(ByVal pnl As PanelControl, ByRef pnlLayoutDef As LayoutDefinition, ByRef isChanged As Boolean)
        Dim layoutDefPagination As DataLayout = pnlLayoutDef.GetLayoutSection(SectionNameType.Pagination)
        Dim totalCount As Integer

        ' A panel with no pagination section or no rows there is left unchanged.
        If Not layoutDefPagination Is Nothing AndAlso Not layoutDefPagination.Row Is Nothing Then
            ' Every image and pagination cell spans all block rows, so one cell of the first row
            ' covers the full height of the section.
            totalCount = layoutDefPagination.GetNumOfBlockInRow()
            Dim k As Integer = 0
            If layoutDefPagination.Row.Length > 0 Then
                Dim row As RowControl = layoutDefPagination.Row(k)
                Dim list As New ArrayList
                Dim cellTmp As ColumnControl

                cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/paginationRowEdgeL.gif"" alt=""""/>")
                cellTmp.AddAttribute("rowspan", totalCount.ToString())
                list.Add(cellTmp)

                If (pnl.HasPanelButtons OrElse row.Cell.Length > 0) Then
                    cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/ButtonBarEdgeL.gif"" alt="""" />")
                    cellTmp.AddAttribute("class", "prbbc")
                    cellTmp.AddAttribute("rowspan", totalCount.ToString())
                    list.Add(cellTmp)

                    cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/ButtonBarDividerL.gif"" alt="""" />")
                    cellTmp.AddAttribute("class", "prbbc")
                    cellTmp.AddAttribute("rowspan", totalCount.ToString())
                    list.Add(cellTmp)

                    ' The original cells are kept in their order, between the two dividers.
                    For Each cellTmp In row.Cell
                        list.Add(cellTmp)
                    Next

                    cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/ButtonBarDividerR.gif"" alt="""" />")
                    cellTmp.AddAttribute("class", "prbbc")
                    cellTmp.AddAttribute("rowspan", totalCount.ToString())
                    list.Add(cellTmp)

                    cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/ButtonBarEdgeR.gif"" alt="""" />")
                    cellTmp.AddAttribute("class", "prbbc")
                    cellTmp.AddAttribute("rowspan", totalCount.ToString())
                    list.Add(cellTmp)

                    ' The spacer is the only new cell without a rowspan; its full width pushes the
                    ' pagination cell and right edge to the far side.
                    cellTmp = LayoutDefinition.CreateCell("&nbsp;")
                    cellTmp.AddAttribute("width", "100%")
                    list.Add(cellTmp)
                End If

                If (pnl.HasPagination) Then
                    cellTmp = LayoutDefinition.CreateCell("<GEN:PAGINATION FILE=""" & pnl.PaginationLayout & """ NAME=""" & pnl.Pagination & """></GEN:PAGINATION>")
                    cellTmp.AddAttribute("class", "pra")
                    cellTmp.AddAttribute("rowspan", totalCount.ToString())
                    list.Add(cellTmp)
                End If

                cellTmp = LayoutDefinition.CreateCell("<img src=""../Images/paginationRowEdgeR.gif"" alt=""""/>")
                cellTmp.AddAttribute("rowspan", totalCount.ToString())
                list.Add(cellTmp)


                ' The two edge cells are always added, so the list is never empty here and the row
                ' is always replaced once the section has a row.
                If (list.Count > 0) Then
                    row.Cell = CType(list.ToArray(GetType(ColumnControl)), ColumnControl())
                    isChanged = True
                End If
                k = k + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks each row of the panel's head section with the "tch" class; a missing panel, layout or
    ''' head section is ignored without error.
    ''' </summary>
    Private Sub AddRowAttribute(ByVal pnl As PanelControl, ByRef pnlLayoutDef As LayoutDefinition, ByRef isChanged As Boolean)
        If (pnl Is Nothing) Then
            Return
        End If

        If (pnlLayoutDef Is Nothing) Then
            Return
        End If

        Dim layoutDefHead As DataLayout
        Dim row As RowControl

        layoutDefHead = pnlLayoutDef.GetLayoutSection(SectionNameType.Head)
        If Not (layoutDefHead Is Nothing) AndAlso Not (layoutDefHead.Row Is Nothing) Then
            For i As Integer = 0 To layoutDefHead.Row.Length - 1
                row = layoutDefHead.Row(i)
                row.AddAttribute("class", "tch")
            Next
        End If
    End Sub

    ''' <summary>
    ''' The 6.2.0 sub-steps run in this order; MigrateThemeFile_6_2_0 copies Styles\BaseStyles.css
    ''' into the theme folder before MigrateFileDelete_6_2_0 deletes the Styles copy, so swapping
    ''' them would lose that stylesheet.
    ''' </summary>
    Private Sub Migrate_6_2_0()
        Dim targetVersion As New Version(6, 2, 0)
        If _appVersion < targetVersion Then
            MigrateWebConfig_6_2_0()
            MigrateAppinfo_6_2_0()
            MigrateThemeFile_6_2_0()
            MigrateFileDelete_6_2_0()
            MigrateSignInAndOut()
            MigrateMenu_6_2_0()
        End If
    End Sub

    ''' <summary>
    ''' Moves database connection strings from appSettings into the connection list for apps older
    ''' than 6.2.0; projects on framework 1.0 or 1.1 are first converted to the VS2005 layout.
    ''' </summary>
    Friend Sub MigrateConnectionStringForBefore_6_2_0()
        Dim targetVersion As New Version(6, 2, 0)
        If _appVersion < targetVersion Then
            Dim appVersion As DesignerSettings.WhichFrameworkVersion = _
                   AppInfoSettings.Current.GetFrameworkFromString()
            If appVersion = DesignerSettings.WhichFrameworkVersion.v1_1 _
                OrElse appVersion = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                MigrateVS2003ToVS2005()
            End If
            ' The schema manager is unloaded both before and after the connection rewrite, so it
            ' is not left holding state loaded before the connections moved.
            SchemaManagement.Common.UnloadSchemaManager()

            If TestMode Then
                If Not PageUtils.IsWriteAllowed(_appPath & "\Web.Config", False, False, _
                       "saved", False) Then
                    ReadOnlyFiles.Add(_appPath & "\Web.Config")
                End If
            Else
                Dim cxnList As New DatabaseConnectionList
                Dim webConfig As New WebConfigSettings(False)
                Dim list As New ArrayList
                Dim logInAppSettingsEditor As AppSettingsEditor = webConfig.AppSettingsEditor
                Dim dbCnxCount As Integer = 0
                Dim appSetting As AppSettingsItem
                Dim k As Integer
                ' Keys are matched case-insensitively by prefix, so "DatabaseMain" and "database2"
                ' both qualify; a value that Parse cannot turn into a connection is skipped and
                ' stays in appSettings.
                For k = 0 To logInAppSettingsEditor.Count - 1
                    appSetting = logInAppSettingsEditor.Item(k)
                    If (appSetting.Key.ToLower(CultureInfo.InvariantCulture).StartsWith("Database".ToLower(CultureInfo.InvariantCulture))) Then
                        Dim dbCnx As DatabaseConnection = DatabaseConnection.Parse(appSetting.Key, appSetting.Value, Nothing, SharedUtils.GetApplicationDirectory())
                        If (Not IsNothing(dbCnx)) Then
                            'Remove Provider if it is not Microsoft.Jet.OLEDB.4.0
                            If Not dbCnx.Provider Is Nothing AndAlso _
                                Not StringUtils.InvariantLCase(dbCnx.Provider).Equals _
                                (StringUtils.InvariantLCase("Microsoft.Jet.OLEDB.4.0")) Then
                                dbCnx.Provider = Nothing
                            End If


                            ' The database file extension decides the provider last, overriding
                            ' what was kept above. Example: a "SQLOLEDB" provider on "Data.mdb" is
                            ' cleared and then set to the Jet provider, and any ".accdb" file gets
                            ' the ACE provider.
                            If dbCnx.DatabaseName.EndsWith(".mdb", StringComparison.InvariantCultureIgnoreCase) Then
                                dbCnx.Provider = "Microsoft.Jet.OLEDB.4.0"
                            ElseIf dbCnx.DatabaseName.EndsWith(".accdb", StringComparison.InvariantCultureIgnoreCase) Then
                                dbCnx.Provider = "Microsoft.ACE.OLEDB.12.0"
                            End If
                            list.Add(dbCnx)
                            dbCnxCount += 1
                        End If
                    End If
                Next

                ' Each parsed connection is deleted from appSettings and the file saved before the
                ' connection is added to the list, so it ends up in one place rather than both.
                If dbCnxCount > 0 Then
                    For Each dbCnx As DatabaseConnection In list
                        webConfig.DeleteAppSetting(dbCnx.ConnectionName)
                    Next
                    webConfig.Save(False)

                    For Each dbCnx As DatabaseConnection In list
                        cxnList.Add(dbCnx, dbCnx.ConnectionName)
                    Next
                End If
                ' These two updates run even when no connection was found.
                WebConfigSettings.UpdateWebConfig()
                WebConfigSettings.UpdateDefaultSP()
            End If
            SchemaManagement.Common.UnloadSchemaManager()
        End If
    End Sub

    ''' <summary>
    ''' Copies the app's theme option into the pages theme of web.config and adds a
    ''' System.Data.OracleClient assembly reference. The second save happens only when
    ''' AddAssemblyReference reports a change.
    ''' </summary>
    Private Sub MigrateWebConfig_6_2_0()
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(_appPath & "\Web.Config", False, False, _
                   "saved", False) Then
                ReadOnlyFiles.Add(_appPath & "\Web.Config")
            End If
        Else
            Dim webConfig As New WebConfigSettings(False)
            Dim themeName As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            webConfig.SetSystemSetting("pages", "theme", themeName)
            webConfig.Save(False)

            Dim isChanged As Boolean = webConfig.AddAssemblyReference( _
                                            "<add assembly=""System.Data.OracleClient, Version=2.0.0.0, Culture=neutral, PublicKeyToken=B77A5C561934E089"" />", _
                                            "System.Data.OracleClient")
            If isChanged Then
                webConfig.Save(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills in app info options that older apps lack and rewrites a few others. Only the two
    ''' default values are guarded; the menu location rewrite and the option group removal run every
    ''' time.
    ''' </summary>
    Private Sub MigrateAppinfo_6_2_0()

        ' A missing option and an empty string are both treated as unset, so an existing master
        ' page choice is never overwritten.
        If AppInfoSettings.Current.GetOptionValue( _
            "DefaultMasterPage", Nothing, Cdf.Constants.DeviceSizeEnum.Large) Is Nothing _
            OrElse CStr(AppInfoSettings.Current.GetOptionValue( _
                "DefaultMasterPage", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) _
                = "" Then
            Dim masterPage As String = ""

            Dim menuStyle As String = GetMenuStyle_6_2_0()
            ' Menu style is compared upper-cased, so "Horizontal" and "HORIZONTAL" both choose the
            ' HorizontalMenu master page. Any other style stores an empty master page path.
            If StringUtils.InvariantUCase(menuStyle) _
                .Equals("HORIZONTAL") Then
                masterPage = CommonUtils.GetMasterPageFilePath("HorizontalMenu", Cdf.Constants.DeviceSizeEnum.Large, "Master Pages")
            ElseIf StringUtils.InvariantUCase(menuStyle) _
                .Equals("VERTICAL") Then
                masterPage = CommonUtils.GetMasterPageFilePath("VerticalMenu", Cdf.Constants.DeviceSizeEnum.Large, "Master Pages")
            End If
            AppInfoSettings.Current.SetOptionValue("DefaultMasterPage", masterPage, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End If

        If AppInfoSettings.Current.GetOptionValue( _
            "GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large) Is Nothing _
            OrElse CStr(AppInfoSettings.Current.GetOptionValue( _
                "GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) _
                = "" Then
            ' GenerateEntityFramework defaults to the string "False" rather than a Boolean value.
            AppInfoSettings.Current.SetOptionValue("GenerateEntityFramework", Boolean.FalseString, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End If


        Dim defaultMenuLocation As String = AppInfoSettings.Current.GetOptionString( _
            "DefaultMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        ' Every ".html" in the stored path becomes ".xml", matching the XML menu files that
        ' MigrateMenu_6_2_0 builds from the HTML menu panels.
        defaultMenuLocation = defaultMenuLocation.Replace(".html", ".xml")
        AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", defaultMenuLocation, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        AppInfoSettings.Current.RemoveOptionGroup("NewPageOptions")
    End Sub

    ''' <summary>
    ''' Returns the menu style as "HORIZONTAL" by default, or the stored MenuStyle option as
    ''' written, so callers must compare it case-insensitively.
    ''' </summary>
    Friend Function GetMenuStyle_6_2_0() As String
        Dim menuStyle As String = StringUtils.InvariantUCase("Horizontal")
        menuStyle = StringUtils.InvariantUCase("Horizontal")

        If Not IsNothing(AppInfoSettings.Current.GetOptionValue("MenuStyle", _
                                                                "NewAppOptions/MenuControls", Cdf.Constants.DeviceSizeEnum.Large)) Then

            menuStyle = AppInfoSettings.Current.GetOptionString("MenuStyle", _
                                                                "NewAppOptions/MenuControls", "", Cdf.Constants.DeviceSizeEnum.Large)
        End If

        ' "DefaultToTheme" is matched case-sensitively and resolved by loading the current menu
        ' layout and asking whether its template is horizontal; a vertical template yields
        ' "VERTICAL".
        If menuStyle.Equals("DefaultToTheme") Then
            Dim menuBuilder As New PredefinedMenuBuilder _
            (AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Large, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Large)

            If Not menuBuilder Is Nothing Then
                menuStyle = StringUtils.InvariantUCase("Horizontal")

                If Not menuBuilder.MenuTemplate.IsHorizontalMenu Then
                    menuStyle = StringUtils.InvariantUCase("Vertical")
                End If
            End If
        End If

        Return menuStyle
    End Function

    ''' <summary>
    ''' Creates App_Themes\&lt;theme&gt; when it is missing (except in TestMode) and copies
    ''' Styles\BaseStyles.css into it, overwriting any existing copy. Nothing is copied when the
    ''' source file is absent.
    ''' </summary>
    Private Sub MigrateThemeFile_6_2_0()
        Dim designthemePath As String

        Dim themeName As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        designthemePath = _appPath & "\App_Themes\" & themeName
        If Not TestMode AndAlso Not Directory.Exists(designthemePath) Then
            Directory.CreateDirectory(designthemePath)
        End If

        Dim fullpathSource As String = _appPath & "\Styles\BaseStyles.css"
        Dim fullpathTarget As String = designthemePath & "\BaseStyles.css"
        If (File.Exists(fullpathSource)) Then
            CopyFile(fullpathSource, fullpathTarget, True)
        End If
    End Sub

    Private Sub ReplaceThemeFile()
        Dim prevRtl As Boolean = False
        'Save current rtl
        If Directory.Exists(_appPath & "\App_Themes") Then
            ' Only the first BaseStyles.css found anywhere under App_Themes is read, and the match
            ' ignores case, so "DIRECTION: RTL;" also sets prevRtl.
            Dim files As String() = Directory.GetFiles(_appPath & "\App_Themes", "BaseStyles.css", SearchOption.AllDirectories)
            If Not files Is Nothing AndAlso files.Length > 0 Then
                Dim content As String = CacheUtilsCommon.GetFile(files(0))
                If StringUtils.InvariantUCase(content).IndexOf(StringUtils.InvariantUCase("direction: rtl;"), StringComparison.InvariantCulture) >= 0 Then
                    prevRtl = True
                End If
            End If
            Dim themeName As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            ' The detected direction is passed on when the style sheets are copied for the current
            ' theme; each path in the returned list that exists is then deleted.
            Dim newFiles As List(Of String) = ProjectUtils.CopyStyleSheets(TestMode, _appPath, themeName, prevRtl, True, False)
            For Each filepath As String In newFiles
                If File.Exists(filepath) Then
                    DeleteFile(filepath, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gathers every file path to delete into one list and deletes them together, then removes the
    ''' Styles folder if it is empty and the whole Master Pages folder. Paths that do not exist are
    ''' skipped by the final loop, so listing a file that is not there is harmless.
    ''' </summary>
    Private Sub MigrateFileDelete_6_2_0()
        Dim listFilesPath As String
        Dim templateSharedFilesPath As String
        Dim templateSharedAspCodeFilesPath As String()
        Dim templateSharedAspFilesPath As String()
        Dim shareXmlFileList As String()
        Dim appCodeLanguage As CodeLanguage
        Dim appDesignThemePath As String
        Dim themeName As String
        Dim filesPath As ArrayList

        Dim appVersion As DesignerSettings.WhichFrameworkVersion _
                     = AppInfoSettings.Current.GetFrameworkFromString()
        Dim visualStudioVersion As String = ProjectUtils.GetVisualStudioVersion(appVersion)
        templateSharedFilesPath = CommonUtils.GetProjectTemplatePath( _
                   ApplicationFunctions.GetApplicationCodeLanguage(), visualStudioVersion)

        ' The Shared folder must exist, since this listing is outside any Try.
        shareXmlFileList = Directory.GetFiles(_appPath & "\Shared\", "*.xml")
        themeName = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        appCodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        filesPath = New ArrayList

        For Each shareXmlPath As String In shareXmlFileList
            Try
                Dim shareXmlFileInfo As New FileInfo(shareXmlPath)
                ' Definitions that fail IsFileOK are left in place along with their generated
                ' files.
                If Not Cdf.ComponentDefinition.IsFileOK(shareXmlFileInfo) Then
                    Continue For
                End If

                Dim hasDefFileInDesignTheme As Boolean = False
                Dim appThemeDefFilePath As String = SharedUtils.GetDesignThemesPath( _
                                        themeName & "\Shared\", shareXmlFileInfo.Name)
                Dim templateDefFilePath As String = templateSharedFilesPath & "\Shared\" & shareXmlFileInfo.Name

                ' A shared definition is treated as stock when a file of the same name exists in
                ' the theme's design Shared folder or in the project template's Shared folder;
                ' only then are it and its generated files listed.
                If File.Exists(appThemeDefFilePath) Then
                    hasDefFileInDesignTheme = True
                ElseIf File.Exists(templateDefFilePath) Then
                    hasDefFileInDesignTheme = True
                End If

                If hasDefFileInDesignTheme Then
                    ' Example: Shared\Orders.xml in a VB app lists Orders.html, .aspx, .ascx,
                    ' .aspx.vb and .ascx.vb beside it, plus App_Code\Shared\IOrders.vb, the
                    ' interface file named with an "I" prefix.
                    If appCodeLanguage = CodeLanguage.CSharp Then
                        filesPath.Add(shareXmlPath)
                        filesPath.Add(shareXmlPath.Replace(".xml", ".html"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".aspx"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".ascx"))

                        filesPath.Add(shareXmlPath.Replace(".xml", ".aspx.cs"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".ascx.cs"))
                        filesPath.Add(shareXmlPath.Replace(_appPath & "\Shared\", _appPath & "\App_Code\Shared\").Replace(shareXmlFileInfo.Name, "I" & shareXmlFileInfo.Name).Replace(".xml", ".cs"))
                    ElseIf appCodeLanguage = CodeLanguage.VB Then
                        filesPath.Add(shareXmlPath)
                        filesPath.Add(shareXmlPath.Replace(".xml", ".html"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".aspx"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".ascx"))

                        filesPath.Add(shareXmlPath.Replace(".xml", ".aspx.vb"))
                        filesPath.Add(shareXmlPath.Replace(".xml", ".ascx.vb"))
                        filesPath.Add(shareXmlPath.Replace(_appPath & "\Shared\", _appPath & "\App_Code\Shared\").Replace(shareXmlFileInfo.Name, "I" & shareXmlFileInfo.Name).Replace(".xml", ".vb"))
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        ' Any file in Shared whose name also exists in the template's Shared folder is listed,
        ' whatever its extension.
        templateSharedAspFilesPath = Directory.GetFiles(_appPath & "\Shared\", "*.*")
        For Each _templateFilePath As String In templateSharedAspFilesPath
            Try
                Dim templateFileInfo As New FileInfo(_templateFilePath)
                Dim appThemeFilesPath As String = templateSharedFilesPath & "\Shared\" & templateFileInfo.Name

                If File.Exists(appThemeFilesPath) Then
                    filesPath.Add(_templateFilePath)
                End If
            Catch ex As Exception

            End Try
        Next

        ' Same rule for App_Code\Shared against the template's App_Code\Shared folder.
        templateSharedAspCodeFilesPath = Directory.GetFiles(_appPath & "\App_Code\Shared\", "*.*")
        For Each _templateAspCodeFilePath As String In templateSharedAspCodeFilesPath
            Try
                Dim aspCodeFileInfo As New FileInfo(_templateAspCodeFilePath)
                Dim appThemeAspCodeFilesPath As String = templateSharedFilesPath & "\App_Code\Shared\" & aspCodeFileInfo.Name

                If File.Exists(appThemeAspCodeFilesPath) Then
                    filesPath.Add(_templateAspCodeFilePath)
                End If

            Catch ex As Exception

            End Try
        Next

        ' Fixed files are listed by name; code-behind and code files follow the app's code
        ' language, and an app in neither C# nor VB gets only the language-neutral ones.
        filesPath.Add(_appPath & "\Shared\SelectFileToImport.xml")
        filesPath.Add(_appPath & "\Shared\Default.aspx")
        filesPath.Add(_appPath & "\Shared\ImportData.xml")
        filesPath.Add(_appPath & "\Styles\BaseStyles.css")
        filesPath.Add(_appPath & "\Styles\Styles.css")
        filesPath.Add(_appPath & "\Styles\BaseStyles.LeftToRight.css")
        filesPath.Add(_appPath & "\Styles\BaseStyles.RightToLeft.css")
        If (appCodeLanguage = CodeLanguage.CSharp) Then
            filesPath.Add(_appPath & "\App_Code\Shared\ExportData.cs")
        ElseIf (appCodeLanguage = CodeLanguage.VB) Then
            filesPath.Add(_appPath & "\App_Code\Shared\ExportData.vb")
        End If
        filesPath.Add(_appPath & "\Shared\ExportFieldValue.aspx")
        filesPath.Add(_appPath & "\Shared\ImportData.aspx")
        filesPath.Add(_appPath & "\bin\AjaxControlToolkit.dll")
        If (appCodeLanguage = CodeLanguage.CSharp) Then
            filesPath.Add(_appPath & "\Shared\ExportFieldValue.aspx.cs")
            filesPath.Add(_appPath & "\Shared\ImportData.aspx.cs")
            filesPath.Add(_appPath & "\App_Code\Shared\ImportDataItems.cs")
            filesPath.Add(_appPath & "\App_Code\Shared\BaseApplicationPage.cs")
            filesPath.Add(_appPath & "\App_Code\Shared\BaseApplicationUserControl.cs")

        ElseIf (appCodeLanguage = CodeLanguage.VB) Then
            filesPath.Add(_appPath & "\Shared\ExportFieldValue.aspx.vb")
            filesPath.Add(_appPath & "\Shared\ImportData.aspx.vb")
            filesPath.Add(_appPath & "\App_Code\Shared\ImportDataItems.vb")
            filesPath.Add(_appPath & "\App_Code\Shared\BaseApplicationPage.vb")
            filesPath.Add(_appPath & "\App_Code\Shared\BaseApplicationUserControl.vb")
        End If
        filesPath.Add(_appPath & "\Language\SetLanguagePage.xml")
        filesPath.Add(_appPath & "\Language\SetLanguagePage.html")
        filesPath.Add(_appPath & "\Language\SetLanguagePage.aspx")
        If (appCodeLanguage = CodeLanguage.CSharp) Then
            filesPath.Add(_appPath & "\Language\SetLanguagePage.aspx.cs")
        ElseIf (appCodeLanguage = CodeLanguage.VB) Then
            filesPath.Add(_appPath & "\Language\SetLanguagePage.aspx.vb")
        End If

        filesPath.Add(_appPath & "\default.aspx")

        Dim headerFooterPath As String = _appPath & "\Header and Footer"
        If Directory.Exists(headerFooterPath) Then
            ' Only custom header and footer pages are listed: an XML file must have a matching
            ' HTML file, must not exist in the template folder, and must not end in "Header.xml"
            ' (a case-sensitive test).
            Dim headerFooterFiles As String() = Directory.GetFiles(headerFooterPath, "*.xml", SearchOption.TopDirectoryOnly)
            For Each headerFooterPage As String In headerFooterFiles
                Dim headerFooterFileInfo As New FileInfo(headerFooterPage)
                Dim headerFooterHtml As String = headerFooterPath & "\" & headerFooterFileInfo.Name.Replace(".xml", ".html")
                If (File.Exists(headerFooterHtml)) Then
                    If (File.Exists(templateSharedFilesPath & "\Header and Footer\" & headerFooterFileInfo.Name)) Then
                        Continue For
                    End If
                    If (headerFooterFileInfo.Name.EndsWith("Header.xml")) Then
                        Continue For
                    End If
                    filesPath.Add(headerFooterHtml)
                    filesPath.Add(headerFooterPage)
                End If
            Next
        End If

        For Each filePath As String In filesPath
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)
            End If
        Next

        appDesignThemePath = _appPath & "\Styles\"
        ' The Styles folder is removed only when no files remain in it after the deletions above.
        If Directory.Exists(appDesignThemePath) Then
            Dim stylesDirInfo As New DirectoryInfo(appDesignThemePath)
            If (stylesDirInfo.GetFiles() Is Nothing) OrElse (stylesDirInfo.GetFiles().Length = 0) Then
                DeleteDirectory(stylesDirInfo.FullName, True)
            End If
        End If

        If Directory.Exists(_appPath & "\Master Pages") Then
            DeleteDirectory(_appPath & "\Master Pages", True)
        End If
    End Sub

    ''' <summary>
    ''' Converts each HTML menu panel that has a matching XML definition by rebuilding the menu from
    ''' the HTML file, then deletes the HTML file. HTML files without an XML partner are left in
    ''' place.
    ''' </summary>
    Private Sub MigrateMenu_6_2_0()
        Dim menuPanelPath As String = _appPath & "\Menu Panels"

        If Directory.Exists(menuPanelPath) Then
            Dim menuDirInfo As New DirectoryInfo(menuPanelPath)
            Dim fileList As FileInfo() = menuDirInfo.GetFiles()

            For Each menuFile As FileInfo In fileList
                If menuFile.Extension = ".html" AndAlso _
                    menuFile.Directory.FullName = menuDirInfo.FullName Then

                    Dim xmlFilePath As String = menuFile.FullName.Replace(".html", ".xml")

                    If Not File.Exists(xmlFilePath) Then
                        Continue For
                    End If

                    ' In TestMode the XML file is only checked for write access and not rebuilt.
                    If (TestMode) Then
                        If Not PageUtils.IsWriteAllowed(xmlFilePath, False, False, _
                           "saved", False) Then
                            ReadOnlyFiles.Add(xmlFilePath)
                        End If
                    Else
                        Dim builder As New PredefinedMenuBuilder(menuFile.FullName, "", "", Cdf.Constants.DeviceSizeEnum.Large)

                        ' The horizontal and multi-level flags are read from the template parsed
                        ' out of the HTML file, so the rebuilt menu keeps the old panel's shape.
                        MenuTransform.BuildMenu(builder, Nothing, Nothing, builder.MenuTemplate.IsHorizontalMenu, Nothing, builder.MenuTemplate.IsMultiLevelMenuPanel, True)
                    End If

                    DeleteFile(menuFile.FullName, True)
                End If
            Next
        End If
    End Sub
#End Region ' 6.2.0


#Region "7.0.0"
    ''' <summary>
    ''' The 7.0.0 sub-steps run in this order; MigrateSignInAndOut also ran in the 6.2.0 step, so an
    ''' app older than 6.2.0 goes through it twice.
    ''' </summary>
    Private Sub Migrate_7_0_0()
        Dim targetVersion As New Version(7, 0, 0)
        If _appVersion < targetVersion Then
            MigrateFileContent_7_0_0()
            MigrateCBF_7_0_0()
            MigrateAppInfo_7_0_0()
            ReplaceThemeFile()
            MigrateSignInAndOut()
            CommentOutPageClassMethod("BasePage_PreRender")
            UpdateSitemap()
        End If
    End Sub

#End Region

#Region "7.0.1 - 7.1.1"
    ' Each of these steps moves the definitions that the step before it left at its version on to
    ' its own, so a definition stamped 7.0.0 ends at 7.1.1.
    Private Sub Migrate_7_0_1()
        ' An app already at 7.0.1 or later skips this step, including the stored procedure file
        ' deletion that runs before the version bump.
        If Not (_appVersion < New Version(7, 0, 1)) Then
            Return
        End If
        DeleteSPFilesFor701()
        MigrateCBFVersion(New Version(7, 0, 0), New Version(7, 0, 1))
    End Sub

    Private Sub Migrate_7_0_2()
        If Not (_appVersion < New Version(7, 0, 2)) Then
            Return
        End If
        ' The from-version must equal the previous step's to-version; changing one of these pairs
        ' alone breaks the chain for the steps after it.
        MigrateCBFVersion(New Version(7, 0, 1), New Version(7, 0, 2))
    End Sub

    Private Sub Migrate_7_1_0()
        If Not (_appVersion < New Version(7, 1, 0)) Then
            Return
        End If
        ' An app at exactly 7.0.2 skips the steps before this one, and its definitions are moved
        ' from 7.0.2 here.
        MigrateCBFVersion(New Version(7, 0, 2), New Version(7, 1, 0))
    End Sub

    Private Sub Migrate_7_1_1()
        If Not (_appVersion < New Version(7, 1, 1)) Then
            Return
        End If
        ' Last link of the chain: definitions at 7.1.0 are stamped 7.1.1.
        MigrateCBFVersion(New Version(7, 1, 0), New Version(7, 1, 1))
    End Sub
#End Region

End Class
End Namespace
