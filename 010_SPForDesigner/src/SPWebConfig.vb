Imports SP = Microsoft.SharePoint.Administration
Imports System.Xml
''' <summary>
''' Collects web.config changes as SharePoint modification entries, in three lists for sections,
''' child nodes and attributes. Add applies all three lists; Remove takes back only attributes and
''' child nodes.
''' </summary>
Friend Class SPWebConfig
	''' <summary>
	''' Abstract of a web.config entry to be added or modifed to our custom web appplication's web.config file
	''' </summary>
	''' <remarks></remarks>
	Private Structure ModificationEntry
		Public Name As String				' Modification name
		Public XPath As String				' XPath of the parent node
		Public Value As String				' Value of the modification

		Public Sub New(ByVal nm As String, ByVal xp As String, ByVal val As String)
			Name = nm
			XPath = xp
			Value = val
		End Sub
	End Structure

	' WebConfig Modifications list private variables

	Private SectionEntries As New List(Of ModificationEntry)		' App web.config modification for sections (Type=EnsureSection)
	Private ChildNodeEntries As New List(Of ModificationEntry)		' App web.config modification for child nodes (Type=EnsureChildNode)
	Private AttributeEntries As New List(Of ModificationEntry)		' App web.config modification for node attributes (Type=EnsureAttribute)

	''' <summary>
	''' Create a new instance of a web.config modifications list.
	''' 
	''' Iterate through this list using the Add(WebApp) method, once for each web application 
	''' that needs a new or changed web.config entry
	''' </summary>
	''' <param name="xDoc"></param>
	Public Sub New(ByVal xDoc As XmlDocument)
		Dim xNodeList As XmlNodeList    ' The current node list
		Dim xNode As XmlNode            ' The current node iterator

		' Expects the configuration element to be the document's first child node. Its element
		' children become the top-level entries under the path "configuration".
		xNodeList = xDoc.FirstChild.ChildNodes              ' All nodes inside <configuration> tag

		' Fill in the ModList with the attributes and values we need to set in our custom web application
		'	Recursively process each node and its attributes

		For Each xNode In xNodeList
			' Comments, whitespace and other non-element nodes are skipped.
			If xNode.NodeType = XmlNodeType.Element Then
				Call AddModEntry(xNode, "configuration")
			End If
		Next
		Return
	End Sub

	''' <summary>
	''' Add an XML node and its attributes from a config file to the Web Config modification list we're assembling 
	''' </summary>
	''' <param name="nd">xml node to process</param>
	''' <param name="xp">xpath of parent node</param>
	''' <remarks></remarks>
	Private Sub AddModEntry(ByVal nd As XmlNode, ByVal xp As String)

		' Any child node, including text or a comment, makes this node a section. Only empty nodes
		' become child-node entries.
		If nd.HasChildNodes Then

			Dim sectionName As String

			' Parent node is a configuration section.
			'	Add it to the webmodification list
			sectionName = nd.Name

			' The section name and value are both the node name. For example, <system.web> under
			' "configuration" gives name and value "system.web".
			AddSection(sectionName, xp, sectionName)

			' Add its attributes
			For Each xatt As XmlAttribute In nd.Attributes
				' Attributes belong to the section itself, so their path includes the section
				' name, for example "configuration/system.web".
				AddAttribute(xatt.Name, xp & "/" & sectionName, xatt.Value)
			Next

			' Add its children
			For Each xnd As XmlNode In nd.ChildNodes
				If xnd.NodeType = XmlNodeType.Element Then
					AddModEntry(xnd, xp & "/" & sectionName)    ' <modulename.Add for each node and its attributes
				End If
			Next
		Else

			Dim xattname As String
			Dim xattvalue As String
			Dim attname As String

			' Add an entry to the web.config modification list
			' Make up xpath name, search for "add"
			xattname = ""
			xattvalue = ""

			' The first attribute called name or key, in any case, identifies the node. <add
			' Key="Mode" value="1"/> under configuration/appSettings gives the name
			' add[@key='Mode'].
			For Each xatt As XmlAttribute In nd.Attributes
				attname = xatt.Name.ToLowerInvariant()
				If attname = "name" OrElse attname = "key" Then
					xattname = xatt.Name.ToLowerInvariant()
					xattvalue = xatt.Value
					Exit For
				End If
			Next

			' With neither attribute present, the node is named by its element alone, e.g. providers.
			Call AddChildNode(If(xattname = "", nd.Name, "add[@" & xattname & "='" & xattvalue & "']"), xp, nd.OuterXml)
		End If

	End Sub

	''' <summary>
	''' Add a Web.Config Section to the modification list
	''' </summary>
	''' <param name="nm">configuration group name</param>
	''' <param name="xp">xpath of the parent node</param>
	''' <param name="val">Xml text of the node value to add/replace into (the first child node name)</param>
	''' <remarks></remarks>
	Public Sub AddSection(ByVal nm As String, ByVal xp As String, ByVal val As String)
		If IsNothing(SectionEntries) Then
			SectionEntries = New List(Of ModificationEntry)
		End If
		SectionEntries.Add(New ModificationEntry(nm, xp, val))
		Return
	End Sub

	''' <summary>
	''' Add a Web.Config Child Node change to the modification list
	''' </summary>
	''' <param name="nm">Name of the modification (xpath of the child node)</param>
	''' <param name="xp">xpath of the parent element node to add/replace the supplied Node into</param>
	''' <param name="val">Xml text of the node value to add/replace into (the first child node name)</param>
	''' <remarks></remarks>
	Public Sub AddChildNode(ByVal nm As String, ByVal xp As String, ByVal val As String)
		If IsNothing(ChildNodeEntries) Then
			ChildNodeEntries = New List(Of ModificationEntry)
		End If
		ChildNodeEntries.Add(New ModificationEntry(nm, xp, val))
		Return
	End Sub

	''' <summary>
	''' Add a Web.Config Attribute change to the modification list
	''' </summary>
	''' <param name="nm">Attribute name</param>
	''' <param name="xp">xpath of the parent node to add/replace the supplied Attribute into</param>
	''' <param name="val">New Attribute value to update</param>
	''' <remarks></remarks>
	Public Sub AddAttribute(ByVal nm As String, ByVal xp As String, ByVal val As String)
		If IsNothing(AttributeEntries) Then
			AttributeEntries = New List(Of ModificationEntry)
		End If
		AttributeEntries.Add(New ModificationEntry(nm, xp, val))
		Return
	End Sub

	''' <summary>
	''' Add the web.config changes in this modification list to the Sharepoint web application
	''' </summary>
	''' <param name="webApp">SPWebApplication Class of the target Sharepoint web application</param>
	''' <remarks></remarks>
	Public Sub Add(ByVal webApp As SP.SPWebApplication)
		Dim webMod As SP.SPWebConfigModification
		Dim xmlModificationEntry As ModificationEntry

		' Sections are queued before the child nodes and attributes whose paths lie beneath them.
		For Each xmlModificationEntry In SectionEntries
			webMod = CreateModification(xmlModificationEntry.Name, xmlModificationEntry.XPath, xmlModificationEntry.Value, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureSection)
			SP.SPWebService.ContentService.WebApplications(webApp.Id).WebConfigModifications.Add(webMod)
		Next

		For Each xmlModificationEntry In ChildNodeEntries
			webMod = CreateModification(xmlModificationEntry.Name, xmlModificationEntry.XPath, xmlModificationEntry.Value, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureChildNode)
			SP.SPWebService.ContentService.WebApplications(webApp.Id).WebConfigModifications.Add(webMod)
		Next

		For Each xmlModificationEntry In AttributeEntries
			webMod = CreateModification(xmlModificationEntry.Name, xmlModificationEntry.XPath, xmlModificationEntry.Value, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureAttribute)
			SP.SPWebService.ContentService.WebApplications(webApp.Id).WebConfigModifications.Add(webMod)
		Next

		' Update stores the modification collection before ApplyWebConfigModifications writes it
		' to the web.config files.
		SP.SPWebService.ContentService.WebApplications(webApp.Id).Update()    ' Update the web application properties
		SP.SPWebService.ContentService.WebApplications(webApp.Id).WebService.ApplyWebConfigModifications()    ' Activate the web.config settings

		Return
	End Sub

	''' <summary>
	''' Remove the selected web.config modifications in this modification list to the Sharepoint web application
	''' called when removing all features found in the assembly for this web application
	''' </summary>
	''' <param name="webApp">SPWebApplication Class of the target Sharepoint web application</param>
	Public Sub Remove(ByVal webApp As SP.SPWebApplication)
		' Section entries are left in place; only attribute and child-node entries are taken back.
		For Each entry As ModificationEntry In AttributeEntries
			webApp.WebConfigModifications.Remove(StoredModification(webApp, CreateModification(entry.Name, entry.XPath, entry.Value, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureAttribute)))
		Next
		For Each entry As ModificationEntry In ChildNodeEntries
			webApp.WebConfigModifications.Remove(StoredModification(webApp, CreateModification(entry.Name, entry.XPath, entry.Value, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureChildNode)))
		Next

		' Update stores the changed collection before ApplyWebConfigModifications writes it.
		webApp.Update()
		SP.SPFarm.Local.Services.GetValue(Of SP.SPWebService)().ApplyWebConfigModifications()

		Return
	End Sub

	''' <summary>
	''' Create a SpWebConfigModification object to add to the webApp.WebConfigModification setting, or remove it
	''' </summary>
	''' <param name="nm"></param>
	''' <param name="xp"></param>
	''' <param name="val"></param>
	''' <param name="typ"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CreateModification(ByVal nm As String, ByVal xp As String, ByVal val As String, ByVal typ As SP.SPWebConfigModification.SPWebConfigModificationType) As SP.SPWebConfigModification

		Dim webMod As New SP.SPWebConfigModification(nm, xp)  ' Instantiate a modification object
		' Add and Remove both build their entries here, so they share the same owner, sequence 0
		' and name, path and value.
		Dim owner As String = SPUpdateLib.MYappName

		If owner = "" Then
			owner = "SPForDesigner"
		End If
		webMod.Owner = owner            ' The assembly name
		webMod.Sequence = 0             ' Sequence (Probably not need, as we don't care what happens first)
		webMod.Type = typ               ' Add or remove child node with value

		webMod.Value = val              ' Set the value of the modification
		CreateModification = webMod

	End Function

	''' <summary>
	''' The modification in the web application's collection with the same owner, name, path, type
	''' and value as webMod, or Nothing. Remove takes back this stored instance.
	''' </summary>
	Private Shared Function StoredModification(ByVal webApp As SP.SPWebApplication, ByVal webMod As SP.SPWebConfigModification) As SP.SPWebConfigModification
		For Each stored As SP.SPWebConfigModification In webApp.WebConfigModifications
			If stored.Owner = webMod.Owner AndAlso stored.Name = webMod.Name AndAlso stored.Path = webMod.Path AndAlso stored.Type = webMod.Type AndAlso stored.Value = webMod.Value Then
				Return stored
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Add or remove the AJAX and chart HttpHandlers in web.config.
	''' </summary>
	''' <param name="webApp"></param>
	''' <param name="removeFlg">True to remove the handlers, False to add them</param>
	Friend Sub AddOrRemoveAjaxHandlerToWebConfig(ByVal webApp As SP.SPWebApplication, removeFlg As Boolean)

		Dim xmlFrag As String
		Dim webMod, webMod2 As SP.SPWebConfigModification

		' ScriptResource handler for the classic pipeline, under system.web/httpHandlers.
		xmlFrag = "<add verb=""GET,HEAD"" path=""ScriptResource.axd""  " & _
			"type=""System.Web.Handlers.ScriptResourceHandler, System.Web.Extensions, Version=3.5.0.0, " & _
			"Culture=neutral, PublicKeyToken=31BF3856AD364E35""  " & _
			"validate=""false"" />"
		webMod = CreateModification("add[@path='ScriptResource.axd']", "configuration/system.web/httpHandlers", xmlFrag, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureChildNode)

		xmlFrag = "<add verb=""GET,HEAD,POST"" path=""ChartImg.axd""  " & _
			"type=""System.Web.UI.DataVisualization.Charting.ChartHttpHandler, System.Web.DataVisualization, Version=3.5.0.0, " & _
			"Culture=neutral, PublicKeyToken=31bf3856ad364e35""  " & _
			"validate=""false"" />"
		webMod2 = CreateModification("add[@path='ChartImg.axd']", "configuration/system.web/httpHandlers", xmlFrag, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureChildNode)

		Dim webMod3 As SP.SPWebConfigModification
		' The chart handler is registered again under system.webServer/handlers for the IIS
		' integrated pipeline. The preCondition limits it to integratedMode.
		Dim xmlFrag2 = "<add name=""ChartImageHandler"" preCondition=""integratedMode"" verb=""GET,HEAD,POST"" " & _
						"path=""ChartImg.axd"" type=""System.Web.UI.DataVisualization.Charting.ChartHttpHandler, " & _
						"System.Web.DataVisualization, Version=3.5.0.0, Culture=neutral, " & _
						"PublicKeyToken=31bf3856ad364e35"" /> "
		webMod3 = CreateModification("add[@path='ChartImg.axd']", "configuration/system.webServer/handlers", xmlFrag2, SP.SPWebConfigModification.SPWebConfigModificationType.EnsureChildNode)

		' The modifications are built even when there is no web application; nothing is queued in
		' that case.
		If IsNothing(webApp) Then
			Return
		End If
		' Only the collection changes here; the caller must update the web application and apply
		' the modifications.
		If removeFlg Then
			webApp.WebConfigModifications.Remove(StoredModification(webApp, webMod))
			webApp.WebConfigModifications.Remove(StoredModification(webApp, webMod2))
			webApp.WebConfigModifications.Remove(StoredModification(webApp, webMod3))
		Else
			webApp.WebConfigModifications.Add(webMod)
			webApp.WebConfigModifications.Add(webMod2)
			webApp.WebConfigModifications.Add(webMod3)
		End If

		Return

	End Sub
End Class
