' Finds, builds and caches the designer's panel templates, and lets callers choose among them.
' GetTemplatesByTheme scans a theme folder plus the Common, page definition and toolbox folders.
' It turns each file into a PanelTemplate through InstantiatePanel, which reads <Gen:Template>
' tags with GetTemplateTags or reads page definition XML, and stores the sorted array in a shared
' cache keyed by theme. GetComponentsForApplication does the same for application components,
' which ResolveComponent builds from an .html file and its sibling .xml. The selection methods for
' standard page, menu, record and table templates read through the theme cache, and new files on
' disk appear only after ClearCache, apart from the edits AddComponent and RemoveComponent make to
' the component cache. The rest are string-level helpers that read or rewrite HTML tags and
' attributes, tests on panel type names, and resolvers of thumbnail image paths.
Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf

Namespace Designer
Friend Class PanelTemplateManager

    Friend Const NoImageFile As String = "NoImageAvailable.gif"
    Friend Const SmallNoImageFile As String = "NoImageAvailable.small.gif"
    ''' <summary>
    ''' Each extension is stored upper-cased inside brackets, so IsPanelFileVisible can test
    ''' membership with one substring search for "[" plus the upper-cased extension plus "]". A file
    ''' ending in .Htm becomes "[.HTM]" and is found, while ".XS" cannot match inside "[.XSL]"
    ''' because the brackets must line up. A new extension has to be added in the same bracketed,
    ''' upper-case form.
    ''' </summary>
    Friend Const SupportedFileExtensions As String = "[.HTML],[.HTM],[.ASPX],[.ASCX],[.XML],[.XSL]"
    Friend Const CustomizationTagName As String = "GEN:CONTROL"
    Friend Const CustomizationTagNameWithOutGen As String = "CONTROL"
    ''' <summary>
    ''' GetEmptyPageTemplate looks for this text anywhere in a page panel's file name, ignoring
    ''' case, so "My Blank Page 2" qualifies as well as a name that starts with it.
    ''' </summary>
    Friend Const EmptyPagePrefix As String = "Blank Page"

    ''' <summary>
    ''' Holds the parsed tree of PageDefinitions.xml. FindTemplatePathByTemplateName fills it on
    ''' first use, and every later lookup reuses it. Neither ClearCache nor anything else in this
    ''' class resets it, so later edits to that file are not seen here.
    ''' </summary>
    Shared PageDefXMLNode As System.Xml.XmlNode

    ''' <summary>
    ''' Lock object shared by GetTemplatesByTheme and GetComponentsForApplication. Both caches are
    ''' filled only while it is held and after a second Contains check, so two threads that miss the
    ''' cache at the same moment build a given key once.
    ''' </summary>
    Private Shared _SynchObj As String = ""
    ''' <summary>
    ''' Theme cache. The key is the theme name passed through InvariantUCase. The value is the
    ''' sorted PanelTemplate array that GetTemplatesByTheme builds from the theme, Common, page
    ''' definition and toolbox folders.
    ''' </summary>
    Private Shared _Cache As New Hashtable(10)
    ''' <summary>
    ''' Component cache. The key is an application directory passed through InvariantUCase, and the
    ''' value is an array of resolved components. AddComponent and RemoveComponent store a new array
    ''' instead of editing the old one, so an array already handed to a caller keeps its contents.
    ''' </summary>
    Private Shared _ComponentCache As New Hashtable(10)

    ' The pages that are not going to be created for the app
    Friend Shared Property DisAllowedPanelAbilities() As List(Of String) = New List(Of String)

#Region " Cache Management "

    ' Clears the cache
    Friend Shared Sub ClearCache()
        ' Empties both caches, so the next theme or component lookup scans the folders again.
        ' PageDefXMLNode is left as it is.
        ClearTemplateCache()
        ClearComponentCache()
    End Sub

    ' Clears the cache
    Friend Shared Sub ClearTemplateCache()
        ' Only theme lookups are affected; component arrays cached per application directory stay
        ' in place.
        PanelTemplateManager._Cache.Clear()
    End Sub

    ' Clears the cache
    Friend Shared Sub ClearComponentCache()
        ' Only component lookups are affected; theme arrays stay cached.
        PanelTemplateManager._ComponentCache.Clear()
    End Sub

    ' Add to the component cache
    Friend Shared Function AddComponent(ByVal fullPath As String) As PanelTemplate
        ' ResolveComponent returns Nothing unless the file passes ShouldProcessComponent and its
        ' sibling .xml has a <TYPE> element. IsComponentFileVisible accepts only menu, header and
        ' footer panels, so any other file leaves the cache untouched and the function returns
        ' Nothing.
        Dim panel As PanelTemplate = ResolveComponent(fullPath)
        If Not IsNothing(panel) AndAlso IsComponentFileVisible(panel) Then
            ' The entry is keyed by the current application directory, not by the folder of
            ' fullPath. It uses the same InvariantUCase key form as GetComponentsForApplication,
            ' so both methods see the same entry.
            Dim appDir As String = InvariantUCase(SharedUtils.GetApplicationDirectory)

            ' Hashtable.Item returns Nothing for a missing key, so when the application has not
            ' been scanned yet the list starts empty. The stored one-element array then satisfies
            ' GetComponentsForApplication, which returns it without scanning the directory.
            Dim components As PanelTemplate() = PanelTemplateManager._ComponentCache.Item(appDir)
            Dim newComponentList As ArrayList
            If IsNothing(components) Then
                newComponentList = New ArrayList(1)
            Else
                ' The old entries are copied in their existing order and the new panel goes last,
                ' so repeated calls with the same file add it again.
                newComponentList = New ArrayList(components.Length + 1)
                For Each _component As PanelTemplate In components
                    newComponentList.Add(_component)
                Next
            End If
            newComponentList.Add(panel)

            ' The new array is swapped in with Remove then Add. Hashtable.Add throws on a key that
            ' is still present, and Remove on an absent key does nothing.
            PanelTemplateManager._ComponentCache.Remove(appDir)
            components = newComponentList.ToArray(GetType(PanelTemplate))
            PanelTemplateManager._ComponentCache.Add(appDir, components)

            Return panel
        End If

        Return Nothing
    End Function

    ' Removes from component cache
    Friend Shared Function RemoveComponent(ByVal fullPath As String) As PanelTemplate
        ' Components are matched by file name without extension against each cached template's
        ' FileName. Every cached entry with that name is dropped and the last one seen is
        ' returned. The result is Nothing when the directory has no cache entry or nothing
        ' matched.
        Dim panel As PanelTemplate = Nothing
        Dim appDir As String = InvariantUCase(SharedUtils.GetApplicationDirectory)
        If (PanelTemplateManager._ComponentCache.Contains(appDir)) Then
            Dim components As PanelTemplate() = PanelTemplateManager._ComponentCache.Item(appDir)

            Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(fullPath)

            ' An empty cached array gives -1 here and is left alone. Otherwise the capacity of
            ' Length - 1 fits exactly one removal, and the ArrayList grows if nothing is removed.
            Dim i As Integer = components.Length - 1
            If i >= 0 Then
                Dim newComponentList As ArrayList = New ArrayList(components.Length - 1)
                For Each _component As PanelTemplate In components
                    ' The comparison is a plain VB string comparison of the bare name, so the
                    ' extension and folder of fullPath play no part.
                    If Not fileName = _component.FileName Then
                        newComponentList.Add(_component)
                    Else
                        panel = _component
                    End If
                Next
                PanelTemplateManager._ComponentCache.Remove(appDir)
                components = newComponentList.ToArray(GetType(PanelTemplate))
                PanelTemplateManager._ComponentCache.Add(appDir, components)
            End If
        End If

        Return panel
    End Function

#End Region

    ' Returns panel templates for a particular theme.
    Friend Shared Function GetTemplatesByTheme(ByVal themeName As String) As PanelTemplate()
        'id is Theme's name
        If PanelTemplateManager._Cache.Contains(InvariantUCase(themeName)) Then
            ' This first Contains check runs without the lock, so cached reads never wait. The
            ' same check is repeated inside the SyncLock because another thread may have stored
            ' the theme in between.
            Return PanelTemplateManager._Cache.Item(InvariantUCase(themeName))
        End If

        ' If the information couldn't be found, ensure a thread safe lookup
        ' and store the value in the cache.
        SyncLock PanelTemplateManager._SynchObj
            If PanelTemplateManager._Cache.Contains(InvariantUCase(themeName)) Then
                Return PanelTemplateManager._Cache.Item(InvariantUCase(themeName))
            End If

            Dim _panelTemplates As New ArrayList(10)
            Dim themePath As String = SharedUtils.GetDesignThemesPath(themeName, "")
            ' A missing theme folder gives an empty array that is not cached, so every later call
            ' checks the disk again. In that case the Common, page definition and toolbox folders
            ' are not consulted either.
            If Not System.IO.Directory.Exists(themePath) Then
                Return _panelTemplates.ToArray(GetType(PanelTemplate))
            End If

            ' Folders are scanned in this order: theme, Common, page definition, toolbox. Every
            ' template is tagged with themeName, even one that comes from a shared folder. The
            ' sort below decides the final order.
            AddtoTemplateList(themeName, themePath, _panelTemplates)

            AddtoTemplateList(themeName, SharedUtils.GetDesignThemesPath("Common", ""), _panelTemplates)

            AddtoTemplateList(themeName, CommonUtils.GetPageDefinitionFilePath("", ""), _panelTemplates)

            AddtoTemplateList(themeName, CommonUtils.GetToolboxPath("", ""), _panelTemplates)

            'sort the panel templates array
            If _panelTemplates.Count > 0 Then
                ' ArrayList.Sort takes an IComparer, and a PanelTemplate instance serves as one
                ' here, so the first element is used as the comparer. An empty list is skipped
                ' because there is no element to use.
                Dim _sortPanel As PanelTemplate = CType(_panelTemplates.Item(0), PanelTemplate)
                _panelTemplates.Sort(_sortPanel)
            End If

            ' The array is stored under the upper-cased theme name. Each caller later receives
            ' this same array instance, so a change one caller makes to it is seen by all.
            PanelTemplateManager._Cache.Add(InvariantUCase(themeName), _panelTemplates.ToArray(GetType(PanelTemplate)))
        End SyncLock

        ' Both the early returns and this read hand back the cached array itself, not a copy.
        Return CType(_Cache.Item(InvariantUCase(themeName)), PanelTemplate())
    End Function

    Private Shared Sub AddtoTemplateList(ByVal ThemeName As String, ByVal toolboxDirectory As String, ByVal panelTemplates As ArrayList)
        ' A missing folder is ignored, so GetTemplatesByTheme can pass the Common, page definition
        ' and toolbox paths even when some are absent.
        If Directory.Exists(toolboxDirectory) Then
            ' Every file FindFiles returns for the *.* pattern goes through InstantiatePanel,
            ' including files with unsupported extensions. The extension filter in
            ' IsPanelFileVisible is applied only afterwards.
            Dim allFiles As FileInfo() = FileUtils.FindFiles(New DirectoryInfo(toolboxDirectory), "*.*", True)
            Dim panel As PanelTemplate = Nothing

            For Each file As FileInfo In allFiles
                Dim fullFilePath As String = file.FullName
                ' InstantiatePanel returns Nothing for an XML file it cannot parse, but it throws
                ' FileNotFoundException for a missing file. A file deleted between enumeration and
                ' this call therefore raises that exception out of GetTemplatesByTheme.
                panel = PanelTemplateManager.InstantiatePanel(fullFilePath, ThemeName)
                ' A template is kept only if it resolved, has a non-blank PanelType and passes
                ' IsPanelFileVisible. InstantiatePanel assigns Generic when a file has no template
                ' tags, so a plain supported HTML file is still listed.
                If Not IsNothing(panel) AndAlso Not IsNothing(panel.PanelType) _
                    AndAlso panel.PanelType.Trim <> "" _
                    AndAlso PanelTemplateManager.IsPanelFileVisible(fullFilePath, panel.PanelType) Then
                    panelTemplates.Add(panel)
                End If
            Next
        End If
    End Sub

    ' Returns components ( panel templates ) for a particular app.
    Friend Shared Function GetComponentsForApplication(ByVal applicationDirectory As String, Optional ByVal panelType As String = Nothing) As PanelTemplate()
        ' Results are cached per application directory only. The panelType filter therefore
        ' applies only to the call that builds the entry, and later calls with a different filter,
        ' or none, receive that same stored array.
        If PanelTemplateManager._ComponentCache.Contains(InvariantUCase(applicationDirectory)) Then
            Return PanelTemplateManager._ComponentCache.Item(InvariantUCase(applicationDirectory))
        End If

        SyncLock PanelTemplateManager._SynchObj
            If PanelTemplateManager._ComponentCache.Contains(InvariantUCase(applicationDirectory)) Then
                Return PanelTemplateManager._ComponentCache.Item(InvariantUCase(applicationDirectory))
            End If

            Dim _panelTemplates As New ArrayList(10)

            ' A missing directory yields an empty array that is not cached.
            If Not System.IO.Directory.Exists(applicationDirectory) Then
                Return _panelTemplates.ToArray(GetType(PanelTemplate))
            End If

            ' Every file found with the * pattern is offered to ResolveComponent. ResolveComponent
            ' returns Nothing for files that fail ShouldProcessComponent or whose .xml has no
            ' <TYPE> element.
            Dim allFiles As FileInfo() = FileUtils.FindFiles(New DirectoryInfo(applicationDirectory), "*", True)
            Dim panel As PanelTemplate
            For Each file As FileInfo In allFiles
                Dim fullFilePath As String = file.FullName
                panel = ResolveComponent(fullFilePath)
                If Not IsNothing(panel) AndAlso IsComponentFileVisible(panel) Then
                    Dim flag As Boolean = False
                    ' With no panelType, every visible component is kept. Otherwise the
                    ' component's PanelType, which comes from its <TYPE> element, must match
                    ' ignoring case, so "header" selects a component typed Header. A component
                    ' with no PanelType is skipped.
                    If panelType Is Nothing Then
                        flag = True
                    ElseIf panel.PanelType IsNot Nothing Then
                        If panelType.Equals(panel.PanelType, StringComparison.InvariantCultureIgnoreCase) Then
                            flag = True
                        End If
                    End If
                    If flag Then
                        _panelTemplates.Add(panel)
                    End If
                End If
            Next
            PanelTemplateManager._ComponentCache.Add(InvariantUCase(applicationDirectory), _panelTemplates.ToArray(GetType(PanelTemplate)))
        End SyncLock

        ' As with themes, the cached array itself is returned, and every caller for this directory
        ' shares it.
        Return CType(_ComponentCache.Item(InvariantUCase(applicationDirectory)), PanelTemplate())
    End Function

    ' Returns a template by name
    Friend Shared Function GetTemplateByName(ByVal templateName As String) As PanelTemplate
        ' Uses the application's Theme option for the large device size. It returns the first
        ' template in the sorted theme array whose DisplayName equals templateName, or Nothing
        ' when none does.
        Dim selectedTemplate As PanelTemplate = Nothing
        Dim panels As PanelTemplate() = GetTemplatesByTheme(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large))
        For Each panel As PanelTemplate In panels
            If panel.DisplayName = templateName Then
                selectedTemplate = panel
                Exit For
            End If
        Next
        Return selectedTemplate
    End Function

    ' Returns a template given the full path.
    Friend Shared Function GetTemplateByFullPath(ByVal fullPathFileName As String) As PanelTemplate
        ' A missing file raises InvalidOperationException here. Otherwise the full path is made
        ' relative to the current theme folder and resolved again by GetTemplateByRelativePath,
        ' which rebuilds a full path and checks that it exists.
        If Not System.IO.File.Exists(fullPathFileName) Then
            Throw New System.InvalidOperationException("The the template [" & fullPathFileName & "] file does not exist.")
        End If

        ' Compute the relative path
        Dim themePath As String = SharedUtils.GetDesignThemesPath(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large), "")
        ' The relative path is computed against the same theme the next call uses, so the theme
        ' folder and the relative part recombine to the same location for ordinary theme files.
        Dim relPath As String = FileUtils.GetRelativePathFromFullPath(themePath, fullPathFileName)

        Return PanelTemplateManager.GetTemplateByRelativePath(relPath)

    End Function

    Friend Shared Function GetTemplateByRelativePath(ByVal relativeFileName As String) As PanelTemplate
        ' Uses the application's Theme option for the large device size, and lookInTemplateFile
        ' keeps its default of True, so the file is looked up on disk.
        Return PanelTemplateManager.GetTemplateByRelativePath(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large), relativeFileName)
    End Function

    Friend Shared Function GetTemplateByRelativePath(ByVal themeName As String, ByVal relativeFileName As String, Optional ByVal lookInTemplateFile As Boolean = True) As PanelTemplate

        ' Blank names are rejected before any splitting, because the segment indexing below needs
        ' a non-empty name.
        If relativeFileName Is Nothing OrElse relativeFileName.Trim = "" Then
            Throw New ArgumentException("The relative filename cannot be nothing or empty.")
        End If

        Dim fullPath As String
        If lookInTemplateFile Then
            'Removing unnescessary information from designer path
            Dim filePathList As String() = relativeFileName.Split("\"c)
            ' Stylesheets resolve under the designer's CodeGenerator\PageTemplates folder, not
            ' under the theme. When the name already contains that folder, only its last two
            ' segments are kept, so X\CodeGenerator\PageTemplates\Record\Edit.xsl becomes
            ' Record\Edit.xsl before being joined to the designer path. String.EndsWith is
            ' case-sensitive, so a name ending in .XSL takes the theme branch.
            If relativeFileName.EndsWith(".xsl") Then
                If relativeFileName.Contains("\CodeGenerator\PageTemplates\") Then
                    relativeFileName = filePathList.GetValue(filePathList.Length - 2).ToString & "\" & filePathList.GetValue(filePathList.Length - 1).ToString
                End If
                fullPath = SharedUtils.GetDesignerPath("\CodeGenerator\PageTemplates\", relativeFileName)
            Else
                fullPath = SharedUtils.GetDesignThemesPath(themeName, relativeFileName)
                ' For XML the theme path is only the fallback. The page definition folder is tried
                ' first, built from the last two segments as folder and file name, and used when
                ' that file exists. The name therefore needs at least two backslash-separated
                ' segments, or GetValue throws IndexOutOfRangeException.
                If relativeFileName.EndsWith(".xml") Then
                    Dim possibleFileName As String = CommonUtils.GetPageDefinitionFilePath(filePathList.GetValue(filePathList.Length - 2).ToString, filePathList.GetValue(filePathList.Length - 1).ToString)
                    If IO.File.Exists(possibleFileName) Then
                        fullPath = possibleFileName
                    End If
                End If
            End If

            ' Whichever branch was taken, a missing file raises InvalidOperationException naming
            ' the resolved full path.
            If Not System.IO.File.Exists(fullPath) Then
                Throw New System.InvalidOperationException("The the template [" & fullPath & "] file does not exist.")
            End If
        Else
            ' With lookInTemplateFile False, the argument is already treated as a full path. Its
            ' existence is checked only by InstantiatePanel, which throws FileNotFoundException
            ' instead.
            fullPath = relativeFileName
        End If

        Return PanelTemplateManager.InstantiatePanel(fullPath, themeName)

    End Function

    ' Returns a template given the full path.
    Friend Shared Function GetTemplateByApplicationPath(ByVal fullPath As String) As PanelTemplate
        ' Takes a full path inside the application rather than the theme and instantiates it with
        ' the current Theme option, with no relative-path rewriting.
        If Not System.IO.File.Exists(fullPath) Then
            Throw New System.InvalidOperationException("The the template [" & fullPath & "] file does not exist.")
        End If

        Return PanelTemplateManager.InstantiatePanel(fullPath, AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large))
    End Function

    ' Based on a particular directory
    Friend Shared Function GetTemplatesOrganizedByDirectory() As SortedList
        ' Builds the theme grouping first, then merges the current application's components into
        ' the same SortedList. A component folder with the same name as a theme folder therefore
        ' adds to that folder's existing ArrayList.
        Dim lst As SortedList = GetTemplatesByThemeOrganizedByDirectory(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large))
        AddByDirectory(GetComponentsForApplication(SharedUtils.GetApplicationDirectory), lst)
        Return lst
    End Function

    Friend Shared Function GetTemplatesByThemeOrganizedByDirectory(ByVal themeName As String) As SortedList
        ' The SortedList keys are the immediate parent folder names, ordered by the default
        ' comparer. Each value is an ArrayList of templates.
        Dim lst As New SortedList(50)
        AddByDirectory(GetTemplatesByTheme(themeName), lst)
        Return lst
    End Function

    Friend Shared Sub AddByDirectory(ByVal panels As PanelTemplate(), ByVal list As SortedList)
        ' Here, we save off all of the panel points before we get the directory.
        ' The reason is that, after we get the directory, the infoProperty.ThumbnailImagePath
        ' somehow becomes corrupt (the value is returned as the previous value).
        ' ( We don't know the cause of the corruption... but saving off the list below fixes
        ' the corruption ).
        Dim ptList As New ArrayList ' don't remove this.
        For Each panel As PanelTemplate In panels
            ptList.Add(panel.FilePath) ' don't remove this.
        Next ' don't remove this.

        For Each panel As PanelTemplate In panels
            ' Only the last folder name is used as the key, so templates from different roots that
            ' share a folder name, such as two Record folders, end up in one group.
            Dim textDir As String = Path.GetFileName(Path.GetDirectoryName(panel.FilePath))
            ' Excluded are templates in a folder named Shared (any case), page templates, and
            ' headers and footers that are not components. Header and footer components are kept.
            If Not InvariantUCase("Shared").Equals(InvariantUCase(textDir)) AndAlso Not panel.IsPagePanel AndAlso (Not panel.IsFooterPanel OrElse panel.IsComponent) AndAlso (Not panel.IsHeaderPanel OrElse panel.IsComponent) Then
                Dim curDir As String = Path.GetFileName(Path.GetDirectoryName(panel.FilePath))
                Dim _panels As ArrayList
                ' An existing group is reused. A new ArrayList with room for 25 is created the
                ' first time a folder name appears.
                If list.Contains(curDir) Then
                    _panels = CType(list.Item(curDir), ArrayList)
                Else
                    _panels = New ArrayList(25)
                    list.Add(curDir, _panels)
                End If
                _panels.Add(panel)
            End If
        Next
    End Sub

    ' Returns the standard page panel template in a default theme
    Friend Shared Function GetStandardPageTemplate() As PanelTemplate
        ' Resolves against the default theme name, not the application's Theme option.
        Return GetStandardPageTemplate(SharedUtils.GetDefaultThemeName())
    End Function

    ' Returns the standard page panel template in a default theme
    Friend Shared Function GetEmptyPageTemplate() As PanelTemplate
        ' Also resolves against the default theme name.
        Return GetEmptyPageTemplate(SharedUtils.GetDefaultThemeName())
    End Function

    ' Get Page template
    Friend Shared Function GetEmptyPageTemplate(ByVal theme As String) As PanelTemplate
        ' Refuses a blank or missing theme before touching the cache.
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot be nothing or empty.")
        End If

        Dim selectedTemplate As PanelTemplate = Nothing
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        For Each panel As PanelTemplate In panels
            ' The loop never exits early, so among several page panels whose names contain the
            ' prefix, the last one in the theme's sort order wins. Nothing is returned when none
            ' matches.
            If panel.IsPagePanel AndAlso InvariantUCase(panel.FileName).IndexOf(InvariantUCase(EmptyPagePrefix), StringComparison.InvariantCulture) >= 0 Then
                selectedTemplate = panel
            End If
        Next

        Return selectedTemplate
    End Function

    Friend Shared Function GetStandardPageTemplateNoMenu(ByVal theme As String) As PanelTemplate
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot nothing or empty.")
        End If

        Dim selectedTemplate As PanelTemplate = Nothing
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        ' Returns the page panel whose full path equals the theme's PageNoMenu setting resolved
        ' under that theme, ignoring case. Until that match is found, the first page panel seen is
        ' held as the fallback, so Nothing comes back only when the theme has no page panels.
        For Each panel As PanelTemplate In panels
            If panel.IsPagePanel Then
                Dim pageNoMenu As String = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.PageNoMenu(theme))
                If InvariantUCase(pageNoMenu).Equals(InvariantUCase(panel.FilePath)) Then
                    selectedTemplate = panel
                    Exit For
                ElseIf IsNothing(selectedTemplate) Then
                    selectedTemplate = panel
                End If
            End If
        Next

        Return selectedTemplate
    End Function

    Friend Shared Function GetStandardPageDefinitionTemplates(ByVal theme As String) As PanelTemplate()
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot nothing or empty.")
        End If

        Dim list As New ArrayList
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        For Each panel As PanelTemplate In panels
            ' Keeps only page definition panels, in the theme's sort order, and returns an empty
            ' array when there are none.
            If Not IsNothing(panel) AndAlso panel.IsPageDefPanel Then
                list.Add(panel)
            End If
        Next

        Return list.ToArray(GetType(PanelTemplate))
    End Function

    ' Returns the standard page panel template in a specified theme
    Friend Shared Function GetStandardPageTemplate(ByVal theme As String) As PanelTemplate
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot nothing or empty.")
        End If

        Dim selectedTemplate As PanelTemplate = Nothing
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        ' The page panel matching the theme's Page setting wins and ends the scan. Until it is
        ' found, the first page panel seen is held as the fallback.
        For Each panel As PanelTemplate In panels
            If panel.IsPagePanel Then
                If PanelTemplateManager.IsPagePanelThemeDefault(panel, theme) Then
                    selectedTemplate = panel
                    Exit For
                ElseIf IsNothing(selectedTemplate) Then
                    selectedTemplate = panel
                End If
            End If
        Next

        Return selectedTemplate
    End Function

    Friend Shared Function GetStandardRecordAndTableTemplates() As PanelTemplate()
        Return GetStandardRecordAndTableTemplates(SharedUtils.GetDefaultThemeName())
    End Function

    Friend Shared Function GetStandardRecordAndTableTemplates(ByVal theme As String) As PanelTemplate()
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot nothing or empty.")
        End If

        ' This filters out the default set.
        Dim templateHash As New Hashtable(5)
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        ' Templates are de-duplicated by upper-cased file name, so the same name in the theme and
        ' in Common gives one entry. A theme default replaces any entry already stored under its
        ' name, while a non-default is stored only if the name is new. If a non-default EditRecord
        ' comes first and the default EditRecord later, the default replaces it; in the reverse
        ' order the non-default is ignored.
        For Each panel As PanelTemplate In panels
            If panel.IsRecordPanel OrElse panel.IsTablePanel Then
                If PanelTemplateManager.IsRecordPanelThemeDefault(panel, theme) OrElse PanelTemplateManager.IsTablePanelThemeDefault(panel, theme) Then
                    If templateHash.Contains(InvariantUCase(panel.FileName)) Then
                        templateHash.Remove(InvariantUCase(panel.FileName))
                    End If
                    templateHash.Add(InvariantUCase(panel.FileName), panel)
                ElseIf Not templateHash.Contains(InvariantUCase(panel.FileName)) Then
                    templateHash.Add(InvariantUCase(panel.FileName), panel)
                End If
            End If
        Next

        ' Take the hash table and turn it into an array.
        Dim list As New ArrayList(5)
        ' Hashtable.Values has no defined order, so this result does not follow the sorted theme
        ' order.
        For Each panel As PanelTemplate In templateHash.Values
            list.Add(panel)
        Next

        Return list.ToArray(GetType(PanelTemplate))
    End Function

    ' Determines the default record and table templates
    Friend Shared Function GetDefaultRecordAndTableTemplates(ByVal selectedTableDef As XmlTableDefinition) As PanelTemplate()
        ' Starts from the default theme's record and table templates.
        Dim tablePanelTemplates() As PanelTemplate = PanelTemplateManager.GetStandardRecordAndTableTemplates()
        Return GetDefaultRecordAndTableTemplates(selectedTableDef, tablePanelTemplates)
    End Function

    ' Determines the default record and table templates
    Friend Shared Function GetDefaultRecordAndTableTemplates(ByVal selectedTableDef As XmlTableDefinition,
                                                             ByVal stdTemplates() As PanelTemplate,
                                                             Optional ByVal panelTemplatesToBuild As PanelTemplate() = Nothing) As PanelTemplate()
        ' First, get the allowed panels for this table ( for example, if can't delete, don't show delete panels, etc ).
        Dim allowedTemplates() As PanelTemplate = GetAllowedRecordAndTableTemplates(selectedTableDef, stdTemplates)

        ' Without a list to mirror, GetDesignerDefaultRecordAndPanelTemplates makes the choice,
        ' applying the current application's page options and license checks to the allowed set.
        If panelTemplatesToBuild Is Nothing Then
            ' In this case, for a new app, we just get the default templates for the app.
            Return GetDesignerDefaultRecordAndPanelTemplates(allowedTemplates)
        End If

        ' In this case, we want to create templates based on the type ( for example, the
        ' same "type" of page for the reference table as the main table ).

        ' Now, walk through the templates and, for each type, get a template.
        Dim lst As New List(Of PanelTemplate)
        ' For each requested template, every allowed template with the same PageType is added. One
        ' request can therefore add several templates, a type requested twice is added twice, and
        ' a type with no allowed match adds nothing. The output order follows
        ' panelTemplatesToBuild.
        For Each forThisPanel In panelTemplatesToBuild
            ' Now, find the panel template that matches this type.
            For Each givenPanel In allowedTemplates
                If forThisPanel.PageType = givenPanel.PageType Then
                    lst.Add(givenPanel)
                End If
            Next
        Next

        Return lst.ToArray
    End Function

    Friend Shared Function GetAllowedRecordAndTableTemplates(ByVal selectedTableDef As XmlTableDefinition, ByVal selectedTemplates() As PanelTemplate) As PanelTemplate()

        ' Now that we've got a temporary "default" list of templates,
        ' we want only the allowed templates. So, please note the following
        ' about abilities of the table, and don't allow.

        ' Create a temporary list of "default" templates for a new app.
        Dim templates As New ArrayList(5) ' holds normally allowed items to then cut down on.

        ' Now, for the templates, see if the ability is allowed
        ' and set it.
        DisAllowedPanelAbilities.Clear()
        ' DisAllowedPanelAbilities is shared state that is cleared and refilled on every call, so
        ' it reflects only the most recent table checked. It holds each of View, Add and Edit at
        ' most once.
        For Each template As PanelTemplate In selectedTemplates
            ' The listing types are accepted without a permission check, while the single-record
            ' and edit types depend on the table's permissions. Any other type, such as View And
            ' Edit Multiple Records, is dropped and not recorded as disallowed. For a table that
            ' cannot create records, an Add One Record template is dropped and Add is recorded.
            Select Case template.PanelType
                Case "Show Multiple Records", "Show Detail Detail", "Show Gallery"
                    templates.Add(template)
                Case "Show One Record"
                    If selectedTableDef.CanViewRecords Then
                        templates.Add(template)
                    ElseIf Not DisAllowedPanelAbilities.Contains("View") Then
                        DisAllowedPanelAbilities.Add("View")
                    End If
                Case "Add One Record"
                    If selectedTableDef.CanCreateRecords Then
                        templates.Add(template)
                    ElseIf Not DisAllowedPanelAbilities.Contains("Add") Then
                        DisAllowedPanelAbilities.Add("Add")
                    End If
                Case "Edit Multiple Records", "Edit One Record"
                    If selectedTableDef.CanEditRecords Then
                        templates.Add(template)
                    ElseIf Not DisAllowedPanelAbilities.Contains("Edit") Then
                        DisAllowedPanelAbilities.Add("Edit")
                    End If
            End Select
        Next

        Return templates.ToArray(GetType(PanelTemplate))

    End Function

    ''' <summary>
    ''' Applies the same filter as GetDesignerDefaultRecordAndPanelTemplates. It reads options from
    ''' the given settings object, or from a new one made by
    ''' AppInfoSettings.CreateApplicationSettings when none is passed, instead of from
    ''' AppInfoSettings.Current.
    ''' </summary>
    Friend Shared Function GetDesignerDefaultRecordAndPanelTemplatesForNewApp(ByVal panelTemplates() As PanelTemplate,
                                   Optional ByVal aiS As AppInfoSettings = Nothing) As PanelTemplate()
        Dim appInfoOptions As String = "AR,ET,ER,VR,VT"


        If appInfoOptions Is Nothing OrElse appInfoOptions.Trim = "" Then
            Return Nothing
        End If

        ' Now, create a simple lookup table for each template.
        Dim defaultTemplates As New Hashtable(25)
        Dim existingTemplates As New ArrayList(25)

        ' Walk the existing templates and map what template to use
        Dim thisTemplate As PanelTemplate
        Dim appInfoSetting As AppInfoSettings
        If aiS Is Nothing Then
            appInfoSetting = AppInfoSettings.CreateApplicationSettings
        Else
            appInfoSetting = aiS
        End If

        For Each thisTemplate In panelTemplates
            Dim isPanelValid As Boolean = False
            Dim thisTemplateValidityPath As String = GetAppInfoOptionsPath(thisTemplate)
            If Not IsNothing(thisTemplate.PageType) Then
                ' The option is looked up by the template's PageType passed through TrimSpaces,
                ' under the path from GetAppInfoOptionsPath, for the large device size. A template
                ' is kept only when that option exists, LicenseFeatures enables its page type, and
                ' the value converts to True. A value CBool cannot convert raises
                ' InvalidCastException, and a missing PageType or option leaves the template out.
                Dim valueBool = appInfoSetting.GetOptionValue(TrimSpaces(thisTemplate.PageType), thisTemplateValidityPath, Constants.DeviceSizeEnum.Large)
                If Not IsNothing(valueBool) Then
                    Dim isPageTypeValid As Boolean = LicenseFeatures.IsPageTypeEnabled(thisTemplate.PageType)
                    isPanelValid = isPageTypeValid And CBool(valueBool)
                End If
            End If
            If isPanelValid Then
                existingTemplates.Add(thisTemplate)
            End If
        Next

        ' Kept templates appear in their input order.
        Return existingTemplates.ToArray(GetType(PanelTemplate))

    End Function

    Friend Shared Function FindTemplatePathByFileName(ByVal fileName As String, ByVal excludeTemplateName As Boolean) As String
        ' Forward slashes become backslashes so either separator works. The last segment, with
        ' every ".xml" removed, becomes the template name, so Pages/Record/EditRecord.xml gives
        ' EditRecord.
        Dim normalFileName As String = fileName.Replace("/", "\")

        Dim filePathList As String() = normalFileName.Split("\"c)
        Dim templateNameFromFileName As String = filePathList(filePathList.Length - 1).Replace(".xml", "")
        Dim templateName As String = ""
        templateName = PanelTemplateManager.FindTemplatePathByTemplateName(templateNameFromFileName, excludeTemplateName)
        Return templateName

    End Function

    Friend Shared Function FindTemplatePathByTemplateName(ByVal templateName As String, ByVal excludeTemplateName As Boolean) As String
        'Checking if XML file is already parsed or not. If it is not, then reading and parsing XML file
        If IsNothing(PageDefXMLNode) Then
            Dim xmlDoc As New System.Xml.XmlDocument()
            ' The definitions file is read from the designer folder. ChildNodes(1) is the
            ' document's second top-level node, and the search below starts from it.
            xmlDoc.Load(SharedUtils.GetDesignerPath("", "PageDefinitions.xml"))

            'Since the outer most node is not required (as there's no attribute in that node), thus geeting the child node of outer most node
            PageDefXMLNode = xmlDoc.ChildNodes(1)
        End If

        'Calling recursive function to find page definition path
        If excludeTemplateName Then
            ' FindTemplatePath returns a slash-separated path ending in the template name, such as
            ' Record/Edit/EditRecord. Excluding the name removes every "/EditRecord" from it,
            ' which gives Record/Edit. A name that is not found gives an empty string either way.
            Return PanelTemplateManager.FindTemplatePath(templateName, PageDefXMLNode, "").Replace("/" & templateName, "")
        Else
            Return PanelTemplateManager.FindTemplatePath(templateName, PageDefXMLNode, "")
        End If
    End Function

    ''' <summary>
    ''' Depth-first search of the definition tree. An XMLPath leaf yields "/name" when its text
    ''' equals the template name. Any other element puts "/" and its Name attribute before a
    ''' matching child's result, and the PageDefinition element drops the leading slash. For
    ''' PageDefinition &gt; Group Name=Record &gt; Item Name=Edit &gt; XMLPath EditRecord the
    ''' results are /EditRecord, /Edit/EditRecord, /Record/Edit/EditRecord and finally
    ''' Record/Edit/EditRecord. The first matching child wins.
    ''' </summary>
    Private Shared Function FindTemplatePath(ByVal templateName As String, ByVal xmlNode As System.Xml.XmlNode, ByVal currentPath As String) As String
        If xmlNode.Name = "XMLPath" Then
            'Check if current node is XML Path node and XMl path node contains current path - So returning true
            'Everytime you hit XMLPath node it means that the branch is dead so there is no need to go deeper into that branch
            'and root element name should not be count into PageDefinintion path
            If templateName = xmlNode.InnerText Then
                Return "/" & templateName
            Else
                Return ""
            End If

        ElseIf xmlNode.Name = "PageDefinition" Then
            'Since root element name should be not count into PageDefinintion path
            'So this condition is added - so that we don't add root element name in page definition path
            For Each xmlChildNode As System.Xml.XmlNode In xmlNode.ChildNodes
                Dim returnValue As String = FindTemplatePath(templateName, xmlChildNode, currentPath)
                If returnValue.EndsWith("/" & templateName) Then
                    Return returnValue.Substring(1, returnValue.Length - 1)
                End If
            Next
            Return ""

        Else
            ' Text and comment nodes also take this branch; they have no children and return an
            ' empty string. Only a child result ending in "/templateName" is extended with this
            ' element's Name attribute.
            For Each xmlChildNode As System.Xml.XmlNode In xmlNode.ChildNodes
                Dim returnValue As String = FindTemplatePath(templateName, xmlChildNode, currentPath)
                If returnValue.EndsWith("/" & templateName) Then
                    Return "/" & xmlNode.Attributes("Name").Value & returnValue
                End If
            Next
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Builds the option path under which a template's enable flag is stored. For large pages the
    ''' page definition folder path is appended, so Record/Edit gives
    ''' NewPageOptions/WebPageOptions/PagesToCreate/Record/Edit. Small pages use the fixed mobile
    ''' path whatever the folder, and any other device size returns the bare folder path. A Nothing
    ''' template gives an empty path.
    ''' </summary>
    Private Shared Function GetAppInfoOptionsPath(ByVal panelTemp As PanelTemplate) As String
        If (panelTemp Is Nothing) Then
            Return ""
        End If

        Dim appInfoOptionPath As String = ""
        ' The folder lookup runs for every device size, so PageDefinitions.xml is loaded on the
        ' first call even for a small template.
        appInfoOptionPath = FindTemplatePathByFileName(panelTemp.FilePath, True)
        Select Case panelTemp.DeviceSize
            Case Constants.DeviceSizeEnum.Large
                appInfoOptionPath = "NewPageOptions/WebPageOptions/PagesToCreate/" & appInfoOptionPath
            Case Constants.DeviceSizeEnum.Small
                appInfoOptionPath = "NewPageOptions/MobilePageOptions/PagesToCreate"
        End Select

        Return appInfoOptionPath
    End Function

    ''' <summary>
    ''' Reduces the given templates to those the current application's page options and license
    ''' checks enable, keeping input order. The rule per template matches
    ''' GetDesignerDefaultRecordAndPanelTemplatesForNewApp, but the settings come from
    ''' AppInfoSettings.Current.
    ''' </summary>
    Friend Shared Function GetDesignerDefaultRecordAndPanelTemplates(ByVal panelTemplates() As PanelTemplate) As PanelTemplate()
        Dim appInfoOptions As String = "AR,ET,ER,VR,VT"

        If appInfoOptions Is Nothing OrElse appInfoOptions.Trim = "" Then
            Return Nothing
        End If

        ' Now, create a simple lookup table for each template.
        Dim defaultTemplates As New Hashtable(25)
        Dim existingTemplates As New ArrayList(25)

        ' Walk the existing templates and map what template to use
        Dim thisTemplate As PanelTemplate
        Dim thisTemplateNode As System.Xml.XmlNode

        Dim appxmlDoc As New System.Xml.XmlDocument()
        appxmlDoc.Load(SharedUtils.GetDesignerPath("", "PageDefinitions.xml"))
        thisTemplateNode = appxmlDoc.ChildNodes(1)

        Dim appInfoSetting As AppInfoSettings = AppInfoSettings.Current
        For Each thisTemplate In panelTemplates
            Dim isPanelValid As Boolean = False
            Dim thisTemplateValidityPath As String = GetAppInfoOptionsPath(thisTemplate)
            If Not IsNothing(thisTemplate.PageType) Then
                Dim valueBool = appInfoSetting.GetOptionValue(TrimSpaces(thisTemplate.PageType), thisTemplateValidityPath, Constants.DeviceSizeEnum.Large)
                If Not IsNothing(valueBool) Then
                    Dim isPageTypeValid As Boolean = LicenseFeatures.IsPageTypeEnabled(thisTemplate.PageType)
                    isPanelValid = isPageTypeValid And CBool(valueBool)
                End If
            End If
            If (isPanelValid) Then
                existingTemplates.Add(thisTemplate)
            End If
        Next

        Return existingTemplates.ToArray(GetType(PanelTemplate))

    End Function

#Region " Menu Templates "

    ' Returns the standard menu panel template in specified device size
    Friend Shared Function GetStandardMenuTemplate(ByVal deviceSize As Constants.DeviceSizeEnum) As PanelTemplate
        ' Resolves against the default theme name.
        Return GetStandardMenuTemplate(SharedUtils.GetDefaultThemeName, deviceSize)
    End Function

    ' Returns the standard menu panel template in specified device size
    Friend Shared Function GetStandardMenuTemplate(ByVal theme As String, ByVal deviceSize As Constants.DeviceSizeEnum) As PanelTemplate
        If theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot be nothing or empty.")
        End If

        Dim selectedTemplate As PanelTemplate = Nothing
        Dim panels As PanelTemplate() = GetTemplatesByTheme(theme)
        For Each panel As PanelTemplate In panels
            ' Menu panels qualify for any size; multi-level menus qualify only when a small device
            ' is requested. The theme default for that size ends the scan. Otherwise the first
            ' qualifying panel is returned, or Nothing if the theme has none.
            If panel.IsMenuPanel OrElse (deviceSize = Constants.DeviceSizeEnum.Small AndAlso panel.IsMultiLevelMenuPanel) Then
                If PanelTemplateManager.IsMenuPanelThemeDefault(panel, theme, deviceSize) Then
                    selectedTemplate = panel
                    Exit For
                ElseIf IsNothing(selectedTemplate) Then
                    selectedTemplate = panel
                End If
            End If
        Next

        Return selectedTemplate
    End Function

#End Region

#Region " File Info Management "

    ' Determines if a file should be visible on the ui
    Friend Shared Function IsPanelFileVisible(ByVal panelFilePath As String, ByVal panelType As String) As Boolean
        ' A blank path throws instead of returning False.
        If panelFilePath Is Nothing OrElse panelFilePath.Trim = "" Then
            Throw New System.ArgumentException("Panel file cannot be nothing or empty string.")
        End If

        ' GetExtension returns an empty string for a name without extension, giving "[]", which is
        ' not in the list, so such files are hidden.
        Dim ext As String = System.IO.Path.GetExtension(panelFilePath)
        If ext Is Nothing OrElse PanelTemplateManager.SupportedFileExtensions.IndexOf("[" & InvariantUCase(ext) & "]", StringComparison.InvariantCulture) < 0 Then
            Return False
        End If

        ' An XML file is shown only when the code customization check or the page definition check
        ' accepts it. The other supported extensions need no content check.
        If ext = ".xml" Then
            If Not CodeCustomization.IsFileOK(New FileInfo(panelFilePath)) AndAlso Not PageDefinitionPopulator.IsFileOK(New System.IO.FileInfo(panelFilePath)) Then
                Return False
            End If
        End If

        Return True
    End Function

    ' Resolves the full property information.
    Friend Shared Function InstantiatePanel(ByVal panelFilePath As String, ByVal theme As String) As PanelTemplate
        ' These are default operations, perform some checks.
        If Not System.IO.File.Exists(panelFilePath) Then
            Throw New System.IO.FileNotFoundException(panelFilePath)
        ElseIf theme Is Nothing OrElse theme.Trim = "" Then
            Throw New System.ArgumentNullException("The theme cannot be nothing or empty string.")
        End If

        ' Now, we just go through and add into the cache...

        Dim item As New PanelTemplate()
        ' Theme and FilePath are set first, so an XML template returned early still carries them.
        item.Theme = theme
        ' This is a relatively cheap operation.
        item.FilePath = panelFilePath

        Dim fileInfo As New System.IO.FileInfo(panelFilePath)
        ' Handle xml file separately.
        If fileInfo.Extension.Equals(".xml", StringComparison.InvariantCultureIgnoreCase) Then
            Try
                ' To prevent huge load times on startup, we do the clever
                ' calc only when they browse to xml files.
                ' The HUGE load time is because it looks for components / subcomponents, etc.,
                ' and loads the CDF file to get the pretty name, which is a big overhead even caching the CDF.
                If PageDefinitionPopulator.IsFileOK(fileInfo) Then
                    Dim definition As PageDefinition = PageDefinition.GetFromXML(fileInfo)
                    item.GetPageDefProperties(definition)
                    Return item
                Else
                    item.GetXMLProperties()
                    Return item
                End If
            Catch ex As Exception
                ' For now, show nothing if can't parse.
                Return Nothing
            End Try
        End If

        ' Generic templates do not define their own elements.
        Dim tags As TemplateTagInfo() = PanelTemplateManager.GetTemplateTags(panelFilePath)
        ' Stylesheets and other files use different thresholds. An XSL file with one to three tags
        ' is described by its first tag alone and becomes Multiple Templates only from four tags
        ' up, while any other file becomes Multiple Templates from two tags. With no tags both are
        ' Generic, so a three-tag .xsl is typed by its first tag and a two-tag .html is Multiple
        ' Templates.
        If fileInfo.Extension = ".xsl" Then
            If tags.Length = 0 Then
                item.PanelType = "Generic"
            ElseIf tags.Length > 3 Then
                'Calculating PanelType of xsl files containing 4 or more template tags
                item.PanelType = "Multiple Templates"
                ' A tag that ContainsTemplateTag reports as already present is skipped. A skipped
                ' tag with a non-empty Name is logged as an error, and an unnamed duplicate is
                ' dropped silently.
                For Each tag As TemplateTagInfo In tags
                    If Not item.ContainsTemplateTag(tag) Then
                        item.TemplateTags.Add(tag)
                    Else
                        If tag.Name <> "" Then
                            MiscUtils.LogApplicationEvent("The template file [" & panelFilePath & "] has a template tag with a duplicate ID value. The template expansion is not guranteed to work correctly.", EventLogEntryType.Error, False)
                        End If
                    End If
                Next
            Else
                ' Only the first tag's values are used, and an empty Type also maps to Generic.
                item.PanelType = tags(0).Type
                If tags(0).Type = "" Then item.PanelType = "Generic"
                item.Description = tags(0).Description
                item.TemplateTagName = tags(0).Name
                item.Orientation = tags(0).Orientation
                item.Printable = tags(0).Printable
            End If
            'Calculating the PanelType of xsl files containing less than 4 template tags
        Else
            If tags.Length = 0 Then
                item.PanelType = "Generic"
            ElseIf tags.Length > 1 Then
                'Calculating PanelType of html files containing more than 1 template tag
                item.PanelType = "Multiple Templates"
                For Each tag As TemplateTagInfo In tags
                    If Not item.ContainsTemplateTag(tag) Then
                        item.TemplateTags.Add(tag)
                    Else
                        If tag.Name <> "" Then
                            MiscUtils.LogApplicationEvent("The template file [" & panelFilePath & "] has a template tag with a duplicate ID value. The template expansion is not guranteed to work correctly.", EventLogEntryType.Error, False)
                        End If
                    End If
                Next
            Else
                ' Same single-tag handling as for stylesheets: the first tag supplies type,
                ' description, name, orientation and printable flag.
                item.PanelType = tags(0).Type
                If tags(0).Type = "" Then item.PanelType = "Generic"
                item.Description = tags(0).Description
                item.TemplateTagName = tags(0).Name
                item.Orientation = tags(0).Orientation
                item.Printable = tags(0).Printable
            End If
        End If

        'Marking panels whose file name ends with Mobile.html as mobile panels
        If Not IsNothing(item) AndAlso item.FilePath.EndsWith("Mobile.html") Then
            item.DeviceSize = Constants.DeviceSizeEnum.Small
        End If

        Return item
    End Function

    ' Determines what infoProperty tags are present in the file.
    Friend Shared Function GetTemplateTags(ByVal templateFilePath As String) As TemplateTagInfo()
        If Not System.IO.File.Exists(templateFilePath) Then
            Throw New System.IO.FileNotFoundException(templateFilePath)
        End If

        Dim _templateTagStartIndex As Integer
        Dim _templateTagEndIndex As Integer
        Dim _startIndex As Integer
        Dim _indexPosition As Integer
        Dim _lstTemplateTags As New System.Collections.ArrayList(5)
        Dim _beginTemplateTag As String = InvariantUCase("<Gen:Template")
        Dim _endTemplateTag As String = InvariantUCase("</Gen:Template>")
        ' Searching happens on an upper-cased copy, so tag and attribute names match in any case,
        ' while values are cut from the original text at the same indices. This relies on
        ' InvariantUCase keeping the string length.
        Dim _fileContent As String = CommonUtils.ReadTextFile(templateFilePath)
        Dim _upperFileContent As String = InvariantUCase(_fileContent)

        ' Walk the file.
        _indexPosition = _upperFileContent.IndexOf(_beginTemplateTag, _startIndex, StringComparison.InvariantCulture)
        While _indexPosition >= 0
            ' Continue
            _templateTagStartIndex = _indexPosition
            ' A tag ends at the first "/>" after its start or, if there is none, at the first
            ' closing </Gen:Template>. Attributes are read only between the start and that end.
            _templateTagEndIndex = _upperFileContent.IndexOf("/>", _indexPosition, StringComparison.InvariantCulture)
            If _templateTagEndIndex < 0 Then
                _templateTagEndIndex = _upperFileContent.IndexOf(_endTemplateTag, _indexPosition, StringComparison.InvariantCulture)
            End If

            ' If an error occurred, log it.
            If _templateTagEndIndex < 0 Then
                _lstTemplateTags.Clear()
                Dim errorMessage As String = "The template file [" & templateFilePath & "]  is not valid because one or more template tags do not have a closing template. As a result, the template is used as a generic template."
                MiscUtils.LogApplicationEvent(errorMessage, EventLogEntryType.Warning, False)
                Exit While
            End If

            ' Look for the <Gen:Template ...> tag and parse the results.
            ' Determine the info about this file type.
            Dim infoType As New TemplateTagInfo()
            infoType.Type = GetAttributeValue(_fileContent, _upperFileContent, _templateTagStartIndex, _templateTagEndIndex, "Type")
            infoType.Description = GetAttributeValue(_fileContent, _upperFileContent, _templateTagStartIndex, _templateTagEndIndex, "Description")
            infoType.Name = GetAttributeValue(_fileContent, _upperFileContent, _templateTagStartIndex, _templateTagEndIndex, "Name")
            infoType.Orientation = GetAttributeValue(_fileContent, _upperFileContent, _templateTagStartIndex, _templateTagEndIndex, "Orientation")
            _lstTemplateTags.Add(infoType)

            ' The search resumes just past the current opening tag, not past its end, so an
            ' opening tag nested inside another is found too.
            _indexPosition = _upperFileContent.IndexOf(_beginTemplateTag, _indexPosition + _beginTemplateTag.Length, StringComparison.InvariantCulture)
        End While

        ' Return the array
        Return CType(_lstTemplateTags.ToArray(GetType(TemplateTagInfo)), TemplateTagInfo())
    End Function

    ' Determines the attribute value
    Private Shared Function GetAttributeValue(ByVal fileContent As String, ByVal upperFileContent As String, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal attribute As String) As String
        Dim attrValue As String = ""
        Dim searchAttr As String = InvariantUCase(attribute & "=")
        ' Finds NAME= after the tag start and before its end, then reads up to the double quote
        ' that follows the opening quote. For Type="Menu" the opening quote sits right after
        ' TYPE=, the quote search starts one character later and stops at the closing quote, the
        ' substring is "Menu with its leading quote, and the trims leave Menu. A missing attribute
        ' or closing quote yields an empty string.
        If startIndex > -1 Then
            Dim attrIndex As Integer = upperFileContent.IndexOf(searchAttr, startIndex, StringComparison.InvariantCulture)
            If attrIndex > -1 AndAlso attrIndex < endIndex Then
                Dim attrStart As Integer = upperFileContent.IndexOf("""", attrIndex + searchAttr.Length + 1, StringComparison.InvariantCulture)
                If attrStart > -1 Then
                    attrValue = fileContent.Substring(attrIndex + searchAttr.Length, attrStart - attrIndex - searchAttr.Length)
                    attrValue = attrValue.Trim()
                    attrValue = attrValue.Trim(""""c)
                End If
            End If
        End If

        Return attrValue
    End Function

#End Region

#Region "Get, Edit, Add, and Remove"

    ' Retrieve Complete Data frorm a Tag (<...) </DIV>) 
    Friend Shared Function GetTagContents(ByVal fullHtmlCode As String, ByVal tagName As String) As String
        ' A Nothing argument returns the input unchanged rather than an empty string.
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) Then
            Return fullHtmlCode
        End If

        ' Only a bare <tag> without attributes is recognised, and the first </tag> in the text
        ' closes it, so with nested tags of the same name the inner closing tag ends the match.
        ' For <a><b>x</b></a> and tag b, the content starts at index 6 and the closing tag at 7,
        ' which gives x.
        Dim startTagName As String = "<" & tagName & ">"
        Dim endTagName As String = "</" & tagName & ">"

        If InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(startTagName), StringComparison.InvariantCulture) >= 0 Then
            Dim startIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(startTagName), StringComparison.InvariantCulture)
            Dim endIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(endTagName), StringComparison.InvariantCulture)
            ' A closing tag before the opening one, a missing closing tag or empty content all
            ' give an empty string.
            If endIndex > startIndex Then
                Dim codeStartIndex As Integer = startIndex + InvariantUCase(startTagName).Length()
                Dim numChar As Integer = endIndex - codeStartIndex
                If numChar > 0 Then
                    Return fullHtmlCode.Substring(codeStartIndex, numChar)
                Else
                    Return ""
                End If
            End If
        Else
            Return ""
        End If

        Return ""

    End Function

    Friend Shared Function AddTagContents(ByVal fullHtmlCode As String, ByVal tagName As String, ByVal newTagContents As String, Optional ByVal insertLocation As Integer = -1) As String
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse IsNothing(newTagContents) Then
            Return fullHtmlCode
        End If

        Dim startTagName As String = "<" & tagName & ">"
        Dim endTagName As String = "</" & tagName & ">"

        ' When a bare <tag> exists, its current content is replaced, or filled in when it is
        ' empty. A missing or misplaced closing tag leaves the text unchanged.
        If InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(startTagName), StringComparison.InvariantCulture) >= 0 Then
            Dim startIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(startTagName), StringComparison.InvariantCulture)
            Dim endIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(endTagName), StringComparison.InvariantCulture)
            If endIndex > startIndex Then
                Dim codeStartIndex As Integer = startIndex + InvariantUCase(startTagName).Length()
                Dim numChar As Integer = endIndex - codeStartIndex
                If numChar > 0 Then
                    fullHtmlCode = fullHtmlCode.Remove(codeStartIndex, numChar)
                    fullHtmlCode = fullHtmlCode.Insert(codeStartIndex, newTagContents)
                Else
                    fullHtmlCode = fullHtmlCode.Insert(codeStartIndex, newTagContents)
                End If
            End If
        Else
            ' Otherwise the first "<tag" is treated as a self-closing element. Everything from it
            ' through the next "/>" is replaced by an open tag, the contents and a close tag.
            Dim openTag As String = "<" & tagName

            Dim tagIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(openTag), StringComparison.InvariantCulture)
            If tagIndex >= 0 Then
                Dim closeTag As String = "/>"
                Dim tagEndIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag), tagIndex, StringComparison.InvariantCulture)
                If tagEndIndex > tagIndex Then
                    Dim newTag As String = startTagName & newTagContents & endTagName
                    ' The count runs through the closing ">" of "/>". For <x a="1"/> the tag
                    ' starts at 0 and "/>" at 8, so 10 characters are replaced by <x>new</x>, and
                    ' the attributes are not carried over.
                    Dim numChars As Integer = tagEndIndex + 1 - tagIndex + 1
                    fullHtmlCode = fullHtmlCode.Remove(tagIndex, numChars)
                    fullHtmlCode = fullHtmlCode.Insert(tagIndex, newTag)
                End If
            ElseIf insertLocation >= 0 Then
                Dim newTag As String = ControlChars.NewLine & startTagName & newTagContents & endTagName
                fullHtmlCode = fullHtmlCode.Insert(insertLocation, newTag)
            End If
        End If

        Return fullHtmlCode
    End Function

    Friend Shared Function GetHtmlCodeInsideTag(ByVal fullHtmlCode As String, ByVal tagName As String) As String
        ' Nothing or empty arguments return an empty string here, unlike GetTagContents, which
        ' returns its input.
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse fullHtmlCode.Equals("") OrElse tagName.Equals("") Then
            Return ""
        End If

        ' The greedy [\w\W]* makes one match run from the first opening tag to the last closing
        ' tag of that name. With repeated or nested elements, everything between the outermost
        ' pair is returned.
        Dim patternString As String = "<[\s]*" & tagName & "[^>]*>[\w\W]*<[\s]*/[\s]*" & tagName & "[\s]*>"
        Dim r As New System.Text.RegularExpressions.Regex(patternString, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)

        If r.IsMatch(fullHtmlCode) Then
            Dim tagContent As String = r.Match(fullHtmlCode).Value
            Dim startIndex As Integer = -1
            Dim numChar As Integer = -1
            ' The inner text starts after the first ">" in the match and ends before its last "<".
            ' For <div class="a"><p>x</p></div> that is index 15 up to the start of </div>, which
            ' gives <p>x</p>. An element with empty content gives a count of 0 and falls through
            ' to the empty result.
            startIndex = InvariantUCase(tagContent).IndexOf(InvariantUCase(">"), StringComparison.InvariantCulture) + 1
            numChar = InvariantUCase(tagContent).LastIndexOf(InvariantUCase("<"), StringComparison.InvariantCulture) - startIndex
            If startIndex >= 0 AndAlso numChar > 0 Then
                tagContent = tagContent.Substring(startIndex, numChar)
                Return tagContent
            End If
        Else
            Return ""
        End If

        Return ""
    End Function

    Friend Shared Function ReplaceHtmlCodeInsideTag(ByVal fullHtmlCode As String, ByVal tagName As String, ByVal newHtmlCode As String) As String
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse fullHtmlCode.Equals("") OrElse tagName.Equals("") Then
            Return ""
        End If

        Dim patternString As String = "<[\s]*" & tagName & "[^>]*>[\w\W]*<[\s]*/[\s]*" & tagName & "[\s]*>"
        Dim r As New System.Text.RegularExpressions.Regex(patternString, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)

        ' The input comes back unchanged when no element is found or the found element is empty.
        ' Nothing or empty arguments return an empty string instead.
        Dim fullNewHtmlCode As String = fullHtmlCode
        If r.IsMatch(fullHtmlCode) Then
            Dim tagContent As String = r.Match(fullHtmlCode).Value
            Dim startIndex As Integer = -1
            Dim numChar As Integer = -1
            startIndex = InvariantUCase(tagContent).IndexOf(InvariantUCase(">"), StringComparison.InvariantCulture) + 1
            numChar = InvariantUCase(tagContent).LastIndexOf(InvariantUCase("<"), StringComparison.InvariantCulture) - startIndex
            If startIndex >= 0 AndAlso numChar > 0 Then
                tagContent = tagContent.Remove(startIndex, numChar)
                tagContent = tagContent.Insert(startIndex, newHtmlCode)
                ' The rebuilt element replaces every match of the pattern, and the greedy pattern
                ' yields one span from the first opening tag to the last closing tag.
                fullNewHtmlCode = r.Replace(fullHtmlCode, tagContent)
            End If
        Else
            ' Fallback for a self-closing element, matched only when no "/" or ">" appears before
            ' its "/>". The text from its last "/" onward is cut and replaced by ">", the new
            ' code, a space and a closing tag. For <x a="1"/> and new code y this gives <x a="1">y
            ' </x>, with the attributes kept.
            Dim pattern As String = "<[\s]*" & tagName & "[^/>]*/>"
            r = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
            If r.IsMatch(fullHtmlCode) Then
                Dim tagContent As String = r.Match(fullHtmlCode).Value
                newHtmlCode = ">" & newHtmlCode & " </" & tagName & ">"
                Dim startIndex As Integer = InvariantUCase(tagContent).LastIndexOf(InvariantUCase("/"), StringComparison.InvariantCulture)
                Dim numChar As Integer = tagContent.Length - startIndex
                If startIndex >= 0 AndAlso numChar > 0 Then
                    tagContent = tagContent.Remove(startIndex, numChar)
                    tagContent = tagContent + newHtmlCode
                    fullNewHtmlCode = r.Replace(fullHtmlCode, tagContent)
                End If
            End If
        End If

        Return fullNewHtmlCode

    End Function

    Friend Shared Function RemoveAttribute(ByVal fullHtmlCode As String, ByVal tagName As String, ByVal attributeName As String) As String
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse IsNothing(attributeName) OrElse tagName = "" OrElse attributeName = "" Then
            Return fullHtmlCode
        End If

        ' The tag is the first "<tag" in the text. A tag is recognised only if a "/>" or a
        ' "></tag" follows its start, so an opening tag followed by content finds no end here and
        ' is left alone.
        Dim openTag As String = "<" & tagName
        Dim tagIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(openTag), StringComparison.InvariantCulture)
        If tagIndex >= 0 Then
            Dim closeTag1 As String = "/>"
            Dim closeTag2 As String = "></" & tagName

            Dim endTagIndex As Integer = 0
            Dim tagEndIndex1 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag1), tagIndex, StringComparison.InvariantCulture)
            Dim tagEndIndex2 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag2), tagIndex, StringComparison.InvariantCulture)

            ' Of the two possible endings, the one nearer the tag start wins. When one search
            ' gives -1 the other is used, and when both do the check below skips the tag.
            If tagEndIndex1 < 0 Then
                endTagIndex = tagEndIndex2
            ElseIf tagEndIndex2 < 0 Then
                endTagIndex = tagEndIndex1
            ElseIf tagEndIndex1 < tagEndIndex2 Then
                endTagIndex = tagEndIndex1
            Else
                endTagIndex = tagEndIndex2
            End If

            If endTagIndex > tagIndex Then
                ' The span searched for the attribute runs from the tag start through two
                ' characters past the chosen end, which covers the "/>" or the "><" of "></tag".
                Dim numChars As Integer = endTagIndex + 1 - tagIndex + 1
                Dim quote As String = ControlChars.Quote
                ' The attribute name is matched as upper-cased text inside that span and must lie
                ' after the tag start, so its index is greater than zero.
                Dim attributeNameIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(attributeName), tagIndex, numChars, StringComparison.InvariantCulture)
                If attributeNameIndex > 0 Then
                    Dim indexPosition As Integer = 0
                    Dim endIndexPosition As Integer = 0
                    Dim quoteFound As Boolean = False
                    indexPosition = attributeNameIndex

                    ' Starting at the name, the scan counts every double quote and stops on the
                    ' second one, which closes the value. The value must therefore be
                    ' double-quoted.
                    While Not quoteFound AndAlso indexPosition < fullHtmlCode.Length
                        Dim quoteCounter As String = fullHtmlCode.Substring(indexPosition, 1)
                        If InvariantUCase(quoteCounter).Equals(InvariantUCase(quote)) Then
                            endIndexPosition += 1
                        End If

                        If endIndexPosition > 1 Then
                            quoteFound = True
                        Else
                            indexPosition += 1
                        End If
                    End While

                    ' got the index of the attribute to remove
                    If quoteFound Then
                        ' The removal runs from the name through the closing quote, inclusive, and
                        ' the space before the name stays. For <img src="a.gif" alt="x"/> and alt,
                        ' alt="x" is removed, leaving <img src="a.gif" />.
                        Dim removeIndex As Integer = indexPosition + 1 - attributeNameIndex
                        Dim insertString As String = ""

                        fullHtmlCode = fullHtmlCode.Remove(attributeNameIndex, removeIndex)
                        fullHtmlCode = fullHtmlCode.Insert(attributeNameIndex, insertString)
                    End If
                End If
            End If
        End If

        Return fullHtmlCode
    End Function

    ''' <summary>
    ''' The tag, the attribute and its closing quote are located the same way as in RemoveAttribute.
    ''' The result is the text between the first and last double quotes of name="value": &lt;img
    ''' src="a.gif"/&gt; with src gives a.gif. A missing tag, a missing attribute or an empty value
    ''' gives an empty string.
    ''' </summary>
    Friend Shared Function GetAttributeValue(ByVal fullHtmlCode As String, ByVal tagName As String, ByVal attributeName As String) As String
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse IsNothing(attributeName) OrElse tagName = "" OrElse attributeName = "" Then
            Return ""
        End If

        Dim attributeValue As String = ""
        Dim openTag As String = "<" & tagName
        Dim tagIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(openTag), StringComparison.InvariantCulture)
        If tagIndex >= 0 Then
            Dim closeTag1 As String = "/>"
            Dim closeTag2 As String = "></" & tagName

            Dim endTagIndex As Integer = 0
            Dim tagEndIndex1 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag1), tagIndex, StringComparison.InvariantCulture)
            Dim tagEndIndex2 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag2), tagIndex, StringComparison.InvariantCulture)

            If tagEndIndex1 < 0 Then
                endTagIndex = tagEndIndex2
            ElseIf tagEndIndex2 < 0 Then
                endTagIndex = tagEndIndex1
            ElseIf tagEndIndex1 < tagEndIndex2 Then
                endTagIndex = tagEndIndex1
            Else
                endTagIndex = tagEndIndex2
            End If

            If endTagIndex > tagIndex Then
                Dim numChars As Integer = endTagIndex + 1 - tagIndex + 1
                Dim quote As String = ControlChars.Quote
                Dim attributeNameIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(attributeName), tagIndex, numChars, StringComparison.InvariantCulture)
                If attributeNameIndex > 0 Then
                    Dim indexPosition As Integer = 0
                    Dim endIndexPosition As Integer = 0
                    Dim quoteFound As Boolean = False
                    indexPosition = attributeNameIndex

                    ' Get attributes in double quotes
                    While Not quoteFound AndAlso indexPosition < fullHtmlCode.Length
                        Dim quoteCounter As String = fullHtmlCode.Substring(indexPosition, 1)
                        If InvariantUCase(quoteCounter).Equals(InvariantUCase(quote)) Then
                            endIndexPosition += 1
                        End If

                        If endIndexPosition > 1 Then
                            quoteFound = True
                        Else
                            indexPosition += 1
                        End If
                    End While

                    If quoteFound Then
                        Dim numChar As Integer = indexPosition + 1 - attributeNameIndex
                        Dim fullString As String = ""
                        fullString = fullHtmlCode.Substring(attributeNameIndex, numChar)

                        Dim firstQuoteIndex As Integer = fullString.IndexOf(quote, StringComparison.InvariantCulture)
                        Dim lastQuoteIndex As Integer = fullString.LastIndexOf(quote, StringComparison.InvariantCulture)
                        ' The span begins with the attribute name, so any quote in it has an index
                        ' above zero. An empty value gives a count of 0 and leaves the result
                        ' empty.
                        If firstQuoteIndex > 0 AndAlso lastQuoteIndex > firstQuoteIndex Then
                            Dim startIndex As Integer = firstQuoteIndex + 1
                            numChar = lastQuoteIndex - firstQuoteIndex - 1
                            If numChar > 0 Then
                                attributeValue = fullString.Substring(startIndex, numChar)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return attributeValue
    End Function

    Friend Shared Function SetAttributeValue(ByVal fullHtmlCode As String, ByVal tagName As String, ByVal attributeName As String, ByVal newAttributeValue As String) As String
        If IsNothing(fullHtmlCode) OrElse IsNothing(tagName) OrElse IsNothing(attributeName) OrElse IsNothing(newAttributeValue) OrElse tagName = "" OrElse attributeName = "" Then
            Return fullHtmlCode
        End If

        Dim openTag As String = "<" & tagName
        Dim tagIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(openTag), StringComparison.InvariantCulture)
        If tagIndex >= 0 Then
            Dim closeTag1 As String = "/>"
            Dim closeTag2 As String = "></" & tagName

            Dim endTagIndex As Integer = 0
            Dim tagEndIndex1 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag1), tagIndex, StringComparison.InvariantCulture)
            Dim tagEndIndex2 As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(closeTag2), tagIndex, StringComparison.InvariantCulture)

            If tagEndIndex1 < 0 Then
                endTagIndex = tagEndIndex2
            ElseIf tagEndIndex2 < 0 Then
                endTagIndex = tagEndIndex1
            ElseIf tagEndIndex1 < tagEndIndex2 Then
                endTagIndex = tagEndIndex1
            Else
                endTagIndex = tagEndIndex2
            End If

            If endTagIndex > tagIndex Then
                Dim numChars As Integer = endTagIndex + 1 - tagIndex + 1
                Dim quote As String = ControlChars.Quote
                Dim attributeNameIndex As Integer = InvariantUCase(fullHtmlCode).IndexOf(InvariantUCase(attributeName), tagIndex, numChars, StringComparison.InvariantCulture)
                ' An existing attribute is replaced in place by attributeName="value", using the
                ' casing of the name passed in. For <x a="1"/> and the value 2 this gives <x
                ' a="2"/>.
                If attributeNameIndex > 0 Then
                    Dim indexPosition As Integer = 0
                    Dim endIndexPosition As Integer = 0
                    Dim quoteFound As Boolean = False
                    indexPosition = attributeNameIndex

                    While Not quoteFound AndAlso indexPosition < fullHtmlCode.Length
                        Dim quoteCounter As String = fullHtmlCode.Substring(indexPosition, 1)
                        If InvariantUCase(quoteCounter).Equals(InvariantUCase(quote)) Then
                            endIndexPosition += 1
                        End If

                        If endIndexPosition > 1 Then
                            quoteFound = True
                        Else
                            indexPosition += 1
                        End If
                    End While

                    ' got the index of the attribute to replace
                    If quoteFound Then
                        Dim removeIndex As Integer = indexPosition + 1 - attributeNameIndex
                        Dim insertString As String = attributeName & "=" & quote & newAttributeValue & quote
                        fullHtmlCode = fullHtmlCode.Remove(attributeNameIndex, removeIndex)
                        fullHtmlCode = fullHtmlCode.Insert(attributeNameIndex, insertString)
                    End If
                Else
                    ' A missing attribute is inserted, padded with spaces, just before the tag's
                    ' end, that is before "/>" or before "></tag". For <x/> and a=1 the result is
                    ' <x a="1" />.
                    Dim insertString As String = " " & attributeName & "=" & quote & newAttributeValue & quote & " "
                    fullHtmlCode = fullHtmlCode.Insert(endTagIndex, insertString)
                End If
            End If
        End If

        Return fullHtmlCode

    End Function

#End Region

#Region " Components "

    ' Process a component.
    Friend Shared Function ResolveComponent(ByVal componentFilePath As String) As PanelTemplate
        ' ShouldProcessComponent throws for a blank or missing path. It returns False, and Nothing
        ' comes back here, for any file that is not an .html or .htm with a sibling .xml.
        If Not PanelTemplateManager.ShouldProcessComponent(componentFilePath) Then
            Return Nothing
        End If

        ' The component's type is the text between the first <TYPE> and the first </TYPE> of the
        ' sibling .xml. The tags match in any case, but the text is copied from the original with
        ' its spacing kept, so <Type>Header</Type> gives Header. A file lacking either tag gives
        ' Nothing.
        Dim propFilePath As String = Path.GetDirectoryName(componentFilePath) & "\" & Path.GetFileNameWithoutExtension(componentFilePath) & ".xml"
        Dim fileContent As String = CommonUtils.ReadTextFile(propFilePath)
        Dim upperFileContent As String = InvariantUCase(fileContent)
        Dim indexPos As Integer = upperFileContent.IndexOf("<TYPE>", StringComparison.InvariantCulture)
        If indexPos < 0 Then
            Return Nothing
        End If
        indexPos += "<TYPE>".Length
        Dim endIndexPos As Integer = upperFileContent.IndexOf("</TYPE>", StringComparison.InvariantCulture)
        If endIndexPos < 0 Then
            Return Nothing
        End If
        Dim compType As String = fileContent.Substring(indexPos, endIndexPos - indexPos)
        ' The template is instantiated against the application's Theme option. Its PanelType is
        ' then overwritten with the XML type, which is what the panelType filter in
        ' GetComponentsForApplication compares.
        Dim panelTemplate As PanelTemplate = PanelTemplateManager.InstantiatePanel(componentFilePath, AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large))
        If Not IsNothing(panelTemplate) Then
            panelTemplate.PanelType = compType
            panelTemplate.IsComponent = True
        End If

        Return panelTemplate

    End Function

    ' Determines if a component file is visible.
    Friend Shared Function IsComponentFileVisible(ByVal panel As PanelTemplate) As Boolean
        ' Only menu, header and footer components pass, so components of any other type are
        ' resolved but never cached by AddComponent or returned by GetComponentsForApplication.
        If panel.IsMenuPanel OrElse panel.IsHeaderPanel OrElse panel.IsFooterPanel Then
            Return True
        End If
        Return False
    End Function

    ' Determines if a component file should be processed
    ' normally, <project>\Components\<subdir>\xxx.html is the way that we will
    ' determine all of the components.
    Friend Shared Function ShouldProcessComponent(ByVal componentFilePath As String) As Boolean
        If componentFilePath Is Nothing OrElse componentFilePath.Trim = "" Then
            ' Both checks throw ArgumentNullException, the missing-file case included.
            Throw New ArgumentNullException("The component file path cannot be nothing.")
        ElseIf Not System.IO.File.Exists(componentFilePath) Then
            Throw New ArgumentNullException("The component file [" & componentFilePath & "] does not exist.")
        End If

        ' For DB where are no components, if none are specified we have loaded stuff from the "Components\Shared" folder
        ' as components.
        ' The file should be an html file in <project>\Compontents\<subdir>\xxx.html
        If componentFilePath.IndexOf("\", 4, StringComparison.InvariantCulture) = componentFilePath.LastIndexOf("\", StringComparison.InvariantCulture) Then
            Return False
        End If

        ' The file should be an html or htm file.
        Dim ext As String = System.IO.Path.GetExtension(componentFilePath)
        ' The extension must be .html or .htm in any case, and the sibling .xml that holds the
        ' <TYPE> must exist as well.
        If "[.HTML][.HTM]".IndexOf(InvariantUCase("[" & ext & "]"), StringComparison.InvariantCulture) < 0 Then
            Return False
        End If

        ' and the file should also have a path "\Components\{ComponentSubDirectory}\xxx.xml"
        Dim propFilePath As String = System.IO.Path.GetDirectoryName(componentFilePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(componentFilePath) & ".xml"
        If Not System.IO.File.Exists(propFilePath) Then
            Return False
        End If

        Return True
    End Function

#End Region

#Region " Template Properites Management "

    Friend Shared Function GetTemplateThumbnail(ByVal templateFullPath As String, Optional templateTheme As String = "") As System.Drawing.Image
        If templateFullPath Is Nothing OrElse templateFullPath.Trim = "" Then
            Return Nothing
        End If

        Dim imagePath as String
        ' A Nothing or blank theme is passed as an empty string, so GetImageThumbnailPath falls
        ' back to the application's Theme option.
        If templateTheme is Nothing OrElse templateTheme.Trim = "" Then
            imagePath = PanelTemplateManager.GetImageThumbnailPath(templateFullPath, "")
        Else
            imagePath = PanelTemplateManager.GetImageThumbnailPath(templateFullPath, templateTheme)
        End If

        ' GetImageThumbnailPath can return a path that does not exist, so existence is checked
        ' here before falling back to the installation's no-image picture. Image.FromFile keeps
        ' the file open until the returned image is disposed, and disposing it is the caller's
        ' job.
        If System.IO.File.Exists(imagePath) Then
            Return System.Drawing.Image.FromFile(imagePath)
        End If

        ' The list coming now will be the NoImageAvailable.gif in the installation directory
        Dim noImagePath as String = SharedUtils.GetNoImageThumbnailPath()
        If System.IO.File.Exists(noImagePath) Then
            Return System.Drawing.Image.FromFile(noImagePath)
        End If

        ' Nothing is returned only when neither the template's thumbnail nor the no-image picture
        ' exists.
        Return Nothing
    End Function

    Friend Shared Function GetTemplateSmallThumbnail(ByVal templateFullPath As String) As System.Drawing.Image
        ' A dedicated .small.gif is preferred. Otherwise the full thumbnail is scaled to half
        ' size, and CInt rounds halves to even, so 101×75 becomes 50×38. Nothing comes back when
        ' neither file exists; the no-image fallback of GetTemplateThumbnail is not used here.
        Dim imagePath As String = GetSmallImageThumbnailPath(templateFullPath)
        If System.IO.File.Exists(imagePath) Then
            Return System.Drawing.Image.FromFile(imagePath)
        End If

        ' No theme is passed, so stylesheet and XML thumbnails are looked up under the
        ' application's Theme option.
        imagePath = GetImageThumbnailPath(templateFullPath)
        If System.IO.File.Exists(imagePath) Then
            Dim fullImage As System.Drawing.Image = System.Drawing.Image.FromFile(imagePath)
            Return fullImage.GetThumbnailImage(CInt(fullImage.Width / 2), CInt(fullImage.Height / 2), Nothing, IntPtr.Zero)
        End If

        Return Nothing
    End Function

    Friend Shared Function IsRecordPanel(ByVal panelType As String) As Boolean
        ' Both sides are upper-cased with InvariantUCase, so the type text matches in any case.
        ' Only the add, edit and show single-record types count.
        If InvariantUCase(panelType).Equals(InvariantUCase("Add One Record")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Edit One Record")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Show One Record")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsTablePanel(ByVal panelType As String) As Boolean
        ' View And Edit Multiple Records counts as a table panel as well as a many-to-many panel.
        ' Show Detail Detail, which GetAllowedRecordAndTableTemplates accepts, is neither a record
        ' nor a table panel here.
        If InvariantUCase(panelType).Equals(InvariantUCase("Edit Multiple Records")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Show Multiple Records")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Show Gallery")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("View And Edit Multiple Records")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsManyToManyPanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("View And Edit Multiple Records")) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rewrites AltRow to InColumn only when all of these hold: the family is not modern, the panel
    ''' is not for a small device, it is a table panel, the current value is AltRow, and its style
    ''' is not TableTable_DSepRow_Parent. Any other value is returned as passed. The argument is
    ''' ByRef, so the caller's variable changes too.
    ''' </summary>
    Friend Shared Function CheckChildDefaultLocation(ByRef childDefaultLocation As PanelsLocationType, ByVal panelCtrl As PanelControl) As PanelsLocationType

        'Read/Write Fields not getting displayed correctly inside "Table: Single Header Row" Component.
        ' For OE/cabo, isAltRow (Alt. width for labels/inputs) is not supported. So, changing the panel location to != AltRow

        ' Layout problem when a component contains tables.
        ' We set the default panel location of TableTable templates from AltRow to InColumn (as one column).
        ' Default panel location of all TableTable templates : StackRow except TableTable_DSepRow_Parent template whose default panel location : AltRow

        If Not SharedUtils.IsModernFamily AndAlso panelCtrl.DeviceSizeEnum <> Constants.DeviceSizeEnum.Small AndAlso
            PanelTemplateManager.IsTablePanel(panelCtrl.PanelType) AndAlso childDefaultLocation = PanelsLocationType.AltRow AndAlso
            panelCtrl.StyleName <> StyleNameEnum.TableTable_DSepRow_Parent Then
            childDefaultLocation = PanelsLocationType.InColumn
        End If

        Return childDefaultLocation
    End Function

    Friend Shared Function GetChildDefaultLocation(ByVal panelCtrl As PanelControl) As PanelsLocationType

        ' The setting is copied into a local, and that local is what is passed ByRef.
        ' panelCtrl.ChildDefaultLocation is left unchanged, and only the returned value carries
        ' the adjustment.
        Dim defaultChildLocation As PanelsLocationType = panelCtrl.ChildDefaultLocation
        PanelTemplateManager.CheckChildDefaultLocation(defaultChildLocation, panelCtrl)

        Return defaultChildLocation

    End Function


    Friend Shared Function IsBlankPanel(ByVal panelType As String) As Boolean
        ' Matches the type text Blank Panel in any case.
        If InvariantUCase(panelType).Equals(InvariantUCase("Blank Panel")) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Unlike the other type checks, this one compares with the current culture, ignoring case.
    ''' Only the SelectRecord and SearchRecord data source types count, and a blank value is never a
    ''' workflow panel.
    ''' </summary>
    Friend Shared Function IsWorkFlowPanel(ByVal panelDataSourceType As String) As Boolean

        ' If the panel data source type is nothing, then it is not a work flow chart panel.
        If panelDataSourceType Is Nothing OrElse panelDataSourceType.Trim = "" Then
            Return False
        End If

        ' Select and search found panels are work flow panels.
        If panelDataSourceType.Equals("SelectRecord", StringComparison.CurrentCultureIgnoreCase) OrElse _
            panelDataSourceType.Equals("SearchRecord", StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        End If

        ' The user must be presenting a work flow chart.
        Return False
    End Function

    Friend Shared Function IsPanelEditable(ByVal panelType As String) As Boolean
        ' Add, edit-one, edit-many and the many-to-many type are editable; the Show types are not.
        If InvariantUCase(panelType).Equals(InvariantUCase("Add One Record")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Edit One Record")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("Edit Multiple Records")) _
            OrElse InvariantUCase(panelType).Equals(InvariantUCase("View And Edit Multiple Records")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsInformationDisplayPanel(ByVal panelType As String) As Boolean
        ' Matches the type text Information Display in any case.
        If InvariantUCase(panelType).Equals(InvariantUCase("Information Display")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsRecordPanelThemeDefault(ByVal template As PanelTemplate, ByVal theme As String) As Boolean
        ' Shortcuts:
        If Not template.IsRecordPanel Then
            ' Resolves the theme's AddRecord, EditRecord and ShowRecord settings to full paths
            ' under the theme folder. It returns True when any of them equals the template's
            ' FilePath, ignoring case, so a file with the same name in another folder does not
            ' match.
            Return False
        End If

        ' Check add record:
        Dim item As String = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.AddRecord(theme))
        Dim stylesheet As Boolean = ThemeSettings.Current.AddRecord(theme).EndsWith(".xsl")

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        ' Check edit record:
        item = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.EditRecord(theme))
        stylesheet = ThemeSettings.Current.EditRecord(theme).EndsWith(".xsl")

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        ' Check show record:
        item = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.ShowRecord(theme))
        stylesheet = ThemeSettings.Current.ShowRecord(theme).EndsWith(".xsl")

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsTablePanelThemeDefault(ByVal template As PanelTemplate, ByVal theme As String) As Boolean
        ' Shortcuts:
        If Not template.IsTablePanel Then
            ' Applies the same full-path test against the theme's EditTable and ShowTable
            ' settings.
            Return False
        End If

        ' Check edit table:
        Dim item As String = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.EditTable(theme))
        Dim stylesheet As Boolean = ThemeSettings.Current.EditTable(theme).EndsWith(".xsl")

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        ' Check show table:
        item = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.ShowTable(theme))
        stylesheet = ThemeSettings.Current.ShowTable(theme).EndsWith(".xsl")

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsPagePanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("Page")) Then
            Return True
        End If

        Return False

    End Function

    Friend Shared Function IsPagePanelThemeDefault(ByVal template As PanelTemplate, ByVal theme As String) As Boolean

        ' Shortcuts:
        If Not template.IsPagePanel Then
            ' Compares the template's full path, ignoring case, with the theme's Page setting
            ' resolved under the theme folder.
            Return False
        End If

        Dim item As String = SharedUtils.GetDesignThemesPath(theme, ThemeSettings.Current.Page(theme))

        If InvariantUCase(item).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsMenuPanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("Menu")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function PanelDeviceSize(ByVal filename As String) As Constants.DeviceSizeEnum
        ' The name must end in MenuMobile, in any case, to count as small. A name that still has
        ' its extension, such as MenuMobile.html, does not end that way and counts as large.
        If InvariantUCase(filename).EndsWith(InvariantUCase("MenuMobile")) Then
            Return Constants.DeviceSizeEnum.Small
        Else
            Return Constants.DeviceSizeEnum.Large
        End If
    End Function

    Friend Shared Function IsMultiLevelMenuPanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("MultiLevelMenu")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsHeaderPanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("Header")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsFooterPanel(ByVal panelType As String) As Boolean
        If InvariantUCase(panelType).Equals(InvariantUCase("Footer")) Then
            Return True
        End If

        Return False
    End Function

    ' Determines if a menu is the default menu.
    Friend Shared Function IsMenuPanelThemeDefault(ByVal template As PanelTemplate, ByVal theme As String, ByVal deviceSize As Constants.DeviceSizeEnum) As Boolean
        ' The early exit fires only for a small request on a template that is neither a menu nor a
        ' multi-level menu. For a large request, a non-menu template falls through, and the size
        ' and path checks below decide.
        If Not template.IsMenuPanel AndAlso deviceSize <> Constants.DeviceSizeEnum.Large AndAlso Not template.IsMultiLevelMenuPanel AndAlso deviceSize = Constants.DeviceSizeEnum.Small Then
            Return False
        End If

        ' For Mobile (ChangeDeviceSizeToMobile) we need to set the panels device size explictly. Same has been used below.

        If deviceSize <> template.PanelDeviceSize Then
            Return False
        End If

        ' The template's PanelDeviceSize must already equal the requested size. The menu setting
        ' for the theme and size is resolved under the Common folder rather than the theme, so
        ' only the Common copy of that file can be the default.
        Dim menufilePath As String = SharedUtils.GetDesignThemesPath("Common", ThemeSettings.Current.Menu(theme, deviceSize))
        If InvariantUCase(menufilePath).Equals(InvariantUCase(template.FilePath)) Then
            Return True
        End If
        Return False
    End Function

    Friend Shared Function IsSecurityPanel(ByVal panelType As String) As Boolean
        ' Sign In and Sign Out, in any case, are the only security types.
        If InvariantUCase(panelType).Equals(InvariantUCase("Sign In")) _
        OrElse InvariantUCase(panelType).Equals(InvariantUCase("Sign Out")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsMultipleTemplates(ByVal panelType As String) As Boolean
        ' Matches the type InstantiatePanel assigns to files with several template tags.
        If InvariantUCase(panelType).Equals(InvariantUCase("Multiple Templates")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function IsHorizontalMenu(ByVal panelType As String, ByVal orientation As String) As Boolean
        ' Menu and MultiLevelMenu both count, and Orientation must read Horizontal in any case. Or
        ' evaluates both type tests, which gives the same result as OrElse here.
        If (InvariantUCase(panelType).Equals(InvariantUCase("Menu")) _
          Or InvariantUCase(panelType).Equals(InvariantUCase("MultiLevelMenu"))) _
          AndAlso InvariantUCase(orientation).Equals(InvariantUCase("Horizontal")) Then
            Return True
        End If

        Return False
    End Function

    Friend Shared Function GetImageThumbnailPath(ByVal templateFullPath As String, Optional ByVal templateTheme As String = "") As String
        ' The default result is a .gif named after the template in a Thumbnails folder beside it.
        ' It is returned whenever the branches below do not return first, even when that file is
        ' absent.
        Dim noImagePath As String = System.IO.Path.GetDirectoryName(templateFullPath) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".gif"
        Dim allTheme = ""

        Dim newDesignThumbNailPath As String
        Dim readLayoutThumbNailPath As String

        If templateFullPath <> "" Then


            ' Stylesheet and XML templates look for their picture in a theme's folder named after
            ' the template's parent folder. The theme is Common when that folder is Panels,
            ' otherwise ModernGrid, Modern or Classic according to the theme family, and a .png is
            ' preferred over a .gif. For ...\Record\EditRecord.xsl in a modern, non-grid theme,
            ' the first candidate is Record\Thumbnails\EditRecord.png under the Modern theme path.
            If templateFullPath.EndsWith(".xsl") OrElse templateFullPath.EndsWith(".xml") Then
                Dim filePathList As String() = templateFullPath.Split("\"c, Path.DirectorySeparatorChar)
                If templateTheme Is Nothing OrElse templateTheme.Trim = "" Then
                    allTheme = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large)
                Else
                    allTheme = templateTheme
                End If
                ' An empty theme is replaced by the application's Theme option before
                ' IsModernFamily and IsModernGrid are asked about it.
                If templateTheme = "" AndAlso Not IsNothing(AppInfoSettings.Current) Then
                    templateTheme = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large)
                End If
                ' String.Equals on the segment is ordinal, so only a folder named exactly Panels
                ' maps to Common.
                If filePathList.GetValue(filePathList.Length - 2).Equals("Panels") Then
                    allTheme = "Common"
                Else
                    If SharedUtils.IsModernFamily(templateTheme) Then
                        If SharedUtils.IsModernGrid(templateTheme) Then
                            allTheme = "ModernGrid"
                        Else
                            allTheme = "Modern"
                        End If
                    Else
                        allTheme = "Classic"
                    End If
                End If
                newDesignThumbNailPath = SharedUtils.GetDesignThemesPath(allTheme, CStr(filePathList.GetValue(filePathList.Length - 2))) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".png"
                If System.IO.File.Exists(newDesignThumbNailPath) Then
                    Return newDesignThumbNailPath
                Else
                    newDesignThumbNailPath = SharedUtils.GetDesignThemesPath(allTheme, CStr(filePathList.GetValue(filePathList.Length - 2))) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".gif"
                    If System.IO.File.Exists(newDesignThumbNailPath) Then
                        Return newDesignThumbNailPath
                    End If
                End If
            End If
        End If

        ' When the local .gif is missing, an .html template gets a .png path built under the
        ' current Theme option from its directory. That path is returned without an existence
        ' check, and GetTemplateThumbnail's own check then decides whether it is used.
        If Not System.IO.File.Exists(noImagePath) Then
            If templateFullPath <> "" Then
                If templateFullPath.EndsWith(".html") Then
                    Dim allThemes As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large)
                    readLayoutThumbNailPath = SharedUtils.GetDesignThemesPath(allThemes, System.IO.Path.GetDirectoryName(templateFullPath)) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".png"
                    Return readLayoutThumbNailPath
                End If
            End If
            If templateFullPath <> "" Then
                If templateFullPath.EndsWith(".html") Then
                    Dim allThemes As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large)
                    readLayoutThumbNailPath = SharedUtils.GetDesignThemesPath(allThemes, System.IO.Path.GetDirectoryName(templateFullPath)) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".gif"
                    Return readLayoutThumbNailPath
                End If
            End If
        End If

        Return noImagePath
    End Function

    Friend Shared Function GetSmallImageThumbnailPath(ByVal templateFullPath As String) As String
        ' Works like GetImageThumbnailPath for the .small.gif variant, with two differences. The
        ' application's Theme option is used directly, or Common for a Panels folder, with no
        ' Modern, ModernGrid or Classic mapping. Only .small.gif is tried, and the local path is
        ' returned when the theme file is absent.
        Dim noImagePath As String = System.IO.Path.GetDirectoryName(templateFullPath) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".small.gif"

        If templateFullPath <> "" Then

            If templateFullPath.EndsWith(".xsl") OrElse templateFullPath.EndsWith(".xml") Then
                Dim filePathList As String() = templateFullPath.Split("\"c)
                Dim allTheme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Constants.DeviceSizeEnum.Large)
                If filePathList.GetValue(filePathList.Length - 2).Equals("Panels") Then
                    allTheme = "Common"
                End If
                Dim newDesignThumbNailPath = SharedUtils.GetDesignThemesPath(allTheme, CStr(filePathList.GetValue(filePathList.Length - 2))) & "\Thumbnails\" & System.IO.Path.GetFileNameWithoutExtension(templateFullPath) & ".small.gif"
                If System.IO.File.Exists(newDesignThumbNailPath) Then
                    Return newDesignThumbNailPath
                End If
            End If
        End If


        Return noImagePath
    End Function

    Friend Shared Function GetButtonThumbnails() As String()
        ' Resolves against the default theme name.
        Return GetButtonThumbnails(SharedUtils.GetDefaultThemeName)
    End Function

    Friend Shared Function GetButtonThumbnails(ByVal theme As String) As String()
        Dim all As ArrayList = New ArrayList

        Dim thumbsPath As String = SharedUtils.GetDesignThemesPath(theme, "Thumbnails")
        If System.IO.Directory.Exists(thumbsPath) Then
            ' Returns the full paths of files in the theme's Thumbnails folder whose upper-cased
            ' name starts with BUTTON. Directory.GetFiles does not guarantee an order, and a
            ' missing folder gives an empty array.
            For Each thumb As String In System.IO.Directory.GetFiles(thumbsPath)
                If System.IO.Path.GetFileName(InvariantUCase(thumb)).StartsWith("BUTTON") Then
                    all.Add(thumb)
                End If
            Next
        End If

        Return CType(all.ToArray(GetType(String)), String())
    End Function

#End Region

End Class
End Namespace 'GalvaVik.Designer
