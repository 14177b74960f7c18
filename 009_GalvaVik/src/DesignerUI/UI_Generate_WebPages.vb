' UserControl holding string-keyed expansion and refresh dictionaries, a child-control list and
' two flags, all Nothing or False until assigned.
Option Strict Off

Imports System.Windows.Forms
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Common
Imports System.xml.xpath

Namespace DesignerUI
Public Class UI_Generate_WebPages
	Inherits System.Windows.Forms.UserControl

	Protected _isNodeExpanded As Dictionary(Of String, Boolean)
	Protected _shouldCatPanelRefresh As Dictionary(Of String, Boolean)
	Protected _shouldAlpPanelRefresh As Dictionary(Of String, Boolean)
	''' <summary>
	''' Shared, so every instance reads and writes this same value.
	''' </summary>
	Protected Shared _prevSelectedNodePath As String
    Protected _childToDispose As List(Of Control)


    Friend _noControlSelected As Boolean
    Friend _noDataSource As Boolean


End Class
End Namespace
