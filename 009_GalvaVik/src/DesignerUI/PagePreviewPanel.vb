' Holds the state of a panel that shows page previews in a WinForms WebBrowser: the page shown and
' its preview file path, the main form, two menu strips, and which context and goto menus apply.
' PagePreviewPrefix and PagePreviewSuffix bracket a preview file name. PagePreviewWildcard matches
' any name ending in that suffix, whatever the prefix, so one directory search finds every such
' file.
Option Strict On
Option Infer On


Namespace DesignerUI
Partial Friend Class PagePreviewPanel

    Friend Const PagePreviewPrefix As String = "%lanrodex_page_preview%_"
    Friend Const PagePreviewSuffix As String = ".preview.html"
    Friend Const PagePreviewWildcard As String = "*.preview.html"


#Region "Member Variables"
    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to the browser's events. Assigning a
    ''' different browser moves those handlers to it.
    ''' </summary>
    Friend WithEvents _webBrowser As System.Windows.Forms.WebBrowser


#Region "Page Preview Mode"
    Friend displayingPage As Boolean
    Friend currentPageEditor As Boolean
    Friend currentPagePath As String
    Friend currentPagePreviewPath As String
    Friend pageAspName As String

    Friend _mainForm As Shell.MainForm
#End Region

#Region "Window State and Display Members"

    ''' <summary>
    ''' In a menu or button caption the ampersand makes H the access key, and both the show and hide
    ''' captions keep it.
    ''' </summary>
    Friend Const showHtmlText As String = _
        "Show &HTML"
    Friend Const hideHtmlText As String = _
        "Hide &HTML"

    Friend toolsMenu As System.Windows.Forms.MenuStrip
    Friend contentMenu As System.Windows.Forms.MenuStrip
    Friend menuType As ContextMenuType
    Friend currentGotoMenuType As GotoMenuType

#End Region
#End Region

#Region "Overloaded Methods"


#Region "Error Checking"


#End Region

#Region "Control Setup"


#End Region

#End Region

#Region "Window Display Methods"


#End Region

#Region "WebBrowser Events"


#End Region


#Region "Enumerations"

    Friend Enum ContextMenuType
        None
        PagePreview
        MenuPreview
        StartPagePreview
    End Enum

    Friend Enum GotoItemAction
        Edit
        View
        Insert
        CCW
    End Enum

    Friend Enum GotoItemType
        PageClass
        TableControlClass
        BaseTableControlClass
        RecordControlClass
        BaseRecordControlClass
    End Enum

    Friend Enum GotoMenuType
        None
        GotoCode
        GotoDocs
        GotoCCW
    End Enum

    Private Enum NavigateDirection
        Backward
        Forward
    End Enum

#End Region

#Region "Embedded Classes"

    Friend Class GotoItem
        Friend itemType As GotoItemType
        Friend className As String
        Friend fileName As String
        Friend action As GotoItemAction
        Friend displayText As String
        Friend memberName As String
    End Class

#End Region

End Class
End Namespace
