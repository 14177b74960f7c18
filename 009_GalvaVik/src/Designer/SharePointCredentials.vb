' Holds a NetworkCredential, a default-credentials flag, a list of URLs and a web application
' name.
Namespace Designer

	Friend Class SharePointCredentials
		Friend _credential As System.Net.NetworkCredential
		Friend _useDefaultCredentials As Boolean
		Friend _urls As List(Of String)
		Friend _webApplicationName As String
	End Class

End Namespace
