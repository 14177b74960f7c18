' Maintains the list of predefined menu entries for a generated application and writes them into a
' menu layout file and the XML bindings file beside it. A builder is created from a destination
' path or from a panel template. Initialization parses the existing layout and bindings, rebuilds
' the MenuProperties list from paired item and highlighted button compositors, and orders the list
' as the buttons appear in the layout. Callers then edit the list through AddMenu, Update and
' Sort, and Process writes it back: the template's ForEach is expanded into one button pair per
' entry, the buttons are bound in the bindings file, and host layouts are pointed at the menu.
' Multi-level templates take a separate path through MenuTransform.BuildMenu, and GetHtml prepares
' their sitemap. NameSpaceMgr is shared state replaced by every parse and used by every XPath
' lookup, so an element search must follow a parse of the document it searches.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Xml
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Resources

Imports GalvaVik.BaseClasses.Web.UI
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.BaseClasses
Imports GalvaVik.LayoutDefinition
Imports GalvaVik.DesignerUI.PageBuilder
Imports CSharpUtilities

Namespace Designer

    ''' <summary>
    ''' Menus are identified by an index n carried in compositor names: "Menu" &amp; n &amp;
    ''' "MenuItem" names the plain button and "Menu" &amp; n &amp; "MenuItemHilited" names the
    ''' highlighted one. Both buttons of one n share a single MenuProperties entry, and the item
    ''' name is the one that layout ordering and ExpandMenu key on.
    ''' </summary>
    Friend Class PredefinedMenuBuilder

        ''' <summary>
        ''' Prefix bound to LanrodexXmlSerializer.NameSpaceUri in NameSpaceMgr after each parse and used
        ''' in every XPath built by FindElement.
        ''' </summary>
        Private Const ImlNameSpace As String = "GEN"

        ' Set it to ComponentNameMenu start for singe menu only
        Friend Const ComponentNameMenuStart As String = "Menu"
        ''' <summary>
        ''' With ComponentNameMenuStart these constants form button names: index 3 gives
        ''' Menu3MenuItem and Menu3MenuItemHilited, and GetMenuKey strips either suffix back to
        ''' Menu3. MenuTabs is the name of the ForEach element that ExpandMenu splits into one pair
        ''' per entry.
        ''' </summary>
        Friend Const ComponentNameMenuForEach As String = "MenuTabs"
        Friend Const ComponentNameMenuItem As String = "MenuItem"
        Friend Const ComponentNameMenuItemHighlighted As String = "MenuItemHilited"
        Private Const ComponentTypeForEach As String = "ForEach"

        Private Const HighlightedMenuItemTrailingName As String = "Hilited"
        Private Const MenuCssClass As String = "menu"
        Private Const HighligtedMenuCssClass As String = "menu_on"
        Private _AlreadyUsedPageNames As New SortedList(500)

        Private _ApplicationSourcePath As String
        ''' <summary>
        ''' The three lists below are sized by MaxMenus, so the MenuItemNumber option is read each
        ''' time a builder is constructed. These initializers run before any constructor's Try
        ''' block, so a missing or non-numeric option makes construction fail with the raw parse
        ''' exception rather than the wrapped message.
        ''' </summary>
        Private _MenuPropertiesList As New ArrayList(PredefinedMenuBuilder.MaxMenus)
        ''' <summary>
        ''' Holds entries removed through Update(Delete). Process strips their compositors from the
        ''' bindings file. The list is cleared only after that file has actually been written.
        ''' </summary>
        Private _DeletedMenusList As New ArrayList(PredefinedMenuBuilder.MaxMenus)
        Private _MenusDeleted As New ArrayList(PredefinedMenuBuilder.MaxMenus)

        Private _Theme As String
        Private _CheckSum As String = Nothing
        Private _OverwriteReadonly As Boolean = False

        Private _MenuTemplate As PanelTemplate

        Private _MenuDestinationFullPathName As String = ""
        Private _MobileMenuDestinationFullPathName As String = ""
        Private _MenuComponentName As String = ""
        Private _MobileMenuComponentName As String = ""
        Private _LayoutFilePath As String = ""
        ''' <summary>
        ''' Set of reserved menu indexes: keys are integers and values are empty strings.
        ''' GetCurrentMenuIndex hands out the lowest positive index that is not a key.
        ''' InnerInitialize and CleanUsedMenuIndexesMap fill the set from existing menus.
        ''' </summary>
        Private UsedMenuIndexesMap As New Hashtable(100)
        ''' <summary>
        ''' Replaced by every parse (InnerInitialize, Process, UpdateOneMenu, BindPageMenu) with a
        ''' manager built on the latest document's name table. FindElement and GetElementsByTagName
        ''' use whichever manager was set last. Before the first parse it is Nothing.
        ''' </summary>
        Private NameSpaceMgr As XmlNamespaceManager
        ''' <summary>
        ''' Stays Large until Initialize copies the device size passed to a constructor or to
        ''' Refresh.
        ''' </summary>
        Private _deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large

        ''' <summary>
        ''' When True, Process and the public UnBindMenu pass their read-only bail-out once. Both
        ''' reset the flag to False before doing any writing.
        ''' </summary>
        Friend Property OverwriteReadonly() As Boolean
            Get
                Return Me._OverwriteReadonly
            End Get
            Set(ByVal Value As Boolean)
                Me._OverwriteReadonly = Value
            End Set
        End Property

        ''' <summary>
        ''' The template drives most decisions. Its orientation picks the default component name,
        ''' and IsMultiLevelMenuPanel splits GetHtml and Process into separate paths. Its FilePath
        ''' is both the source that Process expands and the base against which button layout paths
        ''' are resolved.
        ''' </summary>
        Friend Property MenuTemplate() As PanelTemplate
            Get
                Return Me._MenuTemplate
            End Get
            Set(ByVal Value As PanelTemplate)
                Me._MenuTemplate = Value
            End Set
        End Property

        Friend Property DeviceSize() As Cdf.Constants.DeviceSizeEnum
            Get
                Return Me._deviceSize
            End Get
            Set(ByVal Value As Cdf.Constants.DeviceSizeEnum)
            End Set
        End Property

        ''' <summary>
        ''' Reads MenuItemNumber from the web page controls section first and falls back to the menu
        ''' controls section, in both cases for the large device size. The value must parse as an
        ''' integer: a stored 12 gives 12. If the option is missing in both places, Integer.Parse
        ''' receives Nothing and throws.
        ''' </summary>
        Friend Shared ReadOnly Property MaxMenus() As Integer
            Get
                Dim maxMenusValue As Object = AppInfoSettings.Current.GetOptionValue("MenuItemNumber", "NewAppOptions/WebPageControls", Cdf.Constants.DeviceSizeEnum.Large)
                If maxMenusValue Is Nothing Then
                    maxMenusValue = AppInfoSettings.Current.GetOptionValue("MenuItemNumber", "NewAppOptions/MenuControls", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return Integer.Parse(CStr(maxMenusValue))
            End Get
        End Property

        ''' <summary>
        ''' Path of the menu layout this builder writes. MenuCDFFullPathName and most file checks
        ''' derive from it. Initialize sets it, and UpdateOneMenu sets the field directly.
        ''' </summary>
        Friend Property MenuDestinationFullPathName() As String
            Get
                Return _MenuDestinationFullPathName
            End Get
            Set(ByVal Value As String)
                _MenuDestinationFullPathName = Value
            End Set
        End Property

        ''' <summary>
        ''' Bindings file of the menu layout: same folder and base name with an .xml extension, so
        ''' C:\App\Menu\TopMenu.html maps to C:\App\Menu\TopMenu.xml. A blank or Nothing destination
        ''' yields an empty string, which File.Exists reports as absent.
        ''' </summary>
        Friend ReadOnly Property MenuCDFFullPathName() As String
            Get
                Dim Lpath, MenufileName As String
                Dim LsourceFullPath As String = Me.MenuDestinationFullPathName

                If LsourceFullPath Is Nothing OrElse LsourceFullPath.Trim = "" Then
                    Return ""
                End If
                Lpath = Path.GetDirectoryName(LsourceFullPath)
                MenufileName = Path.GetFileNameWithoutExtension(LsourceFullPath)
                Return Lpath + "\" + MenufileName + ".xml"
            End Get
        End Property

        Friend ReadOnly Property MenuPropertiesList() As ArrayList
            Get
                Return _MenuPropertiesList
            End Get
        End Property

        Friend ReadOnly Property DeletedMenusList() As ArrayList
            Get
                Return _DeletedMenusList
            End Get
        End Property

        Friend ReadOnly Property IsReadonly() As Boolean
            Get
                Dim isReadOnlyfile As Boolean = True
                Try
                    If OverwriteReadonly Then
                        isReadOnlyfile = False
                    Else
                        ' If the layout file is read only, we will not point to the destination layout
                        ' This means that the menu web component button will have the file attribute
                        ' pointing to the one and only pregenerated layout
                        isReadOnlyfile = False
                    End If
                Catch ex As Exception
                End Try
                Return isReadOnlyfile
            End Get
        End Property

        ''' <summary>
        ''' Name of the menu element in the host layout at LayoutFilePath; BindPageMenu looks for
        ''' that element at the end of Process.
        ''' </summary>
        Friend Property MenuComponentName() As String
            Get
                Return _MenuComponentName
            End Get
            Set(ByVal Value As String)
                _MenuComponentName = Value
            End Set
        End Property

        ''' <summary>
        ''' Host layout that contains this menu. Process compares it case-insensitively with each
        ''' entry's DestinationLayoutFullPath and binds the menu into it. An empty or Nothing value
        ''' makes that binding step do nothing.
        ''' </summary>
        Friend Property LayoutFilePath() As String
            Get
                Return _LayoutFilePath
            End Get
            Set(ByVal Value As String)
                _LayoutFilePath = Value
            End Set
        End Property

        Friend ReadOnly Property ApplicationSourcePath() As String
            Get
                Return SharedUtils.GetApplicationDirectory()
            End Get
        End Property

        Private _ComponentNameMenu As String

        ''' <summary>
        ''' Lazily defaults an unset or blank name from the template orientation: Menu for
        ''' horizontal templates, MenuV otherwise. MenuTemplate must therefore be set whenever the
        ''' stored name is empty. Assigning an empty string, as GetHtml does when it gets no name
        ''' table, makes the next read fall back to the default again.
        ''' </summary>
        Friend Property ComponentNameMenu() As String
            Get
                If Me._ComponentNameMenu Is Nothing OrElse Me._ComponentNameMenu.Trim() = "" Then
                    If MenuTemplate.IsHorizontalMenu = True Then
                        Me._ComponentNameMenu = ComponentNameMenuStart
                    Else
                        Me._ComponentNameMenu = "MenuV"
                    End If
                End If
                Return Me._ComponentNameMenu
            End Get
            Set(ByVal Value As String)
                Me._ComponentNameMenu = Value
            End Set
        End Property

        Private Property Theme() As String
            Get
                Return Me._Theme
            End Get
            Set(ByVal Value As String)
                Me._Theme = Value
            End Set
        End Property

        ''' <summary>
        ''' Loaded from the bindings file's own CheckSum attribute by InnerInitialize and
        ''' UpdateOneMenu. Process replaces it with the hash and length of the generated layout
        ''' text.
        ''' </summary>
        Private Property CheckSum() As String
            Get
                Return Me._CheckSum
            End Get
            Set(ByVal Value As String)
                Me._CheckSum = Value
            End Set
        End Property

        ''' <summary>
        ''' Backed by a Shared field, so the flag is common to every builder instance. Process
        ''' clears it in its Finally block whatever the outcome.
        ''' </summary>
        Shared Private Property IsNew() As Boolean
            Get
                Return _IsNew
            End Get
            Set(ByVal Value As Boolean)
                _IsNew = Value
            End Set
        End Property

        Private ReadOnly Property AlreadyUsedPageNames() As SortedList
            Get
                Return Me._AlreadyUsedPageNames
            End Get
        End Property

        ''' <summary>
        ''' Resolves which layout file the builder manages, then hands off to Initialize. An
        ''' existing destination is used as is. Otherwise a fresh unique menu path is generated,
        ''' from a template found in the theme folder or from the theme's standard menu template.
        ''' Every failure, including ones raised inside Initialize, is rethrown with Failed to parse
        ''' layout file and the destination put in front of the message.
        ''' </summary>
        Friend Sub New(ByVal menuDestinationFullPath As String, ByVal menuComponentName As String, ByVal layoutFilePath As String, Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
            Try
                Dim OriginalPathName As Object
                Dim layoutTemplate As PanelTemplate = Nothing
                Dim menuLayoutFullPath As String = ""
                Dim themeName As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))

                OriginalPathName = AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' relPath is the destination relative to the application folder. A theme template
                ' at that same relative location takes priority. The DefaultMenuLocation option is
                ' used only when no such template exists and the option names a file that exists
                ' under the application folder.
                If Not File.Exists(menuDestinationFullPath) Then
                    Dim relPath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, menuDestinationFullPath)
                    If File.Exists(SharedUtils.GetDesignThemesPath(themeName, relPath)) Then
                        layoutTemplate = PanelTemplateManager.GetTemplateByRelativePath(themeName, relPath, True)
                    End If
                    If Not (layoutTemplate Is Nothing) Then
                        menuLayoutFullPath = ""
                    ElseIf Not (OriginalPathName Is Nothing OrElse CStr(OriginalPathName).Trim = "") Then
                        menuLayoutFullPath = SharedUtils.GetApplicationDirectory + "\" + CStr(OriginalPathName)
                        If Not File.Exists(menuLayoutFullPath) Then menuLayoutFullPath = ""
                    End If
                Else
                    menuLayoutFullPath = menuDestinationFullPath
                End If

                ' There are three outcomes. With no usable file, a unique path is generated from
                ' the template. An existing .html layout has its template loaded from disk. An
                ' .xml path is instantiated as a panel. Any other extension leaves layoutTemplate
                ' Nothing, and Initialize then fails when it reads the template's Theme.
                If menuLayoutFullPath = "" Then
                    If layoutTemplate Is Nothing Then
                        layoutTemplate = PanelTemplateManager.GetStandardMenuTemplate(CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)), deviceSize)
                    End If
                    menuLayoutFullPath = AppWizardUtils.GenerateUniqueMenuLayoutFullPath(layoutTemplate, deviceSize)
                ElseIf menuLayoutFullPath.EndsWith(".html") AndAlso File.Exists(menuLayoutFullPath) Then
                    Dim currMenuTemplate As PanelTemplate = Nothing
                    Dim suppliedIsMultilevelMenu As Boolean = False
                    ' When the destination exists, its template is loaded from it; otherwise it is
                    ' loaded from the resolved layout path. In either case layoutTemplate ends up
                    ' as that loaded template.
                    If File.Exists(menuDestinationFullPath) Then
                        currMenuTemplate = PanelTemplateManager.GetTemplateByRelativePath(themeName, menuDestinationFullPath, False)
                        If currMenuTemplate.IsMultiLevelMenuPanel Then
                            layoutTemplate = currMenuTemplate
                            suppliedIsMultilevelMenu = False
                        Else
                            suppliedIsMultilevelMenu = True
                        End If
                    Else
                        currMenuTemplate = PanelTemplateManager.GetTemplateByRelativePath(themeName, menuLayoutFullPath, False)
                        suppliedIsMultilevelMenu = True
                    End If
                    layoutTemplate = currMenuTemplate
                ElseIf menuLayoutFullPath.EndsWith(".xml") Then
                    layoutTemplate = PanelTemplateManager.InstantiatePanel(menuLayoutFullPath, "Theme")
                End If

                Initialize(layoutTemplate, menuLayoutFullPath, SharedUtils.GetApplicationDirectory, menuComponentName, layoutFilePath, deviceSize)
            Catch ex As Exception
                Throw New Exception("Failed to parse layout file " & menuDestinationFullPath & ". " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Used when the caller already holds a template, as CreateMenuBuilder does for a new menu.
        ''' No component name is supplied. Exceptions from Initialize propagate without the extra
        ''' parse prefix that the other constructor adds.
        ''' </summary>
        Friend Sub New(ByVal menuTemplate As PanelTemplate, ByVal menuDestinationFullPath As String, ByVal applicationSourcePath As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            Initialize(menuTemplate, menuDestinationFullPath, Nothing, "", applicationSourcePath, deviceSize)
        End Sub

        ''' <summary>
        ''' Rebuilds MenuPropertiesList from disk, reading paths from the properties Initialize has
        ''' just set rather than from its own arguments. When the layout file does not exist nothing
        ''' happens, and the list stays empty as Initialize left it. A parse failure of the layout
        ''' or bindings file sets shouldAddExtraErrorMessage to False, so Initialize passes on the
        ''' specific message without its generic prefix.
        ''' </summary>
        Private Sub InnerInitialize(ByRef shouldAddExtraErrorMessage As Boolean, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pnlTemplate As PanelTemplate, ByVal menuDestinationFullPath As String, ByVal applicationSourcePath As String, ByVal menuComponentName As String, ByVal layoutFilePath As String)

            If File.Exists(MenuDestinationFullPathName) Then
                Dim rootElement As System.Xml.XmlElement = Nothing
                Dim imlParser As New FastImlParser
                Dim root As LanrodexRootElement
                Try
                    ' The parsed layout serves here to rebind NameSpaceMgr and to prove the file
                    ' readable; the menu data itself is read from the bindings file below.
                    root = imlParser.ParseFile(MenuDestinationFullPathName)
                    Dim xmlser As New LanrodexXmlSerializer
                    rootElement = DirectCast(xmlser.Visit(root), XmlElement)
                    NameSpaceMgr = New XmlNamespaceManager(rootElement.OwnerDocument.NameTable)
                    NameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)
                Catch ex As Exception
                    shouldAddExtraErrorMessage = False
                    Throw New Exception("Failed to parse layout file " & MenuDestinationFullPathName & ". " & ex.Message)
                End Try

                ' Reservations start fresh for each load, so only indexes counted from this
                ' bindings file are held afterwards.
                UsedMenuIndexesMap.Clear()

                ' read the component definition file
                If File.Exists(MenuCDFFullPathName) Then
                    Dim menuCdf As ComponentDefinition = Nothing
                    Try
                        menuCdf = New ComponentDefinition(MenuCDFFullPathName)
                    Catch ex As Exception
                        shouldAddExtraErrorMessage = False
                        Throw New Exception("Failed to parse bindings file " & MenuCDFFullPathName & ". " & ex.Message)
                    End Try
                    ' CheckSum is reset to empty, then taken from the bindings file's CheckSum
                    ' attribute when that attribute exists.
                    CheckSum = ""
                    If (menuCdf.IsSelfAttributeExisting("CheckSum")) Then
                        CheckSum = menuCdf.GetSelfAttribute("CheckSum", Nothing)
                    End If

                    ' foreach component, check the menu buttons and build the MenuProperties objects
                    Dim allMenuProps As New Hashtable(100)
                    ' allMenuProps maps a key such as Menu3 to the single entry shared by
                    ' Menu3MenuItem and Menu3MenuItemHilited. Whichever button of the pair comes
                    ' first creates the entry, and the second fills in the other half. Entries
                    ' created here are marked as not new and added through AddMenu, which simply
                    ' appends entries that are not new.
                    Dim menuIndex As Integer = 0
                    For Each propertyGroup As ComponentAttributeGroup In menuCdf.GetCompositors("")
                        ' Only compositors typed Button count. Their names must end in MenuItem or
                        ' MenuItemHilited, or GetMenuKey returns Null and they are ignored. The
                        ' Null test is case-insensitive, so a key that itself reads null in any
                        ' case is skipped as well.
                        If propertyGroup.IsAttributePresent("Type") AndAlso propertyGroup.GetAttribute("Type", Nothing).Equals("Button") Then
                            Dim buttonName As String = propertyGroup.GetAttribute("Name", Nothing)
                            If Not (buttonName Is Nothing OrElse buttonName.Trim = "") Then
                                Dim menuKey As String = GetMenuKey(buttonName)
                                If BaseClasses.Utils.StringUtils.InvariantUCase(menuKey) <> "NULL" Then
                                    If menuCdf.IsCompositorExisting(buttonName) Then
                                        Dim menuProps As MenuProperties = DirectCast(allMenuProps(menuKey), MenuProperties)
                                        If menuProps Is Nothing Then
                                            menuProps = New MenuProperties()
                                            menuProps.IsNew = False
                                            allMenuProps.Add(menuKey, menuProps)
                                            AddMenu(menuProps)
                                        End If
                                        Dim buttonGroup As ComponentAttributeGroup = menuCdf.GetCompositor(buttonName, False)

                                        ' Button properties are stored under type-prefixed names
                                        ' such as Button-RedirectURL and Button-Text, the same
                                        ' names BindButton writes. RequiredRoles carries no
                                        ' prefix. Missing properties are read as empty strings.
                                        Dim _attributeNameRedirectUrl As String = String.Format("{0}-{1}", "Button", "RedirectURL")
                                        Dim redirectUrl As String = ""
                                        If buttonGroup.IsPropertyExists(_attributeNameRedirectUrl, False) Then
                                            redirectUrl = buttonGroup.GetPropertyString(_attributeNameRedirectUrl, False, Nothing)
                                        End If

                                        Dim _attributeNameText As String = String.Format("{0}-{1}", "Button", "Text")
                                        Dim textStr As String = ""
                                        If buttonGroup.IsPropertyExists(_attributeNameText, False) Then
                                            textStr = buttonGroup.GetPropertyString(_attributeNameText, False, Nothing)
                                        End If
                                        Dim xsn As String = ""
                                        If buttonGroup.IsPropertyExists("RequiredRoles", False) Then
                                            xsn = buttonGroup.GetPropertyString("RequiredRoles", False, Nothing)
                                        End If
                                        ' The plain item half supplies text, URL and roles, and
                                        ' advances menuIndex. The highlighted half supplies its
                                        ' own text and URL. Each half sets its Bound flag only
                                        ' inside the check that its compositor exists in the
                                        ' bindings file.
                                        If IsMenuItem(buttonName) Then
                                            menuProps.MenuItemName = buttonName
                                            menuProps.MenuText = textStr
                                            menuProps.MenuItemBound = True
                                            menuProps.RedirectURL = redirectUrl
                                            menuProps.RequiredRoles = xsn
                                            menuIndex = menuIndex + 1
                                        Else
                                            menuProps.MenuItemHilitedName = buttonName
                                            menuProps.MenuHighlightedText = textStr
                                            menuProps.MenuItemHighlightedBound = True
                                            menuProps.MenuHighlightedRedirectURL = redirectUrl
                                        End If
                                    End If
                                    ' This runs for every button with a valid key, even one whose
                                    ' compositor is absent. It reserves menuIndex, which counts
                                    ' item buttons seen so far rather than the number in the name.
                                    ' With three item buttons, indexes 1 to 3 are reserved, plus 0
                                    ' if a highlighted button comes before the first item. Process
                                    ' later replaces these reservations with indexes parsed from
                                    ' the final names.
                                    AddToUsedMenuIndexesMap(menuIndex)
                                End If
                            End If
                        End If
                    Next

                    ' Search the arraylist. Remove out/highlighred button compositor not working in any layout
                    Dim deletedList As New ArrayList()
                    Dim updatedMenuPropList As ArrayList
                    Dim curMenuProp As MenuProperties
                    ' An entry survives only if both its item and its highlighted compositors were
                    ' found. Half-bound entries are dropped from the list. If any were dropped,
                    ' Process(Nothing) runs at the end to rewrite the files with only the complete
                    ' pairs.
                    For Each curMenuProp In MenuPropertiesList
                        If Not (curMenuProp.MenuItemBound AndAlso curMenuProp.MenuItemHighlightedBound) Then
                            deletedList.Add(curMenuProp)
                        End If
                    Next

                    For Each curMenuProp In deletedList
                        MenuPropertiesList.Remove(curMenuProp)
                    Next

                    updatedMenuPropList = New ArrayList()
                    Dim parser1 As New Parser.ASPXParser()
                    ' Leave in ths layout display order
                    Dim layoutText As String = menuCdf.GetLayoutDefinition()
                    ' When the bindings file carries a layout definition, the list is rebuilt in
                    ' the order the item buttons appear in its cells. Each non-empty cell is
                    ' parsed, the tags from GenAndAspInCurrentDomLevel are collected in cell
                    ' order, and each tag named like an entry's MenuItemName pulls that entry in
                    ' once. Entries whose item button appears in no cell are left out of the
                    ' rebuilt list. Without a layout definition, the bindings-file order is kept.
                    If layoutText <> "" Then
                        Dim tagArray As New ArrayList()
                        Dim layoutDef As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutText)
                        Dim allCells As ArrayList = layoutDef.GetAllCell()

                        For Each cell As ColumnControl In allCells
                            Dim cellValue As String = cell.Value
                            If Not (cellValue Is Nothing OrElse cellValue.Trim = "") Then
                                parser1.Parse(cellValue)
                                tagArray.AddRange(parser1.GenAndAspInCurrentDomLevel)
                            End If
                        Next
                        For Each tag As Parser.Tag In tagArray
                            For Each menuProp As MenuProperties In MenuPropertiesList
                                If tag.GetAttribute("name") = menuProp.MenuItemName AndAlso Not updatedMenuPropList.Contains(menuProp) Then
                                    updatedMenuPropList.Add(menuProp)
                                End If
                            Next
                        Next
                        MenuPropertiesList.Clear()
                        MenuPropertiesList.AddRange(updatedMenuPropList)
                    End If

                    ' Process(Nothing) works from this builder's state, so it expands and rebinds
                    ' only the entries kept above and binds no predefined pages.
                    If deletedList.Count > 0 Then
                        Process(Nothing)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets the paths, template and theme, empties the menu list, and repopulates it through
        ''' InnerInitialize. Errors are rethrown as plain Exceptions carrying only the message.
        ''' Specific parse failures keep their own text. Anything else gets Failed to initialize
        ''' menus. in front, including a Nothing template, which fails at the Theme read.
        ''' </summary>
        Private Sub Initialize(ByVal pnlTemplate As PanelTemplate, ByVal menuDestinationFullPath As String, ByVal applicationSourcePath As String, ByVal componentName As String, ByVal layoutPath As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            _deviceSize = deviceSize
            Dim showExtraErrorMessage As Boolean = True
            Try
                MenuDestinationFullPathName = menuDestinationFullPath
                MenuComponentName = componentName
                LayoutFilePath = layoutPath

                MenuPropertiesList.Clear()
                Theme = pnlTemplate.Theme
                MenuTemplate = pnlTemplate
                InnerInitialize(showExtraErrorMessage, deviceSize, pnlTemplate, menuDestinationFullPath, applicationSourcePath, componentName, layoutPath)
            Catch ex As Exception
                Dim exMsg As String = ex.Message
                If showExtraErrorMessage Then
                    exMsg = "Failed to initialize menus. " & exMsg
                End If
                Throw New Exception(exMsg)
            End Try
        End Sub

        ''' <summary>
        ''' Picks a unique component name for the menu, registers it, then generates the menu
        ''' through MenuTransform.BuildMenu. The function returns an empty string in every case. Its
        ''' effects are the name registration, a possible sitemap file, and whatever BuildMenu
        ''' writes. When usedComponentNames is Nothing the name becomes empty, so ComponentNameMenu
        ''' falls back to its default on the next read.
        ''' </summary>
        Friend Function GetHtml(ByVal pageFullPath As String, ByVal pageCDF As ComponentDefinition, ByVal usedComponentNames As Hashtable) As String
            Dim strTemplate As String = "<GEN:MENU FILE=""{0}"" NAME=""{1}"" />"
            Dim menuName As String = ""

            If Not IsNothing(usedComponentNames) Then
                ' Ensure the name is unique
                menuName = GetUniqueMenuName(1, Me.ComponentNameMenu, usedComponentNames, pageFullPath)
                ' Key and value are both upper-cased. Hashtable.Add would throw on an existing
                ' key, which cannot happen here because GetUniqueMenuName returns a name whose
                ' upper-cased form is not yet a key.
                usedComponentNames.Add(BaseClasses.Utils.StringUtils.InvariantUCase(menuName), BaseClasses.Utils.StringUtils.InvariantUCase(menuName))
            End If

            Me.ComponentNameMenu = menuName
            Dim siteMapFullPath, defaultThemeSiteMapPath As String
            ' Only multi-level templates need a sitemap; single-level templates get three sample
            ' entries instead.
            If MenuTemplate.IsMultiLevelMenuPanel Then
                ' The sitemap path is derived from the menu layout path. When the file is missing,
                ' a shared default is chosen (the mobile variant only for a small device with a
                ' horizontal template), and its folder is created before the copy.
                siteMapFullPath = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(MenuDestinationFullPathName)
                If Not File.Exists(siteMapFullPath) Then
                    defaultThemeSiteMapPath = ""
                    If DeviceSize = Cdf.Constants.DeviceSizeEnum.Small AndAlso MenuTemplate.IsHorizontalMenu Then
                        defaultThemeSiteMapPath = SharedUtils.GetCombinedPath("Design Themes", "Common\Shared", "DefaultMobile.sitemap")
                    Else
                        defaultThemeSiteMapPath = SharedUtils.GetCombinedPath("Design Themes", "Common\Shared", "Default.sitemap")
                    End If
                    If Not System.IO.Directory.Exists(Path.GetDirectoryName(siteMapFullPath)) Then
                        System.IO.Directory.CreateDirectory(Path.GetDirectoryName(siteMapFullPath))
                    End If
                    If Not File.Exists(siteMapFullPath) Then
                        ' Non-website projects get a straight copy plus a file reference in the
                        ' solution's main project. Website projects instead get the default
                        ' parsed, each top-level node passed through
                        ' ConvertApplications.ProcessSiteMapNode, and the result written as UTF-8
                        ' when it differs from what is on disk.
                        If AppInfoSettings.Current.GetAppType <> SharedUtils.ApplicationProjectType.WebSite Then
                            File.Copy(defaultThemeSiteMapPath, siteMapFullPath)
                        Else
                            Dim aspxParser As New Parser.ASPXParser
                            aspxParser.ParseFile(defaultThemeSiteMapPath)
                            Dim document As Parser.Document = DirectCast(aspxParser.GetRoot(), Parser.Document)
                            For Each child As Parser.Tag In DirectCast(document, Parser.Tag).ChildTags
                                ConvertApplications.ProcessSiteMapNode(child)
                            Next
                            If Not PageUtils.AreFileAndStringIdentical(siteMapFullPath, document.ToString) Then
                                SharedUtils.WriteTextFile(siteMapFullPath, document.ToString, False, True, "UTF8")
                            End If
                        End If
                        If AppInfoSettings.Current.GetAppType <> SharedUtils.ApplicationProjectType.WebSite Then
                            ' When VS2005SolutionFile.Instance returns Nothing, the sitemap copy
                            ' stays in place but no project reference is added.
                            Dim vs2005Solution As VS2005SolutionFile = VS2005SolutionFile.Instance("")
                            ' Add file references in VS.NET solution file
                            If Not IsNothing(vs2005Solution) Then
                                Dim vs2005Project As VS2005ProjectFile = vs2005Solution.MainProject
                                vs2005Project.AddFileReference(siteMapFullPath, Nothing)
                            End If
                        End If
                    End If
                End If
                MenuTransform.BuildMenu(Me, Nothing, Nothing, MenuTemplate.IsHorizontalMenu, Nothing, MenuTemplate.IsMultiLevelMenuPanel, True)
            Else
                ' The three sample entries share one URL, so allowDuplicateUrls must be True. With
                ' the two-argument overload, the second and third calls would return the first
                ' entry's name and add nothing. Each entry takes the next free index; on an empty
                ' index map that gives Menu1MenuItem, Menu2MenuItem and Menu3MenuItem.
                Me.AddMenu("Menu 1", "http://www.sample-menu.example/", True)
                Me.AddMenu("Menu 2", "http://www.sample-menu.example/", True)
                Me.AddMenu("Menu 3", "http://www.sample-menu.example/", True)
                MenuTransform.BuildMenu(Me, Nothing, Nothing, MenuTemplate.IsHorizontalMenu, Nothing, MenuTemplate.IsMultiLevelMenuPanel, True)

            End If
            Return ""
        End Function

        ''' <summary>
        ''' Writes the current menu list to disk. Multi-level templates are rebuilt by MenuTransform
        ''' only when the layout or its bindings file is missing. For single-level templates, the
        ''' template file is re-read, its ForEach is expanded into one button pair per entry, and
        ''' the layout is saved. The bindings file is then updated: entries are rebound, deleted
        ''' entries lose their compositors, and the host layout and predefined pages are pointed at
        ''' this menu.
        ''' </summary>
        Friend Sub Process(ByVal predefinedPages() As PreDefinedPageProperties)
            If MenuTemplate.IsMultiLevelMenuPanel Then
                If Not File.Exists(MenuDestinationFullPathName) Or Not File.Exists(MenuCDFFullPathName) Then
                    MenuTransform.BuildMenu(Me, Nothing, Nothing, MenuTemplate.IsHorizontalMenu, predefinedPages, MenuTemplate.IsMultiLevelMenuPanel, True)
                End If
            Else
                Dim showExtraErrorMessage As Boolean = True
                Dim menuComponent As ComponentDefinition = Nothing
                Try
                    ' If we are dealing with any RO file (menu itself or layout it belongs to),we bail out w/o doing anything
                    If OverwriteReadonly = False AndAlso IsReadonly Then Return
                    ' The override applies to a single Process call; it is cleared before any
                    ' writing starts, as UnBindMenu and Update(newTheme) also do.
                    OverwriteReadonly = False

                    Dim xmlser As New LanrodexXmlSerializer
                    Dim rootElement As XmlElement = Nothing

                    Dim root As LanrodexRootElement
                    Try
                        Dim parser As New FastImlParser
                        ' The source is the template file, not the existing menu layout. Every
                        ' Process therefore starts from the template's ForEach and regenerates all
                        ' buttons from the current list.
                        root = parser.ParseFile(MenuTemplate.FilePath)
                        rootElement = DirectCast(xmlser.Visit(root), XmlElement)
                        NameSpaceMgr = New XmlNamespaceManager(rootElement.OwnerDocument.NameTable)
                        NameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)
                    Catch ex As Exception
                        showExtraErrorMessage = False
                        Throw New Exception("Failed to parse layout file " & MenuDestinationFullPathName & ". " & ex.Message)
                    End Try

                    ' UpdateTemplateTag and ExpandMenu both change rootElement in memory. They
                    ' must run before GetImlDocument so that the saved layout contains the
                    ' template reference and the expanded buttons.
                    UpdateTemplateTag(rootElement)

                    ' single menu
                    ExpandMenu(rootElement)

                    ' The layout is written only when its text changed and IsWriteAllowed agrees.
                    ' A refused write is silent here, and the bindings-file work still goes on.
                    Dim doc As String = xmlser.GetImlDocument(rootElement)
                    If Not PageUtils.AreFileAndStringIdentical(MenuDestinationFullPathName, doc) Then
                        If PageUtils.IsWriteAllowed(MenuDestinationFullPathName, False, True, "saved", False) Then
                            SharedUtils.WriteTextFile(MenuDestinationFullPathName, doc, False, True, "UTF8")
                        End If
                    End If

                    ' CheckSum joins the string hash and the length of the generated layout text:
                    ' a hash of 12345 and 2048 characters give 12345-2048. It is stored on the
                    ' bindings file below whether or not the layout was written.
                    CheckSum = doc.GetHashCode() & "-" & doc.Length


                    ' With no bindings file, one is created in memory, using the layout's base
                    ' name as page and friendly name and Menu as module name. For an application
                    ' at C:\App and a layout at C:\App\Menu\TopMenu.html, ExtractDirectoryName
                    ' gives Menu\TopMenu.html, and directoryName becomes Menu.
                    If File.Exists(MenuCDFFullPathName) Then
                        Try
                            menuComponent = New ComponentDefinition(MenuCDFFullPathName)
                        Catch ex As Exception
                            showExtraErrorMessage = False
                            Throw New Exception("Failed to parse bindings file " & MenuCDFFullPathName & ". " & ex.Message)
                        End Try
                    Else
                        Dim pageName As String = Path.GetFileNameWithoutExtension(MenuDestinationFullPathName)
                        Dim friendlyName As String = pageName
                        Dim applicationSubDirectory As String = ExtractDirectoryName(MenuDestinationFullPathName)
                        Dim directoryName As String = Path.GetFileName(Path.GetDirectoryName(applicationSubDirectory))
                        Dim moduleName As String = ComponentNameMenuStart
                        Dim description As String = "(Description)"
                        menuComponent = PanelBuilder.CreateComponent(pageName, friendlyName, applicationSubDirectory, directoryName, moduleName, description)
                    End If

                    If Not CheckSum Is Nothing Then
                        menuComponent.CreateOrUpdateSelfAttribute("CheckSum", CheckSum)
                    End If

                    ' Get rid of menus in old layout that is no longer present in the new layout
                    Dim targetLayoutMenu As MenuProperties = Nothing
                    ' For each new entry, stale compositors under its names are removed first, so
                    ' BindButton sees them as new and writes its defaults. The entry whose
                    ' destination layout matches LayoutFilePath is remembered for BindPageMenu;
                    ' when several match, the last one wins. A failure on one entry is logged and
                    ' the loop continues with the rest.
                    For Each menuProps As MenuProperties In MenuPropertiesList
                        Try
                            If menuProps.IsNew Then
                                UnBindMenu(menuComponent, menuProps.MenuItemName, menuProps.MenuItemHilitedName)
                            End If
                            If BaseClasses.Utils.StringUtils.InvariantUCase(menuProps.DestinationLayoutFullPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(LayoutFilePath)) Then
                                targetLayoutMenu = menuProps
                            End If
                            BindMenu(menuProps, rootElement, menuComponent, menuProps.MenuItemName, menuProps.MenuItemHilitedName)
                        Catch ex As Exception
                            CommonUtils.LogEvent("Failed to create menu " & menuProps.MenuItemName & " for file " & menuProps.DestinationLayoutFullPath & ":", ex.Message, "PredefinedMenuBuilder.Process", ex, EventLogEntryType.Error)
                        End Try
                    Next

                    ' Nothing slots are skipped. For each deleted entry, both the item and the
                    ' highlighted compositor are removed when present.
                    For Each menuProps As MenuProperties In DeletedMenusList
                        If Not menuProps Is Nothing Then
                            If menuComponent.IsCompositorExisting(menuProps.MenuItemName) Then
                                menuComponent.RemoveCompositor(menuProps.MenuItemName, False)
                            End If
                            If menuComponent.IsCompositorExisting(menuProps.MenuItemHilitedName) Then
                                menuComponent.RemoveCompositor(menuProps.MenuItemHilitedName, False)
                            End If
                        End If
                    Next

                    ' Entries are marked as not new before BindPredefinedPages runs. In that
                    ' method, only a changed redirect URL can therefore make a page get rebound.
                    For Each menuProps As MenuProperties In MenuPropertiesList
                        menuProps.IsNew = False
                    Next

                    ' targetLayoutMenu is Nothing when no entry targets LayoutFilePath.
                    ' BindPageMenu then still updates the host layout's menu element but sets no
                    ' HiliteSettings.
                    BindPageMenu(targetLayoutMenu, LayoutFilePath, MenuComponentName)
                    ' Bind this menu in the layout page it belongs
                    BindPredefinedPages(predefinedPages)

                    ' The reserved indexes are rebuilt from the final item names. The first
                    ' Process to run also records this layout as the DefaultMenuLocation option,
                    ' relative to the application folder, unless that option is already set.
                    CleanUsedMenuIndexesMap()
                    Dim menuPath As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    If menuPath Is Nothing OrElse menuPath = "" Then
                        Dim relativeMenuPath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, _MenuDestinationFullPathName)
                        AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", relativeMenuPath, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                    End If

                Catch ex As Exception
                    Dim exMsg As String = ex.Message
                    If showExtraErrorMessage Then
                        exMsg = "Failed to initialize menus. " & exMsg
                    End If
                    Throw New Exception(exMsg)
                Finally
                    ' This block also runs after the read-only early return and after failures.
                    ' With menuComponent still Nothing nothing is saved; otherwise whatever was
                    ' applied so far is written. DeletedMenusList is cleared only when the
                    ' bindings file is actually written, so an unchanged or refused write keeps
                    ' the deletions pending.
                    _IsNew = False
                    ' Save the update
                    If (Not menuComponent Is Nothing) Then
                        If PageUtils.AreFileAndStringIdentical(Me.MenuCDFFullPathName, menuComponent.ToStrXml) = False Then
                            If PageUtils.IsWriteAllowed(Me.MenuCDFFullPathName, False, True, "saved", False) Then
                                menuComponent.PrintToFile(Me.MenuCDFFullPathName)
                                Me.DeletedMenusList.Clear()
                            End If
                        End If
                    End If

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Appends an entry while keeping sign-in and sign-out entries at the end. Only a new entry
        ''' added to a non-empty list gets special placement. If the entry's own URL matches a
        ''' sign-in or sign-out page, it is appended. Any other entry is inserted before a trailing
        ''' sign-in or sign-out entry, or before both when the last two are such entries.
        ''' </summary>
        Friend Sub AddMenu(ByVal menuProps As MenuProperties)
            ' Make sure Sign-In Sign-Out go at the end of the collection
            If menuProps.IsNew Then
                If Me.MenuPropertiesList.Count > 0 Then
                    Dim premadeSignInPage As String = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignInPage(Me.DeviceSize))
                    Dim premadeSignOutPage As String = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignedOutPage(Me.DeviceSize))
                    Dim tryAdd As Boolean = False
                    If premadeSignInPage Is Nothing Then premadeSignInPage = ""
                    If premadeSignOutPage Is Nothing Then premadeSignOutPage = ""
                    ' A URL matches when, after dropping its first three characters and
                    ' upper-casing, it occurs inside the upper-cased sign-in or sign-out page path
                    ' for this builder's device size. For example, ../Security/SignIn.aspx is
                    ' tested as SECURITY/SIGNIN.ASPX. URLs shorter than four characters never
                    ' match.
                    If Not menuProps.RedirectURL Is Nothing AndAlso (menuProps.RedirectURL.Length - 1) >= 3 AndAlso _
                                (premadeSignInPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuProps.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0 OrElse _
                                    premadeSignOutPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(menuProps.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0) Then
                        tryAdd = True
                    End If
                    If Not tryAdd Then
                        Dim bAdd As Boolean = False
                        Dim currentMenu, prevMenu As MenuProperties
                        Dim addIndex As Integer = 0
                        ' Worked case: the list is [Home, Orders, SignIn, SignOut], and the last
                        ' two match. addIndex starts at 3 and drops to 2, so a new Reports entry
                        ' is inserted at 2, giving [Home, Orders, Reports, SignIn, SignOut]. A
                        ' single-entry list checks only that one entry.
                        If Me.MenuPropertiesList.Count > 1 Then
                            currentMenu = DirectCast(Me.MenuPropertiesList(Me.MenuPropertiesList.Count - 1), MenuProperties)
                            prevMenu = DirectCast(Me.MenuPropertiesList(Me.MenuPropertiesList.Count - 2), MenuProperties)
                            If Not currentMenu.RedirectURL Is Nothing AndAlso (currentMenu.RedirectURL.Length - 1) >= 3 AndAlso _
                                (premadeSignInPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(currentMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0 OrElse _
                                    premadeSignOutPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(currentMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0) Then
                                bAdd = True
                                addIndex = Me.MenuPropertiesList.Count - 1
                                If Not prevMenu.RedirectURL Is Nothing AndAlso (prevMenu.RedirectURL.Length - 1) >= 3 AndAlso _
                                    (premadeSignInPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(prevMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0 OrElse _
                                    premadeSignOutPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(prevMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0) Then
                                    addIndex -= 1
                                End If
                            End If
                        Else
                            currentMenu = DirectCast(Me.MenuPropertiesList(Me.MenuPropertiesList.Count - 1), MenuProperties)
                            If Not currentMenu.RedirectURL Is Nothing AndAlso (currentMenu.RedirectURL.Length - 1) >= 3 AndAlso _
                                (premadeSignInPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(currentMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0 OrElse _
                                    premadeSignOutPage.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(currentMenu.RedirectURL.Substring(3)), StringComparison.InvariantCulture) >= 0) Then
                                bAdd = True
                                addIndex = Me.MenuPropertiesList.Count - 1
                            End If
                        End If

                        If bAdd Then
                            Me.MenuPropertiesList.Insert(addIndex, menuProps)
                            Return
                        End If
                    End If
                End If
            End If
            Me.MenuPropertiesList.Add(menuProps)
        End Sub

        Friend Function AddMenu(ByVal menuName As String, ByVal redirectUrl As String) As String
            Return AddMenu(menuName, redirectUrl, False)
        End Function

        ''' <summary>
        ''' Returns the item name of the entry for the URL. Unless duplicates are allowed, an
        ''' existing entry whose URL matches case-insensitively is reused and nothing is added.
        ''' Otherwise a new entry takes the lowest free index, with names such as Menu4MenuItem and
        ''' Menu4MenuItemHilited. It is appended directly, without the sign-in placement of the
        ''' other overload.
        ''' </summary>
        Friend Function AddMenu(ByVal menuName As String, ByVal redirectUrl As String, ByVal allowDuplicateUrls As Boolean) As String
            If Not allowDuplicateUrls Then
                For Each existingMenu As MenuProperties In Me.MenuPropertiesList
                    If BaseClasses.Utils.StringUtils.InvariantUCase(redirectUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(existingMenu.RedirectURL)) Then
                        Return existingMenu.MenuItemName
                    End If
                Next
            End If

            Dim currentMenuIndex As Integer = GetCurrentMenuIndex()
            Dim menuProps As New MenuProperties

            menuProps.MenuText = menuName
            If currentMenuIndex <> 0 Then
                menuProps.MenuItemName = ComponentNameMenuStart & currentMenuIndex.ToString() & ComponentNameMenuItem
                menuProps.MenuItemHilitedName = ComponentNameMenuStart & currentMenuIndex.ToString() & ComponentNameMenuItemHighlighted
            End If
            menuProps.RedirectURL = redirectUrl

            Me.MenuPropertiesList.Add(menuProps)
            Return menuProps.MenuItemName
        End Function

        ''' <summary>
        ''' There is no bounds check here; index must lie between 0 and Count inclusive, as
        ''' ArrayList.Insert requires.
        ''' </summary>
        Friend Sub AddMenuAt(ByVal index As Integer, ByVal menuProps As MenuProperties)
            Me.MenuPropertiesList.Insert(index, menuProps)
        End Sub

        ''' <summary>
        ''' An out-of-range index makes every action except Insert do nothing; Insert then adds the
        ''' blank item at the end.
        ''' </summary>
        Friend Sub Update(ByVal action As Actions, ByVal selectedIndex As Integer)
            If selectedIndex < 0 OrElse selectedIndex >= Me.MenuPropertiesList.Count Then
                If Not action = Actions.Insert Then Return
            End If

            Dim ndx As Integer, ndxTo As Integer
            Dim menuProps As MenuProperties

            ' Moves insert a copy and then remove the original. Down from index 0 in [A, B, C]
            ' inserts A at 2, giving [A, B, A, C], then removes index 0, leaving [B, A, C]. Up and
            ' Top insert the copy before the original, which shifts the original one place right,
            ' hence RemoveAt(ndx + 1). Bottom appends the copy and removes the original at its
            ' unchanged index. None changes nothing.
            Select Case action
                Case Actions.Bottom
                    If Me.MenuPropertiesList.Count > 0 Then
                        menuProps = DirectCast(Me.MenuPropertiesList(selectedIndex), MenuProperties)
                        Me.MenuPropertiesList.Add(menuProps)
                        Me.MenuPropertiesList.RemoveAt(selectedIndex)
                    End If
                ' Delete moves the entry into DeletedMenusList, so the next Process removes its
                ' compositors from the bindings file.
                Case Actions.Delete
                    If Me.MenuPropertiesList.Count > 0 Then
                        Me.DeletedMenusList.Add(Me.MenuPropertiesList(selectedIndex))
                        Me.MenuPropertiesList.RemoveAt(selectedIndex)
                        If Me.MenuPropertiesList.Count > 0 Then
                            Dim newIndex As Integer = selectedIndex
                            If selectedIndex > 0 Then newIndex = selectedIndex - 1
                            menuProps = DirectCast(Me.MenuPropertiesList(newIndex), MenuProperties)
                        End If
                    End If
                Case Actions.Down
                    If Me.MenuPropertiesList.Count > 0 Then
                        ' Can move down
                        If selectedIndex < Me.MenuPropertiesList.Count - 1 Then
                            menuProps = DirectCast(Me.MenuPropertiesList(selectedIndex), MenuProperties)
                            ndxTo = selectedIndex + 2
                            ndx = selectedIndex
                            Me.MenuPropertiesList.Insert(ndxTo, menuProps)
                            Me.MenuPropertiesList.RemoveAt(ndx)
                        End If
                    End If
                ' Insert places a blank entry before the selected one, or at the end when the
                ' index is out of range. An entry without an item name gets one from ExpandMenu
                ' during the next Process.
                Case Actions.Insert
                    menuProps = New MenuProperties
                    If selectedIndex >= 0 AndAlso selectedIndex < Me.MenuPropertiesList.Count Then
                        Dim selectedMenuProps As MenuProperties = DirectCast(Me.MenuPropertiesList(selectedIndex), MenuProperties)
                        Me.MenuPropertiesList.Insert(selectedIndex, menuProps)
                    Else
                        Me.MenuPropertiesList.Add(menuProps)
                    End If
                Case Actions.Top
                    If Me.MenuPropertiesList.Count > 0 Then
                        If selectedIndex > 0 Then
                            menuProps = DirectCast(Me.MenuPropertiesList(selectedIndex), MenuProperties)
                            ndxTo = 0
                            ndx = selectedIndex
                            Me.MenuPropertiesList.Insert(ndxTo, Me.MenuPropertiesList(ndx))
                            Me.MenuPropertiesList.RemoveAt(ndx + 1)
                        End If
                    End If
                Case Actions.Up
                    If Me.MenuPropertiesList.Count > 0 Then
                        ' Can move up
                        If selectedIndex > 0 Then
                            menuProps = DirectCast(Me.MenuPropertiesList(selectedIndex), MenuProperties)
                            ndxTo = selectedIndex - 1
                            ndx = selectedIndex
                            Me.MenuPropertiesList.Insert(ndxTo, Me.MenuPropertiesList(ndx))
                            Me.MenuPropertiesList.RemoveAt(ndx + 1)
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Switches the builder to a new theme. It takes the application's current menu layout for
        ''' the device size, or generates a unique path from the current template when there is
        ''' none, and then picks the template. If the layout exists, the template it references is
        ''' looked up under the new theme's design folder and used when found. Otherwise the new
        ''' theme's standard menu template is used. The menu list is not reloaded; only the theme
        ''' and the stored checksum change.
        ''' </summary>
        Friend Sub UpdateOneMenu(ByVal newTheme As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            Dim menuLayoutFullPath As String = AppWizardUtils.GetCurrentMenuLayoutFullPath(deviceSize, Nothing)

            If Not File.Exists(menuLayoutFullPath) OrElse (menuLayoutFullPath Is Nothing OrElse menuLayoutFullPath.Trim = "") Then
                menuLayoutFullPath = AppWizardUtils.GenerateUniqueMenuLayoutFullPath(MenuTemplate, deviceSize)
            End If

            Me._MenuDestinationFullPathName = menuLayoutFullPath

            If MenuDestinationFullPathName Is Nothing OrElse MenuDestinationFullPathName.Trim = "" OrElse Not File.Exists(Me.MenuDestinationFullPathName) Then
                Me.MenuTemplate = PanelTemplateManager.GetStandardMenuTemplate(newTheme, deviceSize)
            Else
                Dim parser As New FastImlParser
                Dim root As LanrodexRootElement = parser.ParseFile(MenuDestinationFullPathName)
                Dim xmlSerializer As New LanrodexXmlSerializer
                Dim rootElement As XmlElement = DirectCast(xmlSerializer.Visit(root), XmlElement)
                NameSpaceMgr = New XmlNamespaceManager(rootElement.OwnerDocument.NameTable)
                NameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)

                Dim templatePath As String = GetTemplateFileAttribute(rootElement)

                templatePath = SharedUtils.GetDesignThemesPath(newTheme, templatePath)

                If File.Exists(templatePath) Then
                    MenuTemplate = PanelTemplateManager.GetTemplateByFullPath(templatePath)
                Else
                    MenuTemplate = PanelTemplateManager.GetStandardMenuTemplate(newTheme, deviceSize)
                End If
            End If

            Me.Theme = newTheme

            Me.CheckSum = ""
            If File.Exists(Me.MenuCDFFullPathName) Then
                Dim menuCdf As New ComponentDefinition(MenuCDFFullPathName)
                If (menuCdf.IsSelfAttributeExisting("CheckSum")) Then
                    Me.CheckSum = menuCdf.GetSelfAttribute("CheckSum", Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' OverwriteReadonly is reset after the theme switch, so an override set before this call
        ''' does not carry into a later Process.
        ''' </summary>
        Friend Sub Update(ByVal newTheme As String)
            UpdateOneMenu(newTheme, Me.DeviceSize)
            OverwriteReadonly = False
        End Sub

        ''' <summary>
        ''' Re-reads the menu list from the current layout and bindings files, keeping the same
        ''' template but possibly changing the device size. Initialize discards any unsaved edits to
        ''' the list.
        ''' </summary>
        Friend Sub Refresh(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            Initialize(MenuTemplate, MenuDestinationFullPathName, Nothing, "", ApplicationSourcePath, deviceSize)
        End Sub

        ''' <summary>
        ''' Strips the item or highlighted suffix: Menu3MenuItem and Menu3MenuItemHilited both give
        ''' Menu3, which is how InnerInitialize pairs the two buttons. Names without either suffix,
        ''' empty names and Nothing give the string Null, which callers compare case-insensitively.
        ''' </summary>
        Friend Function GetMenuKey(ByVal menuName As String) As String
            If menuName Is Nothing OrElse menuName.Length = 0 OrElse (Not IsMenuItem(menuName) AndAlso Not IsMenuItemHighlighted(menuName)) Then
                Return "Null"
            End If
            Dim menuKey As String = ""
            If IsMenuItem(menuName) Then
                menuKey = menuName.Substring(0, menuName.Length - ComponentNameMenuItem.Length)
            Else
                menuKey = menuName.Substring(0, menuName.Length - ComponentNameMenuItemHighlighted.Length)
            End If
            Return menuKey
        End Function

        ''' <summary>
        ''' Cuts the application path and one separator off the front of a path, by length alone.
        ''' With an application path of C:\App (six characters) the cut starts at 7, so
        ''' C:\App\Menu\TopMenu.html gives Menu\TopMenu.html; a trailing separator on the
        ''' application path is allowed for. The prefix itself is not compared. A path no longer
        ''' than the cut point comes back unchanged, and Nothing gives an empty string.
        ''' </summary>
        Friend Function ExtractDirectoryName(ByVal destinationFullPath As String) As String
            If destinationFullPath Is Nothing Then Return ""
            Dim appPath As String = SharedUtils.GetApplicationPath("", "", "")
            Dim startSubDir As Integer = 0
            If Not (appPath Is Nothing OrElse appPath.Trim = "") Then
                startSubDir = appPath.Length + 1
                If appPath.EndsWith("/") OrElse appPath.EndsWith("\") Then startSubDir -= 1
            End If
            If startSubDir > (destinationFullPath.Length - 1) Then Return destinationFullPath
            Return destinationFullPath.Substring(startSubDir)
        End Function

        Friend Shared Function TruncateMenuIfNeeded(ByVal menuName As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
            ' We expect the menu name to be truncated to 40 characters
            ' On the 41st character if there is no space, we know that we will have a trailing space at the 41st character
            ' If there is a space at the 41st character, then the previous char 40th is not a space
            ' So we don't need to add the trailing space after we add the ...
            Dim MenuWidth As Integer = 40
            ' Only a device size whose enum value is zero gets truncated; any other size returns
            ' the name unchanged.
            If deviceSize <> 0 Then
                Return menuName
            End If
            ' Names of 40 or 41 characters are kept whole. Longer names keep their first 40
            ' characters, or 41 when the character at index 41 is a space, trimmed and followed by
            ' an ellipsis. A 50-character name with a space at index 41 thus becomes its first 41
            ' characters trimmed plus ..., at most 44 characters in all.
            If menuName.Length > MenuWidth AndAlso menuName.Length <> MenuWidth + 1 Then
                If menuName.Substring(MenuWidth + 1, 1) = " " Then
                    MenuWidth += 1
                    menuName = menuName.Substring(0, MenuWidth).Trim + "..."
                Else
                    menuName = menuName.Substring(0, MenuWidth).Trim + "..."
                End If
            End If
            Return menuName
        End Function

        ''' <summary>
        ''' Orders entries by menu text, with sign-in and sign-out entries forced to the end;
        ''' MenuComparer holds the rules.
        ''' </summary>
        Friend Sub Sort()
            Me.MenuPropertiesList.Sort(New MenuComparer)
        End Sub

        ''' <summary>
        ''' Returns a builder for the application's current menu layout of the given device size.
        ''' When that layout is missing, the theme's standard menu template supplies a new unique
        ''' layout path and the template constructor is used; Nothing is returned when the theme has
        ''' no standard menu template. Otherwise the path constructor loads the existing layout,
        ''' with an empty component name and host layout.
        ''' </summary>
        Friend Shared Function CreateMenuBuilder(ByVal theme As String, ByVal appPath As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As PredefinedMenuBuilder
            Dim menuLayoutFullPath As String = AppWizardUtils.GetCurrentMenuLayoutFullPath(deviceSize, Nothing)
            If menuLayoutFullPath Is Nothing OrElse menuLayoutFullPath.Trim = "" OrElse Not File.Exists(menuLayoutFullPath) Then
                Dim standardTemplate As PanelTemplate

                standardTemplate = PanelTemplateManager.GetStandardMenuTemplate(theme, deviceSize)
                If standardTemplate Is Nothing Then
                    Return Nothing
                End If

                menuLayoutFullPath = AppWizardUtils.GenerateUniqueMenuLayoutFullPath(standardTemplate, deviceSize)
                Dim pageRelativePath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(appPath, menuLayoutFullPath)
                Return New PredefinedMenuBuilder(standardTemplate, menuLayoutFullPath, appPath, deviceSize)
            Else
                Return New PredefinedMenuBuilder(menuLayoutFullPath, "", "", deviceSize)
            End If
        End Function

        ''' <summary>
        ''' Parses the number between the Menu prefix and the suffix: Menu12MenuItem and
        ''' Menu12MenuItemHilited both give 12. Names lacking the prefix or either suffix give 0, as
        ''' do non-numeric middles such as the empty one in MenuMenuItem. GetCurrentMenuIndex starts
        ''' at 1, so a reserved 0 never blocks allocation.
        ''' </summary>
        Private Function GetMenuIndex(ByVal menuName As String) As Integer
            If menuName Is Nothing OrElse menuName.Length = 0 _
                    OrElse Not menuName.StartsWith(PredefinedMenuBuilder.ComponentNameMenuStart) _
                    OrElse (Not IsMenuItem(menuName) AndAlso Not IsMenuItemHighlighted(menuName)) Then Return 0
            Dim menuIndexStr As String = ""
            If IsMenuItem(menuName) Then
                menuIndexStr = menuName.Substring(PredefinedMenuBuilder.ComponentNameMenuStart.Length, menuName.IndexOf(PredefinedMenuBuilder.ComponentNameMenuItem, StringComparison.InvariantCulture) - PredefinedMenuBuilder.ComponentNameMenuStart.Length)
            Else
                menuIndexStr = menuName.Substring(PredefinedMenuBuilder.ComponentNameMenuStart.Length, menuName.IndexOf(PredefinedMenuBuilder.ComponentNameMenuItemHighlighted, StringComparison.InvariantCulture) - PredefinedMenuBuilder.ComponentNameMenuStart.Length)
            End If

            Dim menuIndex As Integer = 0
            Try
                menuIndex = Integer.Parse(menuIndexStr)
            Catch ex As Exception
                menuIndex = 0
            End Try
            Return menuIndex
        End Function

        ''' <summary>
        ''' Case-sensitive suffix test. The highlighted suffix is excluded explicitly, so every
        ''' button name counts as an item, a highlighted item, or neither, never both.
        ''' </summary>
        Private Function IsMenuItem(ByVal menuName As String) As Boolean
            If menuName Is Nothing Then Return False
            If menuName.EndsWith(PredefinedMenuBuilder.ComponentNameMenuItemHighlighted) Then Return False
            If menuName.EndsWith(PredefinedMenuBuilder.ComponentNameMenuItem) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' True for any name ending in MenuItemHilited, case-sensitively; GetMenuKey and
        ''' GetMenuIndex rely on this test and IsMenuItem being exclusive.
        ''' </summary>
        Private Function IsMenuItemHighlighted(ByVal menuName As String) As Boolean
            If menuName Is Nothing Then Return False
            If menuName.EndsWith(PredefinedMenuBuilder.ComponentNameMenuItemHighlighted) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Removes one menu's item and highlighted compositors from the bindings file on disk. The
        ''' file is saved when its content changed and writing is allowed. Any failure is reported
        ''' only as Failed to delete menu component with the item name, and the original message is
        ''' not carried.
        ''' </summary>
        Friend Sub UnBindMenu(ByVal menuName As String, ByVal menuNameHighlighted As String)
            Try
                If OverwriteReadonly = False AndAlso IsReadonly Then Return
                OverwriteReadonly = False

                Dim menuComponent As New ComponentDefinition(MenuCDFFullPathName)
                If menuComponent.IsCompositorExisting(menuName) Then
                    menuComponent.RemoveCompositor(menuName, False)
                End If
                If menuComponent.IsCompositorExisting(menuNameHighlighted) Then
                    menuComponent.RemoveCompositor(menuNameHighlighted, False)
                End If

                ' Save the update
                If PageUtils.AreFileAndStringIdentical(Me.MenuCDFFullPathName, menuComponent.ToStrXml) = False Then
                    If PageUtils.IsWriteAllowed(Me.MenuCDFFullPathName, False, True, "saved", False) Then
                        menuComponent.PrintToFile(Me.MenuCDFFullPathName)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Failed to delete menu component " & menuName)
            End Try
        End Sub

        ''' <summary>
        ''' Same removal against a bindings definition already held in memory. Nothing is saved
        ''' here; Process writes the file afterwards.
        ''' </summary>
        Private Sub UnBindMenu(ByVal menuComponent As ComponentDefinition, ByVal menuName As String, ByVal menuNameHighlighted As String)
            If menuComponent.IsCompositorExisting(menuName) Then
                menuComponent.RemoveCompositor(menuName, False)
            End If
            If menuComponent.IsCompositorExisting(menuNameHighlighted) Then
                menuComponent.RemoveCompositor(menuNameHighlighted, False)
            End If
        End Sub

        ''' <summary>
        ''' Binds both buttons of one entry in the bindings file. The plain button gets the entry's
        ''' text and URL, and the highlighted button gets its highlighted text and URL. Buttons
        ''' redirect by default; the sign-out case below changes the action and consumer settings
        ''' for both.
        ''' </summary>
        Private Sub BindMenu(ByVal menuProps As MenuProperties, ByVal menuRoot As XmlElement, ByVal menuComponent As ComponentDefinition, ByVal menuName As String, ByVal menuNameHighlighted As String)
            Dim menuAction As String = "Redirect"
            Dim redirectUrlType As String = ""
            Dim logOutButtonPassThroughUrl As String = ""
            Dim logOutConsumerType As String = ""

            ' An entry whose upper-cased URL contains the large-device signed-out page turns both
            ' buttons into LogOut buttons with page-type consumers, and the URL is also passed to
            ' AddUrlParam with usnh set to n. URLs shorter than three characters are never
            ' checked.
            If Not (menuProps.RedirectURL Is Nothing) AndAlso (menuProps.RedirectURL.Length - 1) >= 2 Then
                Dim pageName As String = ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Large)
                If Not pageName Is Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(menuProps.RedirectURL).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(pageName), StringComparison.InvariantCulture) >= 0 Then
                    menuAction = "LogOut"
                    redirectUrlType = "page"
                    logOutButtonPassThroughUrl = "page"
                    logOutConsumerType = "page"
                    BaseClasses.Utils.NetUtils.AddUrlParam(menuProps.RedirectURL, "usnh", "n")
                End If
            End If

            ' Get the newly created button compositor in the TabbedPanel
            BindButton(menuRoot, redirectUrlType, logOutConsumerType, "", menuName, False.ToString(), menuAction, logOutButtonPassThroughUrl, menuProps.RedirectURL, "", "", "", menuProps.MenuText, "", MenuTemplate.FilePath, False, True, menuComponent)

            ' The highlighted button is bound with visible set to False, so a newly created
            ' compositor for it gets Visible=False while the plain button stays visible. Both
            ' buttons resolve their layout paths against the template file.
            BindButton(menuRoot, redirectUrlType, logOutConsumerType, "", menuNameHighlighted, False.ToString(), menuAction, logOutButtonPassThroughUrl, menuProps.MenuHighlightedRedirectURL, "", "", "", menuProps.MenuHighlightedText, "", MenuTemplate.FilePath, False, False, menuComponent)
        End Sub

        Private Sub BindPredefinedPages(ByVal predefinedPages() As PreDefinedPageProperties)
            ' Menu width or height has changed. Need to update all pages where this menu is employed
            If predefinedPages Is Nothing Then Return

            ' Entries are indexed by upper-cased redirect URL; when two share a URL, the first one
            ' wins. Each predefined page whose URL matches an entry that is new or has a changed
            ' URL gets this menu bound into its destination layout under ComponentNameMenu.
            Dim allMenuProps As New Hashtable(100)
            For Each menuProp As MenuProperties In Me.MenuPropertiesList
                If Not allMenuProps.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(menuProp.RedirectURL)) Then
                    allMenuProps.Add(BaseClasses.Utils.StringUtils.InvariantUCase(menuProp.RedirectURL), menuProp)
                End If
            Next
            Dim menuProp1 As MenuProperties
            For Each predefinedPage As PreDefinedPageProperties In predefinedPages
                If allMenuProps.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(predefinedPage.RedirectURL)) Then
                    menuProp1 = CType(allMenuProps(BaseClasses.Utils.StringUtils.InvariantUCase(predefinedPage.RedirectURL)), MenuProperties)
                    If menuProp1.IsNew OrElse menuProp1.RedirectURLChanged Then
                        BindPageMenu(menuProp1, predefinedPage.DestinationLaoutPageFullPath, ComponentNameMenu)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Points a host layout's menu element at this menu. It needs the host layout file, its
        ''' bindings file beside it, and a GEN MENU element named menuComponentName directly under
        ''' the root; otherwise nothing changes. It then ensures a Menu compositor exists, sets the
        ''' element's FILE attribute and the compositor's Layout attribute to the menu layout's
        ''' path, and saves each file only when its content changed and writing is allowed.
        ''' </summary>
        Private Sub BindPageMenu(ByVal menuProps As MenuProperties, ByVal layoutFilePath As String, ByVal menuComponentName As String)
            ' Check whether this menu is present in the target layout
            If layoutFilePath Is Nothing Then Return
            If menuComponentName Is Nothing Then Return

            ' Exceptions in this block are caught and ignored, so Process continues even when a
            ' host page cannot be updated, and any writes already made stay in place.
            Try
                If File.Exists(layoutFilePath) Then

                    Dim parser As New FastImlParser
                    Dim root As LanrodexRootElement = parser.ParseFile(layoutFilePath)
                    Dim xmlser As New LanrodexXmlSerializer
                    Dim rootElement As XmlElement = DirectCast(xmlser.Visit(root), XmlElement)
                    NameSpaceMgr = New XmlNamespaceManager(rootElement.OwnerDocument.NameTable)
                    NameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)

                    ' Get the component array corresponding to this menu
                    Dim componentArrayPathName As String = Path.GetDirectoryName(layoutFilePath) & "\" & Path.GetFileNameWithoutExtension(layoutFilePath) & ".xml"
                    ' The host's bindings file sits beside it with the same base name and an .xml
                    ' extension, the same rule MenuCDFFullPathName applies to the menu itself.
                    If File.Exists(componentArrayPathName) Then
                        ' Find the menu component associated with this menu: MenuMenuItemName
                        Dim menu As XmlElement = FindElement(rootElement, ComponentNameMenuStart, menuComponentName)
                        If Not menu Is Nothing Then
                            ' At the parsing time!
                            Dim menuCdf As New ComponentDefinition(componentArrayPathName)
                            PanelBinder.CreateCompositor(menuComponentName, ComponentNameMenuStart, menuCdf)
                            ' ..\ is put in front of the menu layout's path relative to the
                            ' application folder. If that relative path is Menu\TopMenu.html, the
                            ' value is ..\Menu\TopMenu.html, written into the page as
                            ' ../Menu/TopMenu.html. The host layout is rewritten only when its
                            ' FILE attribute differs from that value.
                            Dim pageRelativePath As String = "..\" & BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, MenuDestinationFullPathName)
                            Dim fileAttributeVal As String = menu.GetAttribute("GEN:FILE")
                            If fileAttributeVal Is Nothing OrElse Not fileAttributeVal.Equals(pageRelativePath.Replace("\", "/")) Then
                                Dim doc As String
                                menu.SetAttribute("GEN:FILE", pageRelativePath.Replace("\", "/"))
                                doc = xmlser.GetImlDocument(rootElement)
                                If PageUtils.AreFileAndStringIdentical(layoutFilePath, doc) = False Then
                                    If PageUtils.IsWriteAllowed(layoutFilePath, False, True, "saved", False) Then
                                        SharedUtils.WriteTextFile(layoutFilePath, doc, False, True, "UTF8")
                                    End If
                                End If
                            End If

                            ' The compositor's Layout attribute keeps backslashes, while the
                            ' page's FILE attribute uses forward slashes. HiliteSettings is
                            ' written under ComponentNameMenu with the item name of the entry that
                            ' targets this host.
                            PanelBinder.CreateOrUpdateCompositorAttribute(menuComponentName, "Layout", pageRelativePath.Replace("/", "\"), menuCdf)
                            If Not menuProps Is Nothing Then
                                PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(Me.ComponentNameMenu, "HiliteSettings", menuProps.MenuItemName, menuCdf)
                            End If

                            If PageUtils.AreFileAndStringIdentical(componentArrayPathName, menuCdf.ToStrXml) = False Then
                                If PageUtils.IsWriteAllowed(componentArrayPathName, False, True, "saved", False) Then
                                    menuCdf.PrintToFile(componentArrayPathName)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Reads an attribute by its qualified name, with the GEN prefix and the name upper-cased,
        ''' so Text is looked up as GEN:TEXT; XmlElement.GetAttribute returns an empty string when
        ''' the attribute is absent.
        ''' </summary>
        Private Function GetElementAttribute(ByVal element As XmlElement, ByVal attributeName As String) As String
            Dim fullAttributeName As String = "GEN:" + attributeName.ToUpper(CultureInfo.InvariantCulture)
            Return element.GetAttribute(fullAttributeName)
        End Function

        ' Find the page component associated with this menu: MenuMenuItemName
        Private Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String) As XmlElement
            ' Searches direct children only (./), with the element type upper-cased and the name
            ' compared exactly: type Button with name Menu1MenuItem gives
            ' ./GEN:BUTTON[@GEN:NAME='Menu1MenuItem']. A blank name matches the first child of
            ' that type. The name is placed inside single quotes as is, so it must not contain
            ' one, and NameSpaceMgr must already map the GEN prefix.
            Dim xpath As String = "./" + ImlNameSpace + ":" + type.ToUpper(CultureInfo.InvariantCulture)
            If Not (name Is Nothing OrElse name.Trim = "") Then
                xpath = xpath + "[@" + ImlNameSpace + ":NAME='" + name + "']"
            End If
            Return CType(parent.SelectSingleNode(xpath, NameSpaceMgr), XmlElement)
        End Function

        ''' <summary>
        ''' Same child-only lookup with an upper-cased type as FindElement, but with no name filter;
        ''' it returns every match.
        ''' </summary>
        Private Function GetElementsByTagName(ByVal parent As XmlElement, ByVal name As String) As XmlNodeList
            Dim xpath As String = "./" + ImlNameSpace + ":" + name.ToUpper(CultureInfo.InvariantCulture)
            Return parent.SelectNodes(xpath, NameSpaceMgr)
        End Function

        Private Sub ExpandMenu(ByVal parentNode As XmlElement)
            ' Convert the ForEach from 4X down to n x
            Dim menuTabsElement As XmlElement = FindElement(parentNode, PredefinedMenuBuilder.ComponentTypeForEach, PredefinedMenuBuilder.ComponentNameMenuForEach)

            ' Each entry without an item name first gets the lowest free index; when 1 to 4 are
            ' taken it becomes Menu5MenuItem and Menu5MenuItemHilited. Both name lists are built
            ' in list order and passed to PanelBuilder.SplitForEach, keyed by the MenuItem and
            ' MenuItemHilited suffixes.
            Dim usedMenuItem As New ArrayList(PredefinedMenuBuilder.MaxMenus)
            Dim usedHighlightedMenuItem As New ArrayList(PredefinedMenuBuilder.MaxMenus)
            Dim menuIndex As Integer
            ' Initialize the menu index map based on the existing menus
            For Each menuProp As MenuProperties In Me.MenuPropertiesList
                If menuProp.MenuItemName Is Nothing OrElse menuProp.MenuItemName.Trim = "" Then
                    menuIndex = GetCurrentMenuIndex()
                    menuProp.MenuItemName = PredefinedMenuBuilder.ComponentNameMenuStart & menuIndex.ToString() & PredefinedMenuBuilder.ComponentNameMenuItem
                    menuProp.MenuItemHilitedName = PredefinedMenuBuilder.ComponentNameMenuStart & menuIndex.ToString() & PredefinedMenuBuilder.ComponentNameMenuItemHighlighted
                End If
                usedMenuItem.Add(menuProp.MenuItemName)
                usedHighlightedMenuItem.Add(menuProp.MenuItemHilitedName)
            Next

            Dim indexMap As New Hashtable(PredefinedMenuBuilder.MaxMenus)
            indexMap.Add(PredefinedMenuBuilder.ComponentNameMenuItem, usedMenuItem)
            indexMap.Add(PredefinedMenuBuilder.ComponentNameMenuItemHighlighted, usedHighlightedMenuItem)

            PanelBuilder.SplitForEach(menuTabsElement, indexMap, Nothing)
        End Sub

        ''' <summary>
        ''' When a Template element sits directly under the root and has no GEN:FILE attribute, a
        ''' FILE attribute is set on it. The value is the template file's path relative to the
        ''' current theme's design folder, written with forward slashes. An element that already has
        ''' GEN:FILE is left alone.
        ''' </summary>
        Private Sub UpdateTemplateTag(ByVal parentNode As XmlElement)
            Dim templateNode As XmlElement = FindElement(parentNode, "Template", "")
            If Not (templateNode Is Nothing) Then
                Dim themeDirectory As String = SharedUtils.GetDesignThemesPath(Me.Theme, "")
                Dim sourceFullPath As String = Me.MenuTemplate.FilePath
                Dim templatePath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(themeDirectory, sourceFullPath)
                If templateNode.HasAttribute("GEN:FILE") = False Then
                    templateNode.SetAttribute("FILE", templatePath.Replace("\", "/"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the GEN:FILE value of the root's Template child, or an empty string when either
        ''' the element or the attribute is absent; UpdateOneMenu resolves that value against the
        ''' new theme's design folder.
        ''' </summary>
        Private Function GetTemplateFileAttribute(ByVal parentNode As XmlElement) As String
            Dim templateNode As XmlElement = FindElement(parentNode, "Template", "")
            If Not (templateNode Is Nothing) Then
                Dim attr As XmlAttribute = templateNode.Attributes("GEN:FILE")
                If attr Is Nothing Then Return ""
                Return attr.Value
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Makes the reserved indexes match the current item names exactly, releasing indexes freed
        ''' by deletions. An entry whose name has no parsable index reserves 0, which has no effect
        ''' on allocation.
        ''' </summary>
        Private Sub CleanUsedMenuIndexesMap()
            UsedMenuIndexesMap.Clear()
            Dim menuIndex As Integer
            For Each menuProp As MenuProperties In Me.MenuPropertiesList
                menuIndex = GetMenuIndex(menuProp.MenuItemName)
                AddToUsedMenuIndexesMap(menuIndex)
            Next
        End Sub

        ''' <summary>
        ''' Returns the lowest positive index not yet reserved and reserves it at once, so
        ''' successive calls never repeat. With 1, 2 and 4 reserved, the calls yield 3, then 5, then
        ''' 6. The search is linear from 1 on every call.
        ''' </summary>
        Private Function GetCurrentMenuIndex() As Integer
            Dim i As Integer = 1
            While i <= Integer.MaxValue
                If (Not UsedMenuIndexesMap.ContainsKey(i)) Then
                    AddToUsedMenuIndexesMap(i)
                    Return i
                End If
                i += 1
            End While
            Return 0
        End Function

        Private Sub AddToUsedMenuIndexesMap(ByVal menuIndex As Integer)
            If (Not UsedMenuIndexesMap.ContainsKey(menuIndex)) Then UsedMenuIndexesMap.Add(menuIndex, "")
        End Sub

        ''' <summary>
        ''' Creates or updates the bindings-file compositor for one menu button, based on how the
        ''' button appears in the menu layout. A Button element is looked up first, then an
        ''' ImageButton element; with neither present nothing is done. The image URL (image buttons)
        ''' or the text (buttons), plus the redirect URL, are written on every call when non-blank.
        ''' Validation, command, consumers, redirect argument, tool tip and visibility are written
        ''' only when the compositor did not exist before, so earlier edits to those survive
        ''' rebinding.
        ''' </summary>
        Private Sub BindButton(ByVal parent As System.Xml.XmlElement, ByVal consumerName As String, ByVal consumerType As String, ByVal commonAncestorName As String, ByVal buttonName As String, ByVal causesValidation As String, ByVal commandName As String, ByVal consumers As String, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal imageUrl As String, ByVal toolTip As String, ByVal text As String, ByVal cssClass As String, ByVal containerFilePath As String, ByVal createEvents As Boolean, ByVal visible As Boolean, ByVal component As ComponentDefinition)
            Dim buttonType As String = "Button"
            Dim button As XmlElement = Me.FindElement(parent, "Button", buttonName)

            If button Is Nothing Then ' Old button or UPLevel button
                buttonType = "ImageButton"
                button = Me.FindElement(parent, "ImageButton", buttonName)
                If Not button Is Nothing Then
                    ' Old button - it could come from an old layout gal layout
                    If imageUrl Is Nothing OrElse imageUrl.Trim = "" Then
                        ' When the caller supplies no image URL, it is taken from the element's
                        ' GEN:IMAGEURL attribute, and that attribute is removed from the in-memory
                        ' element.
                        Dim imageUrlAttr As XmlAttribute = button.Attributes("GEN:" & BaseClasses.Utils.StringUtils.InvariantUCase("ImageURL"))
                        If Not imageUrlAttr Is Nothing Then
                            imageUrl = imageUrlAttr.InnerText
                            button.RemoveAttribute("GEN:" & BaseClasses.Utils.StringUtils.InvariantUCase("ImageURL"))
                        End If
                    End If
                End If
            End If
            If Not button Is Nothing Then
                Dim compoenntExists As Boolean = False
                compoenntExists = PanelBinder.CompositorExists(buttonName, component)
                If buttonType = "ImageButton" Then

                    PanelBinder.CreateCompositor(buttonName, "ImageButton", component)
                    If Not imageUrl Is Nothing AndAlso Not imageUrl.Trim = "" Then
                        PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "ImageURL", imageUrl, component)
                    End If

                    If Not redirectURL Is Nothing AndAlso Not redirectURL.Trim = "" Then
                        PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "RedirectURL", redirectURL, component)
                    End If
                    If Not compoenntExists Then
                        If Not causesValidation Is Nothing AndAlso Not causesValidation.Trim = "" Then
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "CausesValidation", causesValidation, component)
                        End If

                        If Not commandName Is Nothing AndAlso Not commandName.Trim = "" Then
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "CommandName", commandName, component)

                            If createEvents Then
                                PanelBinder.BindEvents(buttonName, "ImageButton", consumerName, consumerType, False, component)
                            End If
                        End If

                        If Not consumers Is Nothing AndAlso Not consumers.Trim = "" Then
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "Consumers", consumers, component)
                        End If

                        ' Not used at all...
                        If Not redirectArgument Is Nothing AndAlso Not redirectArgument.Trim = "" Then
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "RedirectArgument", redirectArgument, component)
                        End If

                        If Not toolTip Is Nothing AndAlso Not toolTip.Trim = "" Then
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "ToolTip", toolTip, component)
                        End If

                        If Not visible Then
                            ' IDE -> Cannot distinguish between DNA/DRT compositor and others. Defer everything to procedural input/output code for now.
                            PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "Visible", Boolean.FalseString, component)
                        End If
                    End If
                ElseIf buttonType = "Button" Then
                    ' A plain Button names its own layout through a FILE attribute in the GEN
                    ' namespace. That path is resolved once against the template file
                    ' (containerFilePath) as the source, and once against the application path for
                    ' Shared as the destination. Nothing is bound unless the source exists. A
                    ' missing destination copy is created from the source and flagged, so it can
                    ' be rewritten further down.
                    Dim menuItemLayoutPath As String = button.GetAttribute("FILE", LanrodexXmlSerializer.NameSpaceUri)
                    If Not (menuItemLayoutPath Is Nothing OrElse menuItemLayoutPath.Trim = "") Then
                        '.aspx file on disk where the button can be found
                        Dim menuLayoutSourceFullPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(containerFilePath, menuItemLayoutPath)
                        Dim menuLayoutDestFullPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), menuItemLayoutPath)

                        If File.Exists(menuLayoutSourceFullPath) Then
                            Dim sharedLayoutFileExists As Boolean = File.Exists(menuLayoutDestFullPath)
                            Dim sharedLayoutCreated As Boolean = False

                            If Not sharedLayoutFileExists Then
                                Dim LayoutContent As String = CommonUtils.ReadTextFile(menuLayoutSourceFullPath)
                                ' Make a copy of the .aspx file in the shared subdirectory
                                SharedUtils.WriteTextFile(menuLayoutDestFullPath, LayoutContent, False, True, "UTF8")
                                sharedLayoutCreated = True
                            End If

                            ' New button , old button with file attribute 
                            ' Create compositor
                            PanelBinder.CreateCompositor(buttonName, "Button", component)
                            ' Passthrough names for a plain Button carry the Button- prefix, for
                            ' example Button-Text and Button-RedirectURL, which is what
                            ' InnerInitialize reads back. Visible is the one attribute written
                            ' without the prefix. The Layout attribute stores the button's layout
                            ' path with backslashes.
                            PanelBinder.CreateOrUpdateCompositorAttribute(buttonName, "Layout", menuItemLayoutPath.Replace("/", "\"), component)

                            ' If compositor exists, preserve user customizations, else add the properties from G4X 
                            ' Set with default values each time
                            If Not text Is Nothing AndAlso Not text.Trim = "" Then
                                PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "Text"), text, component)
                            End If

                            If Not redirectURL Is Nothing AndAlso Not redirectURL.Trim = "" Then
                                PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "RedirectURL"), redirectURL, component)
                            End If

                            If Not compoenntExists Then
                                If Not causesValidation Is Nothing AndAlso Not causesValidation.Trim = "" Then
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "CausesValidation"), causesValidation, component)
                                End If

                                If Not commandName Is Nothing AndAlso Not commandName.Trim = "" Then
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "CommandName"), commandName, component)

                                    If createEvents Then
                                        PanelBinder.BindEvents(buttonName, "Button", consumerName, consumerType, False, component)
                                    End If
                                End If

                                If Not consumers Is Nothing AndAlso Not consumers.Trim = "" Then
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "Consumers"), consumers, component)
                                End If

                                ' Not used at all...
                                If Not redirectArgument Is Nothing AndAlso Not redirectArgument.Trim = "" Then
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "RedirectArgument"), redirectArgument, component)
                                End If

                                If Not toolTip Is Nothing AndAlso Not toolTip.Trim = "" Then
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, String.Format("{0}-{1}", "Button", "ToolTip"), toolTip, component)
                                End If

                                If Not visible Then
                                    ' IDE -> Cannot distinguish between DNA/DRT compositor and others. Defer everything to procedural input/output code for now.
                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(buttonName, "Visible", Boolean.FalseString, component)
                                End If
                            End If

                            ' Create the component array needed to populate the button. This component array based on the .aspx content
                            Dim baseName As String = Path.GetFileNameWithoutExtension(menuLayoutSourceFullPath)
                            Dim pageName As String = baseName
                            Dim applicationSubDirectory As String = ExtractDirectoryName(menuLayoutDestFullPath)
                            Dim directoryName As String = Path.GetFileName(Path.GetDirectoryName(applicationSubDirectory))
                            Dim moduleName As String = "Button"
                            Dim description As String = "(Description)"

                            ' The button layout's own bindings file is created only once. It gets
                            ' a LinkButton compositor named Button, whose CssClass comes from the
                            ' caller or, failing that, from the shared layout's LinkButton
                            ' element, which then loses that attribute. The shared layout is
                            ' rewritten only when this call created the copy, so an existing
                            ' shared layout is not modified here.
                            Dim cdfPath As String = SharedUtils.GetApplicationPath(directoryName, baseName + ".xml", "")

                            If Not File.Exists(cdfPath) Then
                                ' Create it
                                Dim buttonCdf As ComponentDefinition = PanelBuilder.CreateComponent(baseName, pageName, applicationSubDirectory, directoryName, moduleName, description)
                                PanelBinder.CreateCompositor("Button", "LinkButton", buttonCdf)

                                Dim rootButton As LanrodexRootElement
                                Dim parserButton As FastImlParser
                                Dim xmlserButton As New LanrodexXmlSerializer
                                parserButton = New FastImlParser
                                rootButton = parserButton.ParseFile(menuLayoutDestFullPath)
                                xmlserButton = New LanrodexXmlSerializer
                                Dim rootElementButton As XmlElement = DirectCast(xmlserButton.Visit(rootButton), XmlElement)

                                Dim buttonElementSharedFile As XmlElement = FindElement(rootElementButton, "LinkButton", "Button")
                                If Not buttonElementSharedFile Is Nothing Then
                                    If cssClass Is Nothing OrElse cssClass.Trim = "" Then
                                        Dim cssClassAttr As XmlAttribute = buttonElementSharedFile.Attributes("GEN:" & BaseClasses.Utils.StringUtils.InvariantUCase("CssClass"))
                                        If Not cssClassAttr Is Nothing Then
                                            cssClass = cssClassAttr.InnerText
                                            buttonElementSharedFile.RemoveAttribute("GEN:" & BaseClasses.Utils.StringUtils.InvariantUCase("CssClass"))
                                        End If
                                    End If

                                    PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("Button", "CssClass", cssClass, buttonCdf)
                                End If

                                buttonCdf.PrintToFile(cdfPath)

                                If sharedLayoutCreated Then
                                    Dim LayoutContent As String = xmlserButton.GetImlDocument(rootElementButton)
                                    ' SaveButton the IML content
                                    If Not PageUtils.AreFileAndStringIdentical(menuLayoutDestFullPath, LayoutContent) Then
                                        If PageUtils.IsWriteAllowed(menuLayoutDestFullPath, False, True, "saved", False) Then
                                            SharedUtils.WriteTextFile(menuLayoutDestFullPath, LayoutContent, False, True, "UTF8")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recursively tries names until one is neither a key in usedComponentNames (upper-cased)
        ''' nor equal, case-insensitively, to the target file's base name. The first candidate is
        ''' the given name, then ComponentNameMenu followed by 1, 2 and so on. With MENU and MENU1
        ''' already used, the calls go Menu, then Menu1, and return Menu2.
        ''' </summary>
        Private Function GetUniqueMenuName(ByVal index As Integer, ByVal name As String, ByVal usedComponentNames As Hashtable, Optional ByVal targetFilePath As String = "") As String
            Dim retVal As String = name

            If usedComponentNames.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(name)) Or BaseClasses.Utils.StringUtils.InvariantUCase(name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Path.GetFileNameWithoutExtension(targetFilePath))) Then
                retVal = GetUniqueMenuName(index + 1, Me.ComponentNameMenu & index, usedComponentNames, targetFilePath)
            End If
            Return retVal
        End Function

        ' This needs to be a shared function or else this varable gets nulled out for some 
        ' strange reason, when we use this in subclasses.
        Shared Private _IsNew As Boolean = True

        ''' <summary>
        ''' Orders entries by upper-cased menu text. Entries whose URL points at a sign-in page sort
        ''' as the ZZ...Y sentinel and sign-out entries as ZZ...Z, so both come after ordinary text,
        ''' with sign-in before sign-out. Sign-in and sign-out pages for both large and small
        ''' devices are captured once, when the comparer is built.
        ''' </summary>
        Class MenuComparer
            Implements IComparer
            Private signInURL As String = ""
            Private signOutURL As String = ""
            Private mobileSignInURL As String = ""
            Private mobileSignOutURL As String = ""

            Friend Sub New()
                signInURL = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large))
                signOutURL = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Large))
                If signInURL Is Nothing Then signInURL = ""
                If signOutURL Is Nothing Then signOutURL = ""

                mobileSignInURL = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Small))
                mobileSignOutURL = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Small))
                If mobileSignInURL Is Nothing Then mobileSignInURL = ""
                If mobileSignOutURL Is Nothing Then mobileSignOutURL = ""
            End Sub

            Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim propx As MenuProperties = DirectCast(x, MenuProperties)
                Dim propy As MenuProperties = DirectCast(y, MenuProperties)
                Dim propxUpper As String = BaseClasses.Utils.StringUtils.InvariantUCase(propx.MenuText)
                Dim propyUpper As String = BaseClasses.Utils.StringUtils.InvariantUCase(propy.MenuText)

                Dim signIn As String = "ZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZY"
                Dim signOut As String = "ZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZ"

                Dim retValue As Integer = 0
                ' A URL is checked by dropping its first two characters, upper-casing the rest,
                ' and looking for it inside each page path in turn. URLs shorter than three
                ' characters keep their menu text. The final String.Compare uses the current
                ' culture.
                If Not (propx.RedirectURL Is Nothing) AndAlso (propx.RedirectURL.Length - 1) >= 2 Then
                    If Me.signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propx.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propxUpper = signIn
                    ElseIf Me.signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propx.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propxUpper = signOut
                    ElseIf Me.mobileSignInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propx.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propxUpper = signIn
                    ElseIf Me.mobileSignOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propx.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propxUpper = signOut
                    End If
                End If
                If Not (propy.RedirectURL Is Nothing) AndAlso (propy.RedirectURL.Length - 1) >= 2 Then
                    If Me.signInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propy.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propyUpper = signIn
                    ElseIf Me.signOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propy.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propyUpper = signOut
                    ElseIf Me.mobileSignInURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propy.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propyUpper = signIn
                    ElseIf Me.mobileSignOutURL.IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(propy.RedirectURL.Substring(2)), StringComparison.InvariantCulture) >= 0 Then
                        propyUpper = signOut
                    End If
                End If
                retValue = System.String.Compare(propxUpper, propyUpper)
                Return retValue
            End Function
        End Class    'MenuComparer

        ''' <summary>
        ''' Edits that Update(action, index) applies to MenuPropertiesList; None matches no case
        ''' there and leaves the list unchanged.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum Actions
            None
            Top
            Bottom
            Up
            Down
            Delete
            Insert
        End Enum

        ' Utility function
        Friend Shared Sub AddMenuElements(ByVal pageDef As PageDefinition, ByRef multiLevelMenuObj As MenuElements, ByRef redirectUrl As String, ByVal tableName As String, Optional ByVal showTablePageUrl As String = "")
            ' Adds one page's menu entries to a multi-level menu object. For each entry present in
            ' the menu, it walks the parent folders from level 1 down, reusing a folder already in
            ' the menu or adding it. Then, for large-device pages only, it adds the page itself
            ' under the deepest folder, unless an element with the page's URL already exists.
            ' Nothing happens when pageDef, multiLevelMenuObj or the page's menu list is Nothing.
            Dim currentMenuItem As MenuInfo
            Dim currentRedirectUrlForAnyNodeParent As String = Nothing

            If Not (pageDef Is Nothing) Then
                If (multiLevelMenuObj Is Nothing) Then Return
                If (pageDef.Menus Is Nothing) Then Return

                ' A URL of the form ../X becomes ~/X by keeping everything from the slash onward,
                ' so ../Orders/ShowOrders.aspx yields ~/Orders/ShowOrders.aspx. Any other URL
                ' leaves the value Nothing, and that Nothing is then used both for the URL lookup
                ' and for the added element.
                If redirectUrl.StartsWith("../") Then
                    currentRedirectUrlForAnyNodeParent = "~" & redirectUrl.Substring(2)
                End If

                Dim menuItem As XmlElement = Nothing
                Dim ParentMenuItem As XmlElement = Nothing
                Dim deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large

                For Each currentMenuItem In pageDef.Menus
                    If BaseClasses.Utils.StringUtils.InvariantUCase(pageDef.Self.DeviceSize).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Small")) Then
                        deviceSize = Cdf.Constants.DeviceSizeEnum.Small
                    End If

                    ' 1 Add Menu
                    If currentMenuItem.IsPresentInMenu Then
                        ' pos runs from 1 to Level - 1, and each pass uses the parent node at that
                        ' level. Parents must contain a node for every such level, because pos
                        ' advances only when one is found. menuItem carries the folder found or
                        ' added at the previous level, so deeper folders are added under it.
                        Dim pos As Integer = 1
                        While (pos < currentMenuItem.Level)
                            Dim currentMenuNode As MenuNode
                            For Each currentMenuNode In currentMenuItem.Parents
                                If currentMenuNode.NodeLevel = pos Then
                                    ' these are always white so safety fall back is that we continue reusing the white menus if any black menus is requested
                                    ' REASON OF CHANGE: In mobile mode, all mobile menu folders have the same title so  FindElementByTitleAndImageUrl matches the current mobile folder for all
                                    ' other folters. if you have a menu address with 3 pages as follows, All Companies / Design Customer / North America  and All Companies was the first folder to be added
                                    ' when compoleting this page add product page, on Add Customer, its parent folder will also be All Companies, and when you select it from menu, you read
                                    ' redirected to the currently visible All Companies instead of selecting it from All Companies menu which is not visible in mobile PC
                                    If (AppInfoSettings.Current.GetAppType = SharedUtils.ApplicationProjectType.WebSite) AndAlso (currentMenuNode.NodeLevel = 1) Then
                                        ' Website projects match a top-level folder by title
                                        ' alone; the other branch requires both title and image
                                        ' URL to match.
                                        ParentMenuItem = multiLevelMenuObj.FindElementByTitle(currentMenuNode.NodeName)
                                    Else
                                        ParentMenuItem = multiLevelMenuObj.FindElementByTitleAndImageUrl(currentMenuNode.NodeName, currentMenuNode.ImageURL)
                                    End If
                                    If Not (ParentMenuItem Is Nothing) Then
                                        menuItem = ParentMenuItem
                                    Else
                                        ' A missing folder can be created without a show-table URL
                                        ' only when tableName is an empty string. With no
                                        ' show-table URL and a tableName that is Nothing or
                                        ' non-empty, the call fails with Fail to create menu.
                                        ' Level-1 folders are added at the top, deeper ones under
                                        ' menuItem.
                                        If (showTablePageUrl = "") Then
                                            If (IsNothing(tableName) OrElse tableName <> "") Then
                                                Throw New Exception("Fail to create menu")
                                            End If
                                        End If
                                        If (currentMenuNode.NodeLevel = 1) Then
                                            menuItem = multiLevelMenuObj.AddElement(currentMenuNode.NodeName, showTablePageUrl, currentMenuNode.Tooltip, currentMenuNode.ImageURL, Nothing, Nothing, deviceSize, 0, False, currentMenuItem.Orientation, True)
                                        Else
                                            menuItem = multiLevelMenuObj.AddElement(currentMenuNode.NodeName, showTablePageUrl, currentMenuNode.Tooltip, currentMenuNode.ImageURL, Nothing, menuItem, deviceSize, 0, False, currentMenuItem.Orientation, True)
                                        End If
                                    End If
                                    pos += 1
                                    Exit For
                                End If
                            Next
                        End While

                        ' Leaf for the page: an element already holding the converted URL is
                        ' reused. Otherwise one is added with the entry's display name and order,
                        ' at the top when no folder was reached and under the deepest folder
                        ' otherwise.
                        If deviceSize = Cdf.Constants.DeviceSizeEnum.Large Then
                            ParentMenuItem = multiLevelMenuObj.FindElementByUrl(currentRedirectUrlForAnyNodeParent)
                            If Not (ParentMenuItem Is Nothing) Then
                                menuItem = ParentMenuItem
                            Else
                                If menuItem Is Nothing Then
                                    menuItem = multiLevelMenuObj.AddElement(currentMenuItem.DisplayName, currentRedirectUrlForAnyNodeParent, currentMenuItem.Tooltip, currentMenuItem.ImageURL, Nothing, Nothing, deviceSize, currentMenuItem.Order, False, currentMenuItem.Orientation, True)
                                Else
                                    menuItem = multiLevelMenuObj.AddElement(currentMenuItem.DisplayName, currentRedirectUrlForAnyNodeParent, currentMenuItem.Tooltip, currentMenuItem.ImageURL, Nothing, menuItem, deviceSize, currentMenuItem.Order, False, currentMenuItem.Orientation, True)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End Sub
    End Class    'PredefinedMenuBuilder
End Namespace
