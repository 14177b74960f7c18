' Keeps a GalvaVik.Designer.AAN reference and a shared field of type X; the initialization,
' handler, method and WndProc regions hold no code.
#Region "Namespaces"

Imports System.ComponentModel
Imports System.Windows.Forms
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	Friend Class AAAu

#Region "member variables and properties"
		Friend _applicationDebug As GalvaVik.Designer.AAN
		Friend Shared _log_DialogException As X
#End Region

#Region "Initialization"

#End Region

#Region "Event handlers"

#End Region

#Region "Methods"

#End Region

#Region "WndProc"

#End Region

	End Class

End Namespace
