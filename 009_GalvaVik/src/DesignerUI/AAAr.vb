' Tracks the focused control and its last render and display names, and declares a parameterless
' delegate.
#Region "Imports"

Imports System
Imports System.Resources
Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAAr

#Region "Member variables"
		Friend _focusedControl As Control
		Friend _lastFocusedControlRenderName As String

		Friend _lastFocusedControlDispName As String
#End Region

		Public Delegate Sub TDC()

	End Class
End Namespace
