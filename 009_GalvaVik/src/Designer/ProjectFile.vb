' Holds the element, attribute and value names used with an XML project file whose items sit under
' ItemGroup elements. It also keeps the parsed document, cached nodes, the namespace URI and the
' project identity and state fields for one project file.
Namespace Designer

	Friend Class ProjectFile
		Friend Const BuildActionPrefix As String = "BuildAction = "
		''' <summary>
		''' Quoted value constants carry their own double quotes for attribute-style text, while the
		''' element and subtype constants hold the bare word, so CodeValue is "Code" with quotes but
		''' CodeSubType is Code.
		''' </summary>
		Friend Const ContentValue As String = """Content"""
		Friend Const CompileValue As String = """Compile"""
		Friend Const EmbeddedResourceValue As String = """EmbeddedResource"""
		Friend Const EntityDeployValue As String = """EntityDeploy"""
		Friend Const NoneValue As String = """None"""
		Friend Const ItemGroupElement As String = "ItemGroup"
		Friend Const CompileElement As String = "Compile"
		Friend Const ContentElement As String = "Content"
		Friend Const ReferenceElement As String = "Reference"
		Friend Const NoneElement As String = "None"
		Friend Const EmbeddedResourceElement As String = "EmbeddedResource"
		Friend Const AssemblyAttribute As String = "Assembly"
		Friend Const PrivateElement As String = "Private"
		Friend Const EntityDeployElement As String = "EntityDeploy"
		Friend Const CopyToOutputDirectoryElement As String = "CopyToOutputDirectory"
		Friend Const PreserveNewestValue As String = "PreserveNewest"
		Friend Const SubTypeElement As String = "SubType"
		Friend Const SubTypePrefix As String = "SubType = "
		Friend Const ASPXCodeBehindValue As String = """ASPXCodeBehind"""
		Friend Const CodeValue As String = """Code"""
		Friend Const CodeSubType As String = "Code"
		Friend Const ASPXCodeBehindSubType As String = "ASPXCodeBehind"
		Friend Const HintPathElement As String = "HintPath"
		Friend Const RelPathAttribute As String = "RelPath"
		Friend Const RelPathPrefix As String = "RelPath = "
		Friend Const DependentUponElement As String = "DependentUpon"
		Friend Const DependentUponPrefix As String = "DependentUpon = "
		Friend Const IncludeAttribute As String = "Include"
		''' <summary>
		''' Unlike the other prefixes, IncludePrefix has no spaces around the equals sign, so it
		''' reads Include= and not Include = .
		''' </summary>
		Friend Const IncludePrefix As String = "Include="
		Friend Const ProductVersionElement As String = "ProductVersion"
		Friend Const SchemaVersionElement As String = "SchemaVersion"
		Friend Const VS2002ProductVersion As String = "7.0.9466"
		Friend Const VS2002SchemaVersion As String = "7.0"
		Friend Const Version10 As String = "1.0"
		Friend Const VS2003ProductVersion As String = "7.10.3077"
		Friend Const VS2003SchemaVersion As String = "7.10"
		Friend Const Version20 As String = "2.0"
		Friend _fileName As String
		Friend _itemGroups As System.Xml.XmlNodeList
		Friend _projectNode As System.Xml.XmlNode
		Friend _propertyGroupNode As System.Xml.XmlNode
		Friend _compileGroupNode As System.Xml.XmlNode
		Friend _contentGroupNode As System.Xml.XmlNode
		''' <summary>
		''' A DateTime field, so it holds DateTime.MinValue until it is assigned.
		''' </summary>
		Friend _lastWriteTime As DateTime
		Friend _document As System.Xml.XmlDocument
		''' <summary>
		''' In an XML document with a default namespace, element name lookups match only when they
		''' supply that namespace URI.
		''' </summary>
		Friend _namespaceUri As String
		Friend _isModified As Boolean
		Friend _projectName As String
		Friend _rootNamespace As String
		Friend _assemblyName As String
		Friend _language As String
		Friend _isWebApplication As Boolean
		''' <summary>
		''' _isLoaded, _isModified and _isWebApplication all start False on a new instance.
		''' </summary>
		Friend _isLoaded As Boolean
	End Class

End Namespace
