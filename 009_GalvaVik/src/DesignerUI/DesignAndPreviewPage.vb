' Backs the designer's page preview surface. Shared flags such as IsDirty and CompileRequired hold
' one value for the whole process, so any instance or caller that sets them affects every reader.
' String constants name page section types and preview file names. Sizing helpers lay out the
' mobile device frame and the preview panel inside it, in portrait or landscape. LayoutFileURL
' prefers an existing sibling .xml layout file, DisplayFileURL works back from that to the .aspx,
' .ascx or .master file to show, and VersionConflictPageRecreateContinue stops edits to a page
' whose CDF version differs from the running build until the user agrees to recreate it.
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports GalvaVik.Designer.PageLayout
Imports GalvaVik.Designer.AspNetControl
Imports INTERFACES = GalvaVik.Interfaces
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Threading
Imports System.ComponentModel
Imports EO.WebBrowser.DOM
Imports EO.WebBrowser
Imports ComponentFactory.Krypton.Toolkit
Imports ComponentFactory.Krypton.Navigator
Imports ActiproSoftware.SyntaxEditor.Extras.WebBrowser
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    Partial Friend Class DesignAndPreviewPage
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Designer-held WinForms controls for the address bar, progress bar and preview/stop
        ''' buttons; WithEvents lets handlers in this class bind to their events with Handles
        ''' clauses.
        ''' </summary>
        Friend WithEvents txtURL As System.Windows.Forms.TextBox
        Friend WithEvents lblURL As System.Windows.Forms.Label
        Friend WithEvents lblPageSection As System.Windows.Forms.Label
        Friend WithEvents pbBar1 As System.Windows.Forms.ProgressBar
        Friend WithEvents btnPreview As System.Windows.Forms.Button
        Friend WithEvents btnStop As System.Windows.Forms.Button
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#Region " Shared Variables "
        Private Shared myLocation As String = "LivePreview" ' This is used for logging statements.
        ''' <summary>
        ''' Shared, so one refresh request is seen by every instance of this control rather than
        ''' tracked per page.
        ''' </summary>
        Friend Shared needTreeRefresh As Boolean = False

        ' This is set whenever we need to recalculate the objects list in the treeview. This
        ' may or may not result in the rebuilding of the treeview.
        Private Shared _isDirty As Boolean = True

        ' This is set whenever the state of the application changes.
        Private Shared _compileRequired As Boolean = False

        ''' <summary>
        ''' These Shared flags start as False except _firstTime, which starts as True; being Shared,
        ''' each keeps one value for the whole process.
        ''' </summary>
        Private Shared _refreshingPreviewAfterError As Boolean = False

        Private Shared _firstTime As Boolean = True
        Private Shared _buildAll As Boolean = False

        ''' <summary>
        ''' TrackingLimit is fixed at 5, and the two image paths are relative, climbing one folder
        ''' above the location they are resolved against before entering Images.
        ''' </summary>
        Private Shared isInKiller As Boolean = False
        Private Shared TrackingLimit As Integer = 5
        Private Shared BatwingImage As String = "../Images/Batwing.gif"
        Private Shared BatwingMobileImage As String = "../Images/BatwingMobile.png"
        Private Shared NavigationCancelMsg As String = "Navigation to the webpage was canceled"

        ''' <summary>
        ''' Friend string constants so other classes in the assembly compare section kinds against
        ''' the same text; the panel kinds carry a Control suffix in their value while the others
        ''' equal their own name.
        ''' </summary>
        Friend Const TypeHeader As String = "Header"
        Friend Const TypeMenu As String = "Menu"
        Friend Const TypeSearchFilter As String = "SearchFilter"
        Friend Const TypeFilter As String = "Filter"
        Friend Const TypeButtons As String = "Buttons"
        Friend Const TypePageButtons As String = "PageButtons"
        Friend Const TypeTableRowButtons As String = "TableRowButtons"
        Friend Const TypePanel As String = "PanelControl"
        Friend Const TypeBlankPanel As String = "BlankPanelControl"
        Friend Const TypeRecordPanel As String = "RecordPanelControl"
        Friend Const TypeTablePanel As String = "TablePanelControl"
        Friend Const TypeThirdPartyControl As String = "ThirdPartyControl"
        Friend Const TypeFooter As String = "Footer"
        ''' <summary>
        ''' Unlike the Type constants, these values are readable phrases containing spaces, so they
        ''' can't be mixed up with the section type names above.
        ''' </summary>
        Friend Const GlobalHeaderCtrl As String = "Global header control"
        Friend Const GlobalMenuCtrl As String = "Global menu control"
        Friend Const GlobalFooterCtrl As String = "Global footer control"
        Friend Const NoObject As String = "NoObject"

        ''' <summary>
        ''' GetTooltip picks this tooltip when IsCurrentPageProforma is True, and the Live Preview
        ''' text otherwise.
        ''' </summary>
        Private Const QuickLayout As String = "Quick Layout"
        Private Const QuickLayoutToolTip As String = "This is a Pro forma layout of the actual page." & vbCrLf & _
            "The actual page will continue to work, but if you need to modify it, it must be recreated." & vbCrLf & _
            "To recreate the page, please right click below and select any menu item."

        Private Const LivePreview As String = "Live Preview"
        Private Const LivePreviewTooTip As String = "Use the page layout spreadsheet to customize page layout." & vbCrLf & _
            "Drag databound items from the Toolbox onto your page." & vbCrLf & _
            "Customize business logic via the Formulas tab." & vbCrLf & _
            "Use the Property sheet to adjust individual controls."

        ' Properties

        ' This is set whenever we need to recalculate the objects list in the treeview. This
        ' may or may not result in the rebuilding of the treeview.
        Friend Shared Property IsDirty() As Boolean
            Get
                ' Reads and writes go straight to the Shared field, so setting IsDirty on any
                ' instance changes it for all.
                Return _isDirty
            End Get
            Set(ByVal Value As Boolean)
                _isDirty = Value
            End Set
        End Property

        ' This is set whenever the state of the application changes.
        Friend Shared Property CompileRequired() As Boolean
            Get
                ' Same Shared pattern as IsDirty: CompileRequired has no per-instance copy.
                Return _compileRequired
            End Get
            Set(ByVal Value As Boolean)
                _compileRequired = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Shared, so only one browser thread reference exists across all instances; starting
        ''' another replaces the reference held here.
        ''' </summary>
        Private Shared browserThread As Thread 'now declared shared because this thread can be initiated from hereback and forth

        ''' <summary>
        ''' _filesCount is Shared across instances, while _navigation is kept per instance.
        ''' </summary>
        Private Shared _filesCount As Integer = 0
        Private _navigation As NavigationHistory

        Private _tbxTheme As String

        ''' <summary>
        ''' Parsers for the page class and the control class, exposed through ParsedPageClass and
        ''' ParsedControlClass with no validation on set.
        ''' </summary>
        Private _parsedPageClass As CodeParser
        Private _parsedControlClass As CodeParser

        ''' <summary>
        ''' Untyped ArrayLists, so items must be cast when read back.
        ''' </summary>
        Private _menuList As ArrayList
        Private _headerList As ArrayList
        Private _footerList As ArrayList

#Region " Web Form Designer Generated Code "

        Private frmWB As System.Windows.Forms.Form

        Private components As System.ComponentModel.IContainer

        Friend WithEvents pageObjectTree As System.Windows.Forms.TreeView
        Friend WithEvents indicator As ZoomIndicator

        Friend WithEvents MainPanel As System.Windows.Forms.Panel
        Friend WithEvents DockingPanel As System.Windows.Forms.Panel
        Friend WithEvents BlockEditPanel As System.Windows.Forms.Panel
        Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
        Friend WithEvents MobilePreviewImage As System.Windows.Forms.Button
        Friend WithEvents BreadCrumbCF As ComponentFactory.Krypton.Toolkit.KryptonBreadCrumb
        Friend WithEvents DropdownPanel As System.Windows.Forms.Panel
        Friend WithEvents KryptonManager As ComponentFactory.Krypton.Toolkit.KryptonManager
        Friend WithEvents DropDownNavigationList As QuickNavigationList
        Friend WithEvents VBrowser As VirtualBrowser

        'for new toolstrip
        Friend WithEvents pnlToolStrip As System.Windows.Forms.Panel
        Friend WithEvents pnlTopControl As System.Windows.Forms.Panel
        Friend WithEvents pnlTopLiveControl As System.Windows.Forms.Panel
        Friend WithEvents btnToolStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents btnZoomStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents tbbSep3 As System.Windows.Forms.ToolStripSeparator

        Friend WithEvents blockEditor As BlockEditor
        Friend WithEvents BlankPanel As System.Windows.Forms.Panel
        Friend WithEvents BlankPanelLinkMessage As System.Windows.Forms.LinkLabel
        Friend WithEvents PreviewTitleBar As Crownwood.DotNetMagic.Controls.TitleBar
        ' Docking Manager Images
        Private _dockingImages As ImageList

        Friend WithEvents objMainDockingManager As Crownwood.DotNetMagic.Docking.DockingManager

        Friend WithEvents objPreviewPanelContent As Crownwood.DotNetMagic.Docking.Content
        Friend WithEvents toolBoxDockingContent As Crownwood.DotNetMagic.Docking.Content
        Friend WithEvents propertyDockingContent As Crownwood.DotNetMagic.Docking.Content

        Friend WithEvents qlToolTip As System.Windows.Forms.ToolTip


#End Region

        ' Flag set when we are navigating to a page so we can take the focus away from the URL text box.
        ' Flag set when the timer tick is suppressed.
        'flag set when the this.browser_BrowserDocumentComplete is 
        'supoosed to be called with preceding Browser_DocumentComplete()

        'Keep the error until and unless, a 
        'different preview is sought.
        'This one is set as false, by the navigate. 

        'This enables the nested header and the footer table in its red outline
        'Variables That prevent double adjust for the case of Mobile devices
        'first sets the value of the preview as true and then sees if any adjustment is possible?
        'turns the value off the very next time. Starts as false. 
        'Variables That prevent double adjust for the case of filter section
        'Flag set when the title width adjust is happening

        Const MaximumHeightOfDropDown As Integer = 600

        ''' <summary>
        ''' Private event, so only code inside this class can raise or handle it.
        ''' </summary>
        Private Event DisableBrowserEvent As DisableBrowserEventEventHandler

        ''' <summary>
        ''' Extensions are stored lowercase and without a leading dot; DisplayFileURL appends them
        ''' to a base name that still ends in the dot, e.g. "Orders." &amp; TypeASPX gives
        ''' "Orders.aspx".
        ''' </summary>
        Private Const TypeASCX As String = "ascx"
        Private Const TypeASPX As String = "aspx"
        Private Const TypeMASTER As String = "master"
        ''' <summary>
        ''' Fixed file names for the designer's preview host pages, kept separate from the Friend
        ''' _temp_ names below.
        ''' </summary>
        Private Const designerASPXFileName As String = "LivePreview.aspx"
        Private Const designerMASTERFileName As String = "LivePreviewMaster.aspx"
        Private Const designerMASTERSPFileName As String = "SharePointLivePreviewMaster.aspx"
        ''' <summary>
        ''' Friend, so other designer classes can refer to the same two temporary page names.
        ''' </summary>
        Friend Const applicationASPXFileName As String = "_temp_1.aspx"
        Friend Const applicationASPXFileName2 As String = "_temp_2.aspx"
        ''' <summary>
        ''' Query-string prefix; anything appended to it becomes the value of the URL parameter.
        ''' </summary>
        Friend Const toURL As String = "?URL="

        Private Const TOTALSTEPS As Integer = 250
        Private Const TOTALTIME As Double = 35.0
        Private Const SHOWAFTERFINISH As Integer = 2
        Private Const BrowserDelay As Integer = 2

        ''' <summary>
        ''' PanelTopHeight and BlockEditStartY share the value 33, and BlockEditPanelYCoOrdinate is
        ''' 24 pixels lower at 57.
        ''' </summary>
        Private Const PanelTopHeight As Integer = 33
        Private Const BlockEditStartY As Integer = 33
        Private Const BlockEditPanelYCoOrdinate As Integer = 57

        'reorganized toolstrip

        ' Keeps track of which container is the target of a Goto command.
        Private _gotoMenuType As GotoMenuType
        ' mobile

        Const _mobilePreviewImageWidth As Integer = 383
        ''' <summary>
        ''' The frame image is 383 wide by 630 high in portrait; the helpers below swap the pair for
        ''' landscape.
        ''' </summary>
        Const _mobilePreviewImageHeight As Integer = 630
        Const _mobilePreviewPanelClientScrollbar As Integer = 17
        Const _mobilePreviewPanelClientWidth As Integer = 298
        Const _mobilePreviewPanelClientHeight As Integer = 450
        Const _mobilePreviewImageOffset As Integer = 5

        ''' <summary>
        ''' Portrait returns 383x630; landscape swaps width and height to 630x383.
        ''' </summary>
        Private Function GetMobilePreviewImageSize() As System.Drawing.Size
            If _isPortraitMobilePreview Then
                Return New System.Drawing.Size(_mobilePreviewImageWidth, _mobilePreviewImageHeight)
            End If
            Return New System.Drawing.Size(_mobilePreviewImageHeight, _mobilePreviewImageWidth)
        End Function

        ''' <summary>
        ''' Centres the frame image horizontally in topLevelCtrl and pins it 5 pixels from the top.
        ''' Example: a 1000-wide panel and a 383-wide image give (1000-383)/2 = 308.5, which CInt
        ''' rounds to the even 308. If either control is Nothing, left stays 0.
        ''' </summary>
        Private Function GetMobilePreviewImageLocation(ByVal topLevelCtrl As System.Windows.Forms.Panel) As System.Drawing.Point
            Dim left As Integer = 0
            If Not IsNothing(topLevelCtrl) AndAlso Not IsNothing(MobilePreviewImage) Then
                left = CInt((topLevelCtrl.Size.Width - MobilePreviewImage.Size.Width) / 2)
            End If
            Return New System.Drawing.Point(left, _mobilePreviewImageOffset)
        End Function

        ''' <summary>
        ''' These sizes are written out directly rather than derived from the constants above, and
        ''' landscape (477x294) is not a swap of portrait (317x458).
        ''' </summary>
        Private Function GetMobilePreviewPanelClientSize() As System.Drawing.Size
            If _isPortraitMobilePreview Then
                Return New System.Drawing.Size(317, 458)
            End If
            Return New System.Drawing.Size(477, 294)
        End Function

        ''' <summary>
        ''' Centres PreviewPanel horizontally, then vertically within the frame image. Portrait
        ''' example: image at Y 5, height 630, panel height 458 gives 5 + 5 + 86 = 96. Landscape
        ''' example: image height 383, panel 294 gives (89/2 + 14) = 58.5, which CInt rounds to the
        ''' even 58, so Y = 63, and left is moved 6 pixels further left.
        ''' </summary>
        Private Function GetMobilePreviewPanelLocation(ByVal topLevelCtrl As System.Windows.Forms.Panel) As System.Drawing.Point
            Dim left As Integer = 0
            If Not IsNothing(topLevelCtrl) AndAlso Not IsNothing(PreviewPanel) Then
                left = CInt((topLevelCtrl.Size.Width - PreviewPanel.Size.Width) / 2)
            End If
            If _isPortraitMobilePreview Then
                Return New System.Drawing.Point(left, MobilePreviewImage.Location.Y + 5 + CInt((MobilePreviewImage.Size.Height - PreviewPanel.Size.Height) / 2))
            End If
            Return New System.Drawing.Point(left - 6, MobilePreviewImage.Location.Y + CInt((MobilePreviewImage.Size.Height - PreviewPanel.Size.Height) / 2 + 14))
        End Function

        ''' <summary>
        ''' Read-only view of _treeSize; no setter is exposed here.
        ''' </summary>
        Friend ReadOnly Property TreeSize() As Integer
            Get
                Return _treeSize
            End Get
        End Property

        ''' <summary>
        ''' Loaded lazily from the "Theme" option for the Large device size on first read and cached
        ''' afterwards; setting Nothing makes the next read load it from the option again.
        ''' </summary>
        Friend Property TbxTheme() As String
            Get
                If _tbxTheme Is Nothing Then
                    _tbxTheme = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                End If
                Return _tbxTheme
            End Get
            Set(ByVal Value As String)
                _tbxTheme = Value
            End Set
        End Property

        ''' <summary>
        ''' Not cached: each access reads the CDF of the current state manager, which may be
        ''' Nothing.
        ''' </summary>
        Private ReadOnly Property CompDef() As GalvaVik.Designer.Cdf.ComponentDefinition
            Get
                Return MainForm.Instance.CurrentStateManager.CDF
            End Get
        End Property

        Friend Property ParsedPageClass() As CodeParser
            Get
                Return _parsedPageClass
            End Get
            Set(ByVal Value As CodeParser)
                _parsedPageClass = Value
            End Set
        End Property

        Friend Property ParsedControlClass() As CodeParser
            Get
                Return _parsedControlClass
            End Get
            Set(ByVal Value As CodeParser)
                _parsedControlClass = Value
            End Set
        End Property

        ''' <summary>
        ''' A page counts as pro forma when its CDF version string differs from the running
        ''' major.minor.build; with no CDF loaded it is never pro forma.
        ''' </summary>
        Friend ReadOnly Property IsCurrentPageProforma() As Boolean
            Get
                If CompDef Is Nothing Then
                    Return False
                End If
                Return CompDef.GetVersionInString() <> SharedUtils.GetVersionMajorMinorBuild()
            End Get
        End Property

        Private Function GetTooltip() As String
            If IsCurrentPageProforma Then
                Return QuickLayoutToolTip
            End If
            Return LivePreviewTooTip
        End Function

        ''' <summary>
        ''' Shows or hides the top panel to match the Live Preview menu check. A DockingPanel Y of
        ''' anything but 0 is taken to mean the panel is already shown, and DockingPanel is only
        ''' moved when that state differs. Example: with a parent 800 high, showing moves it to Y 45
        ''' and height 755, and hiding restores Y 0 and height 800.
        ''' </summary>
        Friend Sub ShowTopPanel()
            Dim showPanel As Boolean = MainForm.Instance.miView_LivePreview.Checked
            Dim panelShown As Boolean = DockingPanel.Location.Y <> 0
            If showPanel <> panelShown Then
                Dim top As Integer = 0
                If showPanel Then
                    top = 45
                End If
                DockingPanel.Location = New System.Drawing.Point(DockingPanel.Location.X, top)
                DockingPanel.Size = New System.Drawing.Size(DockingPanel.Size.Width, DockingPanel.Parent.Size.Height - top)
            End If
            pnlTopControl.Visible = showPanel
        End Sub

        ''' <summary>
        ''' Returns True straight away for a current-version page. For a pro forma page it prompts
        ''' the user and returns True only after the files are recreated and the state is stored and
        ''' reloaded; cancelling or any failed step returns False.
        ''' </summary>
        Friend Function VersionConflictPageRecreateContinue() As Boolean
            If IsCurrentPageProforma Then
                ' Steps are numbered as they are added. Example: with both code files present the
                ' message reads 1 (no undo), 2 (back up both), 3 (repeat last action); with
                ' neither file present it runs 1, then 2.
                Dim stepNumber As Integer = 1
                Dim overwriteBox As OverwriteMessageBox
                Dim message As String = "This page was created using an older version of GalvaVik Designer. Any changes will require this page to be recreated, and previous layout and code customizations will be overwritten." & vbCrLf & _
                    "However, future changes you make through Design Mode will be preserved." & vbCrLf & vbCrLf
                message &= "Please(note)" & vbCrLf & vbCrLf
                message = message & stepNumber & ". Once the page is recreated, you will not be able to restore the page to its original state via the Undo command." & vbCrLf & vbCrLf
                stepNumber += 1

                ' Both files existing gives one combined backup step; only one existing names just
                ' that file; an empty path or a missing file drops it from the message.
                If MainForm.Instance.CurrentStateManager.ControlFilePath <> "" AndAlso File.Exists(MainForm.Instance.CurrentStateManager.ControlFilePath) AndAlso _
                    MainForm.Instance.CurrentStateManager.SourceFilePath <> "" AndAlso File.Exists(MainForm.Instance.CurrentStateManager.SourceFilePath) Then
                    ' Paths are shown relative to the application directory with "..\" put in
                    ' front.
                    Dim controlFile As String = "..\" & BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MainForm.Instance.CurrentStateManager.ControlFilePath)
                    Dim sourceFile As String = "..\" & BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MainForm.Instance.CurrentStateManager.SourceFilePath)
                    message = message & stepNumber & ". Back up " & controlFile & " and " & sourceFile & " if you made any code customizations.  " & vbCrLf & _
                        "     Then, manually reapply any code customizations after recreating the page." & vbCrLf & vbCrLf
                    stepNumber += 1
                ElseIf MainForm.Instance.CurrentStateManager.ControlFilePath <> "" AndAlso File.Exists(MainForm.Instance.CurrentStateManager.ControlFilePath) Then
                    Dim controlFile As String = "..\" & BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MainForm.Instance.CurrentStateManager.ControlFilePath)
                    message = message & stepNumber & ". Back up " & controlFile & " if you made any code customizations.  Then, manually reapply any code customizations after recreating the page." & vbCrLf & vbCrLf
                    stepNumber += 1
                ElseIf MainForm.Instance.CurrentStateManager.SourceFilePath <> "" AndAlso File.Exists(MainForm.Instance.CurrentStateManager.SourceFilePath) Then
                    Dim sourceFile As String = "..\" & BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MainForm.Instance.CurrentStateManager.SourceFilePath)
                    message = message & stepNumber & ". Back up " & sourceFile & " if you made any code customizations.  Then, manually reapply any code customizations after recreating the page." & vbCrLf & vbCrLf
                    stepNumber += 1
                End If
                message = message & stepNumber & ". You may need to perform the last action again after the page is created."

                overwriteBox = New OverwriteMessageBox(message, "Version conflict", New ButtonsForOverwriteMessageBox(New String() {"Recreate Page", "Cancel"}))
                overwriteBox.ShowDialog()
                ' Only a Yes result proceeds; any other result returns False and leaves every file
                ' untouched.
                If overwriteBox.DialogResult = System.Windows.Forms.DialogResult.Yes Then
                    ' Deletion runs in this order: HTML file, then control file, then source file.
                    ' The first failure returns False, so files deleted before it stay deleted.
                    If MainForm.Instance.CurrentStateManager.GetHTMLFilePath() <> "" AndAlso Not PageUtils.DeleteFileConditionally(MainForm.Instance.CurrentStateManager.GetHTMLFilePath(), False, True) Then
                        Return False
                    End If
                    If MainForm.Instance.CurrentStateManager.ControlFilePath <> "" Then
                        If Not PageUtils.DeleteFileConditionally(MainForm.Instance.CurrentStateManager.ControlFilePath, False, True) Then
                            Return False
                        End If
                        ' The control file is written back empty as UTF8 rather than left absent.
                        SharedUtils.WriteTextFile(MainForm.Instance.CurrentStateManager.ControlFilePath, "", False, True, "UTF8")
                    End If
                    If MainForm.Instance.CurrentStateManager.SourceFilePath <> "" Then
                        If Not PageUtils.DeleteFileConditionally(MainForm.Instance.CurrentStateManager.SourceFilePath, False, True) Then
                            Return False
                        End If
                        SharedUtils.WriteTextFile(MainForm.Instance.CurrentStateManager.SourceFilePath, "", False, True, "UTF8")
                    End If
                    ' Stamps the CDF with the running version before storing, so the files written
                    ' next carry the new version.
                    MainForm.Instance.CurrentStateManager.CDF.SetVersion(SharedUtils.GetVersion())
                    If Not MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") Then
                        Return False
                    End If
                    ' After a successful store: mark the tree for recalculation, clear the pro
                    ' forma flag, reload from the new files, drop this page's buffer and reset its
                    ' undo history, which is why the dialog warns that Undo can't restore the old
                    ' page.
                    IsDirty = True
                    MainForm.Instance.CurrentStateManager.IsProforma = False
                    MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)
                    MainForm.Instance.CurrentStateManager.ClearBufferForCurrentPage()
                    MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("", Nothing, False, False, False)
                    RefreshTree(True, True)
                    Return True
                End If
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Works out the web file behind the layout URL. For a .xml URL the last 3 characters are
        ''' cut, keeping the dot; a .master URL is returned as is; any other URL has 4 characters
        ''' cut. Existing files are tried in the order aspx, ascx, master. Example:
        ''' "C:\App\Orders.xml" gives "C:\App\Orders." and, if it exists, "C:\App\Orders.aspx".
        ''' </summary>
        Friend ReadOnly Property DisplayFileURL() As String
            Get
                Dim baseName As String = ""
                ' This "xml" test is case-sensitive, while the master test below ignores case.
                If _LayoutFileUrl.EndsWith("xml") Then
                    baseName = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 3)
                Else
                    If _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith(TypeMASTER) Then
                        Return _LayoutFileUrl
                    End If
                    baseName = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4)
                End If
                If File.Exists(baseName & TypeASPX) Then
                    Return baseName & TypeASPX
                End If
                If File.Exists(baseName & TypeASCX) Then
                    Return baseName & TypeASCX
                End If
                If File.Exists(baseName & TypeMASTER) Then
                    Return baseName & TypeMASTER
                End If
                ' When no candidate file exists, the CDF Type attribute decides: Page gives .aspx,
                ' MasterPage gives .master and anything else gives .ascx; with no CDF the result
                ' is an empty string.
                If CompDef IsNot Nothing Then
                    If CompDef.GetSelfAttribute("Type", Nothing) = ComponentType.Page.ToString() Then
                        Return baseName & TypeASPX
                    End If
                    If CompDef.GetSelfAttribute("Type", Nothing) = ComponentType.MasterPage.ToString() Then
                        Return baseName & TypeMASTER
                    End If
                    Return baseName & TypeASCX
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Turns forward slashes into backslashes and returns the text after the last one, e.g.
        ''' "C:/App/Orders.aspx" gives "Orders.aspx". If the only slash is at index 0 or the path
        ''' ends in a slash, the whole path is returned.
        ''' </summary>
        Friend ReadOnly Property DisplayFileName() As String
            Get
                Dim fileName As String = DisplayFileURL
                fileName = fileName.Replace("/", "\")
                Dim lastSlash As Integer = fileName.LastIndexOf("\")
                If lastSlash > 0 AndAlso fileName.Length > lastSlash + 1 Then
                    Return fileName.Substring(lastSlash + 1)
                End If
                Return fileName
            End Get
        End Property

        ''' <summary>
        ''' Prefers a sibling .xml layout file. When one exists, the backing field itself is
        ''' overwritten, so later reads and DisplayFileURL see the .xml path from then on. When none
        ''' exists, the stored URL is returned unchanged. Extension tests ignore case.
        ''' </summary>
        Friend Property LayoutFileURL() As String
            Get
                If _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith(TypeASPX) Then
                    ' Cutting 4 characters keeps the dot, e.g. "Orders.aspx" becomes "Orders.xml".
                    Dim xmlFile As String = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4) & "xml"
                    If File.Exists(xmlFile) Then
                        _LayoutFileUrl = xmlFile
                        Return _LayoutFileUrl
                    End If
                ElseIf _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith(TypeASCX) Then
                    Dim xmlFile As String = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4) & "xml"
                    If File.Exists(xmlFile) Then
                        _LayoutFileUrl = xmlFile
                        Return _LayoutFileUrl
                    End If
                ElseIf _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith("html") Then
                    ' For "html" the cut of 4 characters leaves "Page.h" from "Page.html", so the
                    ' probe is "Page.hxml" rather than "Page.xml".
                    Dim xmlFile As String = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4) & "xml"
                    If File.Exists(xmlFile) Then
                        _LayoutFileUrl = xmlFile
                        Return _LayoutFileUrl
                    End If
                ElseIf _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith(TypeMASTER) Then
                    ' "master" is 6 characters long, so "Site.master" becomes "Site.xml".
                    Dim xmlFile As String = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 6) & "xml"
                    If File.Exists(xmlFile) Then
                        _LayoutFileUrl = xmlFile
                        Return _LayoutFileUrl
                    End If
                ElseIf _LayoutFileUrl.ToLower(System.Globalization.CultureInfo.InvariantCulture).EndsWith("xml") AndAlso File.Exists(_LayoutFileUrl) Then
                    Return _LayoutFileUrl
                End If
                Return _LayoutFileUrl
            End Get
            Set(ByVal Value As String)
                ' Stored exactly as given; the getter only swaps it to .xml the next time it is
                ' read.
                _LayoutFileUrl = Value
            End Set
        End Property
    End Class
End Namespace
