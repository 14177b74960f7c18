' Shared constants and two error-display delegate types; the delegates differ only in taking an
' ArrayList of errors or a single error string.
Namespace Designer

	Friend Class DesignerUtilities
		Friend Const SeparatorLine As String = "--------------------------------------------------------------------"
		''' <summary>
		''' Matches a drive letter and colon, then zero or more backslash-led segments free of / : *
		''' ? " &lt; &gt; |, so "C:" and "C:\Temp\a.txt" match while "C:/x" does not.
		''' </summary>
		Friend Const ValidPathPattern As String = "^[a-zA-Z][:]([\\][^\\/\:\*\?\""\<\>\|]*){0,}$"
		Friend Const WindowsAuthentication As String = "WindowsAuthentication"
		Friend Const SQLServerAuthentication As String = "SQLServerAuthentication"

		Public Delegate Sub ShowErrorsHandler(ByVal owner As System.Windows.Forms.Control, ByVal title As String, ByVal errors As ArrayList)
		Public Delegate Sub ShowErrorHandler(ByVal owner As System.Windows.Forms.Control, ByVal title As String, ByVal err As String)
	End Class

End Namespace
