' Declares state for a browser control that previews pages: names and a wildcard pattern for
' preview HTML files, flags for loading and HTML display, the current URL, preview file and page,
' and two menu strips together with the kind of menu each holds. Nested enums classify context
' menus, goto menus, goto actions and the class a goto item targets, and GotoMenuItem carries one
' such target. TelescopeJoins pairs a table name with its join list.
Option Explicit On
Option Strict On


Namespace DesignerUI

    Public Class TelescopeJoins

        Friend Joins() As GalvaVik.Designer.Cdf.Generated.JoinsListType
        Friend TableName As String
    End Class

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Friend Class ctlBrowser

#Region " Constants "

	''' <summary>
	''' A name built as prefix, page name and extension, e.g.
	''' "%lanrodex_page_preview%_Orders.preview.html", matches PreviewFilePattern. The pattern ignores
	''' the prefix and must keep ending in PreviewFileExtension.
	''' </summary>
	Friend Const PreviewFilePrefix As String = "%lanrodex_page_preview%_"
	Friend Const PreviewFileExtension As String = ".preview.html"
	Friend Const PreviewFilePattern As String = "*.preview.html"

#End Region

	Friend m_showHtml As Boolean
	Friend m_isLoaded As Boolean
	Friend m_currentUrl As String
	Friend m_previewFile As String
	Friend m_pageName As String
	Friend m_previewType As GalvaVik.DesignerUI.PreviewSettings.PreviewType

	''' <summary>
	''' In WinForms text the ampersand makes H the mnemonic key. Both captions mark the same letter,
	''' so Alt+H keeps working as the text toggles.
	''' </summary>
	Friend Const ShowHtmlText As String = "Show &HTML"
	Friend Const HideHtmlText As String = "Hide &HTML"

	Friend m_contextMenu As MenuStrip
	Friend m_gotoMenu As MenuStrip

	''' <summary>
	''' Both menu kinds start at None, so neither menu counts as showing any kind until one is
	''' assigned.
	''' </summary>
	Friend m_contextMenuType As ContextMenuType = ContextMenuType.None
	Friend m_gotoMenuType As GotoMenuType = GotoMenuType.None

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

	''' <summary>
	''' With Integer backing, Preview is 0 and Html is 1.
	''' </summary>
	Private Enum DisplayMode As Integer
		Preview
		Html
	End Enum

#Region " Class declarations "

	' Holds information for a GotoMenuItem
	Friend Class GotoMenuItem
		Friend ItemType As GotoItemType
		Friend ClassName As String
		Friend FileName As String
		Friend Action As GotoItemAction
		Friend PageName As String
		Friend TableName As String
	End Class

#End Region

End Class

End Namespace
