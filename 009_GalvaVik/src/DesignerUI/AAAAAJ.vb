' Declares the fields, constants, delegate types and plain data classes behind the designer UI's
' controls and dialogs. Apart from the wininet declarations there are no method bodies, so every
' type here only carries state for the partial classes' other members to read and write. The
' layout preview control holds the most state: page and layout names, the selection, goto and
' tooltip lists, docking contents, timers and the embedded browsers. Fields marked Shared keep one
' value per process across all instances, notably the preview thread, port, server URL, root path
' and the cancel and kill flags.
Imports System.Runtime.InteropServices

Namespace DesignerUI

    Partial Friend Class LayoutPreviewControl

#Region "Class Declarations"

        Public Delegate Sub RefreshHandler()
        ''' <summary>
        ''' Callers must pass all three arguments: the new dirty flag, whether the change came from
        ''' a build, and a Double multiplier.
        ''' </summary>
        Public Delegate Sub DirtyStateHandler(ByVal isDirty As Boolean, ByVal fromBuild As Boolean, ByVal timeMultiplier As Double)
        Friend Delegate Sub InvokeHandler()

#Region "Goto Menu Types"

        ''' <summary>
        ''' The members have explicit values from 0 to 4, so any stored or compared numeric value
        ''' stays fixed if the members are reordered.
        ''' </summary>
        Friend Enum GotoItemType
            PageClass = 0
            TableControlClass = 1
            BaseTableControlClass = 2
            RecordControlClass = 3
            BaseRecordControlClass = 4
        End Enum

        Friend Enum GotoItemAction
            [Edit] = 0
            View = 1
            Insert = 2
            CCW = 3
        End Enum

        ''' <summary>
        ''' None is 0, the default for an enum field, so currentGotoMenuType reads as None until
        ''' something assigns it.
        ''' </summary>
        Friend Enum GotoMenuType
            None = 0
            GotoCode = 1
            GotoDocs = 2
            GotoCCW = 3
        End Enum

        ''' <summary>
        ''' A new GotoItem has Nothing in every string, the zero member of each enum (PageClass,
        ''' Edit, None) and False in BuiltElsewhere until a caller fills it.
        ''' </summary>
        Friend Class GotoItem
            Friend ItemType As LayoutPreviewControl.GotoItemType
            Friend ClassName As String
            Friend BaseClassName As String
            Friend Action As LayoutPreviewControl.GotoItemAction
            Friend PageName As String
            Friend MenuType As LayoutPreviewControl.GotoMenuType
            Friend ControlName As String ' Control ID.
            Friend BuiltElsewhere As Boolean
        End Class

#End Region

#Region "Tool Tip Information Class"

        ''' <summary>
        ''' Holds both an image name string and two loaded Image objects, so the name and the images
        ''' can be set independently.
        ''' </summary>
        Friend Class ToolTipInfo
            Friend ImageName As String
            Friend Description As String
            Friend Feature As String
            Friend Notes As String
            Friend Remarks As String
            Friend Title As String
            Friend Image As System.Drawing.Image
            Friend AlternateImage As System.Drawing.Image
        End Class

#End Region

#Region "Layout Control Available Class"

        Public Delegate Sub LayoutReadyHandler()
        Public Delegate Sub LayoutClosedHandler()

        ''' <summary>
        ''' Subclasses the WinForms WebBrowser so message constants and a destroy callback travel
        ''' with the browser instance.
        ''' </summary>
        Friend Class PreviewBrowser
            Inherits System.Windows.Forms.WebBrowser

#Region "Class Declarations"

            ''' <summary>
            ''' These are the standard Windows message IDs WM_PARENTNOTIFY (0x210) and WM_DESTROY
            ''' (0x2). For WM_PARENTNOTIFY the low word of wParam names the child event, which can
            ''' be WM_DESTROY.
            ''' </summary>
            Friend Const WM_PARENTNOTIFY As Integer = &H210
            Friend Const WM_DESTROY As Integer = &H2

            Friend Delegate Sub DestroyHandler()
            ''' <summary>
            ''' Stays Nothing until assigned, and invoking a Nothing delegate throws, so callers
            ''' must check it before calling.
            ''' </summary>
            Friend destroyCallback As DestroyHandler

#End Region

        End Class

#End Region

#End Region

#Region "Public Instance Declarations"

        ''' <summary>
        ''' Shared, so one base URL serves every preview control in the process.
        ''' </summary>
        Friend Shared previewBaseUrl As String
        Friend isLoading As Boolean
        Friend Shared isPreviewRunning As Boolean
        Friend isDirty As Boolean
        Friend isBuilding As Boolean
        Friend isInitialized As Boolean
        Friend isRefreshing As Boolean
        Friend isClosing As Boolean
        Friend pageName As String
        Friend pageUrl As String
        Friend layoutFileName As String
        Friend sectionName As String
        Friend zoomLevel As Integer
        Friend Const ToolStripHeight As Integer = 33
        Friend Const LiveToolStripHeight As Integer = 56
        Friend Shared suppressRefresh As Boolean
        Friend currentGotoMenuType As LayoutPreviewControl.GotoMenuType
        ''' <summary>
        ''' Section names are plain literal strings that the string fields selectedSection and
        ''' sectionName can hold, so spelling and case must match exactly wherever they are
        ''' compared.
        ''' </summary>
        Friend Const HeaderSection As String = "Header"
        Friend Const MenuSection As String = "Menu"
        Friend Const SearchFilterSection As String = "SearchFilter"
        Friend Const FilterSection As String = "Filter"
        Friend Const ButtonsSection As String = "Buttons"
        Friend Const PageButtonsSection As String = "PageButtons"
        Friend Const TableRowButtonsSection As String = "TableRowButtons"
        Friend Const PanelControlSection As String = "PanelControl"
        Friend Const BlankPanelControlSection As String = "BlankPanelControl"
        Friend Const RecordPanelControlSection As String = "RecordPanelControl"
        Friend Const TablePanelControlSection As String = "TablePanelControl"
        Friend Const ThirdPartyControlSection As String = "ThirdPartyControl"
        Friend Const FooterSection As String = "Footer"
        Friend Const GlobalHeaderControlText As String = "Global header control"
        Friend Const GlobalMenuControlText As String = "Global menu control"
        Friend Const GlobalFooterControlText As String = "Global footer control"
        Friend Const NoObject As String = "NoObject"
        Friend designerVersion As System.Version
        Friend Const LivePreviewTitle As String = "Live Preview"
        Friend Const QuickLayoutTitle As String = "Quick Layout"
        ''' <summary>
        ''' vbCrLf splits this text into three lines with no trailing line break.
        ''' </summary>
        Friend Const ProFormaLayoutMessage As String = "This is a Pro forma layout of the actual page." & vbCrLf & "The actual page will continue to work, but if you need to modify it, it must be recreated." & vbCrLf & "To recreate the page, please right click below and select any menu item."
        ''' <summary>
        ''' Four sentences joined by vbCrLf give four lines of help text.
        ''' </summary>
        Friend Const QuickLayoutHelpMessage As String = "Use the page layout spreadsheet to customize page layout." & vbCrLf & "Drag databound items from the Toolbox onto your page." & vbCrLf & "Customize business logic via the Formulas tab." & vbCrLf & "Use the Property sheet to adjust individual controls."
        Friend pageVersion As System.Version
        Friend selectedControlName As String
        Friend isQuickLayout As Boolean
        Friend selectedSection As String
        ''' <summary>
        ''' The thread reference and its running and cancel flags are Shared, so every control
        ''' instance sees and changes the same preview thread state.
        ''' </summary>
        Friend Shared previewThread As System.Threading.Thread
        Friend Shared previewThreadRunning As Boolean
        Friend Shared cancelPreview As Boolean
        Friend requestLog As WebRequestLog
        Friend selectedIndex As Integer
        Friend selectedPath As String
        Friend currentLayout As AAp
        Friend previousLayout As AAp
        Friend layoutChanged As Boolean
        ''' <summary>
        ''' These ArrayLists are untyped: elements come back as Object and must be cast to the type
        ''' that was stored, and nothing here restricts what gets added.
        ''' </summary>
        Friend gotoItems As System.Collections.ArrayList
        Friend toolTipItems As System.Collections.ArrayList
        Friend sectionItems As System.Collections.ArrayList
        Friend isPreviewVisible As Boolean
        Friend hostForm As System.Windows.Forms.Form
        Friend embeddedBrowser As LayoutPreviewControl.PreviewBrowser
        Friend previewUrl As String
        Friend previewFileName As String
        Friend tempFileName As String
        Friend treeImages As System.Windows.Forms.ImageList
        ''' <summary>
        ''' WithEvents lets Handles clauses attach to these objects' events; assigning a new object
        ''' to the field moves those handlers to it.
        ''' </summary>
        Friend WithEvents objMainDockingManager As Crownwood.DotNetMagic.Docking.DockingManager
        Friend WithEvents objPreviewPanelContent As Crownwood.DotNetMagic.Docking.Content
        Friend WithEvents toolBoxDockingContent As Crownwood.DotNetMagic.Docking.Content
        Friend WithEvents propertyDockingContent As Crownwood.DotNetMagic.Docking.Content
        Friend isDocked As Boolean
        Friend WithEvents qlToolTip As System.Windows.Forms.ToolTip
        ''' <summary>
        ''' Both timers are WithEvents fields, so Tick handlers follow whatever Timer instance is
        ''' assigned.
        ''' </summary>
        Friend WithEvents _progressTimer As System.Windows.Forms.Timer
        Friend WithEvents _killerTimer As System.Windows.Forms.Timer
        Friend progressValue As Integer
        Friend Const ProgressInterval As Integer = 250
        Friend Const ProgressSeconds As Double = 35
        Friend Const ProgressStep As Integer = 2
        ''' <summary>
        ''' killRequested is Shared while isKilled is per instance, so one request is visible to
        ''' every control but each control records its own killed state.
        ''' </summary>
        Friend Shared killRequested As Boolean
        Friend progressTicks As Integer
        ''' <summary>
        ''' Port, server URL and root path are Shared, so all controls address one preview server.
        ''' </summary>
        Friend Shared previewPort As Integer
        Friend Shared previewServerUrl As String
        Friend Shared previewRootPath As String
        Friend refreshCallback As LayoutPreviewControl.InvokeHandler
        Friend layoutReadyCallback As LayoutPreviewControl.LayoutReadyHandler
        Friend isLayoutReady As Boolean
        Friend Const KillerTimeout As Integer = 600
        Friend isKilled As Boolean
        ''' <summary>
        ''' Shared count kept across all instances.
        ''' </summary>
        Friend Shared previewCount As Integer
        ''' <summary>
        ''' Holds the COM WebBrowser interface alongside the managed embeddedBrowser, so the same
        ''' page can be reached through either API.
        ''' </summary>
        Friend activeXBrowser As SHDocVw.WebBrowser
        Friend masterPageName As String
        Friend masterPageFile As String
        ''' <summary>
        ''' The extensions have no leading dot, so they match only after the dot is stripped from a
        ''' file extension, or a "." must be added when building a file name.
        ''' </summary>
        Friend Const UserControlExtension As String = "ascx"
        Friend Const PageExtension As String = "aspx"
        Friend Const MasterPageExtension As String = "master"
        Friend Const LivePreviewPage As String = "LivePreview.aspx"
        Friend Const LivePreviewMasterPage As String = "LivePreviewMaster.aspx"
        Friend Const SharePointLivePreviewMasterPage As String = "SharePointLivePreviewMaster.aspx"
        ''' <summary>
        ''' Appending this to a base name such as "Orders" gives "Orders_temp_1.aspx", so the suffix
        ''' already carries the extension.
        ''' </summary>
        Friend Const TempPageSuffix As String = "_temp_1.aspx"
        ''' <summary>
        ''' Starts with "?", so it must open a query string: "LivePreview.aspx" &amp; "?URL=" &amp;
        ''' "Orders.aspx" gives "LivePreview.aspx?URL=Orders.aspx". A value containing &amp; or =
        ''' would need URL encoding to stay one parameter.
        ''' </summary>
        Friend Const UrlQueryPrefix As String = "?URL="
        Friend isSharePointPreview As Boolean

#End Region

    End Class

End Namespace

Namespace DesignerUI

    ''' <summary>
    ''' Keeps a list of request entries with a counter and a 1000-entry constant beside it.
    ''' currentEntry refers to one entry apart from the list.
    ''' </summary>
    Friend Class WebRequestLog

#Region "Class Public Declarations"

        Friend Const MaxEntries As Integer = 1000
        ''' <summary>
        ''' Nothing until a list is created, so adding to it before then throws.
        ''' </summary>
        Friend entries As List(Of WebRequestLog.LogEntry)
        Friend currentEntry As WebRequestLog.LogEntry
        Friend entryCount As Integer

        ''' <summary>
        ''' Pairs the URL of one request with the text of its response.
        ''' </summary>
        Public Class LogEntry
            Friend RequestUrl As String
            Friend ResponseText As String
        End Class

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Friend Class LayoutTagLists

#Region "Class Public Declarations"
        ''' <summary>
        ''' Ties a page name to a layout, a row section type and the parser tag for that page.
        ''' </summary>
        Friend Class PageLayoutItem
            Friend PageName As String
            Friend Layout As GalvaVik.Designer.DataLayout
            Friend SectionType As GalvaVik.Designer.RowSectionType
            Friend PageTag As Parser.Tag
        End Class
#End Region

#Region "Class Private Declarations"
        ''' <summary>
        ''' Private, so only code inside LayoutTagLists can create or read these name and tag pairs.
        ''' </summary>
        Private Class TagItem
            Friend Name As String
            Friend Tag As Parser.Tag
        End Class
#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class FilePropertiesControl

#Region "Public Instance Declarations"

        Friend pageNode As AAAAAAN
        Friend fileName As String

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class FolderPropertiesControl

#Region "Public Instance Declarations"

        Friend folderNode As AAAAAAN

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class ComponentBindingFileControl

#Region "Class Declarations"

        ''' <summary>
        ''' FileInfo caches file attributes when first read, so Refresh is needed to see later
        ''' changes on disk.
        ''' </summary>
        Friend bindingFile As System.IO.FileInfo

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class LayoutFilePropertiesControl

#Region "Class Declarations"

        Friend pageNode As AAAAAAN

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class GeneralPagePropertiesControl

        Friend pageNode As AAAAAAN

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class PagePropertiesControl

#Region "Class Module Private Declarations"

        Friend isLoading As Boolean
        Friend isDirty As Boolean
        Friend isReadOnly As Boolean
        Friend pageNode As AAAAAAN
        Friend pageName As String

#End Region

#Region "Properties"
        Friend isRefreshing As Boolean
        ''' <summary>
        ''' A DateTime field starts at DateTime.MinValue until the first assignment, so time
        ''' comparisons before then measure from that value.
        ''' </summary>
        Friend lastRefreshTime As System.DateTime
        ''' <summary>
        ''' Shared, so the flag set by one properties control applies to all of them.
        ''' </summary>
        Friend Shared removeThemesTempFlag As Boolean
#End Region

    End Class

End Namespace

Namespace DesignerUI

    Friend Class PreviewHtmlBuilder

#Region "Class Module Declarations"

        ''' <summary>
        ''' These attributes begin and end with a space, so they can be spliced between other
        ''' attributes or after a tag name without extra spacing.
        ''' </summary>
        Friend Const MouseOverCursorAttribute As String = " onmouseover=""this.style.cursor=window.LANRODEXMouseCursor;return false;"" "
        Friend Const CursorStyleAttribute As String = ""
        Friend Const UnselectableAttribute As String = " unselectable=""on"" "
        Friend Const LineHeightStyleAttribute As String = " style=""line-height:140%;"" "
        Friend Const ScriptSuffix As String = ""

#End Region

#Region "Class Module Private Declarations"

        ''' <summary>
        ''' Every field in this region is Shared, so the builder works on one set of state at a time
        ''' and values set for one page remain until the next page overwrites them.
        ''' </summary>
        Friend Shared indentLevel As Integer
        Friend Shared currentPageName As String
        Friend Shared tableName As String
        Friend Shared recordName As String
        Friend Shared isTableControl As Boolean
        Friend Shared fieldName As String
        Friend Shared currentRecord As GalvaVik.Designer.W.x
        Friend Shared currentColumn As GalvaVik.Designer.W.ColumnDefinition
        Friend Shared columnName As String
        Friend Shared controlName As String
        Friend Shared isEditable As Boolean
        Friend Shared isInsert As Boolean
        Friend Shared isReadOnly As Boolean
        Friend Shared queryString As String
        Friend Shared formatString As String
        Friend Shared displayText As String
        Friend Shared toolTipText As String
        Friend Shared hasErrors As Boolean
#End Region

#Region "Class Module Public Declarations"

        Friend Const FvcgbQueryString As String = ""
        ''' <summary>
        ''' Opens a red font tag; FvcgbEndErrorFlagFont closes it, so the two are used as a pair
        ''' around error text.
        ''' </summary>
        Friend Const FvcgbQueryStringErrorFlag As String = "<font color=""red"">"
        Friend Const FvcgbEndErrorFlagFont As String = "</font>"
        ''' <summary>
        ''' These constants hold source-code text such as "DateTime.Now.ToString()" as strings;
        ''' nothing is evaluated here, the text is only placed into generated markup.
        ''' </summary>
        Friend Const FvcgbFVCFormatCodeValue As String = "BaseClasses.Utils.MiscUtils.FormatFvcValue"
        Friend Const FvcgbTodayDate As String = "DateTime.Now.ToShortDateString()"
        Friend Const FvcgbCurrentDateTime As String = "DateTime.Now.ToString()"
        Friend Const FvcgbRequestQueryString As String = "Request.QueryString"
        ''' <summary>
        ''' Ends with the ASP.NET closing delimiter, preceded by a quote and a parenthesis, so it
        ''' closes a string argument, a call and the code block in that order.
        ''' </summary>
        Friend Const FvcgbEndQueryString As String = """) %>"
        ''' <summary>
        ''' Ends with an open parenthesis, so the argument text and a closing parenthesis must
        ''' follow it.
        ''' </summary>
        Friend Const FvcgbConnectorLoggedInUser As String = "SystemUtils.GetUserID("
        Friend Shared currentSettings As GalvaVik.DesignerUI.W.V

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class ShortcutToWebPageControl

        Friend isLocked As Boolean
        Friend isHovering As Boolean
        Friend pageNode As AAAAAAN
        Friend parentPageNode As AAAAAAN
        Friend isInitialized As Boolean
        Friend tutorialUrl As String
        Friend documentationUrl As String
        Friend ccwUrl As String
        ''' <summary>
        ''' Shared, so one master page preview mode applies to every shortcut control.
        ''' </summary>
        Friend Shared IsSharePointMasterPagePreview As Boolean
        ''' <summary>
        ''' Holds a cursor so it can be put back after a temporary change, such as the hover state
        ''' held in isHovering.
        ''' </summary>
        Friend savedCursor As System.Windows.Forms.Cursor

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class VisualBrowserControl

#Region "Class Declarations"

        ''' <summary>
        ''' The three callbacks are Nothing until assigned. Their delegate signatures match the
        ''' WebBrowser Navigated, Navigating and DocumentCompleted handler forms, so event arguments
        ''' can be passed straight through.
        ''' </summary>
        Friend navigatedCallback As VisualBrowserControl.NavigatedHandler
        Friend navigatingCallback As VisualBrowserControl.NavigatingHandler
        Friend documentCompletedCallback As VisualBrowserControl.DocumentCompletedHandler

        Friend Delegate Sub NavigatedHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs)
        Friend Delegate Sub NavigatingHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        Friend Delegate Sub DocumentCompletedHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Friend Class UrlCacheCleaner

#Region "Class Module Declarations"

        ''' <summary>
        ''' These are Win32 error codes. FileNotFound and CacheEntryNotFound share the value 2, so a
        ''' check against either matches the same code, and NoMoreItems (0x103, 259) marks the end
        ''' of an enumeration.
        ''' </summary>
        Friend Const NoError As Int32 = &H0
        Friend Const FileNotFound As Int32 = &H2
        Friend Const CacheEntryNotFound As Int32 = &H2
        Friend Const NoMoreItems As Int32 = &H103
#End Region

#Region "DLL Calls"

        Private Class NativeMethods
            ''' <summary>
            ''' Auto with an explicit "A" alias and an LPStr pattern binds the ANSI entry point. The
            ''' size is passed by reference so the call can report the buffer size it needs, and the
            ''' returned handle feeds FindNextUrlCacheEntry.
            ''' </summary>
            Declare Auto Function FindFirstUrlCacheEntry Lib "wininet.dll" Alias "FindFirstUrlCacheEntryA" (<MarshalAs(UnmanagedType.LPStr)> ByVal searchPattern As String, ByVal entryInfo As IntPtr, ByRef entryInfoSize As Integer) As IntPtr
            ''' <summary>
            ''' Returns False when enumeration stops, and the last Win32 error then tells end of
            ''' list (NoMoreItems) from failure.
            ''' </summary>
            Declare Auto Function FindNextUrlCacheEntry Lib "wininet.dll" Alias "FindNextUrlCacheEntryA" (ByVal findHandle As IntPtr, ByVal entryInfo As IntPtr, ByRef entryInfoSize As Integer) As Boolean
            ''' <summary>
            ''' Takes the URL as a raw pointer, such as SourceUrlName read from an entry buffer, so
            ''' no string marshaling takes place.
            ''' </summary>
            Declare Auto Function DeleteUrlCacheEntry Lib "wininet.dll" Alias "DeleteUrlCacheEntryA" (ByVal urlName As IntPtr) As Boolean

            ''' <summary>
            ''' Explicit layout with a fixed size of 80 bytes. Pointer fields step by four bytes, so
            ''' the offsets match a process where IntPtr is four bytes.
            ''' </summary>
            <StructLayout(LayoutKind.Explicit, Size:=80)> _
            Friend Structure CacheEntryInfo
                <FieldOffset(0)> _
                Friend StructSize As UInteger
                <FieldOffset(4)> _
                Friend SourceUrlName As IntPtr
                <FieldOffset(8)> _
                Friend LocalFileName As IntPtr
                <FieldOffset(12)> _
                Friend CacheEntryType As UInteger
                <FieldOffset(16)> _
                Friend UseCount As UInteger
                <FieldOffset(20)> _
                Friend HitRate As UInteger
                <FieldOffset(24)> _
                Friend SizeLow As UInteger
                <FieldOffset(28)> _
                Friend SizeHigh As UInteger
                ''' <summary>
                ''' Each FILETIME is eight bytes, so the four time fields sit back to back at 32,
                ''' 40, 48 and 56.
                ''' </summary>
                <FieldOffset(32)> _
                Friend LastModifiedTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(40)> _
                Friend ExpireTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(48)> _
                Friend LastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(56)> _
                Friend LastSyncTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(64)> _
                Friend HeaderInfo As IntPtr
                <FieldOffset(68)> _
                Friend HeaderInfoSize As UInteger
                <FieldOffset(72)> _
                Friend FileExtension As IntPtr
                <FieldOffset(76)> _
                Friend Reserved As UInteger
                ''' <summary>
                ''' Reserved and ExemptDelta share offset 76 and form a union: writing one changes
                ''' the other.
                ''' </summary>
                <FieldOffset(76)> _
                Friend ExemptDelta As UInteger
            End Structure
        End Class

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class ConnectionStringDialog

#Region "Class Declarations"

        Friend isOk As Boolean
        Friend connectionString As String

        ''' <summary>
        ''' The default string and the initialized flag are Shared across dialogs, while
        ''' existingNames is per dialog and Nothing until a list is assigned.
        ''' </summary>
        Friend Shared defaultConnectionString As String
        Friend existingNames As System.Collections.Generic.List(Of String)
        Friend Shared isInitialized As Boolean
#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class RoleProviderDialog

#Region "Class Declarations"

        Friend isLoading As Boolean
        Friend isOk As Boolean

        Friend Const RoleProviderName As String = "RoleManagerAzManProvider"
        ''' <summary>
        ''' An assembly-qualified type name; its name, version, culture and token must match the
        ''' installed System.Web assembly for the type to load.
        ''' </summary>
        Friend Const RoleProviderType As String = "System.Web.Security.AuthorizationStoreRoleProvider, System.Web, Version=2.0.0.0, Culture=neutral, publicKeyToken=b03f5f7f11d50a3a"

        ''' <summary>
        ''' Shared, so once set it holds for every dialog instance in the process.
        ''' </summary>
        Friend Shared providerAdded As Boolean

#End Region

    End Class

End Namespace

Namespace DesignerUI

    Partial Friend Class RoleStoreConnectionDialog

#Region "Class Declarations"

        Friend isOk As Boolean
        Friend storeConnectionString As String

        ''' <summary>
        ''' The prefixes hold only the scheme word, with no colon or slashes, so those must be added
        ''' when a store connection string is built.
        ''' </summary>
        Friend Const FileStorePrefix As String = "msxml"
        Friend Const ADStorePrefix As String = "msldap"

        Friend isLoading As Boolean

        ''' <summary>
        ''' Separate lists keep file-based and directory-based store names apart.
        ''' </summary>
        Friend fileStores As System.Collections.Generic.List(Of String)
        Friend adStores As System.Collections.Generic.List(Of String)
        Friend Shared isInitialized As Boolean

#End Region

    End Class

End Namespace
