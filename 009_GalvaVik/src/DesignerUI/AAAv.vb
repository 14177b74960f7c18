' Holds tab names, the main form and work area references, an image list, and icon file names. It
' also keeps shared last-used page, control, class, code file and tab names, so every instance
' sees the same last selection.
#Region "Namespaces"

Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports GalvaVik.Design
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	Friend Class AAAv

#Region "enumerations"

		Friend Enum Tabs
			Design
			Layout
			Page
			Control
		End Enum

#End Region

#Region "Member Variables/Properties"

		Friend WithEvents _mainFormInstance As GalvaVik.DesignerUI.Main.U

		Friend _mainTabs As AAAAF
		Friend _workArea As AAt

		Friend imglist As System.Windows.Forms.ImageList

		''' <summary>
		''' Icon file names; Shared ReadOnly, so they are set once and shared by all instances.
		''' </summary>
		Friend Shared ReadOnly ClassCodeIcon As String = "ClassCode.ico"
		Friend Shared ReadOnly ClosedFolderIcon As String = "ClosedFolder.ico"
		Friend Shared ReadOnly CodeFileIcon As String = "CodeFile.ico"
		Friend Shared ReadOnly GridIcon As String = "Grid.ico"
		Friend Shared ReadOnly LabelIcon As String = "Label.ico"
		Friend Shared ReadOnly TextBoxIcon As String = "TextBox.ico"
		Friend Shared ReadOnly UserControlIcon As String = "UserControl.ico"
		Friend Shared _lastPageName As String
		Friend Shared _lastControlName As String
		Friend Shared _lastClassName As String
		''' <summary>
		''' Shared ReadOnly fields can be assigned only in an initializer or a Shared constructor;
		''' these two have no initializer.
		''' </summary>
		Friend Shared ReadOnly OpenFolderIcon As String
		Friend Shared ReadOnly PageIcon As String
		Friend Shared _lastCodeFile As String
		Friend Shared _lastTabName As String
		Friend _isInitialized As Boolean

#End Region

	End Class
End Namespace
