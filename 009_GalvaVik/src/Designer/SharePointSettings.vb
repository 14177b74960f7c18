' Holds the XML attribute and element names for stored connection entries, together with a list of
' connections and one credentials object.
Namespace Designer

	Friend Class SharePointSettings
		''' <summary>
		''' XML names are case-sensitive, so lookups with these attribute names must match their
		''' lower camel case exactly, e.g. connectionString and not ConnectionString.
		''' </summary>
		Friend Const NameAttribute As String = "name"
		Friend Const ConnectionStringAttribute As String = "connectionString"
		Friend Const WebsNameAttribute As String = "websName"
		Friend Const GroupsNameAttribute As String = "groupsName"
		Friend Const SelectedAttribute As String = "selected"
		Friend Const ProviderNameAttribute As String = "providerName"
		Friend Const WebAppNameAttribute As String = "webAppName"
		Friend Const UserNameAttribute As String = "userName"
		Friend Const PasswordAttribute As String = "password"
		Friend Const DomainAttribute As String = "domain"
		Friend Const UrlsAttribute As String = "urls"
		Friend Const DefaultCredAttribute As String = "defaultCred"
		Friend Const WebAppElement As String = "webApp"
		Friend Const SPDatabaseElement As String = "spdb"
		Friend Const SPWebServiceElement As String = "spws"
		Friend _connections As List(Of SPConnection)
		Friend _credentials As SharePointCredentials
	End Class

End Namespace
