' Keeps string constants for attribute-style project entries, and the XML nodes, name, format and
' language state of one loaded project document.
Namespace Designer

	Friend Class LegacyProjectFile
		Friend Const BuildActionPrefix As String = "BuildAction = "
		''' <summary>
		''' Each value literal includes its own double quotes, so BuildActionPrefix followed by
		''' ContentValue reads BuildAction = "Content"; each prefix ends with a space after the
		''' equals sign.
		''' </summary>
		Friend Const ContentValue As String = """Content"""
		Friend Const CompileValue As String = """Compile"""
		Friend Const EmbeddedResourceValue As String = """EmbeddedResource"""
		Friend Const NoneValue As String = """None"""
		Friend Const SubTypePrefix As String = "SubType = "
		Friend Const ASPXCodeBehindValue As String = """ASPXCodeBehind"""
		Friend Const CodeValue As String = """Code"""
		Friend Const RelPathAttribute As String = "RelPath"
		Friend Const RelPathPrefix As String = "RelPath = "
		Friend Const DependentUponPrefix As String = "DependentUpon = "
		Friend Const ProductVersionElement As String = "ProductVersion"
		Friend Const SchemaVersionElement As String = "SchemaVersion"
		''' <summary>
		''' Product and schema version strings come in pairs by constant name, next to the plain
		''' format strings Version10 and Version20.
		''' </summary>
		Friend Const VS2002ProductVersion As String = "7.0.9466"
		Friend Const VS2002SchemaVersion As String = "7.0"
		Friend Const Version10 As String = "1.0"
		Friend Const VS2003ProductVersion As String = "7.10.3077"
		Friend Const VS2003SchemaVersion As String = "7.10"
		Friend Const Version20 As String = "2.0"
		Friend _fileName As String
		Friend _filesNode As System.Xml.XmlNode
		Friend _includeNode As System.Xml.XmlNode
		Friend _referencesNode As System.Xml.XmlNode
		Friend _settingsNode As System.Xml.XmlNode
		''' <summary>
		''' _document holds the XmlDocument, and each node field refers to an XmlNode that belongs
		''' to the document that created it.
		''' </summary>
		Friend _document As System.Xml.XmlDocument
		Friend _projectName As String
		Friend _isModified As Boolean
		Friend _fileFormat As ProjectSettings.ProjectFileFormatValue
		Friend _language As System.Management.CodeLanguage
	End Class

End Namespace
