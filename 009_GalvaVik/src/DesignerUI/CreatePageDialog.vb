' Declares the fields of a partial dialog class derived from CancelApplyOkDialog: a page title
' string and a loading flag.
#Region "Imports directives"
Imports BitOpUtils
Imports GalvaVik.DesignerUI.ControlProperties
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.Designer

Imports BaseClasses.Utils
Imports GalvaVik.Designer.XmlSerialization

Imports System.Web
Imports System.Web.Hosting
Imports System.Web.Configuration
Imports GalvaVik.Designers

Imports System.Data.Odbc
Imports BaseClasses.Resources
#End Region

Namespace DesignerUI
#Region "Classes"
	Partial Class CreatePageDialog
        Inherits CancelApplyOkDialog

#Region "Private variables"
		Friend _pageTitle As String
		''' <summary>
		''' False on a new instance until it is set.
		''' </summary>
		Friend _isLoading As Boolean
#End Region
    End Class

#End Region

End Namespace
