' Declares a cancelable SavingData event and a plain SavedData event.
Imports System.ComponentModel

Public Interface ISavesData
	Event SavingData(ByVal sender As Object, ByVal e As CancelEventArgs)
	Event SavedData(ByVal sender As Object, ByVal e As EventArgs)
End Interface
