' Supplies per-item menu values: item count, text, redirect URL, required roles, command name and
' control names. Items come either from a predefined menu builder's MenuPropertiesList or from a
' list of ConfigureMenuItem entries. When the builder is present, every per-record accessor reads
' from it and ignores the list. The constructor runs InitializeMenuItem at once. That fills in
' missing item and highlighted names on the objects passed in and records each taken name prefix
' in UsedMenuList, so GetUniqueMenuComp can number clashes. Record accessors take a 1-based
' RecordNum, and GetRedirectURL also writes a HiliteSettings attribute into the target page's
' component definition file.
Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer

''' <summary>
''' Generates related menu codes from the cbf 
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class MenuTransformCodeGen

#Region "Parameter Defination"
    ''' <summary>
    ''' Source of items when set; every record accessor checks it before MenuItemList, so it wins
    ''' when both are given.
    ''' </summary>
    Dim _preDefinedMenu As PredefinedMenuBuilder
    Private Property preDefinedMenu() As PredefinedMenuBuilder
        Get
            Return _preDefinedMenu
        End Get
        Set(ByVal value As PredefinedMenuBuilder)
            _preDefinedMenu = value
        End Set
    End Property

    ''' <summary>
    ''' ConfigureMenuItem entries, read only when no predefined menu is given; whether it is set
    ''' also decides whether GetUniqueMenuComp records the names it hands out.
    ''' </summary>
    Dim _MenuItemList As ArrayList
    Private Property MenuItemList() As ArrayList
        Get
            Return _MenuItemList
        End Get
        Set(ByVal value As ArrayList)
            _MenuItemList = value
        End Set
    End Property

    ''' <summary>
    ''' Upper-cased name prefixes already taken, each being an item name minus its "MenuItem"
    ''' suffix; the caller's ArrayList object is used directly, so names added here stay visible to
    ''' the caller.
    ''' </summary>
    Dim _UsedMenuList As ArrayList
    Private Property UsedMenuList() As ArrayList
        Get
            Return _UsedMenuList
        End Get
        Set(ByVal value As ArrayList)
            _UsedMenuList = value
        End Set
    End Property

    Dim _IsHorizontal As Boolean
    Private Property IsHorizontal() As Boolean
        Get
            Return _IsHorizontal
        End Get
        Set(ByVal value As Boolean)
            _IsHorizontal = value
        End Set
    End Property

    ''' <summary>
    ''' Menu file name such as Menu.ascx; GetMenuName keeps the part before the first dot, and
    ''' SetMenuHighlightName matches it against a compositor's Layout file name.
    ''' </summary>
    Dim _MenuName As String
    Private Property MenuName() As String
        Get
            Return _MenuName
        End Get
        Set(ByVal value As String)
            _MenuName = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Names are assigned during construction and written straight into the MenuProperties and
    ''' ConfigureMenuItem objects passed in, so any accessor called afterwards sees completed names.
    ''' </summary>
    Friend Sub New(ByRef preDefinedMenu As PredefinedMenuBuilder, ByVal MenuItemList As ArrayList, ByVal UsedMenuList As ArrayList, ByVal IsHorizontal As Boolean, ByVal MenuName As String)
        _preDefinedMenu = preDefinedMenu
        _MenuItemList = MenuItemList
        Me.UsedMenuList = UsedMenuList
        _IsHorizontal = IsHorizontal
        _MenuName = MenuName
        InitializeMenuItem()
    End Sub

    ''' <summary>
    ''' Completes missing names so items get distinct MenuItemName and MenuItemHilitedName values
    ''' sharing one prefix, e.g. prefix Orders gives OrdersMenuItem and OrdersMenuItemHilited.
    ''' </summary>
    Sub InitializeMenuItem()
        Dim menuItemName, menuHilitedItemName, menuComponent As String
        Dim uniqueMenuComp As String
        If Me.preDefinedMenu IsNot Nothing Then
            Dim indexRecord As Integer
            ' For predefined entries the prefix comes from the table's class name; an explicit
            ' name already set is kept, and whichever name results has its prefix registered so
            ' later entries avoid it.
            For indexRecord = 0 To Me.preDefinedMenu.MenuPropertiesList.Count - 1
                menuComponent = NamingPolicy.GetClassName(CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).TableName)
                uniqueMenuComp = GetUniqueMenuComp(menuComponent, menuComponent, 1)

                menuItemName = CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemName
                menuHilitedItemName = CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemHilitedName
                If menuItemName Is Nothing Then
                    CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemName = uniqueMenuComp & "MenuItem"
                End If
                If menuHilitedItemName Is Nothing Then
                    CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemHilitedName = uniqueMenuComp & "MenuItemHilited"
                End If

                menuItemName = CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemName
                menuHilitedItemName = CType(Me.preDefinedMenu.MenuPropertiesList(indexRecord), MenuProperties).MenuItemHilitedName

                ' Strips the 8-character "MenuItem" suffix, so CustomersMenuItem registers
                ' CUSTOMERS; a name shorter than 8 characters makes Substring throw.
                Me.UsedMenuList.Add(StringUtils.InvariantUCase(menuItemName.Substring(0, menuItemName.Length - "MenuItem".Length)))
            Next
        End If
        If Me.MenuItemList IsNot Nothing Then
            Dim UniqueMenuItemCount As Integer = 0
            ' This first pass registers the names the list already carries, so the second pass
            ' cannot generate a name that clashes with one defined further down the list.
            While Not (UniqueMenuItemCount >= Me.MenuItemList.Count)
                menuComponent = CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemName
                If Me.MenuItemList IsNot Nothing AndAlso menuComponent IsNot Nothing Then
                    Me.UsedMenuList.Add(StringUtils.InvariantUCase(menuComponent.Substring(0, menuComponent.Length - "MenuItem".Length)))
                End If
                UniqueMenuItemCount = UniqueMenuItemCount + 1
            End While
            UniqueMenuItemCount = 0
            ' The second pass names only items that have no MenuItemName, basing them on
            ' MenuComponent; the highlighted name is filled only in that case, so an item with an
            ' existing item name keeps whatever highlighted name it had.
            While Not (UniqueMenuItemCount >= Me.MenuItemList.Count)
                menuComponent = CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuComponent
                If CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemName Is Nothing Then
                    ' A null or blank MenuComponent makes GetUniqueMenuComp return Nothing, and
                    ' the concatenation below then yields just "MenuItem".
                    uniqueMenuComp = GetUniqueMenuComp(menuComponent, menuComponent, 1)
                    CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemName = uniqueMenuComp & "MenuItem"
                    If CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemHilitedName Is Nothing Then
                        CType(Me.MenuItemList(UniqueMenuItemCount), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemHilitedName = uniqueMenuComp & "MenuItemHilited"
                    End If
                End If
                UniqueMenuItemCount = UniqueMenuItemCount + 1
            End While
        End If
    End Sub

    ''' <summary>
    ''' Item count from whichever source is active; with neither source set, Return Nothing yields 0
    ''' for an Integer result.
    ''' </summary>
    Public Function GetTableList() As Integer
        If Me.preDefinedMenu IsNot Nothing Then
            Return Me.preDefinedMenu.MenuPropertiesList.Count
        Else
            If Me.MenuItemList IsNot Nothing Then
                Return Me.MenuItemList.Count
            End If
            Return Nothing
        End If
    End Function

    Public Function IsHorizontalMenu() As Boolean
        Return IsHorizontal
    End Function

    Public Function IsModernFamily() As Boolean
        Return SharedUtils.IsModernFamily()
    End Function

    ''' <summary>
    ''' Besides returning the URL, this stores the item's MenuItemName as HiliteSettings on the
    ''' matching menu compositor in the page file the URL points to, when that file exists.
    ''' </summary>
    Public Function GetRedirectURL(ByVal RecordNum As Integer) As String
        Dim CBFPageURL As String = ""
        Dim MenuItemName As String = ""

        If Me.preDefinedMenu IsNot Nothing Then
            ' RecordNum is 1-based, so record 1 reads index 0; valid values run from 1 to
            ' GetTableList().
            CBFPageURL = CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).RedirectURL
            MenuItemName = CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).MenuItemName
        ElseIf Me.MenuItemList IsNot Nothing Then
            CBFPageURL = CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).PageRedirectURL
            MenuItemName = CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemName
        End If

        SetMenuHighlightName(MenuItemName, CBFPageURL)

        Return CBFPageURL
    End Function

    Public Function GetMenuText(ByVal RecordNum As Integer) As String
        If Me.preDefinedMenu IsNot Nothing Then
            Return CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).MenuText
        ElseIf Me.MenuItemList IsNot Nothing Then
            Return CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).PageName
        Else
            Return ""
        End If
    End Function

    Public Function GetRequireRoles(ByVal RecordNum As Integer) As String
        Dim CBFRequiredRoles As String

        If Me.preDefinedMenu IsNot Nothing Then
            CBFRequiredRoles = CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).RequiredRoles
        ElseIf Me.MenuItemList IsNot Nothing Then
            CBFRequiredRoles = CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).RequiredRoles
        End If
        ' Null and empty roles both come back as "".
        If (CBFRequiredRoles Is Nothing) Or (CBFRequiredRoles = "") Then
            Return ""
        Else
            Return CBFRequiredRoles
        End If
    End Function

    ''' <summary>
    ''' Returns "Redirect" unless the URL contains, ignoring case, the signed-out page for small or
    ''' for large devices, in which case it returns "LogOut".
    ''' </summary>
    Public Function GetMenuCommandName(ByVal RecordNum As Integer) As String
        Dim CBFPageURL As String = ""
        Dim CBFMenuCommandName As String = "Redirect"

        If Me.preDefinedMenu IsNot Nothing Then
            CBFPageURL = CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).RedirectURL
        ElseIf Me.MenuItemList IsNot Nothing Then
            CBFPageURL = CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).PageRedirectURL
        End If

        ' Length - 1 >= 2 means the URL needs at least three characters; shorter or null URLs stay
        ' "Redirect".
        If CBFPageURL IsNot Nothing AndAlso CBFPageURL.Length - 1 >= 2 Then
            Dim SignedOutPageMobile As String = ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Small)
            If SignedOutPageMobile IsNot Nothing AndAlso StringUtils.InvariantUCase(CBFPageURL).IndexOf(StringUtils.InvariantUCase(SignedOutPageMobile), StringComparison.InvariantCulture) >= 0 Then
                CBFMenuCommandName = "LogOut"
                NetUtils.AddUrlParam(CBFPageURL, "usnh", "n")
            End If

            Dim SignedOutPageClassic As String = ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Large)
            If SignedOutPageClassic IsNot Nothing AndAlso StringUtils.InvariantUCase(CBFPageURL).IndexOf(StringUtils.InvariantUCase(SignedOutPageClassic), StringComparison.InvariantCulture) >= 0 Then
                CBFMenuCommandName = "LogOut"
                NetUtils.AddUrlParam(CBFPageURL, "usnh", "n")
            End If
        End If

        Return CBFMenuCommandName
    End Function

    ''' <summary>
    ''' Item is compared case-sensitively and must be exactly "MenuItem" or "MenuItemHilited"; any
    ''' other value, or an empty active list, gives "".
    ''' </summary>
    Public Function GetMenuComponent(ByVal Item As String, ByVal RecordNum As Integer) As String

        If Me.preDefinedMenu IsNot Nothing Then
            If Me.preDefinedMenu.MenuPropertiesList.Count = 0 Then Return ""

            If String.Equals(Item, "MenuItem") Then
                Return CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).MenuItemName
            ElseIf String.Equals(Item, "MenuItemHilited") Then
                Return CType(Me.preDefinedMenu.MenuPropertiesList(RecordNum - 1), MenuProperties).MenuItemHilitedName

            End If
        ElseIf Me.MenuItemList IsNot Nothing Then
            If Me.MenuItemList.Count = 0 Then Return ""
            ' Common code for both new pages and page customization
            If String.Equals(Item, "MenuItem") Then
                Return CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemName
            ElseIf String.Equals(Item, "MenuItemHilited") Then
                Return CType(Me.MenuItemList(RecordNum - 1), GalvaVik.DesignerUI.ConfigureMenuItem).MenuItemHilitedName
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Relies on preDefinedMenu being set, since its MenuDestinationFullPathName is read without a
    ''' check. The result is the unique file's base name plus ElementsProvider, e.g. Menu2.xml gives
    ''' Menu2ElementsProvider, with the application name in front for SharePoint web applications.
    ''' </summary>
    Public Function GetMenuProviderName() As String
        Dim MenuProviderName As String = ""
        Dim uniqueFileName As String = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(Me.preDefinedMenu.MenuDestinationFullPathName)
        If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            MenuProviderName = ApplicationFunctions.GetApplicationName() & Path.GetFileNameWithoutExtension(uniqueFileName) + "ElementsProvider"
        Else
            MenuProviderName = Path.GetFileNameWithoutExtension(uniqueFileName) & "ElementsProvider"
        End If
        Return MenuProviderName
    End Function

    ''' <summary>
    ''' This function is used to find out whether the Application created is for SharePoint 2010
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSharePoint2010() As Boolean
        Dim SharepointType As SharedUtils.SharePointType = AppInfoSettings.Current.GetSPType
        If SharepointType = SharedUtils.SharePointType.SP2010 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns name itself when its upper-cased form is not yet in UsedMenuList; otherwise it
    ''' retries with basename followed by index, index+1, and so on. With ORDERS and ORDERS1 taken,
    ''' a call with Orders, Orders, 1 returns Orders2. Null or blank input gives Nothing, and an
    ''' exception gives "".
    ''' </summary>
    Public Function GetUniqueMenuComp(ByVal name As String, ByVal basename As String, ByVal index As Integer) As String
        Dim renamedComp As String = name
        Try
            If renamedComp Is Nothing OrElse renamedComp.Trim() = "" Then
                Return Nothing
            End If

            If UsedMenuList.Contains(StringUtils.InvariantUCase(renamedComp)) Then 'if unused comp found
                renamedComp = basename & index.ToString
                index = index + 1
                Return GetUniqueMenuComp(renamedComp, basename, index)
            Else
                ' The chosen name is recorded here only when MenuItemList is set; for predefined
                ' entries InitializeMenuItem registers the final name itself, after any explicit
                ' name has been applied.
                If Me.MenuItemList IsNot Nothing Then
                    Me.UsedMenuList.Add(StringUtils.InvariantUCase(renamedComp))
                End If
                Return renamedComp
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        Return ""
    End Function

    Public Function GetMenuFile() As String
        Return MenuName
    End Function

    ''' <summary>
    ''' Keeps the text before the first dot, e.g. Menu.ascx gives Menu; a name with no dot is
    ''' returned whole.
    ''' </summary>
    Public Function GetMenuName() As String
        Dim MenuFiles As String() = MenuName.Split(".")
        Return MenuFiles.GetValue(0)
    End Function

    Public Function GetNumOfMenuItems() As Integer
        ' Reads the MenuItemNumber option under NewAppOptions/WebPageControls for small devices,
        ' defaulting to 0.
        Return AppInfoSettings.Current.GetOptionInteger("MenuItemNumber", "NewAppOptions/WebPageControls", 0, Cdf.Constants.DeviceSizeEnum.Small)
    End Function

    Public Function IsSharePoint() As Boolean
        Dim projectType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        If projectType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            Return True
        End If
        Return False
    End Function

    Private Function CallMe() As String
        Console.WriteLine("Inside Call Me of the Menu Transform Code Gen")
        Return ""
    End Function

    ''' <summary>
    ''' Case-insensitive equality through invariant upper-casing of both strings.
    ''' </summary>
    Public Function SameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
        If StringUtils.InvariantUCase(str1).Equals(StringUtils.InvariantUCase(str2)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves the URL's file part to a path inside the application and does nothing if that file
    ''' is missing; errors while loading or saving are swallowed, so GetRedirectURL still returns
    ''' its URL.
    ''' </summary>
    Private Sub SetMenuHighlightName(ByVal MenuItemName As String, ByVal CBFLayoutFile As String)
        Dim cbf As Cdf.ComponentDefinition = Nothing

        If CBFLayoutFile IsNot Nothing Then
            CBFLayoutFile = SharedUtils.GetApplicationPath("", FileUtils.GetFilePath(CBFLayoutFile), "")
        End If

        If System.IO.File.Exists(CBFLayoutFile) = False Then
            Exit Sub
        End If


        Try
            cbf = New GalvaVik.Designer.Cdf.ComponentDefinition(CBFLayoutFile)
            If cbf IsNot Nothing Then
                Dim cbfNew As New GalvaVik.Designer.Cdf.ComponentDefinition
                ' Sub-group names are read from the raw file text through a separate, empty
                ' definition object, and each one is then looked up in the loaded cbf.
                Dim compSubGrpList As IDictionary = cbfNew.GetSubComponentAttributeGroups(FileUtils.ReadTextFile(CBFLayoutFile, False))
                Dim SubGroups As IEnumerator = compSubGrpList.Keys.GetEnumerator()

                Dim index As Integer = 0
                Do While SubGroups.MoveNext
                    Dim subGroupName As String = SubGroups.Current
                    Dim attrGroup As Cdf.ComponentAttributeGroup = cbf.GetCompositor(subGroupName, False)

                    ' Only a Menu compositor whose Layout file name equals MenuName and that has
                    ' no HiliteSettings yet is updated, so an existing setting is kept and a page
                    ' with several menus changes only this one.
                    If attrGroup.IsAttributePresent("Type") AndAlso attrGroup.GetAttribute("Type", Nothing).Equals("Menu") _
                        AndAlso attrGroup.IsAttributePresent("Layout") _
                        AndAlso FileUtils.GetFileName(attrGroup.GetAttribute("Layout", Nothing)).Equals(MenuName) _
                        AndAlso attrGroup.IsPropertyExists("HiliteSettings", False) = False Then
                        cbf.CreateOrUpdateCompositorPassthroughAttribute(subGroupName, "HiliteSettings", MenuItemName, False)
                    End If
                Loop ' End of Loop


                ' Only write out the file of the contents have changed.
                If PageUtils.AreFileAndStringIdentical(CBFLayoutFile, cbf.ToStrXml()) = False Then


                    ' Leaves the file unchanged when writing it is refused.
                    If PageUtils.IsWriteAllowed(CBFLayoutFile, False, True, "saved", False) = False Then Exit Sub

                    cbf.PrintToFile(CBFLayoutFile)

                End If
            End If
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub
End Class
End Namespace
