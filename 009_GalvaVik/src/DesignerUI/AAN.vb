' Keeps a file name and type, the VB and C# file suffixes, and two layout numbers.
#Region "Namespaces"

Imports System
Imports System.Web.UI.WebControls


Imports System.Windows.Forms
Imports GalvaVik.Design
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	Friend Class AAN

#Region "Member Variables"

		Friend _fileName As String
		''' <summary>
		''' Suffixes include the dot, so "Page" &amp; VBFileSuffix gives "Page.vb".
		''' </summary>
		Friend Const VBFileSuffix As String = ".vb"
		Friend Const CSharpFileSuffix As String = ".cs"
		Friend _fileType As String
		Friend Const LabelFontSize As Integer = 16
		Friend Const BoxWidth As Integer = 469				'Actual sized based on screen resolution

#End Region

#Region "Initialization"


#End Region

#Region "Methods"


#End Region

	End Class
End Namespace
