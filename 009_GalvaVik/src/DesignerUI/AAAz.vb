' Declares two delegate shapes for entity events taking AAAy arguments, two shared flags and a
' per-instance delegate field for entity events.
#Region "Namespaces"

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAAz
		''' <summary>
		''' ByRef lets a handler assign a different AutoResetEvent that the caller then sees.
		''' </summary>
		Public Delegate Sub EntityEventWaitHandler(ByVal sender As Object, ByVal e As AAAy, ByRef done As System.Threading.AutoResetEvent)
		Friend Delegate Sub DC(ByVal sender As Object, ByVal e As AAAy)

		Friend Shared _throwErrorIfTryingToCallUI As Boolean
		Friend Shared _creatingDesignItemsDuringInitialLoad As SortedList

		Friend onComponentFactoryEntityEvent As DC

	End Class
End Namespace
