' Keeps the names of configuration sections and providers, one loaded XmlDocument with its
' namespace manager, and Shared configuration objects for the site map, connection strings and
' role manager sections.
Namespace Designer

	Friend Class WebConfigFile
		Friend Const GlobalizationSection As String = "globalization"
		Friend Const AppSettingsSection As String = "appSettings"
		Friend Const SystemWebSection As String = "system.web"
		Friend Const SectionGroupElement As String = "sectionGroup"
		Friend Const VirtualDirectoryPath As String = "/MyVirtualDirectory"
		''' <summary>
		''' XPath queries reach namespaced elements only through a prefix bound in
		''' _namespaceManager, and this constant is the prefix string.
		''' </summary>
		Friend Const NamespacePrefix As String = "P"
		Friend _fileName As String
		Friend _document As System.Xml.XmlDocument
		Friend _namespaceManager As System.Xml.XmlNamespaceManager
		Friend _appSettingsEditor As AppSettingsEditor
		Friend Shared _configPath As String
		Friend Const ElementsProviderName As String = "ElementsProvider"
		Friend Const CustomValue As String = "Custom"
		Friend Const MenuSiteMapProviderName As String = "MenuXmlSiteMapProvider"
		''' <summary>
		''' These Shared fields exist once per application domain and are shared by every
		''' WebConfigFile instance.
		''' </summary>
		Friend Shared _configuration As System.Configuration.Configuration
		Friend Shared _siteMapSection As System.Web.Configuration.SiteMapSection
		Friend Shared _connectionStrings As System.Configuration.ConnectionStringsSection
		Friend Shared _originalConnectionStrings As System.Configuration.ConnectionStringsSection
		Friend Shared _roleManagerSection As System.Web.Configuration.RoleManagerSection
	End Class

End Namespace
