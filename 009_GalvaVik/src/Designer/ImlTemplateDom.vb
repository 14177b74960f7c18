' Parses a template string into a Lanrodex element tree, turns that tree into an XmlNode through a
' LanrodexXmlSerializer, and builds a namespace manager with the "IML" prefix registered. All of
' this happens in the constructor, and the three read-only properties only expose the results.
Option Strict On
Option Explicit On 
Imports System.Xml
Imports GalvaVik.Designer.ImlParser

Namespace Designer
	Class ImlTemplateDom
		Private _xmlSerializer As LanrodexXmlSerializer
		Private _rootNode As XmlNode
		Private _nameSpaceManager As XmlNamespaceManager

		Friend Sub New(ByVal template As String)
            ParseTemplate(template)
        End Sub

        Private Sub ParseTemplate(ByVal template As String)
            Dim parser As FastImlParser = New FastImlParser()
            Dim imlRoot As LanrodexRootElement = parser.Parse(template, ".html")
            _xmlSerializer = New LanrodexXmlSerializer()
            _rootNode = DirectCast(xmlSerializer.Visit(imlRoot), XmlNode)
            ' The manager is built on the node's own name table so that IML-prefixed XPath queries
            ' resolve against this tree.
            _nameSpaceManager = New XmlNamespaceManager(_rootNode.OwnerDocument.NameTable)
            _nameSpaceManager.AddNamespace("IML", LanrodexXmlSerializer.NameSpaceUri)
        End Sub

		Friend ReadOnly Property xmlSerializer() As LanrodexXmlSerializer
			Get
				Return _xmlSerializer
			End Get
		End Property

		Friend ReadOnly Property rootNode() As XmlNode
			Get
				Return _rootNode
			End Get
		End Property

		Friend ReadOnly Property nameSpaceManager() As XmlNamespaceManager
			Get
				Return _nameSpaceManager
			End Get
		End Property

	End Class
End Namespace
