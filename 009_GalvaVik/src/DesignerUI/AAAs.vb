' Shared dirty flags plus per-instance save and close callbacks typed by two parameterless
' delegates.
#Region "Namespaces"

Imports System

#End Region

Namespace DesignerUI
	Friend Class AAAs

		Friend Shared _isDirty As Boolean
		''' <summary>
		''' Starts True, so a new session counts as matching disk.
		''' </summary>
		Friend Shared _inmemoryCopyMatchesDiskCopy As Boolean = True

		Friend _saveEvent As AAAs.DPC
		Friend _closeEvent As AAAs.CloseHandler

		Friend Delegate Sub DPC()
		Friend Delegate Sub CloseHandler()

	End Class
End Namespace
