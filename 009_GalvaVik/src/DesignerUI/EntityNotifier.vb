' Holds Shared notification state: a notifying flag and a SortedList of listeners kept in key
' order. It also declares two handler delegate types, one of which also takes an AutoResetEvent
' ByRef.
Option Strict On

Namespace DesignerUI
Friend Class EntityNotifier

#Region "Class Level Variables"

    Friend Shared notifying As Boolean
    Friend Shared listeners As SortedList
    Friend entityChanged As EntityChangedHandler

#End Region

#Region "Event definitions."

    Public Delegate Sub EntityChangedSyncHandler(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As System.Threading.AutoResetEvent)
    Friend Delegate Sub EntityChangedHandler(ByVal sender As Object, ByVal e As EntityChangeEventArgs)

#End Region

End Class
End Namespace
