''' <summary>
''' Exposes one read-write string holding the component's HiliteSettings.
''' </summary>
Public Interface IMenuComponent
	Property HiliteSettings() As String
End Interface
