' Supplies the helper functions that page generation calls while turning a page definition into
' page markup. Most of them answer questions about the page's panels, filters, buttons and columns
' by consulting the page definition, the schema manager and the application settings. Some rewrite
' markup fragments through an ASPX parser. The methods share state held on the instance: the
' current panel, set by SetCurrentPanel or ReturnToPanel, which many methods read without checking
' for Nothing, so a panel must be made current before those calls; a table of panels already
' entered, keyed by upper-cased name; a table of child panel names that ConvertPanelToDelimiter
' fills and GetChildPanelNameFromList reads; and a search-field accumulator that GetSearchFields
' drains. The shared Instance property points at the most recently constructed generator.
Imports System.IO
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Web
Imports GalvaVik.Designer.SchemaManagement

Imports GalvaVik.Designer

Imports GalvaVik.Parser
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey

Namespace Designer
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class NewPageTransformCodeGen

#Region "Enum Declaration"
        Private Enum SelfAttributeName
            Name
            Type
            GenerateDirectory
            DeviceSize
            Layout
            DisplayName
            Description
        End Enum
#End Region

#Region "Property"

        ''' <summary>
        ''' Page definition being generated; panel, menu and layout lookups all read from it.
        ''' </summary>
        Private _pageDef As PageDefinition
        Friend Property PageDef() As PageDefinition
            Get
                Return _pageDef
            End Get
            Set(ByVal value As PageDefinition)
                _pageDef = value
            End Set
        End Property

        ''' <summary>
        ''' Schema manager used to resolve table and column definitions by name, including foreign
        ''' key targets.
        ''' </summary>
        Private _schemaMgr As GalvaVik.Designer.SchemaManagement.SchemaManager
        Friend Property SchemaMgr() As GalvaVik.Designer.SchemaManagement.SchemaManager
            Get
                Return _schemaMgr
            End Get
            Set(ByVal value As GalvaVik.Designer.SchemaManagement.SchemaManager)
                _schemaMgr = value
            End Set
        End Property

        ''' <summary>
        ''' Cached XML text of the page definition; the two-argument constructor leaves it Nothing,
        ''' and GetSeriliazedPageDefInst then fills it on first use.
        ''' </summary>
        Private _pageDefSerInst As String
        Public Property PageDefSerInst() As String
            Get
                Return _pageDefSerInst
            End Get
            Set(ByVal value As String)
                _pageDefSerInst = value
            End Set
        End Property

        Private _panelIndex As Integer = 0
        Public Property PanelIndex() As Integer
            Get
                Return _panelIndex
            End Get
            Set(ByVal value As Integer)
                _panelIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Panel whose markup is being generated. IsMobile, DoFieldLabelsGoInRepeater,
        ''' GetNumberOfSortFields and other methods dereference it directly, so a call made before
        ''' any panel is current throws.
        ''' </summary>
        Private _currentPanel As PanelControl = Nothing
        Friend Property CurrentPanel() As PanelControl
            Get
                Return _currentPanel
            End Get
            Set(ByVal value As PanelControl)
                _currentPanel = value
            End Set
        End Property

        ''' <summary>
        ''' Throws a NullReferenceException if no panel has been made current yet.
        ''' </summary>
        Public Function GetCurrentPanelName() As String
            Return _currentPanel.Name
        End Function

        ''' <summary>
        ''' Holds a comma-terminated list of search field names built by SetSearchFields until
        ''' GetSearchFields drains it.
        ''' </summary>
        Private _searchField As String = ""
        Public Property SearchField() As String
            Get
                Return Me._searchField
            End Get
            Set(ByVal value As String)
                Me._searchField = value
            End Set
        End Property

        Private _isTabContainerSet As Boolean = False
        Public Property IsTabContainerSet() As Boolean
            Get
                Return _isTabContainerSet
            End Get
            Set(ByVal value As Boolean)
                _isTabContainerSet = value
            End Set
        End Property

        Private _tabContainerHashTab As Collections.Hashtable
        Public Property TabContainerHashTab() As Collections.Hashtable
            Get
                Return _tabContainerHashTab
            End Get
            Set(ByVal value As Collections.Hashtable)
                _tabContainerHashTab = value
            End Set
        End Property

        ''' <summary>
        ''' Panels already entered through SetCurrentPanel, keyed by the upper-cased panel name with
        ''' the PanelControl as the value. Upper-casing the keys makes every lookup in this class
        ''' case-insensitive.
        ''' </summary>
        Private _processedPanelList As Collections.Hashtable = Nothing
        Public Property ProcessedPanelList() As Collections.Hashtable
            Get
                Return _processedPanelList
            End Get
            Set(ByVal value As Collections.Hashtable)
                _processedPanelList = value
            End Set
        End Property

        ''' <summary>
        ''' Name returned by GetParentContainer; nothing shown here sets it other than the property
        ''' itself.
        ''' </summary>
        Private _currentContainer As String = ""
        Public Property CurrentContainer() As String
            Get
                Return _currentContainer
            End Get
            Set(ByVal value As String)
                _currentContainer = value
            End Set
        End Property

        Private _aboveTableFilterCount As Integer = 0

        Friend ReadOnly Property AboveTableFilterCount(ByVal pnl As PanelControl) As Integer
            'Keep a track for filters whose format is set to Above Table on the panel.
            'This count is to help evaluate the IsFirstFilterGenerated option in the
            'FilterControlRendererAttributes.xsl AND PanelControlRendererAfterContent.xsl files
            Get
                ' The count covers only filters whose format is AboveTable and ignores the panel's
                ' HasFilter flag, so a panel with filters but HasFilter off still yields a count.
                ' A Nothing panel or an empty filter array gives 0.
                Dim icount As Integer = 0
                If Not pnl Is Nothing Then
                    If Not pnl.Filters Is Nothing AndAlso pnl.Filters.Length <> 0 Then
                        For Each filter As FilterControl In pnl.Filters
                            If filter.Format = FilterFormatType.AboveTable Then
                                icount = icount + 1
                            End If
                        Next
                    End If
                End If
                Return icount
            End Get
        End Property

        ''' <summary>
        ''' Maps a key made of control name, row index, column index and position to the name of a
        ''' child panel found in a layout cell; ConvertPanelToDelimiter writes entries and
        ''' GetChildPanelNameFromList reads them.
        ''' </summary>
        Private _layoutChildPanelList As Collections.Hashtable
        Public Property LayoutChildPanelList() As Collections.Hashtable
            Get
                Return _layoutChildPanelList
            End Get
            Set(ByVal value As Collections.Hashtable)
                _layoutChildPanelList = value
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Creates empty tables for processed panels, tab containers and layout children, so the
        ''' lookup methods never see Nothing here; PageDefSerInst stays Nothing until it is first
        ''' requested.
        ''' </summary>
        Friend Sub New(ByVal pageDef As PageDefinition, ByVal SchemaManager As GalvaVik.Designer.SchemaManagement.SchemaManager)
            Me.PageDef = pageDef
            Me.SchemaMgr = SchemaManager
            Me.ProcessedPanelList = New Collections.Hashtable
            Me.TabContainerHashTab = New Collections.Hashtable
            Me.LayoutChildPanelList = New Collections.Hashtable
            ' Publishes this object through the shared Instance property; constructing another
            ' generator replaces what Instance returns for every caller.
            _instance = Me
        End Sub
        ''' <summary>
        ''' Shared across all generators and holds only the last one constructed, so code reaching
        ''' it through Instance sees whichever page was set up most recently.
        ''' </summary>
        Private Shared _instance As NewPageTransformCodeGen
        Shared ReadOnly Property Instance() As NewPageTransformCodeGen
            Get
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Same setup as the other constructor, but takes the page definition already serialized,
        ''' so GetSeriliazedPageDefInst returns this text instead of serializing again.
        ''' </summary>
        Friend Sub New(ByVal pageDef As PageDefinition, ByVal SchemaManager As GalvaVik.Designer.SchemaManagement.SchemaManager, ByVal PageDefInst As String)
            Me.PageDef = pageDef
            Me.SchemaMgr = SchemaManager
            Me.PageDefSerInst = PageDefInst
            Me.ProcessedPanelList = New Collections.Hashtable
            Me.TabContainerHashTab = New Collections.Hashtable
            Me.LayoutChildPanelList = New Collections.Hashtable
            ' GetChildPanelNameFromList also checks for a missing list and returns an empty
            ' string.
            _instance = Me
        End Sub

        Public Function CurrentDateFormat() As String
            Return GalvaVik.Designer.AppWizardUtils.CurrentCultureDateFormat()
        End Function

        ''' <summary>
        ''' Copies the ButtonSpecific.Report File
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CopyButtonSpecificReportsFile(ByVal button As String) As String
            Dim strOutputFile As String = ""
            ' The report template is copied next to the page's layout file. For a layout path such
            ' as Orders.html and button Export, dropping the last four characters keeps the dot,
            ' so the target becomes Orders.Export.report.
            Dim strInputFile As String = GalvaVik.Designer.SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "PDF.ButtonSpecific.report")
            'Sets the report file core name, which will be used in later module
            If PageDef.Self IsNot Nothing Then
                strOutputFile = SharedUtils.GetApplicationPath(PageDef.Self.Layout, "", "")
            End If
            ' Nothing is copied when there is no Self entry or the layout path does not end in
            ' .html, because the target name is derived from that suffix.
            If strOutputFile.EndsWith(".html") Then
                strOutputFile = strOutputFile.Substring(0, strOutputFile.Length - 4) & button & ".report"
                ' The copy happens only when the template exists and the target does not, so a
                ' report file already beside the page is never overwritten. The read-only flag is
                ' then cleared so the copied file can be edited.
                If File.Exists(strInputFile) And File.Exists(strOutputFile) = False Then
                    File.Copy(strInputFile, strOutputFile)
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(strOutputFile, False)
                End If
            End If
            ' Always returns an empty string, so the call inserts no text wherever its result is
            ' placed; its only effect is the file copy.
            Return ""

        End Function

        ''' <summary>
        ''' Same as CopyButtonSpecificReportsFile but copies the Word report template; for
        ''' Orders.html and button Export the target is Orders.Export.word.
        ''' </summary>
        Public Function CopyButtonSpecificWordReportsFile(ByVal button As String) As String
            Dim strOutputFile As String = ""
            Dim strInputFile As String = GalvaVik.Designer.SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "WordReport.ButtonSpecific.word")
            'Sets the report file core name, which will be used in later module
            If PageDef.Self IsNot Nothing Then
                strOutputFile = SharedUtils.GetApplicationPath(PageDef.Self.Layout, "", "")
            End If
            If strOutputFile.EndsWith(".html") Then
                strOutputFile = strOutputFile.Substring(0, strOutputFile.Length - 4) & button & ".word"
                If File.Exists(strInputFile) And File.Exists(strOutputFile) = False Then
                    File.Copy(strInputFile, strOutputFile)
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(strOutputFile, False)
                End If
            End If
            Return ""

        End Function


        Public Function GetEnterKeyBinder() As String
            Dim dollarEnterKeyBinder As String = "$"
            Dim lineEnterKeyBinder As String = "$"

            ' Framework v2_0 and v3_5 through v4_5 all give "$"; any other framework value gives
            ' ":". ProcessFilters places this separator between the panel name and the filter
            ' button name to form the control id passed to FindControl.
            Select Case GalvaVik.Designer.AppInfoSettings.Current.GetFrameworkFromString()
                Case DesignerSettings.WhichFrameworkVersion.v2_0
                    Return lineEnterKeyBinder
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                    Return dollarEnterKeyBinder
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    Return dollarEnterKeyBinder
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    Return dollarEnterKeyBinder
                Case Else
                    Return ":"
            End Select

        End Function

        ''' <summary>
        ''' Reads the GenerateOrderSort page option, treating a missing setting as True.
        ''' </summary>
        Public Function GenOrderSort() As Boolean

            Dim genOrderSortVal As Boolean
            genOrderSortVal = AppInfoSettings.Current.GetOptionBoolean("GenerateOrderSort", "NewPageOptions/PageCommonOptions", True)
            If genOrderSortVal = False Then
                Return False
            End If
            Return True

        End Function

        ''' <summary>
        ''' Looks the panel up by name through GetCurrentPanel; an unknown panel or one with no
        ''' field labels gives 0.
        ''' </summary>
        Function GetFieldLabelCount(panelName As String) As Integer
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            If Not pnl Is Nothing Then
                If Not pnl.FieldLabels Is Nothing Then
                    Return pnl.FieldLabels.Length
                End If
            End If
            Return 0
        End Function

        Function GetFieldValueCount(panelName As String) As Integer
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            If Not pnl Is Nothing Then
                If Not pnl.FieldValues Is Nothing Then
                    Return pnl.FieldValues.Length
                End If
            End If
            Return 0
        End Function

        'count the Record Panels' Children that are set to be Alt Row Children
        Function GetNumberOfAltRowChildPanel(panelName As String) As Integer
            ' The default-location test is made on the named panel itself rather than on each
            ' child, so within one call it gives the same answer for every child. The result is
            ' either the number of panels whose InsideControl is that panel's name, or 0. An
            ' unknown panel name throws when pnl.Name is read.
            Dim count As Integer = 0
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)

            For Each panel As PanelControl In PageDef.Panels
                If panel.InsideControl = pnl.Name Then
                    If GalvaVik.Designer.PanelTemplateManager.GetChildDefaultLocation(pnl) = PanelsLocationType.AltRow Then
                        count = count + 1
                    End If
                End If
            Next
            Return count
        End Function

        Function GetVBCodeName(name As String) As String
            Return BaseClasses.Data.BaseColumn.GetVbName(name)
        End Function

        Function GetFilterCount(filterformat As String, panelName As String) As Integer
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            ' The format arrives as an enum name. "AboveTable" counts only above-table filters,
            ' "None" counts every filter on the panel, and any other name gives 0.
            If filterformat = FilterFormatType.AboveTable.ToString Then
                Return Me.AboveTableFilterCount(pnl)
            ElseIf filterformat.ToString = FilterFormatType.None.ToString Then
                If Not pnl Is Nothing AndAlso Not pnl.Filters Is Nothing Then
                    Return pnl.Filters.Length
                End If

            End If
            Return 0
        End Function

        ''' <summary>
        ''' This function determines how may chars can fit within the available space, based on the maximum size for each word. 
        ''' it assumes that the maximum size is based only in one word.
        ''' </summary>
        ''' <param name="title">the title and number od words that can fit</param>
        ''' <returns>maximum size of the largest word on title or 100 if not mobile</returns>
        ''' <remarks>used to size fonts of title, so only words need to be checked to see how many can fit</remarks>
        Private Function TruncateLongTitle(ByRef title As String) As Integer
            ' Gives a font-size percentage for a title on small screens and may shorten the title
            ' through the ByRef parameter. A word longer than maxPerLine (15) letters ends the
            ' method with 60. Otherwise the longest word chooses the size: 11 to 13 letters give
            ' 90, 14 gives 80, 15 gives 70, and anything else gives 100.
            Dim truncatedLen As Integer = 50
            Dim maxLetters As Integer = 10
            Dim maxPerLine As Integer = maxLetters + 5
            Dim maxMobileScreenSize As Integer

            'initial values for size of fonts
            Dim imageWidth As Integer = 1
            Dim imageHeight As Integer = 1

            Dim trimLen As Integer = 0
            ' With the values above, maxLen is 50 + 1 * 2 - 0 = 52 characters, the longest title
            ' kept whole.
            Dim maxLen As Integer = truncatedLen + (imageWidth * 2) - trimLen

            'insure fonts are computed only for mobile
            If Not IsMobile() Then
                ' On a non-small panel the title is returned unchanged and 100 means no font
                ' adjustment. IsMobile reads the current panel, so one must be set.
                Return 100
            End If

            'go through words, until all words verified or number os characters exceeded
            Dim retTruncName As String = ""
            Dim words() As String = title.Split(" "c)
            Dim truncated As Boolean = False
            Dim maxLetterCount As Integer = 0

            For Each word In words
                'add space for blank words, spaces or nothing
                If (IsNothing(word) OrElse word = "" OrElse word = " ") Then
                    ' Each kept word is appended with a leading space, and an empty word from
                    ' doubled spaces adds one more space, so the rebuilt title starts with a
                    ' space. For example, "Employee Directory" becomes " Employee Directory", its
                    ' longest word has 9 letters, and the result is 100.
                    retTruncName = retTruncName & " "
                    Continue For
                End If

                'get the letters per line
                Dim letterCount As Integer = word.Length
                'if current line with new word is bellow maximum, add it
                If letterCount <= maxPerLine Then
                    retTruncName = retTruncName + " " + word
                    'record the word with highest number of lettersb
                    If word.Length > maxLetterCount Then
                        maxLetterCount = word.Length
                    End If
                    'truncate the title if word if larger than maximum allowed
                Else
                    ' This return happens before title is reassigned, so the caller's title keeps
                    ' its original text even though a cut version was built here. For example, a
                    ' 16-letter word returns 60 at once.
                    truncated = True
                    Dim partString As String = word.Substring(0, maxPerLine)
                    retTruncName = retTruncName + " " + partString + "..."
                    Return 60
                End If
            Next

            'verify if the string fit into numbe or characters
            If Not truncated Then
                ' The length test uses the original title. For example, a 60-character title made
                ' of short words is cut to the first 52 characters of the rebuilt text, trimmed,
                ' with "..." appended.
                If title.Length > maxLen Then
                    truncated = True
                    retTruncName = Trim(retTruncName.Substring(0, maxLen)) + "..."
                End If
            End If

            title = retTruncName

            'set the font size of the title based on longest word in the tile
            Select Case maxLetterCount
                ' Case values are evaluated at run time from maxLetters, so 11, 12 and 13 map to
                ' 90, 14 to 80 and 15 to 70.
                Case maxLetters + 1
                    Return 90
                Case maxLetters + 2
                    Return 90
                Case maxLetters + 3
                    Return 90
                Case maxLetters + 4
                    Return 80
                Case maxLetters + 5
                    Return 70
                Case Else
                    Return 100
            End Select
        End Function

        Function GetPageButtonEnterKeyBinder() As String
            Dim dollarPageButtonEnterBinder As String = "$_"
            Dim colonPageButtonEnterKeyBinder As String = "$_"
            Dim lineEnterKeyBinder As String = ":"

            ' Framework v3_5 through v4_5 and v2_0 all give "$_"; any other framework value gives
            ' ":".
            Select Case GalvaVik.Designer.AppInfoSettings.Current.GetFrameworkFromString()
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                    Return dollarPageButtonEnterBinder
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    Return dollarPageButtonEnterBinder
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    Return dollarPageButtonEnterBinder
                Case DesignerSettings.WhichFrameworkVersion.v2_0
                    Return colonPageButtonEnterKeyBinder
                Case Else
                    Return lineEnterKeyBinder
            End Select

        End Function

        ''' <summary>
        ''' Returns the title unchanged; title shortening happens inside GetPageTitle instead.
        ''' </summary>
        Public Function TruncateTitle(ByVal title As String) As String
            Return title
        End Function

        Public Function GetPageTitle(ByVal pageTitle As String) As String
            ' Builds a comma-separated list of code expressions from the title. Plain text becomes
            ' a quoted string, and "{Key}Default" text becomes a GetResourceValue("Key") call
            ' followed by the quoted default. For example, on a large screen "Page {Title}Orders"
            ' gives "Page ",GetResourceValue("Title"),"Orders".
            Dim Title As String = ""
            'MIN string with length 100 to ensure if more than one have less than 100, the smaller will be used as minimum
            Dim MINLEN As Integer = 100
            ' Starts at 100 so that the smallest font percentage returned for any plain part wins,
            ' and 100 means no adjustment.
            Dim alStrings As New ArrayList()

            'trim string if {} exist on the title containing keys
            If Not pageTitle Is Nothing AndAlso pageTitle.Contains("{") Then
                Dim startBraceIndex As Integer = pageTitle.IndexOf("{"c)
                Dim endBraceIndex As Integer = pageTitle.IndexOf("}"c)
                ' Only the first "{" is used to split. Text before it becomes one part and the
                ' rest becomes another. When the title starts with a brace, the split falls after
                ' the first "}", so the key stands alone and the following text becomes a plain
                ' part.
                If startBraceIndex > 0 Then
                    alStrings.Add(pageTitle.Substring(0, startBraceIndex))
                    alStrings.Add(pageTitle.Substring(startBraceIndex, pageTitle.Length - startBraceIndex))
                Else ' startBraceIndex = 0
                    alStrings.Add(pageTitle.Substring(0, endBraceIndex + 1))
                    alStrings.Add((pageTitle.Substring(endBraceIndex + 1, pageTitle.Length - (endBraceIndex + 1))))
                End If

                'look through the trimmed substrings
                If alStrings.Count > 0 Then 'At least a match for a K/V pair
                    Dim isNotFirstToBeAppended As Boolean = False
                    Dim s As String = "" 'string containing Key/Value pair.
                    For Each s In alStrings
                        If isNotFirstToBeAppended Then
                            Title = Title & ","
                        End If
                        If s.StartsWith("{") Then
                            endBraceIndex = s.IndexOf("}"c)
                            If endBraceIndex <> -1 Then
                                ' The key is taken from between the braces, and whatever follows
                                ' the "}" within the same part becomes the quoted default value
                                ' passed after it.
                                Dim aKey As String = "GetResourceValue(""" & s.Substring(1, endBraceIndex - 1) & """)"
                                Dim defaultString As String = """" & s.Substring(endBraceIndex + 1, s.Length - (endBraceIndex + 1)) & """"
                                Title = Title & aKey & "," & defaultString
                            Else
                                'may return default value
                                Dim reSub As String = """" & s & """"
                                Title = Title & reSub
                            End If
                            isNotFirstToBeAppended = True
                        Else
                            ' s is the For Each variable and is passed ByRef, so on small screens
                            ' the quoted text below uses the shortened form that TruncateLongTitle
                            ' produced.
                            MINLEN = Math.Min(MINLEN, TruncateLongTitle(s))
                            Dim reSub As String = """" & s & """"
                            Title = Title & reSub
                            isNotFirstToBeAppended = True
                        End If
                    Next
                End If
            ElseIf Not pageTitle Is Nothing Then
                'checks the trimmed title's length
                pageTitle = Trim(pageTitle)
                ' A title without braces is trimmed, possibly shortened, and quoted as a single
                ' string. A Nothing title leaves Title empty.
                MINLEN = Math.Min(MINLEN, TruncateLongTitle(pageTitle))
                Title = """" & pageTitle & """"
            End If

            If IsMobile() Then
                Dim strippedText As String = Title

                ' Removes the wrapper calls, quotes, commas and parentheses to estimate the
                ' visible length of the title.
                strippedText = strippedText.Replace("GetResourceValue(", "")
                strippedText = strippedText.Replace("Title:", "")
                strippedText = strippedText.Replace(","" ", "") 'replace the comma and space
                strippedText = strippedText.Replace(",", "") 'replace the comma and space
                strippedText = strippedText.Replace(")", "")
                strippedText = strippedText.Replace("""", "")
                ' A longer visible title lowers the font percentage further, but never raises it
                ' above what TruncateLongTitle chose. For example, 45 visible characters with
                ' MINLEN still 100 give 60.
                Dim strippedLength As Integer = strippedText.Length
                'calculate the adjustment based on the length of the title
                If strippedLength > 40 AndAlso MINLEN > 60 Then
                    MINLEN = 60
                ElseIf strippedLength > 35 AndAlso MINLEN > 70 Then
                    MINLEN = 70
                ElseIf strippedLength > 28 AndAlso MINLEN > 80 Then
                    MINLEN = 80
                ElseIf strippedLength > 20 AndAlso MINLEN > 90 Then
                    MINLEN = 90
                End If

                If MINLEN <> 100 Then
                    ' Wraps the expression list in opening and closing span strings whose CSS
                    ' class name ends with the percentage, such as mobileFontAdjust60. A result of
                    ' 100 leaves the title unwrapped.
                    Title = """<span class='mobileFontAdjust" & MINLEN & "'>"", " + Title + ", ""</span>"""
                End If
            End If

            Return Title
        End Function

        Public Function GetCurrentAppName() As String
            Return GalvaVik.Designer.AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        End Function

        ''' <summary>
        ''' Tests if the applicaiton original version number is less than the machine version number, used to devise which binaries should be referenced on the code
        ''' This code should be removed when no versions bellow 2.0.3.0 (library 1.0.x.x) are used. 
        ''' </summary>
        ''' <param name="major"> version major number</param>
        ''' <param name="minor"> version minor number</param>
        ''' <param name="build">version build number</param>
        ''' <returns>if the version in the .xml is bellow the one passed</returns>
        ''' <remarks></remarks>
        Public Function LessThanVersion(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer) As Boolean
            Dim ver As System.Version = AppInfoSettings.Current.GetOriginalVersionAsVersion()
            Return (ver < New System.Version(major, minor, build))
        End Function


        ''' <summary>
        ''' Reads an option from the current panel, so a panel must already be current.
        ''' </summary>
        Public Function GetPanelOptions(ByVal optionname As String) As String
            Return Me.CurrentPanel.GetOption(optionname).ToString()
        End Function

        ''' <summary>
        ''' Appends the name followed by a comma. For example, calls with "Name" and then "City"
        ''' leave "Name,City," until GetSearchFields drains it. Always returns True, so the call can
        ''' sit in a test without changing the outcome.
        ''' </summary>
        Public Function SetSearchFields(ByVal fldName As String) As Boolean
            If fldName IsNot Nothing Then
                Me.SearchField = Me.SearchField & fldName & ","
            End If
            Return True
        End Function

        Public Function GetSearchFields() As String
            If Me.SearchField IsNot Nothing Then
                ' Drops the trailing comma and clears the accumulator, so the next panel starts
                ' with an empty list. A second call in a row returns an empty string.
                Dim temp As String = Me.SearchField.TrimEnd(","c)
                Me.SearchField = ""
                Return temp
            Else
                Return ""
            End If
        End Function


        Function GetTableCodeName(ByVal TableName As String) As String

            Try
                ' An unknown table gives an empty string. Any failure is rethrown with the inner
                ' exception's text when there is one.
                Dim Table As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                If (Table IsNot Nothing) Then
                    Return Table.TableCodeName
                End If
                Return ""
            Catch ex As Exception
                Throw New Exception(If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Uses the predefined page manager's final directory name for the table, and gives an
        ''' empty string for an unknown table.
        ''' </summary>
        Function GetTableDirectoryName(ByVal TableName As String) As String

            Try
                Dim Table As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                If (Table IsNot Nothing) Then
                    Return GalvaVik.Designer.PredefinedPageManger.GetFinalDirectoryName(Table)
                End If
                Return ""
            Catch ex As Exception
                Throw New Exception("Failed to get the TableDirectory Name. " & If(ex.InnerException, ex).ToString())
            End Try
        End Function

        ''' <summary>
        ''' Returns the table's alias name, or an empty string for an unknown table.
        ''' </summary>
        Function GetTableAliasName(ByVal TableName As String) As String
            Try
                Dim Table As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                If (Table IsNot Nothing) Then
                    Return Table.TableAliasName
                End If
                Return ""
            Catch ex As Exception
                Throw New Exception(If(ex.InnerException, ex).ToString())
            End Try
        End Function

        Function GetUIName(ByVal TableName As String) As String
            Return CommonUtils.ConvertDBNameToUIName(TableName, False)
        End Function

        Function GetTabName() As String
            Return GalvaVik.DesignerUI.PageDefinitionPopulator.GetTabName(Me.CurrentPanel)
        End Function

        Function MultiLineAttribute(ByVal columnName As String, ByVal tableName As String, ByVal Var As String, ByVal panelType As String) As String
            Try
                ' Returns attribute values for a text box: Var "Boolean" gives "true" or "false"
                ' for multi-line, "Columns" gives the width and "Rows" gives the height, all as
                ' strings. Any failure, including an unknown table or column, is caught and gives
                ' an empty string.
                If (tableName.Equals("") Or columnName.Equals("")) Then
                    Return "false"
                End If
                Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)

                Dim isMultiLine As String = "false"
                Dim colLen As Integer = 0
                Dim rowLen As Integer = 0

                ' Passwords on small screens, and web URL or email columns, are never multi-line.
                If (IsMobile() AndAlso columnDef.Type = "Password") Then
                    Return "false"
                End If

                Select Case columnDef.Type
                    Case "Web Url", "Email"
                        Return "false"
                End Select

                If AppWizardUtils.isStringOrVeryLargeString(columnDef.Type) Then
                    If (columnDef.LengthSet IsNot Nothing) Then
                        If Not columnDef.LengthSet.Trim() = "" Then
                            ' Width is 1.5 characters per allowed character, with the length
                            ' capped at 33 for the modern family or 40 otherwise. For example, a
                            ' length of 100 in the other family gives 1.5 * 40 = 60 columns.
                            Dim LengthSet As Decimal = Decimal.Parse(columnDef.LengthSet)
                            If IsModernFamily() Then
                                colLen = Convert.ToInt32((1.5D * Math.Min(LengthSet, 33)))
                            Else
                                colLen = Convert.ToInt32((1.5D * Math.Min(LengthSet, 40)))
                            End If

                            'limit total width of textbox for mobile screens
                            If IsMobile AndAlso colLen > 20 Then
                                ' The small-screen cap is applied before the row count is
                                ' computed, so narrower boxes get more rows. For example, a length
                                ' of 100 gives ceil(100 / 20) = 5 rows instead of ceil(100 / 60) =
                                ' 2.
                                colLen = 20
                            End If

                            ' Length 80 or more, or the Very Large String type, makes the box
                            ' multi-line. Rows are the length divided by the width, rounded up and
                            ' capped at 6.
                            If (LengthSet >= 80 OrElse columnDef.Type = "Very Large String") Then
                                isMultiLine = "true"
                                rowLen = Convert.ToInt32(Math.Min(Math.Ceiling(LengthSet / colLen), 6))

                                ' Very Large String columns use a fixed size of 50 or 60 columns
                                ' and 6 rows, whatever the row count was before.
                                If (columnDef.Type = "Very Large String") Then
                                    If (IsModernFamily) Then
                                        colLen = 50
                                    Else
                                        colLen = 60
                                    End If

                                    rowLen = 6
                                End If

                                ' Wide-body fields on large screens widen again to the column
                                ' length, capped at 60 for Edit Multiple Records panels and 120
                                ' for other panels.
                                If (Not IsMobile AndAlso AppWizardUtils.isWideBodyField(columnDef)) Then
                                    'for web edit multiple, allow up to 4 columns (maybe make this the limit for web later)
                                    If (panelType = "Edit Multiple Records") Then
                                        colLen = Convert.ToInt32(Math.Min(LengthSet, 60))
                                    Else
                                        colLen = Convert.ToInt32(Math.Min(LengthSet, 120))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                'limit total width of textbox for mobile screens
                If IsMobile AndAlso colLen > 20 Then
                    colLen = 20
                End If

                'limit total number of rows in textbox on mobile screens
                If IsMobile AndAlso rowLen > 10 Then
                    rowLen = 10
                End If

                ' Read-only table panels whose labels sit in a repeater are held to 20 columns on
                ' large screens. This reads CurrentPanel, so a panel must be current.
                If colLen > 20 AndAlso DoFieldLabelsGoInRepeater() AndAlso Not IsMobile AndAlso PanelTemplateManager.IsTablePanel(CurrentPanel.PanelType) AndAlso Not PanelTemplateManager.IsPanelEditable(CurrentPanel.PanelType) Then
                    colLen = 20
                End If

                Select Case Var
                    Case "Boolean"
                        Return isMultiLine
                    Case "Columns"
                        If IsMobile AndAlso colLen > 20 Then
                            colLen = 20
                        End If
                        Return colLen.ToString()
                    Case "Rows"
                        Return rowLen.ToString()
                    Case Else
                        Return ""
                End Select
            Catch ex As Exception
                ' Swallowing the error here means a failed lookup yields an empty attribute value
                ' rather than stopping generation.
                Return ""
            End Try

        End Function

        Function IsNumeric(ByVal columnType As String) As Boolean
            If (AppWizardUtils.isNumber(columnType)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Any failure in the lookup, such as an unknown table or column, is reported as not
        ''' required.
        ''' </summary>
        Public Function IsColumnRequired(ByVal tablename As String, ByVal fieldName As String) As Boolean
            Try

                Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(fieldName)

                Return columnDef.Required

            Catch ex As Exception
                Return False
            End Try
        End Function

        Function IsDate(ByVal columnType As String) As Boolean
            If (AppWizardUtils.isDate(columnType)) Then
                Return True
            End If
            Return False
        End Function

        Public Function IsRowButton(ByVal ActionType As String) As Boolean
            Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsRowButton(ActionType)
        End Function

        Public Function IsPanelButton(ByVal ActionType As String) As Boolean
            Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsPanelButton(ActionType)
        End Function

        Function IsRightAligned(ByVal tableName As String, ByVal fieldName As String) As Boolean
            ' Edit Multiple Records panels and empty field names are never right-aligned.
            ' Otherwise the schema justification decides, and the comparison ignores case.
            If CurrentPanel IsNot Nothing AndAlso CurrentPanel.PanelType.Equals("Edit Multiple Records") Then
                Return False
            ElseIf (fieldName = "") Then
                Return False
            End If

            Try
                Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                If (tableDef Is Nothing) Then
                    Return False
                End If

                If BaseClasses.Utils.StringUtils.InvariantLCase(AppWizardUtils.GetJustification(tableDef, fieldName, SchemaMgr).ToString()).Equals("right") Then
                    Return True
                End If

            Catch ex As Exception
                ' The replacement exception carries only the field name and not the original
                ' error.
                Throw New Exception("Failed to get the Justification for in " & fieldName)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Replaces text in a header; a Nothing, empty or whitespace header gives an empty string.
        ''' </summary>
        Public Function ParsePanelHeaderText(ByVal HeaderText As String, ByVal ToReplace As String, ByVal ReplacingString As String) As String

            Try
                If Not (HeaderText Is Nothing OrElse HeaderText.Trim() = "") Then
                    Return HeaderText.Replace(ToReplace, ReplacingString)
                End If
            Catch ex As Exception
                Return ""
            End Try
            Return ""

        End Function

        Public Function IsSharePoint() As Boolean
            Select Case AppInfoSettings.Current.GetAppType()
                Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' True only when the current panel's device size is Small. A panel must be current, or
        ''' this throws.
        ''' </summary>
        Public Function IsMobile() As Boolean
            'return the device size based on the current deviceSizeEnum
            If _currentPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Decides from a master layout name instead of the current panel; only the exact string
        ''' "Small" counts as mobile.
        ''' </summary>
        Public Function IsMobile(ByVal masterLayout As String) As Boolean
            'return the device size based on the master layout 

            If (masterLayout = "Small") Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsModernFamily() As Boolean
            Return SharedUtils.IsModernFamily()
        End Function

        Public Function GetSmoothPanelUpdate(ByVal masterLayout As String) As Boolean
            ' Large layouts default to on and small layouts to off. In either case an explicit
            ' value stored under the matching options path takes over, read with True as the
            ' fallback.
            Dim smoothPanelUpdate As Boolean = True ' turn on smoothpanel by default

            If (IsMobile(masterLayout)) Then
                smoothPanelUpdate = False
                'Turn on "Smooth Panel Update" only if the option was explicitly turned on in the property grid.
                If AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", Cdf.Constants.DeviceSizeEnum.Large) IsNot Nothing Then
                    smoothPanelUpdate = AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", True)
                End If

            Else
                If AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", Cdf.Constants.DeviceSizeEnum.Large) IsNot Nothing Then
                    smoothPanelUpdate = AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", True)
                End If
            End If

            Return smoothPanelUpdate
        End Function


        ''' <summary>
        ''' Uses the current panel's style name, so a panel must be current.
        ''' </summary>
        Function DoFieldLabelsGoInRepeater() As Boolean
            Return SharedUtils.DoFieldLabelsGoInRepeater(CurrentPanel.StyleName.ToString())
        End Function

        Function IsClassicFamily() As Boolean
            Return Not IsModernFamily()
        End Function

        Public Function SetCurrentPanel(ByVal panelName As String) As Boolean
            Try

                ' A panel can be entered only once. A second call for the same name returns False,
                ' and going back to it must use ReturnToPanel.
                If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
                    Return False
                End If
                Dim count As Integer = Me.PageDef.Panels.Length
                Dim i As Integer = 0
                While i < count
                    Dim panel As PanelControl = CType(Me.PageDef.Panels.GetValue(i), PanelControl)
                    ' Names match without regard to case. The match is recorded under the
                    ' upper-cased name, which is what GetCurrentPanel, IsPanelProcessed and
                    ' ReturnToPanel look up.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(panelName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(panel.Name)) Then
                        ProcessedPanelList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panel.Name), panel)
                        Me.CurrentPanel = panel
                        Return True
                    End If
                    i += 1
                End While
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Restores a panel entered earlier as current, for example after a child panel has been
        ''' rendered inside it; a name never entered through SetCurrentPanel throws.
        ''' </summary>
        Public Function ReturnToPanel(ByVal panelName As String) As String
            If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
                CurrentPanel = CType(ProcessedPanelList.Item(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)), PanelControl)
            Else
                Throw New Exception("Panel not render yet.")
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Same test as IsPanelGeneratedYet, case-insensitive through the upper-cased key.
        ''' </summary>
        Public Function IsPanelProcessed(ByVal panelName As String) As Boolean
            If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
                Return True
            End If
            Return False
        End Function

        Public Function GetChildPanelLayoutStyle() As String
            If Me.PageDef Is Nothing Then
                Return ""
            End If

            ' A missing layout style falls back to "Tabbed".
            If Me.PageDef.ChildPanelLayoutStyle = Nothing Then
                'Default the child panel layout style to tabbed if not already set.
                Return "Tabbed"
            Else
                Return Me.PageDef.ChildPanelLayoutStyle
            End If
        End Function

        Public Function GetSeriliazedPageDefInst() As String
            ' The page definition is serialized once and the text is cached for later calls.
            If Me.PageDefSerInst Is Nothing Then
                PageDefSerInst = PageDefinition.SaveToXMLstring(PageDef)
            End If
            If Me.PageDefSerInst IsNot Nothing Then
                ' The CDATA wrapper lets the XML text be embedded in other markup without its
                ' angle brackets being parsed.
                Return "<![CDATA[" & PageDefSerInst & "]]>"
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Resolves the panel type from a style name through the cache, unlike IsGallery, which
        ''' reads the current panel.
        ''' </summary>
        Public Function IsGalleryTable(ByVal panelStyle As String) As Boolean
            Dim PanelType As String = CacheUtils.GetPanelType(panelStyle)
            If PanelType = "Show Gallery" Then
                Return True
            End If

            Return False
        End Function

        Public Function IsGallery() As Boolean
            Dim PanelType As String = CurrentPanel.PanelType
            If PanelType = "Show Gallery" Then
                Return True
            End If

            Return False
        End Function


        ''' <summary>
        ''' Gallery panels keep the URL as given. Otherwise a query string is appended that names
        ''' either the parent record reached through an explicit foreign key or the current row's
        ''' field value. Any failure returns the URL unchanged.
        ''' </summary>
        Function GetLinkButtonURLQueryString(ByVal LinkRedirectURL As String, ByVal TableName As String, ByVal TableAlias As String, ByVal ColumnName As String, _
                                                ByVal InsideItemTemplate As String, ByVal ParentControl As String) As String

            Try
                Dim DestPanelName As String
                Dim QueryString As String
                If _currentPanel.PanelType = "Show Gallery" Then
                    Return LinkRedirectURL
                End If

                Dim SourceTableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                QueryString = ""
                Dim SourceColumnDef As ColumnDefinition = SourceTableDef.GetColumnByAnyName(ColumnName)
                ' For a virtual table with an alias, the column is looked up again by name and
                ' alias so that the correct underlying column is used.
                If SourceTableDef.Type = Definition.TABLETYPES.VIRTUAL And Not TableAlias.Trim() = "" Then
                    SourceColumnDef = SourceTableDef.GetColumn(ColumnName, TableAlias)
                End If
                ' Only a column with an explicit foreign key and a display setting links to the
                ' parent table. The query key is the parent table's class name and the value
                ' references the foreign key by name.
                If SourceColumnDef IsNot Nothing AndAlso SourceColumnDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso Not SourceColumnDef.ForeignKeyColumnDisplay Is Nothing Then  ' The button is link to an parent.
                    Dim ForeignDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(SourceColumnDef.TableDef.Connection.DatabaseServer, SourceColumnDef.TableDef.Connection.DatabaseName, SourceColumnDef.ForeignKeyTable)
                    DestPanelName = ForeignDef.TableName
                    Dim ForeignKeyName As String = SourceColumnDef.ForeignKeyName
                    If ForeignKeyName IsNot Nothing Then
                        If BaseClasses.Utils.StringUtils.InvariantUCase(InsideItemTemplate).Equals("TRUE") Then
                            ' Inside an item template the token refers to the row control, formed
                            ' by appending "Row" to the parent control name; outside it refers to
                            ' the parent control itself.
                            QueryString = "?" & NamingPolicy.GetClassName(DestPanelName) & "=" & "{" & ParentControl & "Row:FK:" & ForeignKeyName & "}"
                        Else
                            QueryString = "?" & NamingPolicy.GetClassName(DestPanelName) & "=" & "{" & ParentControl & ":FK:" & ForeignKeyName & "}"
                        End If
                    End If

                Else  ' Please note fixed value "Row" is used because column now is assume to come from the table which button belongs to.
                    ' The value token always uses the parent control's row and the column's unique
                    ' name. For example, with ParentControl OrdersTableControl and column OrderID,
                    ' the token is {OrdersTableControlRow:FV:OrderID}, placed after "?" and the
                    ' table's class name.
                    Dim ColumnValue As String = GetTableAliasFieldValue(TableName, TableAlias, ColumnName)
                    QueryString = "?" & NamingPolicy.GetClassName(TableName) & "=" & "{" & ParentControl & "Row:FV:" & ColumnValue & "}"
                End If

                Return LinkRedirectURL & QueryString

            Catch ex As Exception
                Return LinkRedirectURL
            End Try

        End Function

        Public Function GetPriorityNo(ByVal TableName As String) As Integer

            Try
                Dim PriorityNo As Integer
                Dim MaxPriorityNo As Integer
                Dim PriorityNoList As New ArrayList
                Dim PriorityNoListNoRepeat As New ArrayList
                ' Reads the component definition from the open designer page in the main form, so
                ' this works only while that page is open.
                Dim ComDef As Cdf.ComponentDefinition = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                Dim SourceTableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                For Each entry As DictionaryEntry In ComDef.subComponentAttributeGroups
                    If CType(entry.Value, Cdf.ComponentAttributeGroup).Type.Equals("OrderSort") Then
                        For Each subentry1 As DictionaryEntry In CType(entry.Value, Cdf.ComponentAttributeGroup).PassthroughList
                            If subentry1.Key.ToString() = "PriorityNo" Then
                                ' Collects the PriorityNo values of the OrderSort attribute groups
                                ' that belong to the same table as TableName.
                                If (SourceTableDef.TableName = CType(entry.Value, Cdf.ComponentAttributeGroup).TableName) Then
                                    PriorityNoList.Add(Convert.ToInt32(CType(subentry1.Value, Cdf.PassthroughValue).Value))
                                End If
                            End If
                        Next
                    End If
                Next

                ' Sorting puts the largest priority last. For example, priorities 1, 3 and 2
                ' become 1, 2, 3, and the next number is 4. With no entries the result is 1.
                PriorityNoList.Sort()

                Dim MaxLen As Integer = PriorityNoList.Count

                If MaxLen > 0 Then
                    Int32.TryParse(PriorityNoList.Item(MaxLen - 1).ToString(), MaxPriorityNo)
                Else
                    MaxPriorityNo = 0
                End If
                PriorityNo = MaxPriorityNo + 1


                Return PriorityNo
            Catch ex As Exception
                Throw New Exception(If(ex.InnerException, ex).ToString())
            End Try

        End Function

        Function GetLabelText(ByVal TableName As String, ByVal ColumnName As String) As String
            Try

                Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Dim LabelText As String = ""

                ' The column's display name is used as the label, with every double quote removed
                ' so that the text can be placed inside a quoted string.
                Dim UIName As String = CommonUtils.GetColumnUIName(ColumnName, tableDef)

                'Remove the double quotes(") and return the new string.
                UIName = UIName.Replace("""", "")
                LabelText = UIName
                Return LabelText

            Catch ex As Exception
                Throw New Exception(If(ex.InnerException, ex).ToString())
            End Try

        End Function

        ''' <summary>
        ''' Returns the column's unique name. An empty column name or unknown table gives an empty
        ''' string, and a column that cannot be found gives back the name as passed.
        ''' </summary>
        Public Function GetTableAliasFieldValue(ByVal TableName As String, ByVal TableAlias As String, ByVal ColumnName As String) As String
            Try
                If ColumnName Is Nothing OrElse ColumnName.Trim() = "" Then
                    Return ""
                End If
                Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                If tableDef Is Nothing Then
                    Return ""
                End If
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(ColumnName)
                ' For virtual tables with an alias, the alias picks which column of that name is
                ' used.
                If tableDef.Type = Definition.TABLETYPES.VIRTUAL And Not TableAlias.Trim() = "" Then
                    columnDef = tableDef.GetColumn(ColumnName, TableAlias)
                End If
                If columnDef IsNot Nothing Then
                    Return columnDef.UniqueName
                End If
                Return ColumnName
            Catch ex As Exception
                Throw New Exception(If(ex.InnerException, ex).ToString())
            End Try

        End Function


        Function IsReadOnlyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean

            Try
                ' Uses the shared schema manager rather than this instance's SchemaMgr. An unknown
                ' table gives False, and any failure becomes an exception naming the table and
                ' column.
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                If (tableDef Is Nothing) Then
                    Return False
                End If

                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)

                Return columnDef.ReadOnlyColumn

            Catch ex As Exception
                Throw New Exception("Failed to get the IsReadOnlyColumn flag for " & tableName & "." & columnName & ".")
            End Try

        End Function

        Function GetColumnConstraint(ByVal tableName As String, ByVal columnName As String) As String

            Try
                ' Same lookup as IsReadOnlyColumn. An unknown table or a column with no constraint
                ' gives an empty string.
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                If (tableDef Is Nothing) Then
                    Return ""
                End If

                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                If (columnDef.Constraint Is Nothing) Then
                    Return ""
                End If

                Return columnDef.Constraint

            Catch ex As Exception
                Throw New Exception("Failed to get the GetColumnConstraint flag for " & tableName & "." & columnName & ".")
            End Try

        End Function

        Function GetParentContainer() As String
            If Me.CurrentContainer IsNot Nothing Then
                Return Me.CurrentContainer
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Follows the child column's foreign key to its parent table on the same server and
        ''' database, and returns the parent's table name. Empty inputs give an empty string.
        ''' </summary>
        Function GetParentDatabaseTableName(ByVal childTable As String, ByVal fieldName As String) As String
            If childTable = "" OrElse fieldName = "" Then
                Return ""
            End If
            Dim columnDef As ColumnDefinition = SchemaMgr.GetCurrentlyLinkedColumnDefinition(childTable, fieldName)
            Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(columnDef.TableDef.Connection.DatabaseServer, columnDef.TableDef.Connection.DatabaseName, columnDef.ForeignKeyTable)
            Return tableDef.TableName
        End Function

        'Determine if Isdpl-enter-key-capture begin tag has already been generated.
        Private _isGenerateEnterKeyCaptureBeginTagCreated As Boolean = False

        ''' <summary>
        ''' A one-way flag per generator. Once SetGenerateEnterKeyCaptureBeginTagCreated runs it
        ''' stays True, because no code shown here clears it.
        ''' </summary>
        Public Function IsGenerateEnterKeyCaptureBeginTagCreated() As Boolean
            Return _isGenerateEnterKeyCaptureBeginTagCreated
        End Function

        'Set a flag to indicate the Isdpl-enter-key-capture begin tag has been generated.
        Public Function SetGenerateEnterKeyCaptureBeginTagCreated() As String
            ' Returns an empty string so the call adds no text where its result is inserted.
            _isGenerateEnterKeyCaptureBeginTagCreated = True
            Return ""
        End Function

        ''' <summary>
        ''' True when any panel on the page is driven by the named parent and the parent's default
        ''' child location matches the given location name. An unknown parent gives False.
        ''' </summary>
        Function HasChildPanelIn(ByVal parentControlName As String, ByVal panelsLocation As String) As Boolean
            Dim controlDef As PanelControl = PageDef.GetPanel(parentControlName)
            If controlDef Is Nothing Then
                Return False
            End If
            For Each panel As PanelControl In PageDef.Panels
                ' The location name must match a PanelsLocationType member exactly, or Enum.Parse
                ' throws. The parse and the location check run again for each panel, with the same
                ' inputs each time.
                Dim toBeChecked As PanelsLocationType = CType([Enum].Parse(GetType(PanelsLocationType), panelsLocation), PanelsLocationType)
                PanelTemplateManager.CheckChildDefaultLocation(toBeChecked, controlDef)
                If (panel.GetDriverControlName(Nothing) = parentControlName) AndAlso GalvaVik.Designer.PanelTemplateManager.GetChildDefaultLocation(controlDef) = toBeChecked Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' True as soon as any panel with a driver names this control as its driver.
        ''' </summary>
        Function HasChildPanel(ByVal parentControlName As String) As Boolean
            For Each panel As PanelControl In PageDef.Panels
                If panel.HasDriver Then
                    If panel.GetDriverControlName(PageDef) = parentControlName Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Throws a NullReferenceException for an unknown control name.
        ''' </summary>
        Function GetTabContainerName(ByVal controlName As String) As String
            Return PageDef.GetPanel(controlName).TabContainerName
        End Function

        Function HasDriver(ByVal controlName As String) As Boolean
            'Find DriverQueryId by the QueryString.
            Dim panelDef As PanelControl = PageDef.GetPanel(controlName)
            ' A panel counts as driven when it has at least one query or a many-to-many parent. An
            ' unknown control name throws.
            If Not IsNothing(panelDef.Querys) AndAlso panelDef.Querys.Length > 0 Then
                Return True
            End If
            If Not panelDef.ManyToManyParent = "" Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Both this method and the next throw for an unknown control name.
        ''' </summary>
        Function IsManyToManyParentPresent(ByVal controlName As String) As Boolean
            Dim panelDef As PanelControl = PageDef.GetPanel(controlName)
            If Not panelDef.ManyToManyParent = "" Then
                Return True
            End If
            Return False
        End Function

        Function GetManyToManyParentPresent(ByVal controlName As String) As String
            Dim panelDef As PanelControl = PageDef.GetPanel(controlName)
            If Not panelDef.ManyToManyParent = "" Then
                Return panelDef.ManyToManyParent
            End If
            Return ""
        End Function

        'When a M/M panel refers to parent panel, find out if parent panel's code of generation has already been added.
        'The most common is that there are both parent and child in the same FIS form.
        Function IsPanelGeneratedYet(ByVal controlName As String) As Boolean
            ' Upper-cases the name to match the keys in ProcessedPanelList.
            Return ProcessedPanelList.Contains(StringUtils.InvariantUCase(controlName))
        End Function

        'Get the DriverControlName, the firstColumn, is easy. It is the ParentPanelName used in DeclarativeDataQueryControlId.
        'However the ParentPanelName is actually the unique name of this parent record panel. 
        'In designer compiler, it needs to be transformed to FindControl().
        'It is because the transformation from ParentPanelName to FindControl() depends on how ParentPanel is rendered, not ChildPanel.
        Function GetDriverControlName(ByVal controlName As String) As String
            ' Uses the prefix of the first query's right-hand content when queries exist,
            ' otherwise the many-to-many parent, and otherwise an empty string.
            Dim panelDef As PanelControl = PageDef.GetPanel(controlName)
            If Not IsNothing(panelDef.Querys) AndAlso panelDef.Querys.Length > 0 Then
                Return panelDef.Querys(0).RightQueryContent.Prefix
            End If
            If Not panelDef.ManyToManyParent = "" Then
                Return panelDef.ManyToManyParent
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Orientation is compared without regard to case; a page without menus gives False.
        ''' </summary>
        Function HasVerticalMenu() As Boolean
            If Not PageDef.Menus Is Nothing Then
                For Each menu As MenuInfo In PageDef.Menus
                    If StringUtils.InvariantUCase(menu.Orientation).Equals("VERTICAL") Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If
            Return False
        End Function

        Function HasHorizontalMenu() As Boolean
            If Not PageDef.Menus Is Nothing Then
                For Each menu As MenuInfo In PageDef.Menus
                    If StringUtils.InvariantUCase(menu.Orientation).Equals("HORIZONTAL") Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' Calls ToString on the input, so a Nothing input throws.
        ''' </summary>
        Function GetString(ByVal input As String) As String
            Dim output As String = input.ToString()
            Return output
        End Function

        Function IsRecordPanel(ByVal panelType As String) As Boolean
            Return PanelTemplateManager.IsRecordPanel(panelType)
        End Function

        Function IsTablePanel(ByVal panelType As String) As Boolean
            Return PanelTemplateManager.IsTablePanel(panelType)
        End Function

        Function IsBlankPanel(ByVal panelType As String) As Boolean
            Return PanelTemplateManager.IsBlankPanel(panelType)
        End Function

        Function GetFieldValueName(ByVal fieldVal As String) As String
            Dim fieldValName As String = ""
            Try
                ' Returns the Name of the first FieldValue tag that has one. Parse errors are
                ' swallowed and give an empty string, or whatever name was last read.
                Dim aspxParser As New ASPXParser
                aspxParser.Parse(fieldVal)
                Dim fvTagList As ArrayList = aspxParser.GetTagByName("FieldValue")
                For Each fvTag As Tag In fvTagList
                    fieldValName = fvTag.GetAttribute("Name")
                    If (Not IsNothing(fieldValName)) Then
                        Return fieldValName
                    End If
                Next
            Catch ex As Exception

            End Try
            Return fieldValName
        End Function


        ''' <summary>
        ''' Replaces each GEN:RECORD and GEN:TABLE child panel tag in the cell with
        ''' LANRODEX_PANEL_DELIMITER and records the panel name for later lookup by position.
        ''' </summary>
        Function ConvertPanelToDelimiter(ByVal Value As String, ByVal controlName As String, ByVal ColumnIndex As String, ByVal RowIndex As String) As String
            ' Each GEN:RECORD or GEN:TABLE tag with a name is replaced by a delimiter, and its
            ' name is stored so GetChildPanelNameFromList can find it by cell and position. Tags
            ' without a name are left in place and do not advance the position.
            Dim valueToProcess As String = Value
            Try
                Dim aspxParser As New ASPXParser
                aspxParser.Parse(Value)
                ' The delimiter is created as a close tag, so removing the panel tag also removes
                ' the content between it and the delimiter.
                Dim panelDelmiter As Tag = aspxParser.ConvertToTag("LANRODEX_PANEL_DELIMITER")
                Dim genAndAspInCurrentDomLevel As ArrayList = aspxParser.GenAndAspInCurrentDomLevel
                Dim index As Integer = 0
                For Each gen As Tag In genAndAspInCurrentDomLevel
                    If gen.Name.Equals("GEN:RECORD", StringComparison.InvariantCultureIgnoreCase) _
                        OrElse gen.Name.Equals("GEN:TABLE", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not IsNothing(gen.GetAttribute("Name")) Then
                            ' The key concatenates its parts without separators. For example,
                            ' OrdersRecordControl in row 1, column 2, at position 0 gives
                            ' OrdersRecordControl120. Hashtable.Add throws on a key that already
                            ' exists, so processing the same cell twice on one generator raises an
                            ' error.
                            LayoutChildPanelList.Add((controlName & RowIndex & ColumnIndex & index), gen.GetAttribute("Name"))
                            aspxParser.InsertAbove(gen.GetAttribute("Name"), "LANRODEX_PANEL_DELIMITER")
                            'panelDelmiter should be a close tag so that everything between the open tag and 
                            'the panelDelimiter will be removed. Used convertToTag method when we the caller
                            'does not specify close tag.
                            aspxParser.Remove(gen, True)
                            index = index + 1
                        End If
                    End If
                Next
                valueToProcess = aspxParser.ConvertToString()
            Catch ex As Exception
                Throw ex
            End Try

            Return valueToProcess
        End Function

        Function GetChildPanelNameFromList(ByVal index As Integer, ByVal controlName As String, ByVal ColumnIndex As String, ByVal RowIndex As String) As String
            Try
                ' Builds the same key as ConvertPanelToDelimiter. A missing table, missing key or
                ' any error gives an empty string.
                If Not LayoutChildPanelList Is Nothing AndAlso LayoutChildPanelList.Count > 0 AndAlso LayoutChildPanelList.ContainsKey(controlName & RowIndex & ColumnIndex & index) Then
                    Return CStr(LayoutChildPanelList.Item(controlName & RowIndex & ColumnIndex & index))
                End If
            Catch ex As Exception

            End Try
            Return ""
        End Function

        ''' <summary>
        ''' True when the fragment contains a SEARCHFILTER tag; parse failures give False.
        ''' </summary>
        Function IsSearchFilter(ByVal Value As String) As Boolean
            Try
                Dim aspxParser As New ASPXParser
                aspxParser.Parse(Value)
                Dim searchFilterTag As ArrayList = aspxParser.GetTagByName("SEARCHFILTER")
                If (searchFilterTag.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
            Return False

        End Function

        ''' <summary>
        ''' True when the fragment contains a FIELDFILTER tag; parse failures give False.
        ''' </summary>
        Function IsDropDownFilter(ByVal Value As String) As Boolean
            Try
                Dim aspxParser As New ASPXParser
                aspxParser.Parse(Value)
                Dim dropDownFilterTag As ArrayList = aspxParser.GetTagByName("FIELDFILTER")
                If (dropDownFilterTag.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
            Return False
        End Function

        Function IsSurroundedWithHtmlTag(ByVal Value As String) As Boolean
            ' Blank input gives False. A Nothing value throws here because the trim runs before
            ' the Try block.
            If Value.Trim = "" Then
                Return False
            End If
            Try
                Dim aspxParser As New ASPXParser

                aspxParser.Parse(Value)
                ' Only a fragment whose tag text begins with <td or <th, ignoring case, counts as
                ' surrounded.
                Dim tag As Tag = aspxParser.ConvertToTag(Value)
                If tag.Value.StartsWith("<td", StringComparison.InvariantCultureIgnoreCase) _
                    OrElse tag.Value.StartsWith("<th", StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
            Return False
        End Function
        'The common filter text is something like <%Filterfor Price %>.
        '<%Filterfor Price %> ==> {No column filter Button:Low Price}:{Filter_Price}
        Function ProcessFilters(ByVal Value As String, ByVal panelName As String) As String
            ' Small panels use the Mobile variant of the theme button file; any other device size,
            ' or an unknown panel, uses the standard file.
            Dim modifiedText As String = ""
            Dim mobilePostfix As String = ""
            Dim aDevice As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large
            Dim aPanel As PanelControl = Me.GetCurrentPanel(panelName)
            If Not IsNothing(aPanel) Then
                aDevice = aPanel.DeviceSizeEnum
            End If
            Select Case aDevice
                Case Cdf.Constants.DeviceSizeEnum.Small
                    mobilePostfix = "Mobile"
            End Select

            ' Empty or whitespace input gives an empty string without parsing.
            If (Value Is Nothing OrElse Value.Trim() = "") Then
                Return ""
            End If
            Dim aspxParser As New ASPXParser
            aspxParser.Parse(Value.Trim())
            Try
                Dim fieldFitlerTagList As ArrayList = aspxParser.GetTagByName("FIELDFILTER")
                For Each filtertag As Tag In fieldFitlerTagList
                    Dim filterName As String = filtertag.GetAttribute("Name")
                    Dim filter As FilterControl = Me.GetFilter(filterName, panelName)
                    If Not filter Is Nothing Then
                        ' The button id joins the panel name and the filter's button name with the
                        ' framework's separator. For example, on framework 4.0, panel
                        ' OrdersTableControl and button FilterButton give
                        ' OrdersTableControl$FilterButton.
                        Dim ButtonName As String = panelName & GetEnterKeyBinder() & filter.AboveColumnFilterButtonName
                        ' The replacement puts the filter between enter-key capture begin and end
                        ' tags that target the filter button, so pressing Enter in the filter
                        ' presses that button, and then adds the button itself.
                        Dim newText As String = "<Br><div class=""columnHeaderFilterPadding"">" & vbCrLf & _
                                                "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""" & ButtonName & """)) %>" & vbCrLf & _
                                                GetFilterText(filtertag.Value, filter) & vbCrLf & _
                                                "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""" & ButtonName & """)) %>" & vbCrLf & _
                                                "<GEN:Button FILE=""../Shared/ThemeButton" & mobilePostfix & ".html"" NAME=""" & filter.AboveColumnFilterButtonName & """ />" & vbCrLf & _
                                                "</div>"
                        ' The new block is inserted above the original tag, and that tag is then
                        ' removed.
                        aspxParser.InsertAbove(filterName, newText)
                        aspxParser.Remove(filtertag, True)

                        ' The button and any range-filter tags that already appear separately are
                        ' removed, so they are not rendered a second time alongside the new block.
                        Dim genButtonTag As Tag = aspxParser.GetTagById(filter.AboveColumnFilterButtonName)
                        If Not genButtonTag Is Nothing Then
                            aspxParser.Remove(genButtonTag, True)
                        End If

                        'remove filter gen tags now
                        Dim genSearchFilterTagToText As Tag = aspxParser.GetTagById(filter.ToFilterName)
                        If Not genSearchFilterTagToText Is Nothing Then
                            aspxParser.Remove(genSearchFilterTagToText, True)
                        End If

                        Dim genSearchFilterTagFromText As Tag = aspxParser.GetTagById(filter.FromFilterName)
                        If Not genSearchFilterTagFromText Is Nothing Then
                            aspxParser.Remove(genSearchFilterTagFromText, True)
                        End If

                        Dim genFilterTextTag As Tag = aspxParser.GetTagById(filter.RangeFilterText)
                        If Not genFilterTextTag Is Nothing Then
                            aspxParser.Remove(genFilterTextTag, True)
                        End If
                    End If
                Next

                modifiedText = aspxParser.ConvertToString()
            Catch ex As Exception
                ' On failure, whatever the parser holds at that point is returned, including any
                ' replacements already made.
                Return aspxParser.ConvertToString()
            End Try
            Return modifiedText

        End Function

        Friend Function GetFilter(ByVal filterName As String, ByVal panelName As String) As FilterControl
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            ' Matches the filter's name, from-name or to-name exactly, with case significant. An
            ' unknown panel throws when its Filters property is read.
            If Not pnl.Filters Is Nothing AndAlso pnl.Filters.Length > 0 Then
                For Each filter As FilterControl In pnl.Filters
                    If filter.Name.Equals(filterName) OrElse filter.FromFilterName.Equals(filterName) OrElse filter.ToFilterName.Equals(filterName) Then
                        'filterName can be Name, FromFilterName or the ToFilterName
                        Return filter
                    End If
                Next
            End If
            Return Nothing
        End Function

        Friend Function GetFilterText(ByVal filterText As String, ByVal filter As FilterControl) As String
            ' A range filter is rendered as its from filter, the range text in a span, and its to
            ' filter, replacing the incoming text; other filters keep the text unchanged.
            If filter.IsRangeFilter Then
                filterText = "<GEN:FIELDFILTER NAME=""" & filter.FromFilterName & """/>" & _
                              "<BR><span class=""rft""><GEN:TEXT NAME=""" & filter.RangeFilterText & """/></span><BR>" & _
                              "<GEN:FIELDFILTER NAME=""" & filter.ToFilterName & """/>"
            End If
            Return filterText
        End Function

        Function ShouldGenerateTabContainer(ByVal TabContainer As String, ByVal panelName As String) As Boolean

            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            ' False when the panel already lists a tab container with that name, ignoring case;
            ' otherwise True, including for an unknown panel.
            If pnl IsNot Nothing AndAlso pnl.TabContainersList IsNot Nothing AndAlso pnl.TabContainersList.Length > 0 Then
                For Each container As GalvaVik.Designer.TabContainer In pnl.TabContainersList
                    If container.Name.Equals(TabContainer, System.StringComparison.InvariantCultureIgnoreCase) Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Null-safe substring test; a Nothing string gives False.
        ''' </summary>
        Function Contains(ByVal toBeVerified As String, ByVal against As String) As Boolean
            If toBeVerified Is Nothing Then
                Return False
            End If
            Return toBeVerified.Contains(against)
        End Function

        ''' <summary>
        ''' True when the named layout region of the panel has at least one cell with non-blank
        ''' content. Missing data or any error gives False.
        ''' </summary>
        Function HasRowCellContent(ByVal LayoutRegion As String, ByVal panelName As String) As Boolean
            Try
                Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
                If pnl IsNot Nothing AndAlso pnl.LayoutDef IsNot Nothing Then
                    'get the layout definition
                    Dim layoutDef As LayoutDefinition = pnl.LayoutDef

                    'layout with each region
                    For Each layout As DataLayout In layoutDef.Layout
                        If layout.Name = LayoutRegion Then
                            If Not layout.Row Is Nothing Then
                                'current region's rows
                                For Each row As RowControl In layout.Row
                                    If Not row.Cell Is Nothing Then
                                        For Each column As ColumnControl In row.Cell
                                            If Not column.Value Is Nothing AndAlso Not column.Value.Trim() = "" Then
                                                Return True
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Return False
            End Try

            Return False
        End Function

        Friend Function GetCurrentPanel(ByVal panelName As String) As PanelControl
            ' Lookup order is the current panel first, then panels already entered, then a scan of
            ' every panel on the page. All three ignore case, and an unknown name gives Nothing.
            If Not Me.CurrentPanel Is Nothing AndAlso Me.CurrentPanel.Name.Equals(panelName, System.StringComparison.InvariantCultureIgnoreCase) Then
                Return Me.CurrentPanel
            End If

            If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
                Dim panel As PanelControl = CType(ProcessedPanelList.Item(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)), PanelControl)
                Return panel
            End If
            ' Panels not yet entered are still found here, but they are not added to
            ' ProcessedPanelList, so this does not count as entering the panel.
            Dim count As Integer = Me.PageDef.Panels.Length
            Dim i As Integer = 0
            While i < count
                Dim panel As PanelControl = CType(Me.PageDef.Panels.GetValue(i), PanelControl)
                If BaseClasses.Utils.StringUtils.InvariantUCase(panelName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(panel.Name)) Then
                    Return panel
                End If
                i += 1
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the panel's style name, or an empty string for an unknown panel.
        ''' </summary>
        Function GetPanelPathPrototype(ByVal panelName As String) As String
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            If pnl IsNot Nothing Then
                Return pnl.StyleName.ToString()
            End If
            Return ""
        End Function

        Function FiltersGoInPopup() As Boolean
            ' Filters go into a popup only for modern-family pages on larger screens, and then
            ' only for styles outside this search and select list.
            If IsModernFamily() = False OrElse Me.IsMobile Then
                Return False
            End If
            Dim style = Me.CurrentPanel.StyleName
            Select Case (style)
                Case (StyleNameEnum.SearchShowRec_DTB_Parent),
                     (StyleNameEnum.SearchEditRec_EDTB_Parent),
                     (StyleNameEnum.SelectShowRec_DTB_Parent),
                     (StyleNameEnum.SelectEditRec_EDTB_Parent),
                     (StyleNameEnum.SearchShowTable)
                    Return False
                Case Else
                    Return True
            End Select

        End Function

        ''' <summary>
        ''' Buttons go into a popup only for modern-family pages that are not on small screens.
        ''' </summary>
        Function ButtonsGoInPopup() As Boolean
            If IsMobile() OrElse IsClassicFamily() Then
                Return False
            End If

            Return True
        End Function

        Function SearchesGoInHeader() As Boolean
            'this will be false for mobile or optionally for web 
            Return ButtonsGoInPopup()
        End Function

        ' For SortFields, we first record how many fields need to display.
        Function GetNumberOfSortFields() As Integer
            ' Counts labels that are hyperlinks or sortable. The current panel must be set.
            Dim pnl As PanelControl = Me.CurrentPanel
            Dim count As Integer = 0
            If Not pnl.FieldLabels Is Nothing Then
                For Each fieldLabel As FieldLabelControl In pnl.FieldLabels
                    If fieldLabel.Hyperlink Or fieldLabel.OrderSort Then
                        count = count + 1
                    End If
                Next
            End If

            Return count
        End Function

        Function GetNumberOfPopupSortFields() As Integer
            ' Popup sort fields exist only when labels sit in a repeater or the panel is on a
            ' small screen; otherwise the count is 0.
            If Not Me.DoFieldLabelsGoInRepeater AndAlso Not Me.IsMobile Then
                Return 0
            End If
            Return Me.GetNumberOfSortFields()
        End Function

        Function GetNumberOfTableButtons() As Integer
            Dim pnl As PanelControl = Me.CurrentPanel
            Dim count As Integer = 0
            If Not IsNothing(pnl.Buttons) Then
                For Each button As ButtonControl In pnl.Buttons
                    ' Counts shown buttons whose action type is not a row button.
                    If Not Me.IsRowButton(button.ButtonActionType.ToString()) AndAlso button.IsShown Then
                        count = count + 1
                    End If
                Next
            End If
            Return count
        End Function

        ''' <summary>
        ''' Requires HasFilter to be True as well as at least one above-table filter, unlike
        ''' AboveTableFilterCount, which ignores HasFilter.
        ''' </summary>
        Function HasAboveTableFilter() As Boolean
            If (CurrentPanel.HasFilter = True AndAlso Not CurrentPanel.Filters Is Nothing _
                 AndAlso Not CurrentPanel.Filters.Length = 0) Then
                For Each filter As FilterControl In CurrentPanel.Filters
                    If filter.Format = FilterFormatType.AboveTable Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only the "View And Edit Multiple Records" panel type counts as many-to-many.
        ''' </summary>
        Function IsManyToManyPanel() As Boolean
            Dim panelType As String = CurrentPanel.PanelType
            If panelType = "View And Edit Multiple Records" Then
                Return True
            Else
                Return False
            End If
        End Function

        Function IsManyToManyHasFilter() As Boolean
            ' Returns False only for a many-to-many panel without usable filters; every other
            ' panel type gives True.
            Dim panelType As String = CurrentPanel.PanelType
            If panelType = "View And Edit Multiple Records" Then
                If (CurrentPanel.HasFilter = False OrElse CurrentPanel.Filters Is Nothing _
                   OrElse CurrentPanel.Filters.Length = 0) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Compares the current panel's style name with the gallery-with-overlaid-text style.
        ''' </summary>
        Function IsGalleryWithOverlaidText() As Boolean
            If (CurrentPanel.StyleName = StyleNameEnum.ShowGallerywithOverlaidText) Then
                Return True
            End If
            Return False
        End Function

        Function HasCustomProperty(ByVal ctrlName As String) As Boolean

            ' True when a field value with this name has custom properties set. A current panel
            ' with no field values throws.
            For Each fieldValue As FieldValueControl In CurrentPanel.FieldValues
                If fieldValue.Name = ctrlName AndAlso Not IsNothing(fieldValue.CustomProperties) Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region
    End Class
End Namespace
