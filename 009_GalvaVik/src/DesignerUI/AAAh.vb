' Holds the shared vocabulary and state of a designer view that shows page previews in an embedded
' web browser and offers goto menus. It declares enumerations for the active context menu and goto
' menu, goto target kinds and actions, preview file naming, toolbar captions and image fields. The
' class has no methods, and every member is Friend, so other code in the assembly reads and writes
' these fields directly.
#Region "Namespaces"

Imports System.Windows.Forms

Imports GalvaVik.Design
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	Friend Class AAAh

#Region "enumerations"

		Friend Enum ContextMenuType
			None
			PagePreview
			MenuPreview
			StartPagePreview
		End Enum

		Friend Enum GotoMenuType
			None
			GotoCode
			GotoDocs
			GotoCCW
		End Enum

		Friend Enum GotoItemType
			PageClass
			TableControlClass
			BaseTableControlClass
			RecordControlClass
			BaseRecordControlClass
		End Enum

		Friend Enum GotoItemAction
			Edit
			View
			Insert
			CCW
		End Enum

		Private Enum StatusBarPanels
			Hidden
			Location
		End Enum

#End Region

#Region "Member Variables/Properties"

		''' <summary>
		''' Plain data holder for one goto menu entry; with no constructor, a new instance starts
		''' with Nothing strings and with itemType PageClass and itemAction Edit, the zero members
		''' of their enums.
		''' </summary>
		Friend Class GotoMenuItemInfo
			Friend itemType As GotoItemType
			Friend codeClassName As String
			Friend itemName As String
			Friend itemAction As GotoItemAction
			Friend itemMemberName As String
			Friend itemMemberType As String
		End Class

		Friend Const PreviewFilePrefix As String = "%lanrodex_page_preview%_"
		Friend Const PreviewFileEtx As String = ".preview.html"
		''' <summary>
		''' The filter matches any name ending in PreviewFileEtx, so a file named PreviewFilePrefix
		''' plus a page name plus PreviewFileEtx falls under it.
		''' </summary>
		Friend Const PreviewFileFilter As String = "*.preview.html"

		Friend WithEvents _webBrowser As AxSHDocVw.AxWebBrowser

		Friend _isPreviewButtonDown As Boolean
		Friend _isBackEnabled As Boolean
		Friend _urlToNavigateTo As String
		Friend _currentPageBase As String
		Friend _currentPageDesignType As String
		Friend _pageToPreview As GalvaVik.DesignerUI.W.V

		''' <summary>
		''' The ampersand marks H as the keyboard access key in the toolbar caption.
		''' </summary>
		Friend Const ShowHtmlToolbarText As String = "Show &HTML"
		Friend Const HideHtmlToolbarText As String = "Hide &HTML"

		''' <summary>
		''' Shared, so one counter applies across all instances.
		''' </summary>
		Friend Shared _debug_breakOutOfRecursiveNavigating As Integer

		Friend _eventId As Integer
		Friend _navigateCount As Integer

		Friend WithEvents _mainFormInstance As GalvaVik.DesignerUI.Main.U

		Friend Shared _firstTime As Boolean = True

		Friend _PreviewContextMenu As ContextMenuStrip
		Friend _AppPreviewContextMenu As MenuStrip
		Friend _ContextMenuChoosen As ContextMenuType
		Friend _ContextMenuUsed As GotoMenuType

		Friend ImageList1 As System.Windows.Forms.ImageList

		Friend WaitCursor As System.Windows.Forms.Cursor

		Friend _disposed As Boolean
		Friend ImageList As ImageList
		Friend _prevFocusedControl As String
		Friend _focusedControl As String

		Friend image1 As Drawing.Image
		Friend image2 As Drawing.Image
		Friend image3 As Drawing.Image
		Friend image4 As Drawing.Image
		Friend image5 As Drawing.Image
		Friend image6 As Drawing.Image
		Friend image7 As Drawing.Image
		Friend image8 As Drawing.Image
		Friend image9 As Drawing.Image
		Friend image10 As Drawing.Image
		Friend image11 As Drawing.Image
		Friend image12 As Drawing.Image
		Friend image13 As Drawing.Image
		Friend image14 As Drawing.Image
		Friend image15 As Drawing.Image
#End Region

	End Class


End Namespace
