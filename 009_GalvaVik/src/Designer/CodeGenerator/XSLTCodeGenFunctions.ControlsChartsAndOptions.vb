' Supplies helper functions that code-generation templates call to build VB or C# code fragments
' and to read project settings. Text helpers turn page titles and multi-line scripts into string
' expressions in the target language. The language comes either from a parameter or from
' AppInfoSettings.Current. Two name-keyed hashtables record which controls have been processed and
' which collected; each Add and Is pair applies the same key normalisation, and the Clear methods
' empty the tables. Most other functions read one option from AppInfoSettings.Current under a
' fixed group path and default, or pass the caller's value through when no project default
' applies, while map helpers read schemas and query definitions to produce column names and
' coordinate expressions.
Imports BaseClasses
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.CodeGenerator.Utils
Imports System.Xml
Imports System.Xml.Xsl
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Components
Imports GalvaVik.DesignerUI.Main
Imports System.Management

Namespace Designer.CodeGenerator
    Partial Public Class XSLTCodeGenFunctions

#Region "Page Names"

        ''' <summary>
        '''     Gets the title of the page; can contain resource keys or may be passed in;
        '''     if it has multiple resource keys it will be made into a dynamic string
        ''' </summary>
        ''' <param name="pageTitle">as specified in the Page's Title Field</param>
        ''' <param name="lang">target language 'VB' or 'C#'</param>
        Public Function GetPageTitle(ByVal pageTitle As String, ByVal lang As String, ByVal resourcekeyRef As Boolean) As String
            ' The result is a VB or C# expression, not plain text. Literal parts become quoted
            ' strings and a {key} part becomes a GetResourceValue("key") call, joined with the
            ' language's concatenation operator.
            Dim pageTitleStr As String = ""
            Dim nameEntries As New ArrayList()
            Dim startBracketEndBracketIndex, endBracketindex As Integer
            Dim nameEntry As String

            'Split into segments based on resource keys; the next entry after
            ' resource key goes till the closing resource key bracket

            If (Not pageTitle Is Nothing AndAlso
                    pageTitle.Contains("{")) Then
                ' Only the first "{" and the first "}" are used to split, so the title always
                ' becomes exactly two entries and any later {key} stays inside a quoted literal.
                ' Example: "Edit {Title} record" in VB splits into "Edit " and "{Title} record".
                ' That yields "Edit " & GetResourceValue("Title") & " record".
                startBracketEndBracketIndex = pageTitle.IndexOf("{"c)
                endBracketindex = pageTitle.IndexOf("}"c)
                If startBracketEndBracketIndex > 0 Then
                    nameEntries.Add(pageTitle.Substring(0, startBracketEndBracketIndex))
                    'Add rest of the page name to list
                    nameEntries.Add(pageTitle.Substring(startBracketEndBracketIndex, pageTitle.Length - startBracketEndBracketIndex))
                Else
                    ' A title starting with "{" is split just after the first "}". For example,
                    ' "{Title} record" gives "{Title}" and " record", so the first entry produces
                    ' GetResourceValue("Title") followed by an empty quoted literal.
                    nameEntries.Add(pageTitle.Substring(0, endBracketindex + 1))
                    'Add rest of the page name to list
                    nameEntries.Add(pageTitle.Substring(endBracketindex + 1, pageTitle.Length - (endBracketindex + 1)))
                End If
                ' Both branches above add two entries, so this test always passes.
                If nameEntries.Count > 0 Then

                    Dim firstEntryAddedToList As Boolean = False
                    ' The operator defaults to a bare "&". Only "VB" or "CS", compared
                    ' case-insensitively, select the spaced VB or C# operator; any other lang
                    ' value keeps the bare "&".
                    Dim concatstr As String = "&"
                    If lang.Equals("VB", StringComparison.InvariantCultureIgnoreCase) Then
                        concatstr = " & "
                    ElseIf lang.Equals("CS", StringComparison.InvariantCultureIgnoreCase) Then
                        concatstr = " + "
                    End If

                    Dim name As String = ""
                    For Each name In nameEntries
                        ' The separator is written before every entry except the first.
                        If firstEntryAddedToList Then pageTitleStr += concatstr
                        ' An entry starting with "{" emits the resource call for the text between
                        ' the braces, then the text after "}" as a quoted literal. Without a "}",
                        ' the whole entry, braces included, is quoted as literal text.
                        If name.StartsWith("{") Then
                            endBracketindex = name.IndexOf("}"c)
                            If endBracketindex <> -1 Then
                                Dim resValue As String = "GetResourceValue(""" & name.Substring(1, endBracketindex - 1) & """)"
                                Dim strRes As String = """" & name.Substring(endBracketindex + 1, name.Length - (endBracketindex + 1)) & """"
                                pageTitleStr += resValue & concatstr & strRes
                            Else
                                Dim str = """" & name & """"
                                pageTitleStr += str
                            End If
                            firstEntryAddedToList = True
                        Else
                            Dim str = """" & name & """"
                            pageTitleStr += str
                            firstEntryAddedToList = True
                        End If
                    Next
                End If
            Else
                ' With no braces, a non-blank title is looked up as a resource key when
                ' resourcekeyRef is set, and is otherwise emitted as a quoted literal. A null or
                ' whitespace-only title falls back to the literal "Page".
                If (Not pageTitle Is Nothing AndAlso pageTitle.Trim() <> "") Then
                    If resourcekeyRef Then
                        pageTitleStr = "GetResourceValue(""" + pageTitle + """)"
                    Else
                        pageTitleStr = """" + pageTitle + """"
                    End If
                Else
                    'Use some resource tocreate a default value for a pagename
                    pageTitleStr = """Page"""
                End If
            End If

            Return pageTitleStr
        End Function

#End Region

#Region "Javascript and appear ""slickeditor"" jsedit - likes each line quoted"
        ''' <summary>
        ''' Js Edit control 
        ''' </summary>
        Public Shared Function ConcatLinesIntoOne(ByVal str As String) As String
            ' Null input yields an empty string before any language lookup is made.
            If (str Is Nothing) Then
                Return ""
            End If
            Dim lang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            ' For C# output each backslash is doubled before quotes are escaped, so backslashes in
            ' the script stay literal characters inside the generated string.
            If (lang = CodeLanguage.CSharp) Then
                str = str.Replace("\", "\\")
            End If
            If Not str.Contains(Chr(13) + Chr(10)) Then
                Return EscapeQuotes(str.Trim, False)
            End If

            Dim appendStr As String = ""
            ' Multi-line input is split only on CRLF; a bare LF is not a split point. Empty lines
            ' are dropped, and each remaining line is trimmed and escaped, then all pieces are
            ' joined with no separator. For example, "a" CRLF CRLF " b" becomes the escaped forms
            ' of "a" and "b" back to back.
            Dim quotedStrArr As String() = str.Split(New String() {Chr(13) + Chr(10)}, StringSplitOptions.RemoveEmptyEntries)
            For Each quotedStr As String In quotedStrArr
                appendStr &= EscapeQuotes(quotedStr.Trim, False)
            Next quotedStr
            Return appendStr
        End Function
#End Region

        Public Function GetValue(ByVal passthroughVal As String, ByVal defaultValue As String) As String
            ' In VB a Nothing string compares equal to "", so both null and empty input return
            ' defaultValue.
            If passthroughVal <> "" Then
                Return passthroughVal
            Else
                Return defaultValue
            End If
        End Function

        Public Function IsGalleryWithOverlaidText(ByVal styleName As String) As Boolean
            ' True only when styleName equals the enum member's name as ToString produces it.
            If styleName = StyleNameEnum.ShowGallerywithOverlaidText.ToString Then
                Return True
            End If
            Return False
        End Function

        Public Function GetRightControlName(parentControlName As String, insideControlName As String, isInsideItemTemplate As String) As String
            ' insideControlName takes precedence over parentControlName, and whichever is used is
            ' trimmed. "Row" is appended when isInsideItemTemplate converts to True with CBool.
            ' Example: ("Orders", "", "True") gives "OrdersRow", and both names empty give "". A
            ' non-empty flag that CBool cannot convert raises an exception.
            If Not String.IsNullOrEmpty(insideControlName) Then
                If Not String.IsNullOrEmpty(isInsideItemTemplate) AndAlso CBool(isInsideItemTemplate) Then
                    Return insideControlName.Trim + "Row"
                Else
                    Return insideControlName.Trim
                End If
            ElseIf Not String.IsNullOrEmpty(parentControlName) Then
                If Not String.IsNullOrEmpty(isInsideItemTemplate) AndAlso CBool(isInsideItemTemplate) Then
                    Return parentControlName.Trim + "Row"
                Else
                    Return parentControlName.Trim
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Backs the processed-control checks. Keys are names passed through InvariantUCase, and
        ''' values are the names as first added.
        ''' </summary>
        Private Property ProcessedControlsCache As Hashtable
            Get
                Return _ProcessedControlsCache
            End Get
            Set(value As Hashtable)
                _ProcessedControlsCache = value
            End Set
        End Property

        Public Function IsControlProcessed(ByVal name As String) As Boolean

            ' A null or blank name raises an exception instead of being reported as unprocessed.
            If name Is Nothing OrElse name.Trim() = "" Then
                Throw New Exception("You need to pass a control name IsControlProcessed")
            End If

            Dim key As String = BaseClasses.Utils.StringUtils.InvariantUCase(name)

            If ProcessedControlsCache.Contains(key) Then
                Return True
            End If
            Return False
        End Function
        Public Function AddProcessedControl(ByVal name As String) As Boolean
            ' Adding is idempotent and the result is always True. A repeat add that maps to the
            ' same key keeps the first spelling stored. A blank name still throws, via the check.
            If IsControlProcessed(name) Then
                Return True
            End If
            ProcessedControlsCache.Add(BaseClasses.Utils.StringUtils.InvariantUCase(name), name)
            Return True
        End Function

        Public Function ClearProcessedControls() As Boolean
            ' No return value is assigned, so the function returns False, the Boolean default.
            ProcessedControlsCache.Clear()
        End Function

        ''' <summary>
        ''' Uses the same key scheme as ProcessedControlsCache but is a separate table, so a name
        ''' can be collected without being processed and the reverse.
        ''' </summary>
        Private Property CollectedControlsCache As Hashtable
            Get
                Return _CollectedControlsCache
            End Get
            Set(value As Hashtable)
                _CollectedControlsCache = value
            End Set
        End Property

        Public Function IsControlCollected(ByVal name As String) As Boolean
            If name Is Nothing OrElse name.Trim() = "" Then
                Throw New Exception("You need to pass a control name to IsControlCollected")
            End If

            Dim key As String = BaseClasses.Utils.StringUtils.InvariantUCase(name)

            If CollectedControlsCache.Contains(key) Then
                Return True
            End If
            Return False
        End Function
        Public Function AddCollectedControl(ByVal name As String) As Boolean
            ' Same idempotent rule as AddProcessedControl: always True, and the first spelling
            ' under a key is kept.
            If IsControlCollected(name) Then
                Return True
            End If
            CollectedControlsCache.Add(BaseClasses.Utils.StringUtils.InvariantUCase(name), name)
            Return True
        End Function

        Public Function ClearCollectedControls() As Boolean
            CollectedControlsCache.Clear()
        End Function

        Public Function GetCollectedControls() As String
            Dim collectedControlsStr As String = ""
            ' Reads the backing field directly and joins the stored original spellings with
            ' commas. Hashtable order is not defined, so the list need not follow add order.
            ' Example: values A and B build ",A,B", and the leading comma is then cut to give
            ' "A,B"; no values give "".
            For Each ctrl As String In _CollectedControlsCache.Values
                collectedControlsStr &= "," & ctrl
            Next
            If collectedControlsStr <> "" Then collectedControlsStr = collectedControlsStr.Substring(1)
            Return collectedControlsStr
        End Function

        Public Function GetCBF(cbfFile As String) As ComponentDefinition
            Dim cdef As ComponentDefinition = CacheUtils.GetComponentDefinition(cbfFile)
            Return cdef
        End Function
        Public Function GetCBFFilePath(filePath As String) As String
            If filePath Is Nothing Then Return ""
            ' Replace acts on every occurrence anywhere in the path, so "Pages/Edit.html" becomes
            ' "Pages/Edit.xml". Null input gives "".
            filePath = filePath.Replace(".html", ".xml").Replace(".ascx", ".xml")
            Return filePath
        End Function

        Public Function GetGeneralAppOption(optionName As String, optiionGroup As String) As String
            ' The option is read under "GeneralAppOptions/" plus the group, with an empty default
            ' and the Large device size.
            Return AppInfoSettings.Current.GetOptionString(optionName, _
                "GeneralAppOptions/" & optiionGroup, "", Cdf.Constants.DeviceSizeEnum.Large)

        End Function

#Region "Chart options from project options"
        ''' <summary>
        ''' The chart getters share one rule. With UseDefaultColorScheme set, they read the
        ''' project's ChartsConfiguration option (Color and ColorPalette default to empty,
        ''' BackgroundColor to White, GridColor to DarkGray, and font options under Fonts to Arial
        ''' and Black). Otherwise the caller's selection passes through unchanged.
        ''' </summary>
        Public Function GetColorForChart(selectedColor As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("Color", _
                    "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedColor
        End Function
        Public Function GetBackgroundColorForChart(selectedColor As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("BackgroundColor", _
                    "GeneralAppOptions/ChartsConfiguration", "White", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedColor
        End Function
        Public Function GetGridColorForChart(selectedColor As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("GridColor", _
                    "GeneralAppOptions/ChartsConfiguration", "DarkGray", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedColor
        End Function
        Public Function GetFontTypeForChart(selectedFontType As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("FontType", _
                    "GeneralAppOptions/ChartsConfiguration/Fonts", "Arial", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedFontType
        End Function
        Public Function GetFontColorForChart(selectedColor As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("FontColor", _
                    "GeneralAppOptions/ChartsConfiguration/Fonts", "Black", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedColor
        End Function
        Public Function GetInternalLabelColorForChart(selectedColor As String, usePalette As Boolean, showInside As String, chartType As String, UseDefaultColorScheme As Boolean) As String
            ' selectedColor is returned untouched unless the default scheme is on.
            Dim selColor As String = selectedColor

            If UseDefaultColorScheme Then
                ' Pie charts, matched case-insensitively, derive the label colour from the palette
                ' option. Other types use the palette only when showInside is exactly "Label
                ' inside bar" and usePalette is set; otherwise they derive it from the single
                ' Color option. The Name of the derived colour is returned.
                If String.Equals(chartType, "Pie", StringComparison.InvariantCultureIgnoreCase) Then
                    selColor = CommonUtils.GetLabelColorFromPalette(AppInfoSettings.Current.GetOptionString("ColorPalette", _
                        "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)).Name
                Else
                    If showInside = "Label inside bar" Then
                        If usePalette Then
                            selColor = CommonUtils.GetLabelColorFromPalette(AppInfoSettings.Current.GetOptionString("ColorPalette", _
                                "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)).Name
                        Else
                            selColor = CommonUtils.GetLabelColorFromColor(AppInfoSettings.Current.GetOptionString("Color", _
                                "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)).Name
                        End If
                    Else
                        selColor = CommonUtils.GetLabelColorFromColor(AppInfoSettings.Current.GetOptionString("Color", _
                            "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)).Name
                    End If
                End If
            End If
            Return selColor
        End Function
        Public Function GetPaletteForChart(selectedPalette As String, UseDefaultColorScheme As Boolean) As String
            If UseDefaultColorScheme Then
                Return AppInfoSettings.Current.GetOptionString("ColorPalette", _
                    "GeneralAppOptions/ChartsConfiguration", "", Cdf.Constants.DeviceSizeEnum.Large)
            End If
            Return selectedPalette
        End Function
#End Region

        ''' <summary>
        ''' Returns image percent size (default - 20%) from GeneralAppOptions
        ''' </summary>
        Public Function GetImagePercentSize() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("ThumbnailSize", _
                "GeneralAppOptions/WebPageOptions/PopupImageControls", 20, Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        ''' <summary>
        ''' Small device layouts read the mobile PageControls option, defaulting to 100. Every other
        ''' size reads the web popup-image option, defaulting to 20, exactly as the parameterless
        ''' overload does.
        ''' </summary>
        Public Function GetImagePercentSize(masterLayout As String) As Integer
            If GetDeviceSize(masterLayout) = Cdf.Constants.DeviceSizeEnum.Small Then
                Return AppInfoSettings.Current.GetOptionInteger("ThumbnailSize", _
                    "GeneralAppOptions/MobilePageOptions/PageControls", 100, Cdf.Constants.DeviceSizeEnum.Small)
            Else
                Return AppInfoSettings.Current.GetOptionInteger("ThumbnailSize", _
                    "GeneralAppOptions/WebPageOptions/PopupImageControls", 20, Cdf.Constants.DeviceSizeEnum.Large)
            End If
        End Function
        Public Function GenerateHandlersInLoad() As Boolean
            ' The option is read with no group path. True only when the value is exactly "Load",
            ' which is also the default, so an unset option selects Load.
            If AppInfoSettings.Current.GetOptionString("EventHandlersLocation", Nothing, _
                "Load", Cdf.Constants.DeviceSizeEnum.Large) = "Load" Then
                Return True
            End If
            Return False
        End Function

        Public Function GetPopupThreshold() As Integer
            ' Defaults to 100 when the project sets no threshold.
            Return AppInfoSettings.Current.GetOptionInteger("DisplayPopupThreshold", _
                "GeneralAppOptions/WebPageOptions/PopupTextControls", 100, Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        Private Function GetFieldMaxLengthForWebPage() As String
            ' Returned as a string, defaulting to "300".
            Return AppInfoSettings.Current.GetOptionString("LimitTextOnPage", _
                "GeneralAppOptions/TextControls", "300", Cdf.Constants.DeviceSizeEnum.Large)
        End Function
        Public Function GetRTEDefault(ByVal param As String, gGenAppOptionPath As String) As String
            ' Device size is inferred from the option path: any path containing
            ' "MobilePageOptions" means Small, otherwise Large.
            Dim deviceSize = Cdf.Constants.DeviceSizeEnum.Large
            If gGenAppOptionPath.Contains("MobilePageOptions") Then
                deviceSize = Cdf.Constants.DeviceSizeEnum.Small
            End If
            Return Cdf.ComponentDefinitionRoutines.getDefaultRTEValue(param, deviceSize)
        End Function
        Public Function GetRTEDefault(ByVal param As String) As String
            ' Depends on designer UI state. The main form's current design page and its block
            ' editor must exist, and their device size picks the default.
            Dim deviceSize = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
            Return Cdf.ComponentDefinitionRoutines.getDefaultRTEValue(param, deviceSize)
        End Function

        Public Function RTEEnabled() As Boolean
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RichTextEditor) Then
                Return True
            End If
            Return False
        End Function

        Public Function GetMaxGenItems(gGenAppOptionPath As String) As Integer
            ' The group is the given path plus "/PageControls", defaulting to 0. It is always read
            ' with the Large device size, whatever the path names.
            Return AppInfoSettings.Current.GetOptionInteger("MaximumListBoxSize", gGenAppOptionPath & "/" & "PageControls", 0, Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        Public Function GetMaxGenItems() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("MaximumListBoxSize", _
                "GeneralAppOptions/WebPageOptions/PageControls", 0, Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        Public Function GetMinListItems() As Integer
            ' Like the list-size and export limits, this threshold defaults to 0 when unset.
            Return AppInfoSettings.Current.GetOptionInteger("LargeListSelectorThreshold",
                "GeneralAppOptions/WebPageOptions/LargeListSelectorControls", 0, Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        Public Function GetExportThresholdValue() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("ThresholdValue", _
                "GeneralAppOptions/WebPageOptions/ExportThreshold", 0, Cdf.Constants.DeviceSizeEnum.Large)
        End Function
        Public Function GetAutoTypeAheadSearch() As String
            ' The three type-ahead search options default to an empty string.
            Return AppInfoSettings.Current.GetOptionString("SearchFor", _
                "GeneralAppOptions/SearchControls", "", Cdf.Constants.DeviceSizeEnum.Large)
        End Function
        Public Function GetAutoTypeAheadDisplayFoundText() As String
            Return AppInfoSettings.Current.GetOptionString("DisplayMatchedText", _
                "GeneralAppOptions/SearchControls", "", Cdf.Constants.DeviceSizeEnum.Large)
        End Function
        Public Function GetAutoTypeAheadWordSeparators() As String
            Return AppInfoSettings.Current.GetOptionString("WordSeparationCharacters", _
                "GeneralAppOptions/SearchControls", "", Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        Private Shared Function GetColumnNameByType(ByVal tableName As String, type As String) As String
            Dim columnName As String
            Try
                ' Returns the UniqueName of the first column whose Type equals type, or "" when
                ' none matches. Any exception while reading the table or its columns is rethrown
                ' as a plain Exception naming the table, without the original as inner exception.
                Dim table As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                For Each column As GalvaVik.Designer.SchemaManagement.ColumnDefinition In table.GetColumns
                    If column.Type = type Then
                        columnName = column.UniqueName
                        Return columnName
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Failed to get columns for " & tableName & ".")
            End Try

            Return ""
        End Function

        Public Shared Function GetTableLatitudeColumnName(tableName As String) As String
            ' The type strings "Latitude" and "Longitude" must equal ColumnDefinition.Type for a
            ' column to be found.
            Return GetColumnNameByType(tableName, "Latitude")
        End Function

        Public Shared Function GetTableLongitudeColumnName(tableName As String) As String
            Return GetColumnNameByType(tableName, "Longitude")
        End Function

        Private Function GetOrdinate(layoutFilePath As String, controlName As String, ordinate As String) As String
            ' The layout path is resolved against the application directory and .html is swapped
            ' for .xml to reach the component definition. The named control's query definition is
            ' then read from it.
            Dim fullLayoutFilePath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            fullLayoutFilePath = fullLayoutFilePath.Replace(".html", ".xml")
            Dim cdef As ComponentDefinition = GetCBF(fullLayoutFilePath)

            Dim CompositeControlInstance As Cdf.ComponentAttributeGroup = cdef.GetCompositor(controlName, False)
            Dim queryDefinition As Cdf.ComponentDefinitionTypes.QueryDefinition = CompositeControlInstance.GetQueryDefinition()

            If Not queryDefinition.whereClauses Is Nothing Then
                Dim lang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
                ' Capitalises only the first letter, so "latitude" becomes "Latitude" and the
                ' emitted call is LocationToLatitude.
                Dim formatOrdinate As String = ordinate.Substring(0, 1).ToUpperInvariant() & ordinate.Substring(1).ToLowerInvariant()
                ' Where clauses are scanned in enumeration order, and the first clause that exists
                ' and has an Origin entry is used. No where clauses, or no match, yields "".
                Dim e As IDictionaryEnumerator = CType(queryDefinition.whereClauses, IDictionary).GetEnumerator()
                While e.MoveNext()
                    Dim qdef As System.Collections.IDictionary = CType(e.Value, IDictionary)
                    If queryDefinition.IsWhereClauseExist(qdef) AndAlso qdef.Contains("Origin") Then
                        ' The Origin text is embedded inside a string literal, so its quotes are
                        ' escaped per language: backslash-quote for C#, doubled quotes for VB.
                        ' Example in VB with Origin Customers.Address:
                        ' Double.Parse(EvaluateFormula("LocationToLatitude(Customers.Address)")).
                        If lang = CodeLanguage.CSharp Then
                            Return "Double.Parse(EvaluateFormula(""LocationTo" & formatOrdinate & "(" & qdef("Origin").ToString().Replace("""", "\""") & ")""))"
                        Else
                            Return "Double.Parse(EvaluateFormula(""LocationTo" & formatOrdinate & "(" & qdef("Origin").ToString().Replace("""", """""") & ")""))"
                        End If
                    End If
                End While
            End If
            Return ""
        End Function

        Public Function GetOriginLatitudeName(layoutFilePath As String, controlName As String) As String
            ' The latitude and longitude wrappers differ only in the ordinate word handed to
            ' GetOrdinate.
            Return GetOrdinate(layoutFilePath, controlName, "latitude")
        End Function

        Public Function GetOriginLongitudeName(layoutFilePath As String, controlName As String) As String
            Return GetOrdinate(layoutFilePath, controlName, "longitude")
        End Function

    End Class

End Namespace
