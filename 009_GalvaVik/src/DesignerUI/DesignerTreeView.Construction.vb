' Builds the left-hand designer panel as a tabbed navigator with two tree views, one for pages and
' code files and one for databases, and keeps shortcut fields to well-known nodes in those trees.
' The constructor styles the tabs, gives each tree the same image list, creates the context menu
' and reserved folder names, and subscribes to the main form's entity change events when a main
' form instance exists. Nodes are added through the two tree-specific wrappers, which both go
' through AddNode. Clear empties both trees and sets the shortcut fields back to Nothing, so they
' stay Nothing until a later rebuild assigns them again.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Information
Imports GalvaVik.DesignerUI.Main
Imports System.Windows.Forms
Imports ComponentFactory.Krypton.Toolkit
Imports genghis
Imports ComponentFactory.Krypton.Navigator
Namespace DesignerUI
Partial Friend Class DesignerTreeView
    Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

    ''' <summary>
    ''' These five default-node properties just read and write cached shortcut fields; Clear sets
    ''' each of them back to Nothing.
    ''' </summary>
    Friend Property DefaultMobileMasterPageNode() As DesignerTreeNode
        Get
            Return _defaultMobileMasterPageNode
        End Get
        Set(ByVal value As DesignerTreeNode)
            _defaultMobileMasterPageNode = value
        End Set
    End Property
    Friend Property DefaultTopMasterPageNode() As DesignerTreeNode
        Get
            Return _defaultTopMasterPageNode
        End Get
        Set(ByVal value As DesignerTreeNode)
            _defaultTopMasterPageNode = value
        End Set
    End Property
    Friend Property DefaultTopMasterPageMobileNode() As DesignerTreeNode
        Get
            Return _defaultTopMasterPageMobileNode
        End Get
        Set(ByVal value As DesignerTreeNode)
            _defaultTopMasterPageMobileNode = value
        End Set
    End Property
    Friend Property DefaultMobileMenuNode() As DesignerTreeNode
        Get
            Return _defaultMobileMenuNode
        End Get
        Set(ByVal value As DesignerTreeNode)
            _defaultMobileMenuNode = value
        End Set
    End Property
    Friend Property DefaultMenuNode() As DesignerTreeNode
        Get
            Return _defaultMenuNode
        End Get
        Set(ByVal value As DesignerTreeNode)
            _defaultMenuNode = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside; the backing field is assigned elsewhere in the class and reset to
    ''' Nothing by Clear.
    ''' </summary>
    Friend ReadOnly Property DatabaseLayerNode() As DesignerTreeNode
        Get
            Return _databaseLayerNode
        End Get
    End Property

    Friend ReadOnly Property BaseClassFilesNode() As DesignerTreeNode
        Get
            Return _baseClassFilesNode
        End Get
    End Property

    ''' <summary>
    ''' Shared, so one flag value is seen by every DesignerTreeView instance rather than per panel.
    ''' </summary>
    Friend Shared Property IgnoreTab() As Boolean
        Get
            Return _ignoreTab
        End Get
        Set(ByVal value As Boolean)
            _ignoreTab = value
        End Set
    End Property

    Private Property IsCollapsing() As Boolean
        Get
            Return _isCollapsing
        End Get
        Set(ByVal value As Boolean)
            _isCollapsing = value
        End Set
    End Property

    ''' <summary>
    ''' Cleared to Nothing by Clear along with the other cached nodes.
    ''' </summary>
    Friend Property PreviousSelectedNode() As DesignerTreeNode
        Get
            Return _previousSelectedNode
        End Get
        Set(ByVal Value As DesignerTreeNode)
            _previousSelectedNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing gives False. Folder and Generic nodes give True unless their text is exactly
    ''' "Databases"; for example a Generic node "Images" gives True, a Folder node "Databases" gives
    ''' False, and "databases" in lower case gives True because String.Equals here is
    ''' case-sensitive. Every other node type gives False.
    ''' </summary>
    Friend Shared Function IgnoreNodeSelectionType(ByVal node As DesignerTreeNode) As Boolean
        If IsNothing(node) Then
            Return False
        End If
        If node.NodeType = DesignerTreeNode.TreeNodeType.Folder OrElse node.NodeType = DesignerTreeNode.TreeNodeType.Generic Then
            If Not node.Text.Equals("Databases") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The getter prefers the class's live SelectedNode and only falls back to the
    ''' _CurrentSelectedNode field when nothing is selected. The setter writes SelectedNode only, so
    ''' the fallback field keeps whatever value was last stored in it.
    ''' </summary>
    Friend Property CurrentSelectedNode() As System.Windows.Forms.TreeNode
        Get
            ' return current node if available 
            If Me.SelectedNode Is Nothing Then
                Return _CurrentSelectedNode
            End If
            Return Me.SelectedNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            Me.SelectedNode = value
        End Set
    End Property

    ''' <summary>
    ''' Setup order here is tabs first, then an image list for each tree, then the context menu and
    ''' reserved folder names, and finally the event subscription.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        InitializeTabs()
        LoadImages(codeTree)
        LoadImages(dbTree)
        CreateContextMenu()
        InitializeReservedFolderNames()

        ' When no main form instance exists, the panel is still built but does not listen for
        ' entity changes.
        Dim mainFormInstance As MainForm = MainForm.Instance

        If Not mainFormInstance Is Nothing Then
            Dim mainEntityChangeHandler As EntityChangeEventHandler = mainFormInstance.MainEntityChangeHandler

            AddHandler mainEntityChangeHandler.EntityChangeEvent, AddressOf HandleEntityChange
        End If


    End Sub

    Private Sub InitializeTabs()
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(0)

        ' Enum values given as plain numbers are cast into the Krypton enum types here and below;
        ' they are applied as they stand.
        Me.NavigatorMode = CType(16, ComponentFactory.Krypton.Navigator.NavigatorMode)
        Me.AllowPageDrag = False
        Me.AllowTabFocus = False

        Me.PaletteMode = CType(9, ComponentFactory.Krypton.Toolkit.PaletteMode)
        Me.CustomPalette.AllowFormChrome = ComponentFactory.Krypton.Toolkit.InheritBool.False
        Me.CustomPalette.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.ProfessionalSystem
        Me.CustomPalette.TabStyles.TabCommon.StateNormal.Back.Color1 = Color.Khaki
        Me.CustomPalette.TabStyles.TabCommon.StateNormal.Back.Color2 = Color.Khaki
        ' The custom palette is adjusted first and then assigned, so tabs in the normal state draw
        ' with a flat khaki background on top of the ProfessionalSystem base.
        Me.Palette = CustomPalette
        ' Tab text is one point larger than the control font in every state, bold only for the
        ' selected tab.
        Me.StateNormal.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Regular)
        Me.StateSelected.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Bold)
        Me.StateTracking.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Regular)

        Bar.BarOrientation = ComponentFactory.Krypton.Toolkit.VisualOrientation.Right
        Bar.ItemOrientation = ComponentFactory.Krypton.Toolkit.ButtonOrientation.FixedRight
        Bar.ItemSizing = ComponentFactory.Krypton.Navigator.BarItemSizing.SameHeight
        Bar.TabStyle = ComponentFactory.Krypton.Toolkit.TabStyle.HighProfile
        Bar.TabBorderStyle = CType(10, ComponentFactory.Krypton.Toolkit.TabBorderStyle)

        ' Close and context buttons are hidden and given no action, so tabs cannot be closed or
        ' given a context menu from the tab bar.
        Button.CloseButtonAction = ComponentFactory.Krypton.Navigator.CloseButtonAction.None
        Button.CloseButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide
        Button.ContextButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide
        Button.ContextButtonAction = ComponentFactory.Krypton.Navigator.ContextButtonAction.None
        Button.ButtonDisplayLogic = ComponentFactory.Krypton.Navigator.ButtonDisplayLogic.Context
        Button.NextButtonAction = CType(2, ComponentFactory.Krypton.Navigator.DirectionButtonAction)
        Button.PreviousButtonAction = CType(2, ComponentFactory.Krypton.Navigator.DirectionButtonAction)

        Me.codeTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.codeTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        ' With HideSelection off, the selected node stays highlighted while focus is elsewhere,
        ' for example in an editor.
        Me.codeTree.HideSelection = False

        Me.dbTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dbTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dbTree.HideSelection = False

        Me.codeTab.Text = "Pages"
        Me.dbTab.Text = "Databases"
        Me.docTab.Text = "Documentation"
        ' Only codeTab and dbTab are added to Pages below; docTab gets its text but stays hidden.
        Me.docTab.Visible = False

        Me.codeTab.Controls.Add(Me.codeTree)
        Me.dbTab.Controls.Add(Me.dbTree)

        ' The order of these Add calls fixes the tab order: Pages first, then Databases.
        Me.Pages.Add(Me.codeTab)
        Me.Pages.Add(Me.dbTab)
    End Sub

    Friend Sub Pages_SelectionChanged(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) Handles Me.SelectedPageChanged
        ' Switching between tabs refreshes which live preview buttons are enabled.
        EnableLivePreviewButtons()
    End Sub

    ''' <summary>
    ''' Passes the code tree to AddNode; parentNode is ByRef, but AddNode never reassigns it. Nodes
    ''' are unsorted unless the caller asks.
    ''' </summary>
    Private Function AddNodeToCodeTree(ByRef parentNode As DesignerTreeNode, _
                                ByVal text As String, ByVal imageIndex As Integer, _
                                ByVal selectedImageIndex As Integer, _
                                ByVal typeOfNode As DesignerTreeNode.TreeNodeType, _
                                ByVal nodeStatus As DesignerTreeNode.TreeNodeStatusType, _
                                Optional ByVal sorted As Boolean = False) As DesignerTreeNode
        Return AddNode(codeTree, parentNode, text, imageIndex, selectedImageIndex, typeOfNode, nodeStatus, sorted)
    End Function

    ''' <summary>
    ''' Same as AddNodeToCodeTree but targets the database tree.
    ''' </summary>
    Private Function AddNodeToDBTree(ByRef parentNode As DesignerTreeNode, _
                                     ByVal text As String, ByVal imageIndex As Integer, _
                                     ByVal selectedImageIndex As Integer, _
                                     ByVal typeOfNode As DesignerTreeNode.TreeNodeType, _
                                     ByVal nodeStatus As DesignerTreeNode.TreeNodeStatusType, _
                                     Optional ByVal sorted As Boolean = False) As DesignerTreeNode
        Return AddNode(dbTree, parentNode, text, imageIndex, selectedImageIndex, typeOfNode, nodeStatus, sorted)
    End Function

    ''' <summary>
    ''' Under a parent the node goes through DesignerTreeNode.AddNode. Without one it is a top node
    ''' of the tree; a top node with the same text is reused.
    ''' </summary>
    Private Function AddNode(ByVal tree As PrunableTreeView, ByRef parentNode As DesignerTreeNode, _
                             ByVal text As String, ByVal imageIndex As Integer, _
                             ByVal selectedImageIndex As Integer, _
                             ByVal typeOfNode As DesignerTreeNode.TreeNodeType, _
                             ByVal nodeStatus As DesignerTreeNode.TreeNodeStatusType, _
                             ByVal sorted As Boolean) As DesignerTreeNode
        ' With a parent, the tree argument is not used; the parent's own AddNode decides
        ' placement, sorting and any duplicate handling.
        If Not IsNothing(parentNode) Then
            Return parentNode.AddNode(text, imageIndex, selectedImageIndex, typeOfNode, nodeStatus, sorted)
        End If
        ' At the top level, the first node whose text matches is returned as-is, so its image,
        ' type and status are not updated from the arguments. For example, adding "Root" twice
        ' with no parent gives back the same node both times. The CType throws if that top node is
        ' a plain TreeNode.
        For Each topNode As TreeNode In tree.Nodes
            If topNode.Text = text Then Return CType(topNode, DesignerTreeNode)
        Next
        ' A new top-level node is appended at the end; the sorted flag has no effect at this
        ' level.
        Dim newNode As New DesignerTreeNode(text, imageIndex, selectedImageIndex, typeOfNode, nodeStatus)
        tree.Nodes.Add(newNode)
        Return newNode
    End Function

    ''' <summary>
    ''' Empties both trees and forgets every node shortcut, so the next refresh builds them again
    ''' for the application being opened.
    ''' </summary>
    Friend Sub Clear()
        ' Mono's Nodes.Clear keeps a selected node below the top level as SelectedNode, out of any tree.
        codeTree.SelectedNode = Nothing
        ' The SelectedNode reset comes before Nodes.Clear because of the Mono behaviour noted
        ' above.
        codeTree.Nodes.Clear()
        dbTree.Nodes.Clear()
        ' Dropping every shortcut makes properties such as DatabaseLayerNode and
        ' BaseClassFilesNode return Nothing until a rebuild assigns them again.
        _rootNode = Nothing
        _databaseNode = Nothing
        _generatedApplicationNode = Nothing
        _documentationNode = Nothing
        _presentationLayerNode = Nothing
        _businessLayerNode = Nothing
        _dataAccessLayerNode = Nothing
        _controllersNode = Nothing
        _startPageNode = Nothing
        _mobileStartPageNode = Nothing
        _defaultMasterPageNode = Nothing
        _defaultMobileMasterPageNode = Nothing
        _defaultTopMasterPageNode = Nothing
        _defaultTopMasterPageMobileNode = Nothing
        _defaultMobileMenuNode = Nothing
        _defaultMenuNode = Nothing
        _databaseLayerNode = Nothing
        _baseClassFilesNode = Nothing
        _previousSelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Each tree gets its own new ImageList with the same images in the same order. The position of
    ''' each Add call is the image index that callers pass as imageIndex and selectedImageIndex, as
    ''' the trailing comments number them. Inserting or removing an image anywhere but the end
    ''' shifts every later index and changes the icons shown by existing callers.
    ''' </summary>
    Private Sub LoadImages(ByVal tree As PrunableTreeView)
        tree.ImageList = New System.Windows.Forms.ImageList
        ' Each image is read through MainForm.LoadImageResource by its file name.
        tree.ImageList.Images.Add(MainForm.LoadImageResource("myapp.gif")) '0 project
        tree.ImageList.Images.Add(MainForm.LoadImageResource("html.gif")) '1 build document
        tree.ImageList.Images.Add(MainForm.LoadImageResource("database.gif")) '2 database
        tree.ImageList.Images.Add(MainForm.LoadImageResource("view_application.gif")) '3 lookup and reference
        tree.ImageList.Images.Add(MainForm.LoadImageResource("help_contents.gif")) '4 help_contents.gif
        tree.ImageList.Images.Add(MainForm.LoadImageResource("folder.gif")) '5 Folder 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("folder_aspx.gif")) '6 Folder ASPX
        tree.ImageList.Images.Add(MainForm.LoadImageResource("folder_vb.gif")) '7 Folder VB
        tree.ImageList.Images.Add(MainForm.LoadImageResource("folder_cs.gif")) '8 Folder CS
        tree.ImageList.Images.Add(MainForm.LoadImageResource("folder_sql.gif")) '9 Folder SQL
        tree.ImageList.Images.Add(MainForm.LoadImageResource("mydoc.gif")) '10 FAQ
        tree.ImageList.Images.Add(MainForm.LoadImageResource("aspx.gif")) '11 ASPX
        tree.ImageList.Images.Add(MainForm.LoadImageResource("aspx.vb.gif")) '12 ASPX.VB
        tree.ImageList.Images.Add(MainForm.LoadImageResource("aspx_start.gif")) '13 ASPXStart
        tree.ImageList.Images.Add(MainForm.LoadImageResource("SharePointASPXDefaultMaster.gif")) '14 SharePointASPXDefaultMaster 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("ascx.gif"))  '15 ASCX 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("ascx.vb.gif"))   '16 ASCX.VB
        tree.ImageList.Images.Add(MainForm.LoadImageResource("vb.gif")) '17 VB
        tree.ImageList.Images.Add(MainForm.LoadImageResource("cs.gif")) '18 CS
        tree.ImageList.Images.Add(MainForm.LoadImageResource("sql.gif")) '19 SQL
        tree.ImageList.Images.Add(MainForm.LoadImageResource("image.gif")) '20 Images
        tree.ImageList.Images.Add(MainForm.LoadImageResource("config.gif")) '21 CONFIG
        tree.ImageList.Images.Add(MainForm.LoadImageResource("css.gif")) '22 CSS
        tree.ImageList.Images.Add(MainForm.LoadImageResource("Blank.gif")) '23 BLANK
        tree.ImageList.Images.Add(MainForm.LoadImageResource("table_normal.gif")) '24 TABLE NORMAL
        tree.ImageList.Images.Add(MainForm.LoadImageResource("table_unlinked.gif"))  '25 TABLE UNLINKED
        tree.ImageList.Images.Add(MainForm.LoadImageResource("view_normal.gif"))  '26 VIEW NORMAL
        tree.ImageList.Images.Add(MainForm.LoadImageResource("view_unlinked.gif"))  '27 VIEW UNLINKED
        tree.ImageList.Images.Add(MainForm.LoadImageResource("query.gif"))  '28 QUERY 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("report.gif"))  '29 Report 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("word.gif"))  '30 Word 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("sitemap.gif"))  '31 XML SiteMap 
        tree.ImageList.Images.Add(MainForm.LoadImageResource("DefaultMasterPage.gif"))  '32 DefaultMasterPage
        tree.ImageList.Images.Add(MainForm.LoadImageResource("databaseField.gif"))  '33 DatabaseField
        tree.ImageList.Images.Add(MainForm.LoadImageResource("MobileASPX.gif"))  '34 MobileASPX
        tree.ImageList.Images.Add(MainForm.LoadImageResource("MobileASPXStart.gif"))  '35 MobileASPXStart
        tree.ImageList.Images.Add(MainForm.LoadImageResource("MobileASCX.gif"))   '36 MobileASCX
        tree.ImageList.Images.Add(MainForm.LoadImageResource("MobileASCXStart.gif"))   '37 MobileASCXStart
        tree.ImageList.Images.Add(MainForm.LoadImageResource("ASXCStart.gif")) '38 ASCXStart
        tree.ImageList.Images.Add(MainForm.LoadImageResource("SharePointMobileASPXDefaultMaster.gif")) '39 SharePointMobileASPXDefaultMaster
        tree.ImageList.Images.Add(MainForm.LoadImageResource("ASPXDefaultMaster.gif")) '40 ASPXDefaultMaster
        ' This is the last image, so valid indexes run from 0 to 41, 42 images in all.
        tree.ImageList.Images.Add(MainForm.LoadImageResource("MobileASPXDefaultMaster.gif")) '41 MobileASPXDefaultMaster

    End Sub

End Class
End Namespace
