' Holds a shared save flag and a save state; the state defaults to Disabled, the enum's zero
' member.
#Region "Namespaces"

Imports System

#End Region

Namespace DesignerUI
	Friend Class AAAt

		Friend Shared _isSaveOccuring As Boolean
		Friend Shared _currentSaveState As SaveState

		Friend Enum SaveState
			Disabled
			FileEditInProgress
			DatabaseEditInProgress
		End Enum

	End Class
End Namespace
