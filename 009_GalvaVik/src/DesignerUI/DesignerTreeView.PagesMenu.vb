' Builds the new-page submenu from the master page definition files and decides which code and
' view commands are enabled for the node selected in the tree. PopulatePagesMenu runs again every
' time the context menu pops up. The submenu therefore always reflects the current Master Pages
' folder, the default desktop and mobile master page nodes, and whether the project has mobile
' pages. CanCCMenuBeEnabled answers from the current component definition or from the selected
' file's path. EnableLivePreviewButtons works out enable and press flags from the node type, lets
' tab selection and the tables-and-fields setting override them, and then applies them to toolbar
' buttons and View menu items.
Imports System.IO
Imports BaseClasses.Utils
Imports DataClassGen.Library
Imports DeploymentLibrary
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Design
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.Settings
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Licensing
Imports Genghis.Windows.Forms

Namespace DesignerUI
    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region "Setting Top Level Nodes"
        ''' <summary>
        ''' Rebuilds pageMenu from scratch. It adds one entry per master-type XML definition in the
        ''' application's Master Pages folder, then the fixed entries for new ASPX, ASCX, master and
        ''' mobile master pages. If the application name is Nothing or empty, it returns after
        ''' clearing, which leaves the menu empty.
        ''' </summary>
        Friend Sub PopulatePagesMenu(ByVal pageMenu As CoolMenuItem)
            ' Clearing first stops repeated popups from piling up duplicate entries.
            pageMenu.MenuItems.Clear()


            ' this code is used for shortcuts being double fired
            Dim designerForm As Main.MainForm = Main.MainForm.Instance
            If Not IsNothing(designerForm) Then
                ' Reset on every rebuild, before the CtrlN and CtrlM shortcuts are reassigned to
                ' the newly created items below.
                designerForm.SuppressShortcutRepeat = 0
            End If

            If Not IsNothing(ApplicationFunctions.GetApplicationName()) Then
                If ApplicationFunctions.GetApplicationName() = "" Then
                    Return
                End If
            Else
                Return
            End If
            'This method reads the files in the Master Pages subdirectory and creates the 
            Dim masterPagesDirectory As New DirectoryInfo(SharedUtils.GetApplicationPath("Master Pages", "", ""))

            ' GetFiles is not filtered, so every file is listed and non-XML files are skipped in
            ' the loop. A missing folder makes GetFiles throw DirectoryNotFoundException.
            Dim files() As FileInfo = masterPagesDirectory.GetFiles

            ' check if project has mobile pages
            Dim hasMobilePages As Boolean = HasMobile()

            For Each masterFile As FileInfo In files
                ' String.Equals is ordinal and case-sensitive here, so a file named "Main.XML" is
                ' skipped.
                If masterFile.Extension.Equals(".xml") Then
                    Dim pageDefinition As ComponentDefinition = New ComponentDefinition(masterFile.FullName)

                    'check Cdf is a Page not MasterPage and sub type is not SharePointDefault
                    If Not pageDefinition Is Nothing AndAlso pageDefinition.GetSelfAttribute("Type", Nothing).Equals("Master", StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso Not pageDefinition.GetSelfAttribute("SubType", Nothing).Equals("SharePointDefault", StringComparison.InvariantCultureIgnoreCase) Then
                        ' The text is the file name without its extension plus menuTextSuffix, so
                        ' "Main.xml" becomes "Main" followed by the suffix. All items share
                        ' miNewPage_Click as their handler.
                        Dim mi As New MenuItem(Path.GetFileNameWithoutExtension(masterFile.FullName) & menuTextSuffix, AddressOf miNewPage_Click)
                        Dim item As New CoolMenuItem(mi)

                        ' The device size decides both the icon for the default mobile master and
                        ' whether the item is added at all.
                        Dim dsSize As Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(masterFile.FullName, True)

                        ' Paths are compared after lowercasing, trimming and turning "/" into "\",
                        ' so "C:/App/Master Pages/Main.xml" matches "c:\app\master
                        ' pages\main.xml". Because of the ElseIf, a file that matches both default
                        ' nodes only gets the CtrlN treatment.
                        If Not DefaultMasterPageNode Is Nothing AndAlso Not DefaultMasterPageNode.CBFFile Is Nothing _
                          AndAlso DefaultMasterPageNode.CBFFile.ToLowerInvariant().Trim().Replace("/", "\") = _
                                    masterFile.FullName.ToLowerInvariant().Trim().Replace("/", "\") Then
                            item.Image = codeTree.ImageList.Images(40)
                            item.Shortcut = Shortcut.CtrlN
                        ElseIf Not DefaultMobileMasterPageNode Is Nothing AndAlso Not DefaultMobileMasterPageNode.CBFFile Is Nothing _
                          AndAlso DefaultMobileMasterPageNode.CBFFile.ToLowerInvariant().Trim().Replace("/", "\") = _
                                    masterFile.FullName.ToLowerInvariant().Trim().Replace("/", "\") Then
                            ' A small device size picks a different image index from every other
                            ' size.
                            If dsSize = Cdf.Constants.DeviceSizeEnum.Small Then
                                item.Image = codeTree.ImageList.Images(41)
                            Else
                                item.Image = codeTree.ImageList.Images(40)
                            End If
                            item.Shortcut = Shortcut.CtrlM
                        End If

                        ' Small-device masters are left out only when the project has no mobile
                        ' pages. hasMobilePages False with dsSize Small gives False; every other
                        ' combination gives True.
                        Dim allowToAdd As Boolean = If(Not hasMobilePages AndAlso dsSize = Cdf.Constants.DeviceSizeEnum.Small, False, True)

                        'For uncategorized pages use following condition
                        If allowToAdd Then
                            pageMenu.MenuItems.Add(item)
                        End If

                        ' When _showNewASPXPages is False, the added items stay in the collection
                        ' but are hidden.
                        item.Visible = _showNewASPXPages
                    End If
                End If
            Next

            ' The separators bracket the new ASPX entry only when those entries are shown.
            If (_showNewASPXPages) Then
                pageMenu.MenuItems.Add(New CoolMenuItem("-"))
                pageMenu.MenuItems.Add(miNewASPXPage)
                pageMenu.MenuItems.Add(New CoolMenuItem("-"))
            End If

            ' These three entries are always appended last, in this order, even when no master
            ' files were found.
            pageMenu.MenuItems.Add(miNewASCXPage)
            pageMenu.MenuItems.Add(miNewMasterPage)
            pageMenu.MenuItems.Add(miNewMobileMasterPage)
        End Sub
#End Region

        ''' <summary>
        ''' Rebuilds miNewPage each time the context menu opens, so files added to or removed from
        ''' the Master Pages folder appear without a restart.
        ''' </summary>
        Private Sub ctxMenu_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenu.Popup
            PopulatePagesMenu(miNewPage)

        End Sub


        ''' <summary>
        ''' Returns True whenever GetCurrentCBF returns a definition. Otherwise it returns True only
        ''' for a DesignerTreeNode whose Tag is a string path ending in .cs or .vb and containing
        ''' the business layer or data access path. For example, Tag "c:\proj\dal\order.vb" with a
        ''' data access path of "C:\Proj\DAL" gives True.
        ''' </summary>
        Friend Function CanCCMenuBeEnabled() As Boolean
            Dim currentCBF As ComponentDefinition = GetCurrentCBF()
            If IsNothing(currentCBF) Then
                If Not IsNothing(CurrentSelectedNode) Then
                    If TypeOf CurrentSelectedNode Is DesignerTreeNode Then
                        If TypeOf (CType(CurrentSelectedNode, DesignerTreeNode).Tag()) Is String Then
                            Dim selectedVBFile As DesignerTreeNode = CType(CurrentSelectedNode, DesignerTreeNode)

                            Dim tagPath As String = ""
                            tagPath = CType(selectedVBFile.Tag, String)

                            ' Both sides are uppercased with the invariant culture, so the suffix
                            ' and path checks ignore case. The path check is a substring match
                            ' anywhere in the path, not a prefix match.
                            Dim pathU As String = StringUtils.InvariantUCase(tagPath)
                            If pathU.EndsWith(StringUtils.InvariantUCase(".cs")) _
                                    OrElse pathU.EndsWith(StringUtils.InvariantUCase(".vb")) Then
                                Dim BLPath As String = StringUtils.InvariantUCase(ApplicationFunctions.GetBussinessLayerPath())
                                Dim DAPath As String = StringUtils.InvariantUCase(ApplicationFunctions.GetDataAccessPath())
                                If (pathU.IndexOf(DAPath, StringComparison.InvariantCulture) >= 0) _
                                       OrElse (pathU.IndexOf(BLPath, StringComparison.InvariantCulture) >= 0) Then
                                    Return True
                                End If
                            End If
                        End If

                    End If
                End If
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Sets the Enabled and Checked state of the live preview, design mode and
        ''' tables-and-fields toolbar buttons and View menu items to suit the selected node, the
        ''' selected tab and the tables-and-fields setting.
        ''' </summary>
        Private Sub EnableLivePreviewButtons()
            Dim shouldEnableButton As Boolean = False
            Dim shouldPressButton As Boolean = False

            Dim selectedDTNode As DesignerTreeNode
            ' CurrentSelectedNode must be Nothing or a DesignerTreeNode. Nothing skips all the
            ' node-based logic below and leaves both flags False.
            selectedDTNode = CType(CurrentSelectedNode, DesignerTreeNode)

            ' Update the toolbar buttons and the View menu items to match the type of
            ' node the user just selected.
            Dim designerForm As MainForm = MainForm.Instance

            If Not IsNothing(selectedDTNode) Then

                ' Folders enable the buttons without pressing them. Master, ASCX and ASPX pages
                ' enable and press them. Code files enable them only when the form can go to the
                ' file's parent. Any other type disables them.
                Select Case selectedDTNode.NodeType
                    Case DesignerTreeNode.TreeNodeType.Folder
                        shouldEnableButton = True
                        shouldPressButton = False
                    Case DesignerTreeNode.TreeNodeType.Master
                        shouldEnableButton = True
                        shouldPressButton = True
                    Case DesignerTreeNode.TreeNodeType.Ascx
                        shouldEnableButton = True
                        shouldPressButton = True
                    Case DesignerTreeNode.TreeNodeType.Aspx
                        shouldEnableButton = True
                        shouldPressButton = True

                        '------------------------------------------------------------------------------------------------------
                        ' CSharp Class support
                    Case DesignerTreeNode.TreeNodeType.CSharpClass
                        shouldEnableButton = designerForm.CanGotoParentOfCodeFile()
                        shouldPressButton = False
                    Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                        shouldEnableButton = designerForm.CanGotoParentOfCodeFile()
                        shouldPressButton = False

                        '------------------------------------------------------------------------------------------------------
                        ' Visual Basic Class support
                    Case DesignerTreeNode.TreeNodeType.VisualBasicClass
                        shouldEnableButton = designerForm.CanGotoParentOfCodeFile()
                        shouldPressButton = False
                    Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
                        shouldEnableButton = designerForm.CanGotoParentOfCodeFile()
                        shouldPressButton = False
                    Case Else
                        shouldEnableButton = False
                        shouldPressButton = False
                End Select


                ' The order of these checks matters. The tab check runs first and may disable the
                ' buttons, then the control page check re-enables them, so a selected control page
                ' wins.
                If Not TabInterface.IsDesignAndPreviewTabSelected2(False) Then
                    ' The design and preview tab isn't selected.  Override disable and un-press the live preview buttons.
                    shouldEnableButton = False
                    shouldPressButton = False
                End If

                If TabInterface.IsControlPageSelected() Then
                    ' The Control Page is selected.  Enable the design options but un-press the live preview buttons.
                    shouldEnableButton = True
                    shouldPressButton = False
                End If
            End If

            ' This override comes after the node-based ones and also applies when no node is
            ' selected, as long as a design-and-preview page exists.
            If DesignerSettings.Current.ViewTablesAndFields Then
                If Not IsNothing(designerForm.CurrentDesignAndPreviewPage) Then
                    shouldEnableButton = True
                    shouldPressButton = True
                End If
            End If

            If Not IsNothing(designerForm) Then
                ' When enabled, pressing copies each View menu item's check state onto its toolbar
                ' button instead of forcing it on, so the menu items hold the active view.
                If shouldEnableButton Then
                    designerForm.tbbLivePreview.Enabled = shouldEnableButton
                    designerForm.tbbDesignMode.Enabled = shouldEnableButton
                    designerForm.tbbTableAndFields.Enabled = shouldEnableButton

                    designerForm.miView_LivePreview.Enabled = shouldEnableButton
                    designerForm.miView_DesignMode.Enabled = shouldEnableButton
                    designerForm.miView_TablesAndFields.Enabled = shouldEnableButton
                    If shouldPressButton Then
                        designerForm.tbbLivePreview.Checked = designerForm.miView_LivePreview.Checked
                        designerForm.tbbDesignMode.Checked = designerForm.miView_DesignMode.Checked
                        designerForm.tbbTableAndFields.Checked = designerForm.miView_TablesAndFields.Checked
                    Else
                        designerForm.tbbLivePreview.Checked = False
                        designerForm.tbbDesignMode.Checked = False
                        designerForm.tbbTableAndFields.Checked = False
                    End If
                Else
                    ' The disabled branch clears both the toolbar and the menu state for live
                    ' preview and design mode.
                    designerForm.tbbLivePreview.Enabled = False
                    designerForm.tbbLivePreview.Checked = False
                    designerForm.tbbDesignMode.Enabled = False
                    designerForm.tbbDesignMode.Checked = False

                    designerForm.tbbTableAndFields.Enabled = True

                    designerForm.miView_LivePreview.Enabled = False
                    designerForm.miView_DesignMode.Enabled = False
                    designerForm.miView_TablesAndFields.Checked = False
                End If

                ' If the tables-and-fields view is on but no design-and-preview page exists, the
                ' menu checks are set so that only tables-and-fields is checked.
                If DesignerSettings.Current.ViewTablesAndFields Then
                    If IsNothing(designerForm.CurrentDesignAndPreviewPage) Then
                        designerForm.miView_LivePreview.Checked = False
                        designerForm.miView_DesignMode.Checked = False
                        designerForm.miView_TablesAndFields.Checked = True
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
