' Supplies the designer's app wizard with shared helper rules for generating pages from a table
' schema. They cover column justification, width, range filters, quick selectors, order sorting,
' exclusion and wide-body layout. Most decisions start from a column definition: a type string is
' classified by the small Select Case predicates, and foreign-key columns are resolved through the
' schema manager to the linked table's display or key column. Menu helpers build menu layout and
' sitemap paths from option settings or a panel template. Theme helpers find thumbnails, copy
' theme files and refresh header XML files.
Imports System.Collections.Generic
Imports IOPath = System.IO.Path

Imports BaseClasses.Utils

Namespace Designer
    Partial Friend Class AppWizardUtils


        ''' <summary>
        ''' Aligns a column: numeric columns go right, anything else goes left. For a numeric column
        ''' with a foreign-key display setting, the display column in the linked table decides. A
        ''' display setting beginning with "=" is a formula and falls through to Left, as does a
        ''' linked table or display column that cannot be found. An unknown column name throws.
        ''' </summary>
        Friend Shared Function GetJustification(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal colName As String, ByVal schemaMgr As SchemaManagement.SchemaManager) As TableProperties.JustificationChoices
            Dim col As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(colName)
            If col Is Nothing Then
                Throw New System.Exception("The column does not exist in the table.")
            End If
            If isNumber(col.Type) Then
                If col.ForeignKeyColumnDisplay Is Nothing OrElse col.ForeignKeyColumnDisplay.Trim() = "" Then
                    Return TableProperties.JustificationChoices.Right
                End If
                ' The linked table is looked up on the same server and database as the current
                ' table.
                Dim linkedTableDef As SchemaManagement.XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, col.ForeignKeyTable)
                If Not IsNothing(linkedTableDef) AndAlso Not col.ForeignKeyColumnDisplay.Trim().StartsWith("=") Then
                    Dim displayCol As SchemaManagement.ColumnDefinition = linkedTableDef.GetColumnByAnyName(col.ForeignKeyColumnDisplay)
                    If (Not displayCol Is Nothing) AndAlso isNumber(displayCol.Type) Then
                        Return TableProperties.JustificationChoices.Right
                    End If
                End If
            End If
            Return TableProperties.JustificationChoices.Left
        End Function

        ''' <summary>
        ''' Only numeric or date columns qualify, and only when they have no explicit foreign keys.
        ''' For example, a Date column that references another table gets no range filter, while a
        ''' plain Number column does.
        ''' </summary>
        Friend Shared Function CanHaveRangeFilter(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal colDef As SchemaManagement.ColumnDefinition) As Boolean
            ' If not a numeric or date type, return false.
            If Not (isNumber(colDef.Type) OrElse isDate(colDef.Type)) Then Return False

            ' if this column has no explicit foreign key, then allow a range filter
            If colDef.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then Return True

            ' disallow a range filter on a foreign key column.
            Return False
        End Function

        ''' <summary>
        ''' Returns True only when every step succeeds: the column names a foreign-key column, the
        ''' linked table is found, that column exists there and is a primary key, and the linked
        ''' table has at most one primary column. Any missing piece returns False rather than
        ''' throwing, except an unknown column name here.
        ''' </summary>
        Friend Shared Function IsParentColumnPKandNonCompositePK(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal colName As String, ByVal schemaMgr As SchemaManagement.SchemaManager) As Boolean
            Dim col As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(colName)
            If col Is Nothing Then
                Throw New System.Exception("The column does not exist in the table.")
            End If
            Dim fk As SchemaManagement.ForeignKey = col.GetForeignKey(col.ForeignKeyName)
            If col.ForeignKeyColumn Is Nothing OrElse col.ForeignKeyColumn.Trim() = "" Then
                Return False
            End If
            Dim linkedTableDef As SchemaManagement.XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, col.ForeignKeyTable)
            If Not IsNothing(linkedTableDef) Then
                Dim pkCol As SchemaManagement.ColumnDefinition = linkedTableDef.GetColumnByAnyName(col.ForeignKeyColumn)
                If (Not pkCol Is Nothing) AndAlso pkCol.PrimaryKey Then
                    ' A composite key (two or more primary columns) is rejected even when the
                    ' referenced column is itself a key.
                    If linkedTableDef.GetPrimaryColumns().Count <= 1 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a client-side script call that formats a date as the user types, using the
        ''' designer culture's short date pattern. Side effect: the current thread's culture is
        ''' replaced with the culture named by the "DesignerCulture" session value, so later
        ''' culture-sensitive code on this thread also uses it.
        ''' </summary>
        Friend Shared Function CurrentCultureDateFormat() As String
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(CType(SessionState.Item("DesignerCulture"), String))
            ' Quotes are stripped so the pattern cannot break the single-quoted script literal,
            ' and it is lowercased. For example, "M/d/yyyy" becomes "m/d/yyyy", giving
            ' DateFormat(this, this.value, event.keyCode, 'm/d/yyyy').
            Dim cultureDateFormat As String = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower()
            Return "DateFormat(this, this.value, event.keyCode, '" & cultureDateFormat & "')"
        End Function

        ''' <summary>
        ''' Chooses a default width using the same precedence as GetJustification. A column with no
        ''' display setting uses its own width. A formula display (leading "=") uses the formula
        ''' width rule. A display column found in the linked table uses that column's width.
        ''' Otherwise the width falls back to the column's own width.
        ''' </summary>
        Friend Shared Function GetColumnWidth(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal colName As String, ByVal schemaMgr As SchemaManagement.SchemaManager) As Single
            Dim col As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(colName)
            If col Is Nothing Then
                Throw New System.Exception("The column does not exist in the table.")
            End If
            If col.ForeignKeyColumnDisplay Is Nothing OrElse col.ForeignKeyColumnDisplay.Trim() = "" Then
                Return CType(SchemaManagement.ColumnDefinition.GetDefaultVisibleWidth(tableDef.TableName, col.UniqueName), Single)
            End If
            If col.ForeignKeyColumnDisplay.Trim().StartsWith("=") Then
                Return SchemaManagement.ColumnDefinition.GetWidthWhenDFKAFormlaIsSpecified(col)
            End If
            Dim linkedTableDef As SchemaManagement.XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, col.ForeignKeyTable)
            If Not IsNothing(linkedTableDef) Then
                Dim displayCol As SchemaManagement.ColumnDefinition = linkedTableDef.GetColumnByAnyName(col.ForeignKeyColumnDisplay)
                If Not displayCol Is Nothing Then
                    Return CType(SchemaManagement.ColumnDefinition.GetDefaultVisibleWidth(linkedTableDef.TableName, displayCol.UniqueName), Single)
                End If
            End If
            Return CType(SchemaManagement.ColumnDefinition.GetDefaultVisibleWidth(tableDef.TableName, col.UniqueName), Single)
        End Function

        ''' <summary>
        ''' Fills the menu thumbnail name format with the theme name and checks that file in the
        ''' Design Themes Menus folder. If it exists, the designer web path to it is returned. If it
        ''' does not, the bare name "NoImageAvailable.gif" is returned instead of a web path, so
        ''' callers must handle both forms.
        ''' </summary>
        Friend Shared Function GetMenuThumbNailURL(ByVal theme As String) As String
            Dim fileName As String = String.Format(MenuThumbnailNameFormat, theme)
            Dim thumbnailFile As String = SharedUtils.GetDesignThemesPath("Menus", fileName)
            If Not System.IO.File.Exists(thumbnailFile) Then
                fileName = "NoImageAvailable.gif"
                Return fileName
            End If
            Dim url As String = CommonUtils.GetDesignerWebPath("Design Themes/Menus", fileName)
            Return url
        End Function

        ''' <summary>
        ''' Edit-panel form of GetDefaultTableProps: it fixes that method's fourth argument to False
        ''' and its last argument to Nothing, and passes everything else through.
        ''' </summary>
        Friend Shared Function GetDefaultEditTableProps(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal template As PanelTemplate, ByVal oneToManyForeignKey As SchemaManagement.ForeignKey, ByVal isRightTpLeftTheme As Boolean, ByVal schemaMgr As SchemaManagement.SchemaManager) As TablePropertiesList
            Return GetDefaultTableProps(tableDef, template, oneToManyForeignKey, False, isRightTpLeftTheme, schemaMgr, Nothing)
        End Function

        ''' <summary>
        ''' Type names are matched exactly; any type not listed, including Nothing, counts as
        ''' non-numeric. Latitude and Longitude count as numbers here and as geolocations in
        ''' isGeolocation.
        ''' </summary>
        Friend Shared Function isNumber(ByVal type As String) As Boolean
            Select Case type
                Case "Currency", "Number", "Latitude", "Longitude", "Percentage"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' "Credit Card Date" is treated as a date, so it also qualifies for range filters in
        ''' CanHaveRangeFilter.
        ''' </summary>
        Friend Shared Function isDate(ByVal type As String) As Boolean
            Select Case type
                Case "Credit Card Date", "Date"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Friend Shared Function isGeolocation(ByVal type As String) As Boolean
            Select Case type
                Case "Latitude", "Longitude"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Text-like types that are not "Very Large String"; isStringOrVeryLargeString is this same
        ''' list plus that type.
        ''' </summary>
        Friend Shared Function isString(ByVal type As String) As Boolean
            Select Case type
                Case "Credit Card Number", "Country", "Email", "String", "USA Phone Number", "USA State", "USA Zip Code", "Web Url", "Password"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' A quick selector is offered only on large devices, and only when the
        ''' GenerateQuickSelector option is on (default True). Beyond that, a column with an
        ''' explicit foreign key in use always gets one. Otherwise only Email, String and Web Url
        ''' columns do.
        ''' </summary>
        Friend Shared Function ShouldGenerateQuickSelector(ByVal columnDef As SchemaManagement.ColumnDefinition, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal schemaMgr As SchemaManagement.SchemaManager) As Boolean
            Dim generateQuickSelectorOptionOn As Boolean = (AppInfoSettings.Current.GetOptionBoolean("GenerateQuickSelector", "NewPageOptions/PageCommonOptions", True) AndAlso deviceSize = Cdf.Constants.DeviceSizeEnum.Large)
            If Not generateQuickSelectorOptionOn Then
                Return False
            End If
            If columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                Return True
            End If
            Select Case columnDef.Type
                Case "Email", "String", "Web Url"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Order sorting follows the GenerateOrderSort option (default True), but is turned off
        ''' when the panel style's own ModernLabelsInRepeaters layout is "Classic Columnar Grid".
        ''' </summary>
        Friend Shared Function ShouldGenerateOrderSort(ByVal styleNm As String) As Boolean
            ' The style name is mapped to its panel option path, so the layout check reads that
            ' panel type's settings rather than the common page options.
            Dim panelType As String = AppInfoSettings.Current.GetPanelOptionPath(styleNm)

            Dim panelTypeOptionPath As String = "NewPageOptions/" + panelType

            Dim generateOrderSort As Boolean = AppInfoSettings.Current.GetOptionBoolean("GenerateOrderSort", "NewPageOptions/PageCommonOptions", True)

            Dim layoutType As String = AppInfoSettings.Current.GetOptionString("ModernLabelsInRepeaters", panelTypeOptionPath, "", Cdf.Constants.DeviceSizeEnum.Large)
            If layoutType = "Classic Columnar Grid" Then
                generateOrderSort = False
            End If
            If Not generateOrderSort Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Same rule as the overload above, but the layout is read from the common page options
        ''' instead of a panel-specific path.
        ''' </summary>
        Friend Shared Function ShouldGenerateOrderSort() As Boolean
            Dim designerForm As Object = GalvaVik.DesignerUI.Main.MainForm.Instance

            Dim generateOrderSort As Boolean = AppInfoSettings.Current.GetOptionBoolean("GenerateOrderSort", "NewPageOptions/PageCommonOptions", True)

            Dim layoutType As String = AppInfoSettings.Current.GetOptionString("ModernLabelsInRepeaters", "NewPageOptions/PageCommonOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
            If layoutType = "Classic Columnar Grid" Then
                generateOrderSort = False
            End If
            If Not generateOrderSort Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Binary, Image, Web Url and File columns are always wide. String and Very Large String
        ''' columns need a non-blank LengthSet, which Decimal.Parse must accept; a blank LengthSet
        ''' makes them not wide, even Very Large String.
        ''' </summary>
        Friend Shared Function isWideBodyField(ByVal col As SchemaManagement.ColumnDefinition) As Boolean
            Select Case col.Type
                Case "Binary", "Image", "Web Url", "File"
                    Return True
                Case "String", "Very Large String"
                    Dim maxStringLength As Integer = 0
                    Dim minVeryLargeStringLength As Integer = 0
                    Dim lengthSet As Decimal
                    If Not col.LengthSet Is Nothing AndAlso col.LengthSet.Trim <> "" Then
                        lengthSet = Decimal.Parse(col.LengthSet)
                        ' The threshold is 1.5 times the length, capped at 128, so it never
                        ' exceeds 192. For example, a length of 200 gives a threshold of 192 and
                        ' the column is wide. A length of 150 also gives 192 and it is not. Any
                        ' length of 128 or less is never wide, since 1.5 times the length is
                        ' always larger.
                        maxStringLength = CInt(1.5D * System.Math.Min(lengthSet, 128))
                        If lengthSet > maxStringLength OrElse col.Type = "Very Large String" Then
                            Return True
                        End If
                    End If
            End Select
            Return False
        End Function

        Friend Shared Function isCandidateType(ByVal type As String) As Boolean
            Select Case type
                Case "String", "Web Url"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Differs from isString only by also accepting "Very Large String".
        ''' </summary>
        Friend Shared Function isStringOrVeryLargeString(ByVal type As String) As Boolean
            Select Case type
                Case "Credit Card Number", "Country", "Email", "String", "USA Phone Number", "USA State", "USA Zip Code", "Web Url", "Very Large String", "Password"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Unlisted types default to sortable. isCategorizeable and isFilterable exclude this same
        ''' set of types.
        ''' </summary>
        Friend Shared Function isSortable(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Very Large String", "Password"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Unlike the sort and filter rules, Boolean is excluded here, while Very Large String
        ''' remains searchable.
        ''' </summary>
        Friend Shared Function isSearchable(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Password", "Boolean"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        Friend Shared Function isCategorizeable(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Very Large String", "Password"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        Friend Shared Function isFilterable(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Password", "Very Large String"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' "Yes" and "No" settings decide directly. "Default" defers to the comma-separated
        ''' FieldsToExclude option, matching each trimmed entry against the column's display name.
        ''' Any other ExcludeFromPage value keeps the column.
        ''' </summary>
        Friend Shared Function ShouldExcludeFromUI(ByVal colDef As SchemaManagement.ColumnDefinition) As Boolean
            If colDef.ExcludeFromPage = "Yes" Then
                Return True
            ElseIf colDef.ExcludeFromPage = "No" Then
                Return False
            ElseIf colDef.ExcludeFromPage = "Default" Then
                Dim colNames As String() = AppInfoSettings.Current.GetOptionString("FieldsToExclude", "NewPageOptions/PageCommonOptions", "", Cdf.Constants.DeviceSizeEnum.Large).Split(CChar(","))
                Dim colName As String
                For Each colName In colNames
                    If StringUtils.InvariantEquals(colName.Trim(), colDef.DisplayName, True) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        Friend Shared Function isDisplayFKAs(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Very Large String"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' An explicit DefaultMenuLoc wins. Otherwise the large or small device setting supplies
        ''' the relative path. Any other device size, or a blank result, returns "". A non-blank
        ''' relative path is resolved against the application directory.
        ''' </summary>
        Friend Shared Function GetCurrentMenuLayoutFullPath(Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large, Optional ByVal DefaultMenuLoc As String = Nothing) As String
            Dim menuLayoutFilePathRelative As String = DefaultMenuLoc
            If menuLayoutFilePathRelative Is Nothing Then
                Select Case deviceSize
                    Case Cdf.Constants.DeviceSizeEnum.Large
                        menuLayoutFilePathRelative = CType(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                    Case Cdf.Constants.DeviceSizeEnum.Small
                        menuLayoutFilePathRelative = CType(AppInfoSettings.Current.GetOptionValue("DefaultMobileMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                End Select
            End If

            If menuLayoutFilePathRelative Is Nothing OrElse menuLayoutFilePathRelative.Trim() = "" Then
                Return ""
            End If

            Dim menuLayoutFilePath As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), menuLayoutFilePathRelative)
            Return menuLayoutFilePath
        End Function

        ''' <summary>
        ''' Picks a menu layout file name ("Menu" or, for small devices, "MenuMobile") that does not
        ''' yet exist in any immediate subdirectory of the application directory. It then places
        ''' that name in the application folder that corresponds to the template's folder under
        ''' Design Themes Common. Returns "" when no template is given.
        ''' </summary>
        Friend Shared Function GenerateUniqueMenuLayoutFullPath(ByVal defaultTemplate As PanelTemplate, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
            Dim filePath As String
            Dim menuLayoutFileName As String = "Menu"
            If defaultTemplate Is Nothing Then
                Return ""
            End If

            Select Case deviceSize
                Case Cdf.Constants.DeviceSizeEnum.Large
                    'use default value
                Case Cdf.Constants.DeviceSizeEnum.Small
                    menuLayoutFileName = "MenuMobile"
            End Select
            Dim uniqueMenuLayoutFileName As String = menuLayoutFileName & ".xml"
            Dim uniqueMenuLayoutFileCount As Integer = 1

            ' The counter is never reset, and the whole scan repeats after any rename, because a
            ' directory checked earlier may already hold the new name. For example, if folder A
            ' has Menu.xml and folder B has Menu1.xml, the first pass moves to Menu1 and then
            ' Menu2. A second pass finds no clash, so the result is Menu2.xml.
            Dim repeatSearch As Boolean = False
            Do
                repeatSearch = False
                For Each directoryPath As String In System.IO.Directory.GetDirectories(SharedUtils.GetApplicationDirectory())
                    filePath = directoryPath + "\" + uniqueMenuLayoutFileName
                    While System.IO.File.Exists(filePath)
                        uniqueMenuLayoutFileName = menuLayoutFileName + CStr(uniqueMenuLayoutFileCount) + ".xml"
                        filePath = directoryPath + "\" + uniqueMenuLayoutFileName
                        uniqueMenuLayoutFileCount += 1
                        repeatSearch = True
                    End While
                Next
            Loop While repeatSearch

            ' The template's path relative to the Common themes folder is re-rooted at the
            ' application directory, and only its directory part is kept before the unique file
            ' name is appended.
            Dim menuLayoutFilePathRelative As String = FileUtils.GetRelativePathFromFullPath(SharedUtils.GetDesignThemesPath("Common", ""), defaultTemplate.FilePath)
            Dim menuLayoutFilePath As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), menuLayoutFilePathRelative)
            menuLayoutFilePath = IOPath.GetDirectoryName(menuLayoutFilePath) + "\" + uniqueMenuLayoutFileName
            Return menuLayoutFilePath
        End Function

        ''' <summary>
        ''' The sitemap sits beside the layout file with the same base name; for example, Menu2.xml
        ''' pairs with Menu2.sitemap in the same folder. Empty or Nothing input yields "".
        ''' </summary>
        Friend Shared Function GenerateUniqueMenuItemsFileFullPath(ByVal menuLayoutFilePath As String) As String
            If menuLayoutFilePath Is Nothing Or menuLayoutFilePath = "" Then
                Return ""
            End If
            Dim menuItemsFilePath As String = IOPath.GetDirectoryName(menuLayoutFilePath) + "\" + IOPath.GetFileNameWithoutExtension(menuLayoutFilePath) + ".sitemap"
            Return menuItemsFilePath
        End Function

        ''' <summary>
        ''' Copy theme files from theme directory unders Design Themes into the application or to IS_Menu if legacy theme is used.
        ''' This method also takes care of adding "Runtime" if it is not part of the theme name
        ''' </summary>
        ''' <param name="applicationSourcePath">application path to copy theme files for legacy theme, only defined for test case</param>
        ''' <param name="themeName">theme name we are copying, only defined for test case.</param>
        ''' <param name="testMode">a mode only used for test case</param>
        Friend Shared Function CopyThemeFiles(ByVal applicationSourcePath As String, ByVal themeName As String, ByVal overwriteFiles As Boolean, Optional ByVal testMode As Boolean = False) As System.Collections.Generic.List(Of String)
            ' Every option of the full overload except the path, theme name, overwrite flag and
            ' test mode is fixed here.
            Return CopyThemeFiles(applicationSourcePath, themeName, False, overwriteFiles, True, False, Nothing, False, testMode, "", True)
        End Function

        ''' <summary>
        ''' Update header XML files with translated language label and menu bar labels
        ''' </summary>
        Friend Shared Sub UpdateHeaderXMLLanguages()
            ' Only files directly inside the application's "Header and Footer" folder are
            ' processed, whatever their extension. A missing folder makes this a no-op.
            Dim HeaderXMLFolderPath As String = SharedUtils.GetApplicationPath("Header and Footer", "", "")
            If System.IO.Directory.Exists(HeaderXMLFolderPath) Then
                ' for each file in the Header and Footer folder
                Dim xmlFilePath As String
                For Each xmlFilePath In System.IO.Directory.GetFiles(HeaderXMLFolderPath)
                    ' Each file is handed to the single-file overload, which does the actual label
                    ' update.
                    UpdateHeaderXMLLanguages(xmlFilePath)
                Next
            End If
        End Sub
    End Class
End Namespace
