' Keeps an ASP.NET .sitemap menu as an in-memory XmlDocument and keeps the menu controls in the
' application's DefaultSP.aspx page in step with sitemap providers. An instance either loads the
' sitemap from FilePath or builds an empty siteMap skeleton. AddElement, the Find methods and
' DeleteElement then edit Doc, and Save writes it back and, for project-based app types, registers
' the file with the main project. AddElement chooses the parent for top-level desktop items,
' possibly creating or reusing a "{Menu:More}" node, and hands placement to InsertMenuItemInOrder.
' The shared methods in the last region parse DefaultSP.aspx, add, rename or remove asp:Menu and
' asp:SiteMapDataSource pairs named after a provider, and rewrite the file only when its text
' changed.
Imports System.Xml
Imports System.Collections.Generic
Imports System.IO
Imports GalvaVik.DesignerUI.PageBuilder
Namespace Designer

''' <summary>
''' Each instance holds one sitemap document and its path. Every edit goes through Doc, and only
''' Save writes to disk.
''' </summary>
Class MenuElements

    ''' <summary>
    ''' Element and attribute names of the sitemap format. The Friend attribute names let other
    ''' types in the assembly read nodes by the same names this class writes.
    ''' </summary>
    Private Const SITE_MAP_NODE As String = "siteMapNode"
    Private Const SITE_MAP As String = "siteMap"
    Friend Const ATTRIBUTE_TITLE As String = "title"
    Friend Const ATTRIBUTE_DESCRIPTION As String = "description"
    Friend Const ATTRIBUTE_URL As String = "url"
    Friend Const ATTRIBUTE_IMAGE_URL As String = "imageUrl"
    Friend Const ATTRIBUTE_ROLES As String = "roles"
    Friend Const ATTRIBUTE_ORDER As String = "order"

    ''' <summary>
    ''' Nothing only after a damaged file fails to load with configureClicked set. The Find methods
    ''' check for that case, while AddElement and Save expect a document.
    ''' </summary>
    Private _Doc As XmlDocument

    Private _FilePath As String
    ' path of the .sitemap file on the file system

#Region " Properties "
    ''' <summary>
    ''' Public, so the document can be read or replaced from outside. Replacing it changes what Save
    ''' writes and what the Find methods search.
    ''' </summary>
    Public Property Doc() As XmlDocument
        Get
            Return _Doc
        End Get
        Set(ByVal value As XmlDocument)
            _Doc = value
        End Set
    End Property
    ''' <summary>
    ''' The siteMap element. It is Nothing while Initialize builds a new document, until
    ''' siteMapElement is appended, and that is what makes the InsertBefore calls there append.
    ''' </summary>
    Private ReadOnly Property DocRoot() As XmlElement
        Get
            Return Doc.DocumentElement
        End Get
    End Property
    Friend Property FilePath() As String
        Get
            Return _FilePath
        End Get
        Set(ByVal Value As String)
            _FilePath = Value
        End Set
    End Property
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Builds an empty sitemap and leaves FilePath as Nothing. Save writes to FilePath, so it has
    ''' to be set before saving.
    ''' </summary>
    Friend Sub New()
        FilePath = Nothing
        Doc = New XmlDocument
        Initialize(False)
    End Sub

    ''' <summary>
    ''' Loads the file when it exists; otherwise starts a fresh skeleton that Save will later write
    ''' to siteMapFilePath. configureClicked only decides whether a load failure is reported to the
    ''' user.
    ''' </summary>
    Friend Sub New(ByVal siteMapFilePath As String, ByVal configureClicked As Boolean)
        FilePath = siteMapFilePath
        Doc = New XmlDocument
        If System.IO.File.Exists(siteMapFilePath) Then
            Initialize(True, configureClicked)
        Else
            Initialize(False, configureClicked)
        End If
    End Sub

    ''' <summary>
    ''' Either loads FilePath into Doc or builds the skeleton: declaration, optional comment,
    ''' siteMap, then one empty root siteMapNode. That root has no title or url attribute, so the
    ''' title and url XPath searches never match it.
    ''' </summary>
    Private Sub Initialize(ByVal fromFile As Boolean, Optional ByVal configureClicked As Boolean = False)
        ' Open the sitemap file and read data.
        If fromFile Then
            Try
                ' A parse or IO failure is caught here. Without configureClicked it is silent and
                ' Doc is not replaced; with it, Doc becomes Nothing and a message box shows the
                ' error text.
                Doc.Load(FilePath)
            Catch ex As Exception
                If configureClicked Then
                    Doc = Nothing
                    Dim fileName As String = Path.GetFileName(FilePath)
                    If MessageBox.Show("The " & fileName & " file appears to be damaged and cannot be read or updated." & vbCrLf & "Please open and repair this file so that it conforms to the ASP.NET menu control’s sitemap file specification." & vbCrLf & vbCrLf & ex.Message, "Error reading file", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error) = DialogResult.OK Then
                    End If
                End If
            End Try
        Else
            ' Created now but appended only after the declaration and comment, so the file starts
            ' with the declaration.
            Dim siteMapElement As XmlElement = Doc.CreateElement(SITE_MAP)
            Dim declaration As XmlDeclaration = Doc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
            ' DocRoot is still Nothing here, and XmlNode.InsertBefore with a Nothing reference
            ' node appends, so the declaration becomes the first child.
            Doc.InsertBefore(declaration, DocRoot)

            Dim templateDoc As New XmlDocument()
            ' Default.sitemap in the shared design themes folder is read only for its top-level
            ' comment. If the template is absent, the new file simply has no comment.
            Dim templateMenuPath As String = SharedUtils.GetCombinedPath("Design Themes", "Common\Shared", "Default.sitemap")
            Dim templateComment As XmlComment = Nothing

            If System.IO.File.Exists(templateMenuPath) Then
                templateDoc.Load(templateMenuPath)

                If templateDoc IsNot Nothing Then
                    ' Copy the comment from the default menu to the new one. It has information about the file format.
                    For Each node As XmlNode In templateDoc.ChildNodes
                        ' Each top-level comment overwrites templateComment, so only the last one
                        ' in the template is copied.
                        If node.NodeType = XmlNodeType.Comment Then
                            templateComment = Doc.CreateComment(node.InnerText)
                        End If
                    Next

                    If templateComment IsNot Nothing Then
                        ' DocRoot is still Nothing, so the comment lands after the declaration and
                        ' before the siteMap element appended next.
                        Doc.InsertBefore(templateComment, DocRoot)
                    End If
                End If
            End If

            Doc.AppendChild(siteMapElement)
            ' The single root siteMapNode under siteMap. AddElement uses it as the top-level
            ' parent, and DeleteParent never removes it.
            Dim rootElm = Doc.CreateElement(SITE_MAP_NODE)
            siteMapElement.AppendChild(rootElm)
        End If
    End Sub
#End Region

#Region " Element Operations "

    ''' <summary>
    ''' Creates one siteMapNode under parent and returns it, or returns Nothing if any step throws.
    ''' With parent Nothing the root siteMapNode is used; for the Large size with an orientation
    ''' given, the item may go under a "{Menu:More}" node instead. Null title, toolTip and roles
    ''' become empty attributes, while a null url or imageUrl omits that attribute. Among siblings
    ''' the node is placed by title when isNewMenuItem is set, otherwise by order.
    ''' </summary>
    Friend Function AddElement(ByVal title As String, ByVal url As String, ByVal toolTip As String, ByVal imageUrl As String, ByVal roles As String, _
        ByVal parent As XmlElement, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal order As Integer, ByVal forceImage As Boolean, Optional ByVal orientation As String = Nothing, Optional ByVal isNewMenuItem As Boolean = False) As XmlElement
        Try
            ' If AppInfoSettings.Current is Nothing, parent stays Nothing and parent.OwnerDocument
            ' below throws, so the call returns Nothing.
            If parent Is Nothing AndAlso Not IsNothing(AppInfoSettings.Current) Then
                ' App options saying whether horizontal and vertical menus may overflow into More.
                ' A vertical maximum below zero turns off the vertical count check.
                Dim moreHoriz As Boolean = AppInfoSettings.Current.GetOptionBoolean("MenuMoreHorizontal", "NewAppOptions/WebPageControls", True)
                Dim moreVerti As Boolean = AppInfoSettings.Current.GetOptionBoolean("MenuMoreVertical", "NewAppOptions/WebPageControls", True)
                Dim moreVertMaxForLayout As Integer = AppInfoSettings.Current.GetOptionInteger("MenuMoreVerticalMaximum", "NewAppOptions/WebPageControls", 0, Cdf.Constants.DeviceSizeEnum.Large)
                parent = DocRoot.Item(SITE_MAP_NODE)
                ' Overflow into More is considered only for the desktop layout. Other sizes,
                ' titles containing the More token, and calls without an orientation go straight
                ' under the root.
                If deviceSize = Cdf.Constants.DeviceSizeEnum.Large Then
                    ' If we are inserting into the top level, let's see if we need to put it under "More" node.
                    ' But only when we are editing for the desktop, as we are creating mobile version of the menu whenever
                    ' top level menu is changed. We want to create "More" menu only if the total title length is more than the 
                    ' width of the device we are creating for.
                    If Not title.Contains("{Menu:More}") AndAlso Not IsNothing(orientation) Then
                        ' Find if there is a top level element already to the "More" menu.
                        Dim menuNodes As XmlNodeList = Doc.SelectNodes("//siteMapNode[@title]")
                        ' Matched ignoring case against every titled siteMapNode, not only
                        ' top-level ones; the first in document order wins.
                        Dim topLevelMoreElement As XmlElement = FindElementByTitle("{Menu:More}")
                        Dim shouldCreateMore As Boolean = False

                        If Not IsNothing(topLevelMoreElement) Then
                            ' If "More" node already exists, see if vertical or horizontal "More" menu is enabled in the app options and 
                            ' if so, put the new element under "More" node.
                            If orientation.ToLowerInvariant().Contains("vertical") Then
                                ' When More already exists, the decision is just the option for
                                ' the orientation; no length or count is checked.
                                shouldCreateMore = moreVerti
                            Else
                                shouldCreateMore = moreHoriz
                            End If
                        Else
                            ' We need to create "More" node because there is no "More" node in the .sitemap so far.
                            If orientation.ToLowerInvariant().Contains("vertical") Then
                                ' Vertical menus overflow by item count. With a maximum of 5 and
                                ' five top-level items present, 5 >= 5 and More is created; a
                                ' maximum of 0 makes any vertical insert create More.
                                If moreVerti AndAlso moreVertMaxForLayout >= 0 AndAlso Not IsNothing(Doc) Then
                                    Dim topLevelMenuNodeCount As Integer = 0
                                    For Each menuNode As XmlNode In menuNodes
                                        ' Counts children of the root siteMapNode, whose chain is
                                        ' root siteMapNode, siteMap, document. XmlDocument does
                                        ' not override ToString, so the type name identifies the
                                        ' document.
                                        If Not IsNothing(menuNode.ParentNode) AndAlso Not IsNothing(menuNode.ParentNode.ParentNode) AndAlso Not IsNothing(menuNode.ParentNode.ParentNode.ParentNode) AndAlso menuNode.ParentNode.ParentNode.ParentNode.ToString() = "System.Xml.XmlDocument" Then
                                            ' We found a top level menu item. 
                                            topLevelMenuNodeCount = topLevelMenuNodeCount + 1
                                        End If
                                    Next

                                    shouldCreateMore = (topLevelMenuNodeCount >= moreVertMaxForLayout)
                                End If
                            Else
                                If moreHoriz Then
                                    ' Top level, horizontal menu. We calculate the menu length with at the maximum horizontal length for the device. 
                                    ' and see if the added title will extend over that maximum to see if we should create "More" node.

                                    Dim menuTitleLength As Integer = 2
                                    ' Start with the two character space on each side of the menu
                                    Dim maxMenuLen As Integer = LocalizeString(title).Length + LocalizeString("{Menu:More}").Length
                                    ' maxMenuLen starts as the localized length of the new title
                                    ' plus the More label. Each top-level item adds its localized
                                    ' title length, plus 2 whenever the new item has a non-empty
                                    ' imageUrl, and raises menuTitleLength, which starts at 2.
                                    If Not IsNothing(Doc) Then
                                        Dim menuTitle As String = ""
                                        For Each menuNode As XmlNode In menuNodes
                                            If Not IsNothing(menuNode.ParentNode) AndAlso Not IsNothing(menuNode.ParentNode.ParentNode) AndAlso Not IsNothing(menuNode.ParentNode.ParentNode.ParentNode) AndAlso menuNode.ParentNode.ParentNode.ParentNode.ToString() = "System.Xml.XmlDocument" Then
                                                ' We found a top level menu item. It is safe to use the Attributes.Item here. 

                                                menuTitle = menuNode.Attributes.ItemOf(MenuElements.ATTRIBUTE_TITLE).Value
                                                ' The XPath selected only titled nodes, so the title
                                                ' attribute exists here.
                                                maxMenuLen = maxMenuLen + LocalizeString(menuTitle).Length
                                                If Not IsNothing(imageUrl) AndAlso imageUrl.Length > 0 Then
                                                    ' There is an image, so let's add room for that.
                                                    maxMenuLen = maxMenuLen + 2
                                                End If
                                                menuTitleLength = menuTitleLength + 1
                                            End If
                                        Next
                                    End If

                                    Dim themename As String = ""
                                    If Not IsNothing(AppInfoSettings.Current) Then
                                        ' Theme name for the Large layout. It stays empty when no
                                        ' settings exist, and an empty name falls into the scaled
                                        ' branch below.
                                        themename = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                                    End If

                                    ' Normal standard themes have font-size set to 13. If we are one of them...
                                    If Not themename.StartsWith("Cabernet") AndAlso
                                    Not themename.StartsWith("Cabernet2012") AndAlso
                                    Not themename.StartsWith("Chardonnay") AndAlso
                                    Not themename.StartsWith("Alps") AndAlso
                                    Not themename.StartsWith("Andes") AndAlso
                                    Not themename.StartsWith("Annapurna") AndAlso
                                    Not themename.StartsWith("Appalachian") AndAlso
                                    Not themename.StartsWith("Baker") AndAlso
                                    Not themename.StartsWith("Denali") AndAlso
                                    Not themename.StartsWith("Diablo") AndAlso
                                    Not themename.StartsWith("Eiger") AndAlso
                                    Not themename.StartsWith("Everest") AndAlso
                                    Not themename.StartsWith("Fuji") AndAlso
                                    Not themename.StartsWith("Hamilton") AndAlso
                                    Not themename.StartsWith("Himalaya") AndAlso
                                    Not themename.StartsWith("Kilimanjaro") AndAlso
                                    Not themename.StartsWith("Mana") AndAlso
                                    Not themename.StartsWith("Matterhorn") AndAlso
                                    Not themename.StartsWith("McKinley") AndAlso
                                    Not themename.StartsWith("Mount Redmond") AndAlso
                                    Not themename.StartsWith("Inherited") AndAlso
                                    Not themename.StartsWith("Inherited2010") AndAlso
                                    Not themename.StartsWith("Shasta") Then
                                        ' ... we adjust the values for the theme's font size.
                                        Dim maxMenuLen_d As Double = maxMenuLen
                                        ' Scales the estimate by 0.9 × 1.3444… + 0.1 = 1.31 for
                                        ' themes outside the listed prefixes. Example: new title
                                        ' "Orders" (6) with a 4-character More label gives 10.
                                        ' Existing "Customers" (9) and "Products" (8) bring it to
                                        ' 27 and menuTitleLength to 4, and 27 × 1.31 = 35.37,
                                        ' stored as 35.
                                        maxMenuLen = CInt(maxMenuLen_d * 0.9 * 1.3444444444444446 + maxMenuLen_d * 0.1)
                                    End If

                                    ' Continuing the example: 35 + 2 = 37, then (4 − 1) × 7 = 21
                                    ' more gives 58.
                                    maxMenuLen += 2
                                    ' Allow for breathing room at the end of the horizontal menu
                                    If menuTitleLength > 0 Then
                                        ' Add 7 to account for screen real estate between and outside each of the main menu tabs
                                        maxMenuLen = maxMenuLen + ((menuTitleLength - 1) * 7)
                                    End If

                                    ' 58 is under the default limit of 154, so no More node is
                                    ' made. Themes starting with the two names below get a limit
                                    ' of 184.
                                    Dim maxMenuLenForDevice As Integer = 154
                                    If themename.StartsWith("Syrah") OrElse themename.StartsWith("Tempranillo") Then
                                        maxMenuLenForDevice = 184
                                    End If

                                    ' Strictly greater, so an estimate equal to the limit still
                                    ' fits.
                                    If (maxMenuLen > maxMenuLenForDevice) Then
                                        shouldCreateMore = True
                                    End If
                                End If
                            End If
                        End If

                        If shouldCreateMore Then
                            ' More is created by calling AddElement with no orientation, so that
                            ' call skips this branch and goes under the root. Its order is the
                            ' count of all titled nodes in the document, which places it after any
                            ' sibling whose order is not larger.
                            If IsNothing(topLevelMoreElement) Then
                                Dim elemCount As Integer = 0
                                ' We need to create "More" menu node.
                                If Not IsNothing(menuNodes) Then
                                    elemCount = menuNodes.Count
                                End If
                                topLevelMoreElement = AddElement("{Menu:More}", "", "{Menu:More}", "", "", parent, deviceSize, elemCount, forceImage)
                            End If

                            ' The new item is then built under More, and its order and
                            ' isNewMenuItem still decide where it lands among More's children.
                            parent = topLevelMoreElement
                        End If
                    End If
                End If
            End If
            ' Created from parent's own document so it can be appended to parent.
            Dim element As XmlElement = parent.OwnerDocument.CreateElement(SITE_MAP_NODE)

            If title Is Nothing Then
                SetAttribute(element, ATTRIBUTE_TITLE, "")
            Else
                ' The title passes through TruncateMenuIfNeeded for the device size before it is
                ' stored.
                SetAttribute(element, ATTRIBUTE_TITLE, PredefinedMenuBuilder.TruncateMenuIfNeeded(title, deviceSize))
            End If
            If toolTip Is Nothing Then
                SetAttribute(element, ATTRIBUTE_DESCRIPTION, "")
            Else
                SetAttribute(element, ATTRIBUTE_DESCRIPTION, toolTip)
            End If
            If url IsNot Nothing Then
                ' For the SharePoint web application type, relative urls are re-rooted under
                ' ~/_layouts/<application name>. With an app named App, "../Orders/Show.aspx"
                ' becomes "~/_layouts/App/Orders/Show.aspx"; urls already starting with ~/_layouts
                ' are kept. Replace changes every occurrence of ".." or "~", not only the leading
                ' one.
                If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint AndAlso Not url.Trim().StartsWith("~/_layouts") Then
                    If url.StartsWith("..") Then
                        url = url.Replace("..", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
                    ElseIf url.StartsWith("~") AndAlso Not url.ToLowerInvariant().Contains("_layouts") Then
                        url = url.Replace("~", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
                    End If
                End If
                SetAttribute(element, ATTRIBUTE_URL, url)
            End If
            If imageUrl IsNot Nothing Then
                ' Check for image in layouts folder for SharePoint projects.
                If Not imageUrl.Trim().StartsWith("~/_layouts") Then
                    ' Image urls are first put in the ".." form, so "~/Images/a.gif" becomes
                    ' "../Images/a.gif", the form FindElementByTitleAndImageUrl compares against.
                    ' For the SharePoint type it then becomes "~/_layouts/App/Images/a.gif".
                    If imageUrl.StartsWith("~") Then
                        imageUrl = imageUrl.Replace("~", "..")
                    End If

                    If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                        imageUrl = imageUrl.Replace("..", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
                    End If
                End If

                ' For SharePoint projects, the first item gets no image unless it is forced.
                If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint AndAlso order = 0 AndAlso Not forceImage Then
                    ' Do not add image
                Else
                    SetAttribute(element, ATTRIBUTE_IMAGE_URL, imageUrl)
                End If
            End If
            If roles Is Nothing Then
                SetAttribute(element, ATTRIBUTE_ROLES, "")
            Else
                SetAttribute(element, ATTRIBUTE_ROLES, roles)
            End If
            ' Stored as text; InsertMenuItemInOrder reads it back with CInt, so it must stay
            ' numeric.
            If order = 0 Then
                SetAttribute(element, ATTRIBUTE_ORDER, "0")
            Else
                SetAttribute(element, ATTRIBUTE_ORDER, order.ToString())
            End If
            ' Attaches the node to parent. Until this runs the node is detached and invisible to
            ' the Find methods.
            InsertMenuItemInOrder(parent, element, isNewMenuItem)
            Return element
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expands the {Menu:...} tokens listed here into their translations and leaves unknown tokens
    ''' as they are. It is used only to measure title widths and build sort keys, never to change
    ''' stored titles.
    ''' </summary>
    Private Function LocalizeString(ByVal str As String) As String
        str = str.Replace("{Menu:Add}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:Add"))
        str = str.Replace("{Menu:By}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:By"))
        str = str.Replace("{Menu:Edit}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:Edit"))
        str = str.Replace("{Menu:More}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:More"))
        str = str.Replace("{Menu:Show}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:Show"))
        str = str.Replace("{Menu:GroupBy}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:GroupBy"))
        str = str.Replace("{Menu:WebReport}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:WebReport"))
        str = str.Replace("{Menu:EditSelected}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:EditSelected"))
        str = str.Replace("{Menu:EditSearch}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:EditSearch"))
        str = str.Replace("{Menu:ShowSearch}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:ShowSearch"))
        str = str.Replace("{Menu:ShowSelected}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:ShowSelected"))
        str = str.Replace("{Menu:Add}", Globalization.G10NRoutines.GetLocalizedStringTranslation("Menu:Add"))
        Return str
    End Function
    ''' <summary>
    ''' Places elementtoAdd among parent's children. With isNewMenuItem, it goes before the first
    ''' sibling whose localized upper-case title sorts after its own, or before an existing More
    ''' node, and a new More node is appended. Otherwise it goes before the first sibling with a
    ''' larger order, with missing orders counting as 0. With orders 1, 3, 5, a new 3 lands after
    ''' the existing 3 and before 5.
    ''' </summary>
    Friend Sub InsertMenuItemInOrder(ByVal parent As XmlElement, ByVal elementtoAdd As XmlElement, _
                                     ByVal isNewMenuItem As Boolean)

        Try
            Dim inserted As Boolean = False
            ' An empty parent needs no comparison.
            If IsNothing(parent.ChildNodes) OrElse parent.ChildNodes.Count = 0 Then
                parent.AppendChild(elementtoAdd)
                Exit Sub
            End If
            Dim newTitle As String = elementtoAdd.GetAttribute(MenuElements.ATTRIBUTE_TITLE)
            Dim title1 As String = LocalizeString(newTitle).ToUpperInvariant()
            Dim element2 As XmlElement = Nothing
            Dim title2 As String
            For Each element2 In parent.ChildNodes
                If (isNewMenuItem) Then
                    title2 = element2.GetAttribute(MenuElements.ATTRIBUTE_TITLE)
                    Dim localTitle2 As String = LocalizeString(title2).ToUpperInvariant()
                    ' Checked inside the loop, which runs only when parent has at least one child;
                    ' the early exit above guarantees that.
                    If (newTitle = "{Menu:More}") Then
                        ' More should go at the end
                        parent.AppendChild(elementtoAdd)
                        inserted = True
                        Exit For
                    ElseIf (title1 < localTitle2 OrElse title2 = "{Menu:More}") Then
                        ' Add to folder in alpha sort order, with More folder (if there is one) at the end
                        parent.InsertBefore(elementtoAdd, element2)
                        inserted = True
                        Exit For
                    End If
                Else
                    Dim orderValue2 As String = element2.GetAttribute(MenuElements.ATTRIBUTE_ORDER)
                    Dim order2 As Int32 = 0
                    If orderValue2 <> "" Then
                        order2 = CInt(orderValue2)
                    End If
                    If order2 > CInt(elementtoAdd.GetAttribute(MenuElements.ATTRIBUTE_ORDER)) Then
                        parent.InsertBefore(elementtoAdd, element2)
                        inserted = True
                        Exit For
                    End If
                End If
            Next
            ' Reached when no sibling sorted after the new node, so it becomes the last child.
            If Not inserted Then
                parent.AppendChild(elementtoAdd)
            End If
        Catch nfe As Exception
            ' Also covers a child that is not an XmlElement or an order CInt cannot parse; the
            ' node is still attached, just at the end.
            parent.AppendChild(elementtoAdd)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first siteMapNode whose url, with backslashes turned into slashes, equals any of
    ''' five forms of url ignoring case. For "../Orders/Show.aspx" those forms are the url itself,
    ''' "Show.aspx", "Orders/Show.aspx", "../Orders/Show.aspx" and "~/Orders/Show.aspx". Returns
    ''' Nothing when Doc or url is Nothing or no node matches.
    ''' </summary>
    Friend Function FindElementByUrl(ByVal url As String) As XmlElement
        If Doc Is Nothing Or url Is Nothing Then
            Return Nothing
        End If
        ' GetDirectoryName returns backslashes, so they are turned back into slashes before the
        ' leading ../ or ~/ is stripped.
        Dim directoryName As String = Path.GetDirectoryName(url).Replace("\", "/")
        If directoryName.StartsWith("../") Then
            directoryName = directoryName.Substring(3)
        ElseIf directoryName.StartsWith("~/") Then
            directoryName = directoryName.Substring(2)
        End If

        Dim fileName As String = url.Substring(url.LastIndexOf("/") + 1)
        Dim rootRelativeUrl As String = directoryName & "/" & fileName
        Dim absoluteUrl1 As String = "../" & directoryName & "/" & fileName
        Dim absoluteUrl2 As String = "~/" & directoryName & "/" & fileName

        ' url and both prefixed forms are rewritten to the ~/_layouts/<application name> form that
        ' AddElement stores for this app type, so stored and searched urls agree.
        If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            ' For SharePoint projects, images are in the "layouts" folder.
            ' Modify the url to have "layouts" in it.
            If url.StartsWith("..") Then
                url = url.Replace("..", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
            ElseIf url.StartsWith("~") AndAlso Not url.ToLowerInvariant().Contains("_layouts") Then
                url = url.Replace("~", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
            End If

            absoluteUrl1 = absoluteUrl1.Replace("..", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
            If Not absoluteUrl2.ToLowerInvariant().Contains("_layouts") Then
                absoluteUrl2 = absoluteUrl2.Replace("~", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
            End If
        End If

        Dim menuNodes As XmlNodeList = Doc.SelectNodes("//siteMapNode[@url]")

        For Each menuNode As XmlNode In menuNodes
            ' The XPath selected only nodes with a url attribute, so this lookup finds one.
            Dim menuNodeUrl As String = menuNode.Attributes(MenuElements.ATTRIBUTE_URL).Value.Replace("\", "/")
            If BaseClasses.Utils.StringUtils.InvariantUCase(menuNodeUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(url)) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(menuNodeUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(fileName)) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(menuNodeUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(rootRelativeUrl)) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(menuNodeUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(absoluteUrl1)) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(menuNodeUrl).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(absoluteUrl2)) Then
                Return CType(menuNode, XmlElement)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first titled siteMapNode anywhere in the tree whose title equals title ignoring
    ''' case, or Nothing. Titles are stored unlocalized, so tokens such as {Menu:More} are matched
    ''' literally.
    ''' </summary>
    Friend Function FindElementByTitle(ByVal title As String) As XmlElement
        If Doc Is Nothing Or title Is Nothing Then
            Return Nothing
        End If
        Dim menuNodes As XmlNodeList = Doc.SelectNodes("//siteMapNode[@title]")
        For Each menuNode As XmlNode In menuNodes
            If BaseClasses.Utils.StringUtils.InvariantUCase(menuNode.Attributes(MenuElements.ATTRIBUTE_TITLE).Value).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(title)) Then
                Return CType(menuNode, XmlElement)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Like FindElementByTitle, but the node must also carry an imageUrl attribute equal, ignoring
    ''' case, to the normalized imageUrl. The first match in document order is returned.
    ''' </summary>
    Friend Function FindElementByTitleAndImageUrl(ByVal title As String, ByVal imageUrl As String) As XmlElement
        If Doc Is Nothing Or title Is Nothing Then
            Return Nothing
        End If

        Dim menuNodes As XmlNodeList = Doc.SelectNodes("//siteMapNode[@title]")
        ' imageUrl must not be Nothing, and titled nodes without an imageUrl attribute are skipped.
        ' Otherwise a NullReferenceException escapes, since this method has no
        ' catch. A leading "~" becomes ".." to match the form AddElement stores for non-SharePoint
        ' apps.
        If imageUrl.StartsWith("~") Then
            imageUrl = imageUrl.Replace("~", "..")
        End If

        For Each menuNode As XmlNode In menuNodes
            If BaseClasses.Utils.StringUtils.InvariantUCase(menuNode.Attributes(MenuElements.ATTRIBUTE_TITLE).Value).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(title)) AndAlso
                Not menuNode.Attributes(MenuElements.ATTRIBUTE_IMAGE_URL) Is Nothing AndAlso
                BaseClasses.Utils.StringUtils.InvariantUCase(menuNode.Attributes(MenuElements.ATTRIBUTE_IMAGE_URL).Value).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(imageUrl)) Then
                Return CType(menuNode, XmlElement)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Removes the first node FindElementByUrl matches, with its subtree, then prunes ancestors
    ''' left empty. Nothing happens when no node matches, and only the first of duplicate urls is
    ''' removed.
    ''' </summary>
    Friend Sub DeleteElement(ByVal url As String)
        Dim element As XmlElement = FindElementByUrl(url)
        If Not element Is Nothing Then
            Dim parent As XmlElement = CType(element.ParentNode, XmlElement)
            parent.RemoveChild(element)
            ' HasChildNodes counts any node kind, so a parent still holding a comment or
            ' whitespace is kept.
            If Not parent.HasChildNodes Then
                DeleteParent(parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks upward removing empty elements and stops at the root siteMapNode, whose parent is the
    ''' siteMap element. Deleting the last item under More removes More; the check then fails on the
    ''' root siteMapNode and the recursion ends.
    ''' </summary>
    Private Sub DeleteParent(ByVal element As XmlElement)
        If Not element.HasChildNodes AndAlso Not element.ParentNode Is DocRoot Then
            Dim parent As XmlElement = CType(element.ParentNode, XmlElement)
            parent.RemoveChild(element)
            If Not parent.ParentNode Is Nothing Then
                DeleteParent(parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires Doc to hold a document. It writes FilePath, then registers the file with the main
    ''' project for app types other than WebSite.
    ''' </summary>
    Friend Sub Save()
        ' If this file is read-only, try to check it out. If that fails there's nothing to do.
        If GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(FilePath, False, True, "saved", False) = False Then
            Exit Sub
        End If

        ' On Save, clean-up and complete the XmlDocument
        Dim siteMapDoc As XmlDocument = New XmlDocument
        ' Doc's markup is reparsed into a fresh XmlDocument, and that copy is what WriteXmlFile
        ' receives; Doc itself stays in use for further edits.
        siteMapDoc.LoadXml(Doc.InnerXml)
        SharedUtils.WriteXmlFile(FilePath, siteMapDoc)

        If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebSite Then
            ' Add .sitemap to the project file.
            Dim vs2005Solution As VS2005SolutionFile = VS2005SolutionFile.Instance("")
            ' Project registration is skipped without error when no solution instance is
            ' available.
            If Not IsNothing(vs2005Solution) Then
                Dim project As VS2005ProjectFile = vs2005Solution.MainProject
                project.AddFileReference(FilePath, Nothing)
            End If
        End If
    End Sub

#End Region

#Region " Miscellaneous "

    ''' <summary>
    ''' Attributes are created through Doc, and nothing is added when the value or element is
    ''' Nothing. XmlAttributeCollection.Append replaces an existing attribute of the same name, so
    ''' calling again overwrites.
    ''' </summary>
    Private Sub SetAttribute(ByVal element As XmlElement, ByVal attributeName As String, ByVal attributeVal As String)
        Dim attr As XmlAttribute = Doc.CreateAttribute(attributeName)
        If attributeVal IsNot Nothing And element IsNot Nothing Then
            attr.Value = attributeVal
            element.Attributes.Append(attr)
        End If
    End Sub
    Private Function GetAttribute(ByVal element As XmlElement, ByVal attributeName As String) As String
        If element IsNot Nothing And attributeName IsNot Nothing And attributeName.Trim() <> "" Then
            Dim attr As XmlAttribute = element.Attributes(attributeName)
            Return attr.Value
        End If
        Return Nothing
    End Function

#End Region

#Region "Functions to add and remove menu entries from the Default.aspx SiteMapProvider tag."

    ''' <summary>
    ''' DefaultSP.aspx in the application directory is the page these shared methods edit.
    ''' NEW_MENU_ENTRY is the markup for one asp:Menu bound to one asp:SiteMapDataSource, with the
    ''' three placeholders filled per provider.
    ''' </summary>
    Private Const DEFAULTSP As String = "DefaultSP.aspx"
    Private Const PROVIDER_PLACEHOLDER As String = "{MenuElementsProvider}"
    Private Const MENUID_PLACEHOLDER As String = "{MultiLevelMenu}"
    Private Const DATASOURCEID_PLACEHOLDER As String = "{SiteMapDataSource}"
    Private Const NEW_MENU_ENTRY As String = vbCrLf & "<asp:Menu ID=""{MultiLevelMenu}"" " & _
                "DataSourceID=""{SiteMapDataSource}"" runat=""server"" StaticEnableDefaultPopOutImage=""False"" " & _
                "MaximumDynamicDisplayLevels=""100"" orientation=""Horizontal"" />" & vbCrLf & _
                "<asp:SiteMapDataSource ID=""{SiteMapDataSource}"" runat=""server"" SiteMapProvider=""{MenuElementsProvider}"" " & _
                "ShowStartingNode=""false"" />"

    ''' <summary>
    ''' Adds a menu and data source for siteMapProvider to every top-level asp:Content tag of
    ''' DefaultSP.aspx, unless a tag already names that provider. For provider "Products" the
    ''' controls get IDs "MenuProducts" and "DataSourceProducts", the naming that rename and remove
    ''' later match on.
    ''' </summary>
    Public Shared Sub AddNewMenuNodeToDefaultSP(ByVal siteMapProvider As String)
        Dim parser As New Parser.ASPXParser
        Dim defaultSP As String = ""

        ' Get the application directory (includes "\" at end) and append ASPX file name.
        defaultSP = SharedUtils.GetApplicationDirectory()
        ' The path is put into backslash form with a trailing separator before the file name is
        ' added, whatever form the directory arrives in.
        defaultSP = defaultSP.Replace("/", "\")
        If Not defaultSP.EndsWith("\") Then
            defaultSP += "\"
        End If
        defaultSP += DEFAULTSP

        ' A missing page is not an error; the method does nothing.
        If Not File.Exists(defaultSP) Then
            ' There's no DefaultSP.aspx.
            Exit Sub
        End If

        Dim defaultSPContent As String = CommonUtils.ReadTextFile(defaultSP)
        parser.Parse(defaultSPContent)
        Dim innerDoc As Parser.Document = parser.GetRoot()

        If Not innerDoc Is Nothing AndAlso Not innerDoc.ChildTags Is Nothing AndAlso innerDoc.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In innerDoc.ChildTags
                ' FindProvider searches each subtree depth-first, so the provider named anywhere
                ' in the page stops the add.
                If FindProvider(tagElement, siteMapProvider) Then
                    ' SiteMapDataSource for the given SiteMapProvider already exists. 
                    Exit Sub
                End If
            Next
        End If

        Dim menuBuilderElement As String = NEW_MENU_ENTRY
        ' Replace fills every occurrence, so the menu's DataSourceID and the data source's ID get
        ' the same value.
        menuBuilderElement = menuBuilderElement.Replace(MENUID_PLACEHOLDER, "Menu" & siteMapProvider)
        menuBuilderElement = menuBuilderElement.Replace(DATASOURCEID_PLACEHOLDER, "DataSource" & siteMapProvider)
        menuBuilderElement = menuBuilderElement.Replace(PROVIDER_PLACEHOLDER, siteMapProvider)

        Dim menuBuilderParser As New Parser.ASPXParser
        ' The filled template is parsed separately so its tags can be attached as nodes rather
        ' than as text.
        menuBuilderParser.Parse(menuBuilderElement)
        Dim menuBuilderDoc As Parser.Document = menuBuilderParser.GetRoot()

        ' Find the contentplaceholdercontrol's content tag.
        For Each tagElement As Parser.Tag In innerDoc.ChildTags
            ' Only direct children of the page root are checked, so a Content tag nested deeper
            ' gets no menu.
            If tagElement.TagType = Global.GalvaVik.Parser.TagType.ASPX_CONTROL AndAlso Not tagElement.Prefix Is Nothing AndAlso Not tagElement.Prefix.Trim() = "" AndAlso _
                tagElement.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" AndAlso _
                Not tagElement.LocalName Is Nothing AndAlso tagElement.LocalName.ToLowerInvariant() = "content" Then
                ' Copy the menu builder controls to all content regions
                For Each contentTag As Parser.Tag In menuBuilderDoc.ChildTags
                    ' The same parsed tags are appended to each matching Content tag.
                    tagElement.ChildTags.Append(contentTag)
                Next
            End If
        Next

        Dim result = innerDoc.ToString()

        ' Writes only when the text differs and writing is allowed, so an unchanged page is never
        ' touched.
        If Not PageUtils.AreFileAndStringIdentical(defaultSP, result) Then
            If PageUtils.IsWriteAllowed(defaultSP, False, True, "saved", False) Then
                SharedUtils.WriteTextFile(defaultSP, result, False, True, "UTF8")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the asp:Menu with ID "Menu" plus the provider name and the asp:SiteMapDataSource
    ''' with ID "DataSource" plus the name, compared ignoring case, wherever they sit. The file is
    ''' rewritten only when something matched and the text changed.
    ''' </summary>
    Public Shared Sub RemoveMenuNodeFromDefaultSP(ByVal siteMapProvider As String)
        Dim parser As New Parser.ASPXParser
        Dim defaultSP As String = ""

        ' Get the application directory (includes "\" at end) and append ASPX file name.
        defaultSP = SharedUtils.GetApplicationDirectory()
        defaultSP = defaultSP.Replace("/", "\")
        If Not defaultSP.EndsWith("\") Then
            defaultSP += "\"
        End If
        defaultSP += DEFAULTSP

        If Not File.Exists(defaultSP) Then
            ' There's no DefaultSP.aspx.
            Exit Sub
        End If

        Dim defaultSPContent As String = CommonUtils.ReadTextFile(defaultSP)
        parser.Parse(defaultSPContent)
        Dim innerDoc As Parser.Document = parser.GetRoot()

        Dim deletedTags As New List(Of Parser.Tag)

        If Not innerDoc Is Nothing AndAlso Not innerDoc.ChildTags Is Nothing AndAlso innerDoc.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In innerDoc.ChildTags
                ' Tags are collected first and removed afterwards, so the tag lists are not
                ' changed while they are walked.
                deletedTags.AddRange(GetTagsToRemove(tagElement, siteMapProvider))
            Next
        End If

        If deletedTags.Count <> 0 Then
            For Each tagElement As Parser.Tag In deletedTags
                ' A tag may sit at the top level or deeper, so removal is tried at the root and
                ' then in every subtree.
                innerDoc.ChildTags.Remove(tagElement)
                If innerDoc.ChildTags.Count > 0 Then
                    For Each outerTagElement As Parser.Tag In innerDoc.ChildTags
                        ' Loop through children and remove the tagElement.
                        RemoveTagFromChildren(tagElement, outerTagElement)
                    Next
                End If
            Next

            Dim result = innerDoc.ToString()

            If Not PageUtils.AreFileAndStringIdentical(defaultSP, result) Then
                If PageUtils.IsWriteAllowed(defaultSP, False, True, "saved", False) Then
                    SharedUtils.WriteTextFile(defaultSP, result, False, True, "UTF8")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as RemoveMenuNodeFromDefaultSP, but the empty provider name makes GetTagsToRemove
    ''' match every asp:Menu and asp:SiteMapDataSource in the page.
    ''' </summary>
    Public Shared Sub RemoveAllMenuNodesFromDefaultSP()
        Dim parser As New Parser.ASPXParser
        Dim defaultSP As String = ""

        ' Get the application directory (includes "\" at end) and append ASPX file name.
        defaultSP = SharedUtils.GetApplicationDirectory()
        defaultSP = defaultSP.Replace("/", "\")
        If Not defaultSP.EndsWith("\") Then
            defaultSP += "\"
        End If
        defaultSP += DEFAULTSP

        If Not File.Exists(defaultSP) Then
            ' There's no DefaultSP.aspx.
            Exit Sub
        End If

        Dim defaultSPContent As String = CommonUtils.ReadTextFile(defaultSP)
        parser.Parse(defaultSPContent)
        Dim innerDoc As Parser.Document = parser.GetRoot()

        Dim deletedTags As New List(Of Parser.Tag)

        If Not innerDoc Is Nothing AndAlso Not innerDoc.ChildTags Is Nothing AndAlso innerDoc.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In innerDoc.ChildTags
                deletedTags.AddRange(GetTagsToRemove(tagElement, ""))
            Next
        End If

        If deletedTags.Count <> 0 Then
            For Each tagElement As Parser.Tag In deletedTags
                innerDoc.ChildTags.Remove(tagElement)
                If innerDoc.ChildTags.Count > 0 Then
                    For Each outerTagElement As Parser.Tag In innerDoc.ChildTags
                        ' Loop through children and remove the tagElement.
                        RemoveTagFromChildren(tagElement, outerTagElement)
                    Next
                End If
            Next

            Dim result = innerDoc.ToString()

            If Not PageUtils.AreFileAndStringIdentical(defaultSP, result) Then
                If PageUtils.IsWriteAllowed(defaultSP, False, True, "saved", False) Then
                    SharedUtils.WriteTextFile(defaultSP, result, False, True, "UTF8")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes tagToRemove from parentTag's children, then repeats in each remaining child, so
    ''' every occurrence in the subtree is removed. A tag without children ends the recursion.
    ''' </summary>
    Private Shared Sub RemoveTagFromChildren(ByVal tagToRemove As Parser.Tag, ByRef parentTag As Parser.Tag)
        ' Search one level deeper in the children of the current child element to see if we want to remove the tagToRemove tag.

        If parentTag.ChildTags.Count = 0 Then
            Exit Sub
        End If

        parentTag.ChildTags.Remove(tagToRemove)

        If parentTag.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In parentTag.ChildTags
                RemoveTagFromChildren(tagToRemove, tagElement)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renames the control pair of provider oldName to newName in DefaultSP.aspx. With "Products"
    ''' and "Catalog", "MenuProducts" becomes "MenuCatalog" with DataSourceID "DataSourceCatalog",
    ''' and "DataSourceProducts" becomes "DataSourceCatalog" with SiteMapProvider "Catalog". A blank
    ''' newName or a missing page ends the call with no change.
    ''' </summary>
    Public Shared Sub RenameMenuProviderInDefaultSP(ByVal oldName As String, ByVal newName As String)
        Dim parser As New Parser.ASPXParser
        Dim defaultSP As String = ""

        If newName Is Nothing OrElse newName.Trim() = "" Then
            ' This case should never happen, but we still have to check.
            Exit Sub
        End If

        ' Get the application directory (includes "\" at end) and append ASPX file name.
        defaultSP = SharedUtils.GetApplicationDirectory()
        defaultSP = defaultSP.Replace("/", "\")
        If Not defaultSP.EndsWith("\") Then
            defaultSP += "\"
        End If
        defaultSP += DEFAULTSP

        If Not File.Exists(defaultSP) Then
            ' There's no DefaultSP.aspx.
            Exit Sub
        End If

        Dim defaultSPContent As String = CommonUtils.ReadTextFile(defaultSP)
        parser.Parse(defaultSPContent)
        Dim innerDoc As Parser.Document = parser.GetRoot()

        If Not innerDoc Is Nothing AndAlso Not innerDoc.ChildTags Is Nothing AndAlso innerDoc.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In innerDoc.ChildTags
                ProcessTagForRenameMenu(oldName, newName, tagElement)
            Next
        End If

        ' Serialized and compared even when nothing was renamed; the comparison keeps an unchanged
        ' page from being written.
        Dim result = innerDoc.ToString()

        If Not PageUtils.AreFileAndStringIdentical(defaultSP, result) Then
            If PageUtils.IsWriteAllowed(defaultSP, False, True, "saved", False) Then
                SharedUtils.WriteTextFile(defaultSP, result, False, True, "UTF8")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks this tag, then always recurses into its children, so every matching control in the
    ''' page is renamed, not just the first.
    ''' </summary>
    Private Shared Sub ProcessTagForRenameMenu(ByVal oldName As String, ByVal newName As String, ByVal tag As Parser.Tag)
        If newName Is Nothing OrElse newName.Trim() = "" Then
            ' This case should never happen, but we still have to check.
            Exit Sub
        End If

        If tag.TagType = Parser.TagType.ASPX_CONTROL AndAlso Not tag.Prefix Is Nothing AndAlso Not tag.Prefix.Trim() = "" AndAlso _
            tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
            ' Old IDs are compared ignoring case, while new ones are written with the fixed "Menu"
            ' and "DataSource" prefixes.
            If tag.LocalName.ToLowerInvariant() = "menu" Then
                If Not tag.Attributes.Item("ID") Is Nothing Then
                    If tag.Attributes.Item("ID").Value.ToLowerInvariant() = "menu" & oldName.ToLowerInvariant() Then
                        tag.Attributes.Item("ID").Value = "Menu" & newName
                        tag.Attributes.Item("DataSourceID").Value = "DataSource" & newName
                    End If
                End If
            ElseIf tag.LocalName.ToLowerInvariant() = "sitemapdatasource" Then
                If Not tag.Attributes.Item("ID") Is Nothing Then
                    If tag.Attributes.Item("ID").Value.ToLowerInvariant() = "datasource" & oldName.ToLowerInvariant() Then
                        tag.Attributes.Item("ID").Value = "DataSource" & newName
                        tag.Attributes.Item("SiteMapProvider").Value = newName
                    End If
                End If
            End If
        End If

        If tag.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In tag.ChildTags
                ProcessTagForRenameMenu(oldName, newName, tagElement)
            Next
        End If
    End Sub

    ''' <summary>
    ''' True when this tag or any descendant is an asp-prefixed control whose SiteMapProvider
    ''' attribute equals prName; the search stops at the first hit.
    ''' </summary>
    Private Shared Function FindProvider(ByVal tag As Parser.Tag, ByVal prName As String) As Boolean
        If tag.TagType = Parser.TagType.ASPX_CONTROL AndAlso Not tag.Prefix Is Nothing AndAlso Not tag.Prefix.Trim() = "" AndAlso _
       tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
            If Not tag.Attributes.Item("SiteMapProvider") Is Nothing AndAlso tag.Attributes.Item("SiteMapProvider").Value = prName Then
                ' The attribute value matches the passed-in provider name.
                Return True
            End If
        End If

        If tag.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In tag.ChildTags
                If FindProvider(tagElement, prName) Then
                    ' A child uses the provider.
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Collects matching asp:Menu and asp:SiteMapDataSource tags in this subtree. A matched tag is
    ''' returned alone without searching inside it; otherwise each child is searched and the results
    ''' merged. An empty prName matches every such tag regardless of its ID.
    ''' </summary>
    Private Shared Function GetTagsToRemove(ByVal tag As Parser.Tag, ByVal prName As String) As List(Of Parser.Tag)
        Dim removeTags As New List(Of Parser.Tag)

        If tag.TagType = Parser.TagType.ASPX_CONTROL AndAlso Not tag.Prefix Is Nothing AndAlso Not tag.Prefix.Trim() = "" AndAlso _
            tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
            If tag.LocalName.ToLowerInvariant() = "menu" Then
                If prName = "" Then
                    ' No provider name was passed in to check against; meaning, we want to remove ALL menu controls in the file.
                    removeTags.Add(tag)
                    Return removeTags
                ElseIf Not tag.Attributes.Item("ID") Is Nothing Then
                    If tag.Attributes.Item("ID").Value.ToLowerInvariant() = "menu" & prName.ToLowerInvariant() Then
                        ' The attribute value matches the passed-in provider name; meaning the TagElement needs to be removed.
                        removeTags.Add(tag)
                        Return removeTags
                    End If
                End If
            ElseIf tag.LocalName.ToLowerInvariant() = "sitemapdatasource" Then
                If prName = "" Then
                    ' No provider name was passed in to check against; meaning, we want to remove ALL datasource controls in the file.
                    removeTags.Add(tag)
                    Return removeTags
                ElseIf Not tag.Attributes.Item("ID") Is Nothing AndAlso tag.Attributes.Item("ID").Value.ToLowerInvariant() = "datasource" & prName.ToLowerInvariant() Then
                    ' The attribute value matches the passed-in provider name; meaning the TagElement needs to be removed.
                    removeTags.Add(tag)
                    Return removeTags
                End If
            End If
        End If

        If tag.ChildTags.Count > 0 Then
            For Each tagElement As Parser.Tag In tag.ChildTags
                removeTags.AddRange(GetTagsToRemove(tagElement, prName))
            Next
        End If

        Return removeTags
    End Function

#End Region

End Class

End Namespace
