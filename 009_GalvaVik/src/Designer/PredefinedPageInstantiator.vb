' Rebuilds a PreDefinedPageProperties from an existing page layout and its companion .xml binding
' file so the page can be reopened for editing. Initialize parses the layout into a DOM held in
' RootNode, loads the bindings into CdfComponent and, only when the bound component's Type is
' Page, runs Process. Process first records the page and record/table templates, then uses the
' record panel's type to choose how table, column, filter, total and button settings are read.
' Controls are found through GEN-prefixed XPath helpers and matched to bindings by Name.
' AddUniqueControlName records each control, and later steps consult those records, so call order
' matters.
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer
Friend Class PredefinedPageInstantiator

#Region "Fields"

	''' <summary>
	''' Prefix bound to LanrodexXmlSerializer.NameSpaceUri in Initialize. Lookups upper-case the local
	''' name, so "Name" is read as "GEN:NAME" and "Table" is searched as "GEN:TABLE".
	''' </summary>
	Private Const ImlNameSpace As String = "GEN"
	''' <summary>
	''' Template attribute names are read through GetElementAttribute, which upper-cases them, so
	''' "Type" is looked up as "GEN:TYPE". ComponentTemplateAttributeType is also the key used to
	''' read the component's own Type from the bindings and a label compositor's Type.
	''' </summary>
	Private Const ComponentTemplateAttributeType As String = "Type"
	Private Const ComponentTemplateAttributeFile As String = "File"
	Private Const ComponentTemplateAttributeDescription As String = "Description"

	''' <summary>
	''' Result object built by Initialize. Every later step writes into it, and its
	''' PanelProps.ControlNamesMap and PanelProps.UsedControlNames accumulate the control names
	''' registered during one Initialize call.
	''' </summary>
	Private _PreDefinedPageProps As PreDefinedPageProperties
	''' <summary>
	''' DOM root produced by LanrodexXmlSerializer from the parsed layout; every XPath helper starts
	''' from it or from an element beneath it.
	''' </summary>
	Private _RootNode As System.Xml.XmlNode
	Private _XmlSerializer As LanrodexXmlSerializer
	''' <summary>
	''' Binds ImlNameSpace to the serializer's namespace URI and is passed to every SelectNodes and
	''' SelectSingleNode call, so lookups made before Initialize has set it cannot resolve the GEN
	''' prefix.
	''' </summary>
	Private _NameSpaceMgr As Xml.XmlNamespaceManager
	''' <summary>
	''' Binding definition loaded from the .xml file beside the layout; compositors are looked up in
	''' it by the Name attribute of layout elements.
	''' </summary>
	Private _CdfComponent As Cdf.ComponentDefinition
	''' <summary>
	''' Filled in Initialize with every database connection from DatabaseConnectionList, keyed by
	''' the upper-cased connection name.
	''' </summary>
	Private _ConnectionMap As Hashtable
	''' <summary>
	''' Schema manager handed to Initialize and assigned only on the Page path. It supplies default
	''' column properties and in-use foreign key lookups, while table definitions themselves come
	''' from SchemaManagement.Common.SchemaMgr.
	''' </summary>
	Private _SchemaMgr As SchemaManager

#End Region

#Region "Properties"

	''' <summary>
	''' Callers read the outcome here after Initialize, including ErrorMessage when it returns
	''' False. Initialize replaces the object on every call, so anything assigned here beforehand is
	''' discarded.
	''' </summary>
	Friend Property PreDefinedPageProps() As PreDefinedPageProperties
		Get
			Return _PreDefinedPageProps
		End Get
		Set(ByVal Value As PreDefinedPageProperties)
			_PreDefinedPageProps = Value
		End Set
	End Property

	Private Property RootNode() As Xml.XmlNode
		Get
			Return _RootNode
		End Get
		Set(ByVal Value As Xml.XmlNode)
			_RootNode = Value
		End Set
	End Property

	Private Property XmlSerializer() As LanrodexXmlSerializer
		Get
			Return _XmlSerializer
		End Get
		Set(ByVal Value As LanrodexXmlSerializer)
			_XmlSerializer = Value
		End Set
	End Property

	Private Property NameSpaceMgr() As Xml.XmlNamespaceManager
		Get
			Return _NameSpaceMgr
		End Get
		Set(ByVal Value As Xml.XmlNamespaceManager)
			_NameSpaceMgr = Value
		End Set
	End Property

	Private Property CdfComponent() As Cdf.ComponentDefinition
		Get
			Return _CdfComponent
		End Get
		Set(ByVal Value As Cdf.ComponentDefinition)
			_CdfComponent = Value
		End Set
	End Property

	Private Property ConnectionMap() As Hashtable
		Get
			Return _ConnectionMap
		End Get
		Set(ByVal Value As Hashtable)
			_ConnectionMap = Value
		End Set
	End Property

	Private Property SchemaMgr() As SchemaManager
		Get
			Return _SchemaMgr
		End Get
		Set(ByVal Value As SchemaManager)
			_SchemaMgr = Value
		End Set
	End Property

#End Region

	''' <summary>
	''' No state is set here; Initialize must run before the instance is used.
	''' </summary>
	Friend Sub New()
	End Sub

#Region "Public Functions"

	''' <summary>
	''' Returns True both for a fully processed Page and for any component whose binding Type is not
	''' Page; in the second case FileType is Other and no template processing happens. False means
	''' ErrorMessage explains why. partialInitialization is passed down to the table initializers,
	''' which then load only table and connection details instead of building column lists.
	''' </summary>
	Friend Function Initialize(ByVal pageLayoutFullPath As String, ByVal pageSchemaMgr As SchemaManager, ByVal partialInitialization As Boolean) As Boolean

		' Defaults are set before any check, so even a failed call leaves a complete object with
		' FileType Page and the fixed custom server, database, table and template type values.
		' Later steps overwrite only what the layout and bindings supply.
		PreDefinedPageProps = New PreDefinedPageProperties
		PreDefinedPageProps.Selected = True
		PreDefinedPageProps.PagePanelProps.IsNew = False
		PreDefinedPageProps.PanelProps.IsNew = False
		PreDefinedPageProps.ForceInitialize = True

		' Example: for C:\App\Pages\Orders.html the template directory is C:\App\Pages,
		' DestinationDirectory becomes Pages, ApplicationSourceDirectory becomes C:\App and
		' DestinationLayoutPageName becomes Orders. These values come from the path string alone,
		' so they are set even when the file turns out not to exist.
		Dim templateSourceDirectory As String = System.IO.Path.GetDirectoryName(pageLayoutFullPath)
		PreDefinedPageProps.DestinationDirectory = System.IO.Path.GetFileName(templateSourceDirectory)
		PreDefinedPageProps.ApplicationSourceDirectory = templateSourceDirectory.Substring(0, templateSourceDirectory.LastIndexOf("\", StringComparison.InvariantCulture))
		PreDefinedPageProps.DestinationLayoutPageName = System.IO.Path.GetFileNameWithoutExtension(pageLayoutFullPath)
		PreDefinedPageProps.FileType = AlreadyUsedFile.FileType.Page
		PreDefinedPageProps.DatabaseServerName = "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_"
		PreDefinedPageProps.DatabaseName = "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_"
		PreDefinedPageProps.TableName = "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_"
		PreDefinedPageProps.PagePanelProps.PanelTemplateObj.PanelType = "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_"
		PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_"
		PreDefinedPageProps.SupportsOneToMany = False
		PreDefinedPageProps.SupportsManyToMany = False

		' Checking existence first gives a specific message instead of a parse exception.
		If Not System.IO.File.Exists(pageLayoutFullPath) Then
			PreDefinedPageProps.ErrorMessage = "Edit cannot proceed because the layout file [" & pageLayoutFullPath & "] does not exist."
			Return False
		End If

		Dim componentType As String
		Dim success As Boolean

		' parse template_layout file
		Dim parser As New FastImlParser
		Dim root As LanrodexRootElement
		Try
			' Any parse exception is reported as an invalid template rather than propagated.
			root = parser.ParseFile(pageLayoutFullPath)
		Catch ex As Exception
			PreDefinedPageProps.ErrorMessage = "The template file is invalid:" & ControlChars.NewLine & ex.Message
			Return False
		End Try

		' translate imlNodes to dom
		XmlSerializer = New LanrodexXmlSerializer()
		' The visitor returns the DOM node for the root element. Its OwnerDocument's NameTable
		' seeds the namespace manager, so RootNode must belong to a document.
		RootNode = CType(XmlSerializer.Visit(root), Xml.XmlNode)

		' load namespaces
		NameSpaceMgr = New Xml.XmlNamespaceManager(RootNode.OwnerDocument.NameTable)
		NameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)

		' parse associated  _layout cdf file
		Dim bindingFile As String = System.IO.Path.GetDirectoryName(pageLayoutFullPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(pageLayoutFullPath) & ".xml"
		' The binding file must share the layout's directory and base name with an .xml extension,
		' e.g. C:\App\Pages\Orders.xml for the example above.
		If Not System.IO.File.Exists(bindingFile) Then
			PreDefinedPageProps.ErrorMessage = "Edit cannot proceed because the binding file [" & bindingFile & "] does not exist."
			Return False
		End If

		Try
			' The constructor reads the binding file; any failure is reported as an invalid
			' binding file.
			CdfComponent = New Cdf.ComponentDefinition(bindingFile)
		Catch ex As Exception
			PreDefinedPageProps.ErrorMessage = "The binding file is invalid:" & ControlChars.NewLine & ex.Message
			Return False
		End Try

		' check to see if this is actually a Page
		componentType = CdfComponent.GetSelfAttribute(ComponentTemplateAttributeType, Nothing)
		' The comparison is case-sensitive, so only a Type of exactly "Page" goes through template
		' processing. A missing Type (Nothing compares as an empty string) lands in the Other
		' branch and still returns True.
		If (componentType <> "Page") Then
			'We have two scenario's here. 
			'1) If a layout contains more than one component. 
			'2) If a layout is only a partial page. 
			'Consequently this page should be handled as a custom page but we doesn't have to add the extension page logic and certainly should not spit an error. 
			'Hence we are marking this page as a custom page. 
			PreDefinedPageProps.FileType = AlreadyUsedFile.FileType.Other
		Else
			' XmlSerializer.Visit(root) parses and translates the template into an LanrodexRootElement object,
			' which in turn is Visited by ImlParser.LanrodexXmlSerializer, which takes a ImlVisitor object and sends each node into it's Visit method. 
			' The LanrodexXmlSerializer uses the parse template to create a Xml.XmlDocument. "PanelTemplate.tmpl" is parsed as, <Template Name="..." Type="...">
			' Then we instantiate the name space manager, which takes this "corrected xml" turns it into namespace.
			' Then we initialize the CDF xml, by reading the "PanelTemplate.xml", bindings file.

			SchemaMgr = pageSchemaMgr

			' create the connection map
			ConnectionMap = New Hashtable(25, 0.75F)
			' Hashtable.Add throws on a repeated key, so connection names must be unique once
			' upper-cased; this loop runs outside the Try below.
			Dim databases As DatabaseConnectionList = New DatabaseConnectionList
			Dim curDbConn As DatabaseConnection
			For Each curDbConn In databases.GetArrayList()
				ConnectionMap.Add(curDbConn.ConnectionName.ToUpper, curDbConn)
			Next

			' now process the template files
			Dim errMsg As String = ""
			Try
				' When Process returns False, FileType stays Page and its message is kept. An
				' exception escaping Process is reported as well and also downgrades FileType to
				' Other.
				If Not Process(partialInitialization, errMsg) Then
					PreDefinedPageProps.ErrorMessage = errMsg
					Return False
				End If
			Catch ex As Exception
				' if there is any problem processing layout file, 
				PreDefinedPageProps.ErrorMessage = ex.Message
				PreDefinedPageProps.FileType = AlreadyUsedFile.FileType.Other
				Return False
			End Try
		End If

		Return True

	End Function

#End Region

#Region "Private Functions"

	''' <summary>
	''' Template information must come first, because InitializeTableProperties dispatches on
	''' PanelProps.PanelTemplateObj.PanelType, which IntitializeTemplateInformation sets. If no
	''' record or table template was found, the type is still the fixed custom value from
	''' Initialize, and the dispatch reports an invalid template type.
	''' </summary>
	Private Function Process(ByVal partialInitialization As Boolean, ByRef errMsg As String) As Boolean

		If Not IntitializeTemplateInformation(errMsg) Then
			Return False
		End If

		If Not InitializeTableProperties(partialInitialization, errMsg) Then
			Return False
		End If

		Return True

	End Function

	''' <summary>
	''' Scans every GEN:TEMPLATE element under RootNode in document order. The first page or
	''' security template fills PagePanelProps and the first record or table template fills
	''' PanelProps; the FilePath Is Nothing tests stop later templates from overwriting them. The
	''' loop stops right after a record/table template is recorded, so a page template placed after
	''' it is never seen. Returns False with errStr only when a recorded template file is missing on
	''' disk.
	''' </summary>
	Private Function IntitializeTemplateInformation(ByRef errStr As String) As Boolean

		' use TemplateDefinition to understand template
		Dim returnVal As Boolean
		returnVal = True

		Dim xmlElement As Xml.XmlElement

		For Each xmlElement In FindTemplateElements(Me.RootNode)

			If Not (xmlElement Is Nothing) Then
				Dim compositorType As String = GetElementAttribute(xmlElement, ComponentTemplateAttributeType)
				Dim templateFileName As String = GetElementAttribute(xmlElement, ComponentTemplateAttributeFile)
				Dim templateDescription As String = GetElementAttribute(xmlElement, ComponentTemplateAttributeDescription)
				' GetElementAttribute returns an empty string for an absent attribute, so a
				' template without Type or File is skipped by the Trim <> "" tests.
				If Not (compositorType Is Nothing) AndAlso compositorType.Trim <> "" AndAlso Not (templateFileName Is Nothing) AndAlso templateFileName.Trim <> "" Then

					' set up panel information for main panel (page panel)
					' first one encountered

					Dim theme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
					If PanelTemplateManager.IsPagePanel(compositorType) OrElse PanelTemplateManager.IsSecurityPanel(compositorType) Then
						If (PreDefinedPageProps.PagePanelProps.PanelTemplateObj.FilePath Is Nothing) Then
							PreDefinedPageProps.PagePanelProps.PanelTemplateObj.PanelType = compositorType
							PreDefinedPageProps.PagePanelProps.PanelTemplateObj.FilePath = SharedUtils.GetDesignThemesPath(theme, templateFileName)
							PreDefinedPageProps.PagePanelProps.PanelTemplateObj.Theme = theme
							PreDefinedPageProps.PagePanelProps.PanelTemplateObj.Description = templateDescription

							' A missing file is tolerated when the resolved path ends with "Master
							' Page.html"; any other missing page template aborts the scan.
							If Not System.IO.File.Exists(PreDefinedPageProps.PagePanelProps.PanelTemplateObj.FilePath) AndAlso Not PreDefinedPageProps.PagePanelProps.PanelTemplateObj.FilePath.EndsWith("Master Page.html") Then
								errStr = "The page template file used to create the layout file does not exist. [" & PreDefinedPageProps.PagePanelProps.PanelTemplateObj.FilePath & "]"
								returnVal = False
								Exit For
							End If
						End If

					End If

					' setup panel information for record panel
					' first one encountered

					If PanelTemplateManager.IsRecordPanel(compositorType) OrElse PanelTemplateManager.IsTablePanel(compositorType) Then
						If (PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath Is Nothing) Then
							PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = compositorType
							PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath = SharedUtils.GetDesignThemesPath(theme, templateFileName)
							PreDefinedPageProps.PanelProps.PanelTemplateObj.Theme = theme
							PreDefinedPageProps.PanelProps.PanelTemplateObj.Description = templateDescription

							If Not System.IO.File.Exists(PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath) AndAlso Not PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath.EndsWith("Master Page.html") Then
								errStr = "The page template file used to create the layout file does not exist. [" & PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath & "]"
								returnVal = False
								Exit For
							End If

							' Ends the scan as soon as the record/table template is captured,
							' whether or not a page template has been seen yet.
							Exit For
						End If
					End If
				End If
			End If
		Next

		Return returnVal

	End Function

	''' <summary>
	''' Maps the record panel's template type to the initializer for its kind: single-record forms,
	''' multi-record tables and galleries, or sign-in pages. The strings are compared
	''' case-sensitively.
	''' </summary>
	Private Function InitializeTableProperties(ByVal partialInitialization As Boolean, ByRef errMsg As String) As Boolean

		Select Case PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType
			Case "Add One Record", "Edit One Record", "Show One Record"
				Return InitializeRecordTableProperties(partialInitialization, errMsg)

			Case "Edit Multiple Records", "Show Multiple Records", "Show Gallery"
				Return InitializeTableViewTableProperties(partialInitialization, errMsg)

			Case "Sign In", "Sign Out"
				Return InitializeSignInTableProperties(partialInitialization, errMsg)

			Case Else
				errMsg = "The selected template cannot be edited because the template type is invalid."
				Return False
		End Select

	End Function

	''' <summary>
	''' Sign-in pages are not bound to a table, so the fixed custom server, database and table
	''' values are re-applied and one-to-many and many-to-many support stay off. The result is
	''' always True.
	''' </summary>
	Private Function InitializeSignInTableProperties(ByVal partialInitialization As Boolean, ByRef errMsg As String) As Boolean
		' Login page can be created with any templates
		PreDefinedPageProps.DatabaseServerName = "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_"
		PreDefinedPageProps.DatabaseName = "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_"
		PreDefinedPageProps.TableName = "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_"

		PreDefinedPageProps.SupportsOneToMany = False
		PreDefinedPageProps.SupportsManyToMany = False

		Return True
	End Function


	''' <summary>
	''' Requires a GEN:RECORD element somewhere under RootNode whose Name has a compositor carrying
	''' a Table attribute; that attribute is the data source name. A full load then builds the
	''' column list from the table definition and the template, while a partial load copies only
	''' connection details and whether child tables exist. Any exception, including a duplicate
	''' control name thrown by AddUniqueControlName, becomes errMsg and False.
	''' </summary>
	Private Function InitializeRecordTableProperties(ByVal partialInitialization As Boolean, ByRef errMsg As String) As Boolean

		Try
			Dim recordElement As Xml.XmlElement = FindElement(RootNode, "Record")
			If (recordElement Is Nothing) Then
				errMsg = "The selected template cannot be edited because the Record tag is missing."
				Return False
			End If

			Dim recordElementName As String = GetElementAttribute(recordElement, "Name")
			If (recordElementName Is Nothing) OrElse (recordElementName.Trim = "") Then
				errMsg = "The name attribute is missing from the record component."
				Return False
			End If

			If Not (CdfComponent.IsCompositorExisting(recordElementName)) Then
				errMsg = "The selected template cannot be edited because the record binding is missing."
				Return False
			End If

			Dim compositor As Cdf.ComponentAttributeGroup = CdfComponent.GetCompositor(recordElementName, False)
			If Not (compositor.IsAttributePresent("Table")) Then
				errMsg = "The selected template cannot be editted because the table attribute is missing from the record bindding."
				Return False
			End If

			Dim dataSourceName As String = compositor.GetAttribute("Table", Nothing)
			PreDefinedPageProps.TableName = dataSourceName

			' The four-argument overload always validates, so a record name that clashes with an
			' already registered control throws here. The foreign key name is empty because these
			' controls belong to the main table.
			AddUniqueControlName(dataSourceName, "", "RecordControl", recordElementName)
			AddUniqueControlName(dataSourceName, "", "DialogIcon", "DialogIcon")
			AddUniqueControlName(dataSourceName, "", "DialogTitle", "DialogTitle")

			If Not partialInitialization Then

				Dim tableDef As SchemaManagement.XmlTableDefinition
				' Table definitions are resolved through the shared
				' SchemaManagement.Common.SchemaMgr, while the default properties and foreign keys
				' below use the instance passed to Initialize.
				tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(dataSourceName)
				If IsNothing(tableDef) Then

					errMsg = "The selected template cannot be edited because the table definition is missing for the table [" & dataSourceName & "]."
					Return False

				Else

					Dim tablePropsList As TablePropertiesList
					' Starts from default column properties for the whole table;
					' InstantiateFieldLabelsAndFieldValue then trims and reorders them to the
					' fields the template actually shows. No foreign key is passed because this is
					' the main record.
					tablePropsList = AppWizardUtils.GetDefaultEditTableProps(tableDef, PreDefinedPageProps.PanelProps.PanelTemplateObj, Nothing, AppWizardUtils.IsRightToLeftTheme(PreDefinedPageProps.PanelProps.PanelTemplateObj.Theme), SchemaMgr)
					PreDefinedPageProps.PanelProps.TablePropsList = tablePropsList

					' save save, ok and cancel button
					InstantiateFieldLabelsAndFieldValue(recordElement, recordElement, tablePropsList, "FieldValueLabel", "FieldValue", True)
					' Button selection depends only on whether the binding file has compositors
					' named exactly SaveButton, OKButton and CancelButton.
					PreDefinedPageProps.PanelProps.SaveButtonSelected = CdfComponent.IsCompositorExisting("SaveButton")
					PreDefinedPageProps.PanelProps.OKButtonSelected = CdfComponent.IsCompositorExisting("OKButton")
					PreDefinedPageProps.PanelProps.CancelButtonSelected = CdfComponent.IsCompositorExisting("CancelButton")

					'check for one-to-many breadcrumbs
					Dim fkeys As ForeignKey()
					' Any in-use foreign key that references this table turns on one-to-many
					' support, and only then are child tables read from the record element.
					fkeys = SchemaMgr.GetInUseTableLinkedForeignKeyReferences(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
					If (fkeys.Length > 0) Then
						PreDefinedPageProps.SupportsOneToMany = True
					End If
					If (PreDefinedPageProps.SupportsOneToMany) Then
						InitializeOneToManyProperties(recordElement)
					End If
				End If
			Else
				Dim tableDef As SchemaManagement.XmlTableDefinition
				tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(dataSourceName)
				If IsNothing(tableDef) Then
					errMsg = "The selected template cannot be edited because the table definition is missing for the table [" & dataSourceName & "]."
					Return False
				End If
				' On a partial load the connection details overwrite the fixed custom values set
				' by Initialize, but no column list is built.
				PreDefinedPageProps.DatabaseName = tableDef.Connection.DatabaseName
				PreDefinedPageProps.DatabaseServerName = tableDef.Connection.DatabaseServer
				PreDefinedPageProps.DatabaseServerDisplayName = tableDef.Connection.DatabaseServerDisplayName
				PreDefinedPageProps.TableType = tableDef.Type
				Dim fkeys As ForeignKey()
				fkeys = SchemaMgr.GetInUseTableLinkedForeignKeyReferences(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
				If (fkeys.Length > 0) Then
					PreDefinedPageProps.SupportsOneToMany = True
					' Here configuration is judged only by whether RootNode has direct GEN:TABLE
					' children, not by matching foreign keys.
					PreDefinedPageProps.PanelProps.IsOneToManyConfigured = IsOneToManyConfigured(CType(RootNode, Xml.XmlElement))
				End If
			End If

			Return True

		Catch ex As Exception
			errMsg = ex.Message
			Return False

		End Try

	End Function

	''' <summary>
	''' True only for single-record panel types whose parent has at least one direct GEN:TABLE
	''' child; every other panel type gives False.
	''' </summary>
	Private Function IsOneToManyConfigured(ByVal parentElement As Xml.XmlElement) As Boolean
		Select Case PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType
			Case "Add One Record", "Show One Record", "Edit One Record"
				Dim tableElements As Xml.XmlNodeList
				tableElements = GetElementsByTagName(parentElement, "Table")

				If tableElements.Count > 0 Then
					Return True
				End If
		End Select

		Return False
	End Function

	Private Sub InitializeOneToManyProperties(ByVal parentElement As Xml.XmlElement)

		Select Case PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType
			Case "Add One Record", "Show One Record", "Edit One Record"
				Dim dataSourceDefinition As XmlTableDefinition
				' TablePropsList was assigned just before this call in
				' InitializeRecordTableProperties, so the main table definition is available here.
				dataSourceDefinition = PreDefinedPageProps.PanelProps.TablePropsList.TableDef
				Dim fkeys As ForeignKey()
				Dim serverName = dataSourceDefinition.Connection.DatabaseServer
				Dim dbName = dataSourceDefinition.Connection.DatabaseName
				Dim tableName = dataSourceDefinition.TableName
				fkeys = SchemaMgr.GetInUseTableLinkedForeignKeyReferences(serverName, dbName, tableName)

				' The helper takes a list of page property objects, so PreDefinedPageProps is
				' wrapped in a one-element ArrayList. The loops below then read
				' PanelProps.OneToManyTablePropertiesLists from that same object.
				Dim tempProps As New ArrayList(1)
				tempProps.Add(Me.PreDefinedPageProps)
				PredefinedPageManger.InitializeOneToManyTablePropertiesLists(dataSourceDefinition, fkeys, tempProps, SchemaMgr)
				' we need to get all columns specified in the template
				Dim relatedTableTablePropsLists As TablePropertiesList()
				' Child tables are the direct GEN:TABLE children of the record element. They are
				' read with duplicate validation off, so a name that is already registered does
				' not throw.
				relatedTableTablePropsLists = GetTablePropertiesLists(parentElement, False)

				Dim oneToManyTablePropsListsInUseAndSpecified As New ArrayList(5)
				Dim relatedTablePropsList As TablePropertiesList
				Dim oneToManyTablePropsListInUse As TablePropertiesList
				' Keeps each template table whose ParentIdField foreign key matches an in-use
				' one-to-many list by name. Template tables without a foreign key, or with one
				' that is not in use, are dropped.
				For Each relatedTablePropsList In relatedTableTablePropsLists
					For Each oneToManyTablePropsListInUse In Me.PreDefinedPageProps.PanelProps.OneToManyTablePropertiesLists
						If (relatedTablePropsList.OneToManyForeignKey IsNot Nothing) AndAlso _
							(relatedTablePropsList.OneToManyForeignKey.Name = oneToManyTablePropsListInUse.OneToManyForeignKey.Name) Then
							oneToManyTablePropsListsInUseAndSpecified.Add(relatedTablePropsList)
							PreDefinedPageProps.PanelProps.IsOneToManyConfigured = True
							Exit For
						End If
					Next
				Next

				' In-use lists that the template does not mention are appended after the template
				' ones. Example: in-use keys FK_A, FK_B and FK_C with template tables for FK_C
				' then FK_A give the order C (from the template), A (from the template), B (from
				' the in-use list).
				Dim oneToManyTablePropsListsInUseAndNotSpecified As New ArrayList
				Dim matchFound As Boolean

				For Each oneToManyTablePropsListInUse In Me.PreDefinedPageProps.PanelProps.OneToManyTablePropertiesLists
					matchFound = False
					For Each relatedTablePropsList In oneToManyTablePropsListsInUseAndSpecified
						If relatedTablePropsList.OneToManyForeignKey.Name = oneToManyTablePropsListInUse.OneToManyForeignKey.Name Then
							matchFound = True
							Exit For
						End If
					Next

					If Not matchFound Then
						oneToManyTablePropsListsInUseAndNotSpecified.Add(oneToManyTablePropsListInUse)
					End If
				Next

				oneToManyTablePropsListsInUseAndSpecified.AddRange(oneToManyTablePropsListsInUseAndNotSpecified)
				Me.PreDefinedPageProps.PanelProps.OneToManyTablePropertiesLists = oneToManyTablePropsListsInUseAndSpecified

				' The final flag depends only on the merged list. GetTablePropertiesLists marks
				' template lists Selected, so one matched template table is enough; otherwise the
				' flag follows the Selected state of the in-use lists.
				Me.PreDefinedPageProps.PanelProps.IsOneToManyConfigured = False
				For Each oneToManyTablePropsListInUse In oneToManyTablePropsListsInUseAndSpecified
					If oneToManyTablePropsListInUse.Selected Then
						Me.PreDefinedPageProps.PanelProps.IsOneToManyConfigured = True
						Exit For
					End If
				Next
		End Select

	End Sub

	''' <summary>
	''' A full load builds properties for the direct GEN:TABLE children of RootNode with duplicate
	''' validation on and keeps only the first. A partial load takes the first GEN:TABLE anywhere
	''' under RootNode, checks its compositor and Table binding, and copies the table's connection
	''' details. Exceptions become errMsg and False.
	''' </summary>
	Private Function InitializeTableViewTableProperties(ByVal partialInitialization As Boolean, ByRef errMsg As String) As Boolean

		Try
			If Not partialInitialization Then
				Dim tablePropsLists As TablePropertiesList()
				tablePropsLists = GetTablePropertiesLists(CType(RootNode, Xml.XmlElement), True)

				' GetTablePropertiesList returns Nothing for any table missing a name, compositor,
				' Table attribute or linked table definition, so an empty array means no table was
				' fully bound.
				If tablePropsLists.Length = 0 Then
					errMsg = "The selected template cannot be edited because the table is not bound."
					Return False
				End If

				PreDefinedPageProps.PanelProps.TablePropsList = tablePropsLists(0)
			Else
				Dim tableElement As Xml.XmlElement = FindElement(RootNode, "Table")
				If tableElement Is Nothing Then
					errMsg = "The table element does not exist in the layout file."
					Return False
				End If

				Dim tableElementName As String = GetElementAttribute(tableElement, "Name")
				If Not CdfComponent.IsCompositorExisting(tableElementName) Then
					errMsg = "The table element bindings is missing."
					Return False
				End If

				If Not CdfComponent.IsCompositorAttributeExisting(tableElementName, "Table") Then
					errMsg = "The table element table attribute bindings is missing."
					Return False
				End If

				PreDefinedPageProps.TableName = CdfComponent.GetCompositorAttribute(tableElementName, "Table")
				Dim tableDef As SchemaManagement.XmlTableDefinition
				tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(PreDefinedPageProps.TableName)
				If IsNothing(tableDef) Then
					errMsg = "The selected template cannot be edited because the table definition is missing for the table [" & PreDefinedPageProps.TableName & "]."
					Return False
				End If
				PreDefinedPageProps.TableType = tableDef.Type
				PreDefinedPageProps.DatabaseName = tableDef.Connection.DatabaseName
				PreDefinedPageProps.DatabaseServerName = tableDef.Connection.DatabaseServer
				PreDefinedPageProps.DatabaseServerDisplayName = tableDef.Connection.DatabaseServerDisplayName
			End If

			Return True

		Catch ex As Exception
			errMsg = ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Only direct GEN:TABLE children of parentElement are read. Each usable result is marked as
	''' existing (IsNew False) and Selected, and unusable ones are left out, so the array can be
	''' shorter than the element list or empty.
	''' </summary>
	Private Function GetTablePropertiesLists(ByVal parentElement As Xml.XmlElement, ByVal shouldValidateDuplicateCompositorName As Boolean) As TablePropertiesList()
		Dim propertiesLists As New ArrayList(5)

		Dim tableElement As Xml.XmlElement
		Dim tableElements As Xml.XmlNodeList
		tableElements = GetElementsByTagName(parentElement, "Table")
		For Each tableElement In tableElements
			Dim tablePropsList As TablePropertiesList
			tablePropsList = Me.GetTablePropertiesList(parentElement, tableElement, shouldValidateDuplicateCompositorName)
			If Not tablePropsList Is Nothing Then
				tablePropsList.IsNew = False
				tablePropsList.Selected = True
				propertiesLists.Add(tablePropsList)
			End If
		Next
		Return CType(propertiesLists.ToArray(GetType(TablePropertiesList)), TablePropertiesList())
	End Function

	''' <summary>
	''' Builds the column list for one table element and registers its controls. The row template,
	''' its row buttons and selector, field labels and values, and totals come first; then the
	''' filters, pagination, search and button bar bound to this table. Returns Nothing, without an
	''' error, when the table lacks a Name, a compositor, a Table attribute or a linked table
	''' definition.
	''' </summary>
	Private Function GetTablePropertiesList(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal shouldValidateDuplicateCompositorName As Boolean) As TablePropertiesList
		If Not (tableElement Is Nothing) Then
			Dim tableElementName As String = GetElementAttribute(tableElement, "Name")
			If Not (tableElementName Is Nothing) AndAlso (tableElementName.Trim <> "") Then
				If CdfComponent.IsCompositorExisting(tableElementName) Then
					Dim compositor As Cdf.ComponentAttributeGroup = CdfComponent.GetCompositor(tableElementName, False)
					If compositor.IsAttributePresent("Table") Then
						Dim dataSourceName As String = compositor.GetAttribute("Table", Nothing)
						Dim foreignKeyName As String = ""
						Dim tableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(dataSourceName)
						If tableDef IsNot Nothing Then
							Dim fkey As ForeignKey = Nothing
							' A ParentIdField property names the foreign key that links this table
							' to its parent record. When it is absent, foreignKeyName stays "" and
							' fkey stays Nothing.
							If compositor.IsPropertyExists("ParentIdField", False) Then
								foreignKeyName = compositor.GetPropertyString("ParentIdField", False, Nothing)
								If (foreignKeyName IsNot Nothing) AndAlso (foreignKeyName <> "") Then
									fkey = tableDef.GetForeignKey(foreignKeyName)
								End If
							End If

							Dim panelType = Me.PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType
							If (panelType.Equals("Add One Record")) OrElse (panelType.Equals("Edit One Record")) Then
								panelType = "Edit Multiple Records"
							ElseIf (panelType.Equals("Show One Record")) Then
								panelType = "Show Multiple Records"
							End If
							Dim tablePropsList As TablePropertiesList
							tablePropsList = AppWizardUtils.GetDefaultEditTableProps(tableDef, Me.PreDefinedPageProps.PanelProps.PanelTemplateObj, fkey, AppWizardUtils.IsRightToLeftTheme(Me.PreDefinedPageProps.PanelProps.PanelTemplateObj.Theme), SchemaMgr)

							' Every registration for this table carries foreignKeyName, so a main
							' table and a child table over the same data source get separate keys.
							AddUniqueControlName(dataSourceName, foreignKeyName, "TableControl", tableElementName, shouldValidateDuplicateCompositorName)

							' The row template is the first GEN:ITEMTEMPLATE anywhere under the
							' table. Columns, row buttons and totals are read only when it exists,
							' while the filters and bars below are read regardless.
							Dim dataRowParentElement As Xml.XmlElement = FindElement(tableElement, "ItemTemplate")
							If dataRowParentElement IsNot Nothing Then
								Dim dataRowElementName As String = GetElementAttribute(dataRowParentElement, "Name")
								If (dataRowElementName IsNot Nothing) AndAlso (dataRowElementName <> "") Then
									AddUniqueControlName(dataSourceName, foreignKeyName, "RecordRow", dataRowElementName, shouldValidateDuplicateCompositorName)
								End If

								' Only direct ImageButton children of the row are classified, by
								' name prefix checked case-sensitively in the order Edit, View,
								' Selection. For example, RecordRowViewOrders registers as
								' RecordRowViewButton and its redirect URL becomes the table's
								' ViewPageURL; names matching no prefix are not registered.
								Dim buttonTags As Xml.XmlNodeList = GetElementsByTagName(dataRowParentElement, "ImageButton")
								For Each buttonElement As Xml.XmlElement In buttonTags
									Dim buttonElementName As String = GetElementAttribute(buttonElement, "Name")
									Dim buttonType As String = ""
									If (buttonElementName.StartsWith("Edit")) OrElse (buttonElementName.StartsWith("RecordRowEdit")) Then
										buttonType = "RecordRowEditButton"
									ElseIf (buttonElementName.StartsWith("View")) OrElse (buttonElementName.StartsWith("RecordRowView")) Then
										buttonType = "RecordRowViewButton"
										tablePropsList.ViewPageURL = GetButtonRedirectURL(buttonElementName)
									ElseIf (buttonElementName.StartsWith("Selection")) OrElse (buttonElementName.StartsWith("RecordRowSelection")) OrElse (buttonElementName.StartsWith("SelectRow")) Then
										buttonType = "SelectRow"
									End If

									If (buttonType <> "") Then
										AddUniqueControlName(dataSourceName, foreignKeyName, buttonType, buttonElementName, shouldValidateDuplicateCompositorName)
									End If
								Next

								Dim selectElement As Xml.XmlElement
								' The first Selection element under the row is registered with the
								' same SelectRow tag when its name has one of the selection
								' prefixes.
								selectElement = FindElement(dataRowParentElement, "Selection")

								If (selectElement IsNot Nothing) Then
									Dim selectElementName As String = GetElementAttribute(selectElement, "Name")
									Dim selectType As String = ""
									If (selectElementName.StartsWith("Selection")) OrElse (selectElementName.StartsWith("RecordRowSelection")) OrElse (selectElementName.StartsWith("SelectRow")) Then
										selectType = "SelectRow"
									End If

									If (selectType <> "") Then
										AddUniqueControlName(dataSourceName, foreignKeyName, selectType, selectElementName, shouldValidateDuplicateCompositorName)
									End If

								End If

								' assume one field label per column, put in templates instance
								InstantiateFieldLabelsAndFieldValue(tableElement, dataRowParentElement, tablePropsList, "FieldLabel", "TableFieldValue", shouldValidateDuplicateCompositorName)

								' assume one page total and grand total per fieldstatistic group
								InstantiateFieldStatistics(tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							End If

							' put field filter and field filters labels in template
							InstantiateFieldFiltersAndFieldLabels(parentElement, tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							' put category filter in template
							InstantiateCategorizationFilter(parentElement, tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							' put pagination filter in template
							InstantiatePaginationFilter(parentElement, tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							' put search filter in template
							InstantiateSearchFilter(parentElement, tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							' put button bar in template
							InstantiateButtonBar(parentElement, tableElement, tablePropsList, shouldValidateDuplicateCompositorName)

							Return tablePropsList
						End If
					End If
				End If
			End If
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Decides which columns the template shows and in what order, pairing each FieldValue with a
	''' label by position. Labels are the direct FieldLabel children of fieldLabelsParentElement
	''' that are not yet registered; values are the direct FieldValue children of
	''' fieldValueParentElement. At the end tablePropsList holds only the matched columns, in
	''' template order.
	''' </summary>
	Private Sub InstantiateFieldLabelsAndFieldValue(ByVal fieldLabelsParentElement As Xml.XmlElement, ByVal fieldValueParentElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal fieldLabelTagName As String, ByVal fieldValueTagName As String, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim oneToManyForeignKeyName = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If

		Dim fieldLabelElements As Xml.XmlNodeList
		Dim availableFieldLabels As New ArrayList(100)
		fieldLabelElements = GetElementsByTagName(fieldLabelsParentElement, "FieldLabel")
		For Each fieldLabelElement As Xml.XmlElement In fieldLabelElements
			If (Not Me.IsAlreadyUsedControlName(fieldLabelElement)) Then
				availableFieldLabels.Add(fieldLabelElement)
			End If
		Next

		Dim availableFields As ArrayList

		Dim tableProps As TableProperties
		' Every column starts hidden. ShowLabel starts True only in the grid case, where
		' fieldLabelTagName is "FieldLabel".
		For Each tableProps In tablePropsList
			tableProps.ShowField = False
			If (fieldLabelTagName = "FieldLabel") Then
				tableProps.ShowLabel = True
			Else
				tableProps.ShowLabel = False
			End If
		Next

		availableFields = New ArrayList(25)
		Dim ix As Integer = 0
		Dim fieldValueElements As Xml.XmlNodeList
		Dim fieldValueElement As Xml.XmlElement
		fieldValueElements = GetElementsByTagName(fieldValueParentElement, "FieldValue")
		For Each fieldValueElement In fieldValueElements
			Dim fieldValueElementName As String
			fieldValueElementName = GetElementAttribute(fieldValueElement, "Name")

			' The FieldValue's compositor Field attribute names the column, and the first column
			' whose FieldName matches exactly is used.
			If (CdfComponent.IsCompositorExisting(fieldValueElementName)) Then
				Dim compositor As Cdf.ComponentAttributeGroup
				compositor = CdfComponent.GetCompositor(fieldValueElementName, False)
				If (compositor.IsAttributePresent("Field")) Then
					Dim fieldName As String = compositor.GetAttribute("Field", Nothing)
					If (fieldName IsNot Nothing) AndAlso (fieldName <> "") Then
						For Each tableProps In tablePropsList
							If (tableProps.FieldName = fieldName) Then
								tableProps.ShowField = True

								If (compositor.IsAttributePresent("FieldDisplayStyle")) Then
									Dim displayStyle As String
									displayStyle = compositor.GetAttribute("FieldDisplayStyle", Nothing)
									' Editability changes only when FieldDisplayStyle is present;
									' otherwise the value from GetDefaultEditTableProps remains.
									tableProps.Editable = IsEditableDisplayStyle(displayStyle)
								End If


								' Example: a value named OrderDate is looked up as
								' V_OrderDateRequiredFieldValidator:Enabled. Boolean.Parse throws
								' on anything other than True or False, and the caller's Try
								' reports that as an error.
								Dim xmlProperty As String = "V_" & fieldValueElementName & "RequiredFieldValidator:Enabled"
								If (compositor.IsPropertyExists(xmlProperty, False)) Then
									Dim enabledStr As String
									enabledStr = compositor.GetPropertyString(xmlProperty, False, Nothing)
									If (enabledStr IsNot Nothing) AndAlso (enabledStr <> "") Then
										tableProps.Required = Boolean.Parse(enabledStr)
									End If
								End If

								AddUniqueControlName(fieldName, oneToManyForeignKeyName, fieldValueTagName, fieldValueElementName, shouldValidateDuplicateCompositorName)

								' pair label with control 
								If (ix < availableFieldLabels.Count) Then
									Dim fieldLabelElement As Xml.XmlElement
									fieldLabelElement = CType(availableFieldLabels(ix), Xml.XmlElement)
									Dim fieldLabelElementName As String
									fieldLabelElementName = GetElementAttribute(fieldLabelElement, "Name")
									If CdfComponent.IsCompositorExisting(fieldLabelElementName) Then
										Dim compositor2 As Cdf.ComponentAttributeGroup
										compositor2 = CdfComponent.GetCompositor(fieldLabelElementName, False)
										tableProps.ShowLabel = True
										If (compositor2.IsPropertyExists("Text", False)) Then
											tableProps.DisplayName = compositor2.GetPropertyString("Text", False, Nothing)
											' Label text that begins with the default marker is
											' replaced by the column's DefaultUiName. If
											' DefaultUiName is itself the marker, a UI name is
											' converted from the field name instead, or for
											' VIRTUAL tables from the table alias plus the column
											' display name.
											If tableProps.DisplayName.StartsWith("%LANRODEX_DEFAULT%") Then
												Dim columnDef As ColumnDefinition = tablePropsList.TableDef.GetColumnByAnyName(fieldName)
												If (columnDef.DefaultUiName = "%LANRODEX_DEFAULT%") Then
													tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(fieldName, True)
													If tablePropsList.TableDef.Type = Definition.TABLETYPES.VIRTUAL Then
														tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(columnDef.TableAliasName & " " & columnDef.DisplayName, True)
													End If
												Else
													tableProps.DisplayName = columnDef.DefaultUiName
												End If
											End If
										End If

										Dim fieldLabelType As String
										fieldLabelType = compositor2.GetAttribute(ComponentTemplateAttributeType, Nothing)
										' Only a label compositor whose Type is FieldSort makes
										' the column sortable.
										If (fieldLabelType = "FieldSort") Then
											tableProps.Sortable = True
										Else
											tableProps.Sortable = False
										End If
									End If
									' The label is registered under fieldLabelTagName even when it
									' has no compositor of its own.
									AddUniqueControlName(fieldName, oneToManyForeignKeyName, fieldLabelTagName, fieldLabelElementName, shouldValidateDuplicateCompositorName)
								End If
								tableProps.Justification = GetJustificationValue(fieldValueElement)
								availableFields.Add(tableProps)
								Exit For
							End If
						Next
					End If
				End If
			End If
			' ix advances for every FieldValue, including ones skipped for missing bindings, so
			' the Nth value pairs with the Nth available label. Example: with values A, B, C and
			' labels LA, LB, LC, if B has no Field attribute, C still gets LC.
			ix += 1
		Next

		' Columns with no matching FieldValue are dropped here, so the caller's list shrinks to
		' exactly what the template displays.
		tablePropsList.Clear()
		For Each tableProps In availableFields
			tablePropsList.Add(tableProps)
		Next
	End Sub

	''' <summary>
	''' Maps a binding display style to whether the control accepts input; any unlisted or missing
	''' style counts as not editable.
	''' </summary>
	Private Function IsEditableDisplayStyle(ByVal displayStyle As String) As Boolean
		Select Case displayStyle
			Case "Literal", "Label", "ImageButton", "LinkButton", "PushButton", "ImageButton"
				Return False
			Case "TextBox", "DropDownList", "ListBox", "RadioButtonList", "QuickSelector", "CheckBox", "FileUpload"
				Return True
		End Select

		Return False
	End Function

	''' <summary>
	''' Reads totals from the direct Group children of the table element and their direct
	''' FieldStatistic children, whose Field property names a column. A CurrentPage scope marks a
	''' page total and AllPages a grand total. The group and its first Text label are registered
	''' only for the group's first scoped statistic, under that statistic's tag. Example: a
	''' CurrentPage statistic followed by an AllPages one registers PageTotalGroup and
	''' PageTotalLabel but no GrandTotalGroup.
	''' </summary>
	Private Sub InstantiateFieldStatistics(ByVal parentElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim oneToManyForeignKeyName = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If

		Dim groupElements As Xml.XmlNodeList
		groupElements = GetElementsByTagName(parentElement, "Group")

		If (groupElements.Count > 0) Then
			For Each groupElement As Xml.XmlElement In groupElements
				Dim hasPageSum As Boolean = False
				Dim groupName As String = GetElementAttribute(groupElement, "Name")
				Dim statisticElements As Xml.XmlNodeList
				statisticElements = GetElementsByTagName(groupElement, "FieldStatistic")
				For Each statisticElement As Xml.XmlElement In statisticElements

					Dim statisticName As String = GetElementAttribute(statisticElement, "Name")
					If (CdfComponent.IsCompositorExisting(statisticName)) Then
						Dim compositor As Cdf.ComponentAttributeGroup = CdfComponent.GetCompositor(statisticName, False)
						If (compositor.IsPropertyExists("Field", False)) Then
							Dim fieldName As String = compositor.GetPropertyString("Field", False, Nothing)
							If (fieldName IsNot Nothing) AndAlso (fieldName.Trim <> "") Then
								Dim tableProps As TableProperties
								For Each tableProps In tablePropsList
									If (tableProps.FieldName = fieldName) Then
										If (compositor.IsAttributePresent("FieldStatisticScope")) Then
											Dim fieldStatisticScope As String
											fieldStatisticScope = compositor.GetAttribute("FieldStatisticScope", Nothing)
											If (fieldStatisticScope = "CurrentPage") Then
												tableProps.PageTotal = True
												AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "PageTotal", statisticName, shouldValidateDuplicateCompositorName)
												If (Not hasPageSum) Then
													AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "PageTotalGroup", groupName, shouldValidateDuplicateCompositorName)
													' Passing Nothing as the name means no Name filter,
													' so the first GEN:TEXT anywhere in the group is
													' used.
													Dim pageTotalLabelElement As Xml.XmlElement = FindElement(groupElement, "Text", Nothing)
													If (pageTotalLabelElement IsNot Nothing) Then
														Dim pageTotalLabelName As String
														pageTotalLabelName = GetElementAttribute(pageTotalLabelElement, "Name")
														AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "PageTotalLabel", pageTotalLabelName, shouldValidateDuplicateCompositorName)
													End If
												End If
												hasPageSum = True
											ElseIf (fieldStatisticScope = "AllPages") Then
												tableProps.GrandTotal = True
												AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "GrandTotal", statisticName, shouldValidateDuplicateCompositorName)
												If (Not hasPageSum) Then
													AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "GrandTotalGroup", groupName, shouldValidateDuplicateCompositorName)
													Dim grandTotalLabelElement As Xml.XmlElement = FindElement(groupElement, "Text", Nothing)
													If (grandTotalLabelElement IsNot Nothing) Then
														Dim grandTotalLabelName As String
														grandTotalLabelName = GetElementAttribute(grandTotalLabelElement, "Name")
														AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "GrandTotalLabel", grandTotalLabelName, shouldValidateDuplicateCompositorName)
													End If
												End If

												hasPageSum = True
											End If
										End If
									End If
								Next
							End If
						End If
					End If
				Next
			Next
		End If
	End Sub

	''' <summary>
	''' Marks filterable columns and registers their filters, labels and one filter button. A
	''' FieldFilter, which must be a direct child of parentElement, counts only when an event
	''' binding has the table element's name as Consumer and the filter's name as Producer, compared
	''' case-insensitively. Labels come from the unregistered direct FieldLabel children and are
	''' paired by position, as in InstantiateFieldLabelsAndFieldValue.
	''' </summary>
	Private Sub InstantiateFieldFiltersAndFieldLabels(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim tableName As String = GetElementAttribute(tableElement, "Name")
		Dim oneToManyForeignKeyName As String = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If

		Dim fieldFilterLabels = New ArrayList(100)
		Dim filterLabelElements As Xml.XmlNodeList

		filterLabelElements = GetElementsByTagName(parentElement, "FieldLabel")
		For Each fieldLabelElement As Xml.XmlElement In filterLabelElements
			If (Not Me.IsAlreadyUsedControlName(fieldLabelElement)) Then
				fieldFilterLabels.Add(fieldLabelElement)
			End If
		Next

		Dim filterButtonElements As Xml.XmlNodeList
		Dim availableFilterButtons As ArrayList
		availableFilterButtons = New ArrayList(50)
		' Candidate filter buttons are direct Button children whose name contains FilterButton in
		' any letter case, for example OrdersFilterButton.
		filterButtonElements = GetElementsByTagName(parentElement, "Button")
		For Each filterButtonElement As Xml.XmlElement In filterButtonElements
			Dim elementName As String = GetElementAttribute(filterButtonElement, "Name")
			If (StringUtils.InvariantUCase(elementName).IndexOf(StringUtils.InvariantUCase("FilterButton"), StringComparison.InvariantCulture) > 0) Then
				availableFilterButtons.Add(filterButtonElement)
			End If
		Next

		Dim firstAvailableFilterButton As Boolean = True

		Dim ix As Integer = 0
		Dim fieldFiltersElements As Xml.XmlNodeList
		Dim fieldFilterElement As Xml.XmlElement
		fieldFiltersElements = GetElementsByTagName(parentElement, "FieldFilter")
		For Each fieldFilterElement In fieldFiltersElements
			Dim compositorName As String = GetElementAttribute(fieldFilterElement, "Name")
			If (CdfComponent.IsCompositorExisting(compositorName)) Then
				Dim compositor As Cdf.ComponentAttributeGroup
				compositor = CdfComponent.GetCompositor(compositorName, False)
				If (compositor.IsPropertyExists("Field", False)) Then
					Dim fieldName As String = compositor.GetPropertyString("Field", False, Nothing)
					If fieldName IsNot Nothing AndAlso fieldName <> "" Then
						Dim isFieldFilterForCurGrid As Boolean = False
						Dim prodConPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
						For Each prodConPair In GetAllEventBindings(parentElement)
							If (StringUtils.InvariantUCase(prodConPair.Consumer).Equals(StringUtils.InvariantUCase(tableName)) AndAlso StringUtils.InvariantUCase(prodConPair.Producer).Equals(StringUtils.InvariantUCase(compositorName))) Then
								isFieldFilterForCurGrid = True
								Exit For
							End If
						Next

						If (isFieldFilterForCurGrid) Then
							Dim tableProps As TableProperties

							For Each tableProps In tablePropsList
								If (tableProps.FieldName = fieldName) Then
									tableProps.Filter = True

									AddUniqueControlName(fieldName, oneToManyForeignKeyName, "FieldFilter", compositorName, shouldValidateDuplicateCompositorName)

									' match label with control 
									If (ix < fieldFilterLabels.Count) Then
										Dim filterLabelElement As Xml.XmlElement
										filterLabelElement = CType(fieldFilterLabels(ix), Xml.XmlElement)
										Dim fieldLabelElementName As String
										fieldLabelElementName = GetElementAttribute(filterLabelElement, "Name")
										If (CdfComponent.IsCompositorExisting(fieldLabelElementName)) Then
											Dim compositor2 As Cdf.ComponentAttributeGroup
											compositor2 = CdfComponent.GetCompositor(fieldLabelElementName, False)
										End If
										AddUniqueControlName(fieldName, oneToManyForeignKeyName, "FieldFilterLabel", fieldLabelElementName, shouldValidateDuplicateCompositorName)
									End If
									Exit For
								End If
							Next

							' At most one filter button is registered per call. It is the first
							' candidate with a binding whose Producer starts with the button name
							' plus "." and whose Consumer is a tied filter; once one is found,
							' later filters skip this search.
							If firstAvailableFilterButton Then
								For Each filterButtonElement As Xml.XmlElement In availableFilterButtons
									For Each prodConPair In GetAllEventBindings(parentElement)
										Dim filterButtonName As String
										filterButtonName = GetElementAttribute(filterButtonElement, "Name")
										If (StringUtils.InvariantUCase(prodConPair.Producer).StartsWith(StringUtils.InvariantUCase(filterButtonName) & ".") AndAlso StringUtils.InvariantUCase(prodConPair.Consumer).Equals(StringUtils.InvariantUCase(compositorName))) Then
											AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "FilterButton", filterButtonName, shouldValidateDuplicateCompositorName)
											firstAvailableFilterButton = False
											Exit For
										End If
									Next
									If (Not firstAvailableFilterButton) Then
										Exit For
									End If
								Next
							End If
						End If
					End If
				End If
			End If
			' ix advances for every FieldFilter element, so a skipped filter still uses up its
			' label position.
			ix += 1
		Next
	End Sub

	''' <summary>
	''' For each direct Group child, the first CategoryFilter inside it is used when it has a Fields
	''' property and an event binding runs from the filter's exact name to the table. Fields is a
	''' comma list: "Region, Year" marks the Region and Year columns for categorizing, matched after
	''' trimming and ignoring case. Listed names without a matching column are ignored.
	''' </summary>
	Private Sub InstantiateCategorizationFilter(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim tableName As String = GetElementAttribute(tableElement, "Name")
		Dim oneToManyForeignKeyName = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If

		Dim groupElements As Xml.XmlNodeList
		groupElements = GetElementsByTagName(parentElement, "Group")
		For Each groupElement As Xml.XmlElement In groupElements
			Dim categoryFilterElement As Xml.XmlElement
			categoryFilterElement = FindElement(groupElement, "CategoryFilter")
			If (categoryFilterElement IsNot Nothing) Then
				Dim categoryFilterElementName As String
				categoryFilterElementName = GetElementAttribute(categoryFilterElement, "Name")
				If (CdfComponent.IsCompositorExisting(categoryFilterElementName)) Then
					Dim categoryFilterCompositor As Cdf.ComponentAttributeGroup
					categoryFilterCompositor = CdfComponent.GetCompositor(categoryFilterElementName, False)
					If (categoryFilterCompositor.IsPropertyExists("Fields", False)) Then
						Dim fields = categoryFilterCompositor.GetPropertyString("Fields", False, Nothing)
						If (fields IsNot Nothing) AndAlso (fields <> "") Then
							Dim isCategorizationFilterForCurGrid As Boolean = False
							Dim prodConPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
							For Each prodConPair In GetAllEventBindings(parentElement)
								If (StringUtils.InvariantUCase(prodConPair.Consumer) = StringUtils.InvariantUCase(tableName)) AndAlso (StringUtils.InvariantUCase(prodConPair.Producer) = StringUtils.InvariantUCase(categoryFilterElementName)) Then
									isCategorizationFilterForCurGrid = True
									Exit For
								End If
							Next

							If (isCategorizationFilterForCurGrid) Then
								Dim tableProps As TableProperties

								Dim groupBy As String
								For Each groupBy In Split(fields, ",")
									For Each tableProps In tablePropsList
										If (StringUtils.InvariantUCase(tableProps.FieldName) = StringUtils.InvariantUCase(groupBy.Trim)) Then
											tableProps.Categorize = True
											Exit For
										End If
									Next
								Next

								AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "CategoryFilter", categoryFilterElementName, shouldValidateDuplicateCompositorName)
								Dim groupName As String
								groupName = GetElementAttribute(groupElement, "Name")
								AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "CategoryGroup", groupName, shouldValidateDuplicateCompositorName)
							End If

						End If
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Registers each direct Pagination child tied to this table. Unlike the filters, the Producer
	''' must start with the pagination name plus ".", i.e. name one of the pagination control's
	''' events. For example, with a pagination element named Pager, a Producer of Pager.X and a
	''' Consumer equal to the table element's name counts.
	''' </summary>
	Private Sub InstantiatePaginationFilter(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim tableName As String = GetElementAttribute(tableElement, "Name")
		Dim oneToManyForeignKeyName = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If
		Dim paginationElements As Xml.XmlNodeList
		paginationElements = GetElementsByTagName(parentElement, "Pagination")
		For Each paginationElement As Xml.XmlElement In paginationElements
			Dim paginationName As String = GetElementAttribute(paginationElement, "Name")
			If (CdfComponent.IsCompositorExisting(paginationName)) Then

				Dim pagingCompositor = CdfComponent.GetCompositor(paginationName, False)
				Dim prodConPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
				Dim isPaginationTiedToCurrentGrid As Boolean = False
				For Each prodConPair In GetAllEventBindings(parentElement)
					If (StringUtils.InvariantUCase(prodConPair.Consumer).Equals(StringUtils.InvariantUCase(tableName)) AndAlso StringUtils.InvariantUCase(prodConPair.Producer).StartsWith(StringUtils.InvariantUCase(paginationName) & ".")) Then
						isPaginationTiedToCurrentGrid = True
						Exit For
					End If
				Next

				If (isPaginationTiedToCurrentGrid) Then
					AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "Pagination", paginationName, shouldValidateDuplicateCompositorName)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Uses the same Group and Fields handling as InstantiateCategorizationFilter, but the listed
	''' columns become Searchable. Besides the search box (SearchText) and its group (Filters), the
	''' first Button and the first Text inside the group are registered as SearchButton and
	''' SearchforText when present.
	''' </summary>
	Private Sub InstantiateSearchFilter(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim tableName As String = GetElementAttribute(tableElement, "Name")
		Dim oneToManyForeignKeyName = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If
		Dim groupElements As Xml.XmlNodeList
		groupElements = GetElementsByTagName(parentElement, "Group")
		For Each groupElement As Xml.XmlElement In groupElements
			Dim searchFilterElement As Xml.XmlElement
			searchFilterElement = FindElement(groupElement, "SearchFilter")
			If (searchFilterElement IsNot Nothing) Then
				Dim searchFilterElementName As String
				searchFilterElementName = GetElementAttribute(searchFilterElement, "Name")
				If (CdfComponent.IsCompositorExisting(searchFilterElementName)) Then
					Dim searchFilterCompositor As Cdf.ComponentAttributeGroup
					searchFilterCompositor = CdfComponent.GetCompositor(searchFilterElementName, False)
					If (searchFilterCompositor.IsPropertyExists("Fields", False)) Then
						Dim fields = searchFilterCompositor.GetPropertyString("Fields", False, Nothing)
						If (fields IsNot Nothing) AndAlso (fields <> "") Then
							Dim isSearchFilterForCurGrid As Boolean = False
							Dim prodConPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
							For Each prodConPair In GetAllEventBindings(parentElement)
								If (StringUtils.InvariantUCase(prodConPair.Consumer) = StringUtils.InvariantUCase(tableName)) AndAlso (StringUtils.InvariantUCase(prodConPair.Producer) = StringUtils.InvariantUCase(searchFilterElementName)) Then
									isSearchFilterForCurGrid = True
									Exit For
								End If
							Next

							If (isSearchFilterForCurGrid) Then
								Dim tableProps As TableProperties

								Dim groupBy As String
								For Each groupBy In Split(fields, ",")
									For Each tableProps In tablePropsList
										If (StringUtils.InvariantUCase(tableProps.FieldName) = StringUtils.InvariantUCase(groupBy.Trim)) Then
											tableProps.Searchable = True
											Exit For
										End If
									Next
								Next

								AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "SearchText", searchFilterElementName, shouldValidateDuplicateCompositorName)
								Dim searchFilterName As String
								searchFilterName = GetElementAttribute(groupElement, "Name")
								AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "Filters", searchFilterName, shouldValidateDuplicateCompositorName)

								Dim searchFilterButtonElement As Xml.XmlElement
								searchFilterButtonElement = FindElement(groupElement, "Button")

								If (searchFilterButtonElement IsNot Nothing) Then
									Dim searchFilterButtonElementName As String
									searchFilterButtonElementName = GetElementAttribute(searchFilterButtonElement, "Name")
									AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "SearchButton", searchFilterButtonElementName, shouldValidateDuplicateCompositorName)
								End If

								Dim searchFilterTextElement As Xml.XmlElement
								searchFilterTextElement = FindElement(groupElement, "Text")
								If (searchFilterTextElement IsNot Nothing) Then
									Dim searchFilterTextElementName As String
									searchFilterTextElementName = GetElementAttribute(searchFilterTextElement, "Name")
									AddUniqueControlName(tablePropsList.TableDef.TableName, oneToManyForeignKeyName, "SearchforText", searchFilterTextElementName, shouldValidateDuplicateCompositorName)
								End If
							End If
						End If
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Registers direct Button children bound to the table through one of their events, i.e. a
	''' Producer starting with the button name plus ".". The kind comes from the name prefix,
	''' checked case-sensitively in the order Add, New, Edit, Delete, Save, Export; names matching
	''' none are not registered. The kind, not the table, is the object part of the key, so the
	''' first button of each kind per foreign key claims the ButtonBar entry.
	''' </summary>
	Private Sub InstantiateButtonBar(ByVal parentElement As Xml.XmlElement, ByVal tableElement As Xml.XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal shouldValidateDuplicateCompositorName As Boolean)
		Dim tableName As String = GetElementAttribute(tableElement, "Name")
		Dim oneToManyForeignKeyName As String = ""
		If (tablePropsList.OneToManyForeignKey IsNot Nothing) Then
			oneToManyForeignKeyName = tablePropsList.OneToManyForeignKey.Name
		End If
		Dim filterButtonElements As Xml.XmlNodeList
		filterButtonElements = GetElementsByTagName(parentElement, "Button")
		For Each buttonElement As Xml.XmlElement In filterButtonElements
			Dim buttonElementName As String = GetElementAttribute(buttonElement, "Name")
			If (CdfComponent.IsCompositorExisting(buttonElementName)) Then
				Dim buttonCompositor As Cdf.ComponentAttributeGroup
				buttonCompositor = CdfComponent.GetCompositor(buttonElementName, False)
				Dim prodConPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
				Dim isButtonBarForCurGrid As Boolean = False
				For Each prodConPair In GetAllEventBindings(parentElement)
					If (StringUtils.InvariantUCase(prodConPair.Consumer).Equals(StringUtils.InvariantUCase(tableName)) AndAlso StringUtils.InvariantUCase(prodConPair.Producer).StartsWith(StringUtils.InvariantUCase(buttonElementName) & ".")) Then
						isButtonBarForCurGrid = True
						Exit For
					End If
				Next
				If (isButtonBarForCurGrid) Then
					Dim buttonType As String = Nothing
					If (buttonElementName.StartsWith("Add")) Then
						buttonType = "Add"
						' Add and New buttons both set NewPageURL, so the later of them in
						' document order decides its value.
						tablePropsList.NewPageURL = GetButtonRedirectURL(buttonElementName)
					ElseIf (buttonElementName.StartsWith("New")) Then
						buttonType = "New"
						tablePropsList.NewPageURL = GetButtonRedirectURL(buttonElementName)
					ElseIf (buttonElementName.StartsWith("Edit")) Then
						buttonType = "Edit"
						tablePropsList.EditPageURL = GetButtonRedirectURL(buttonElementName)
					ElseIf (buttonElementName.StartsWith("Delete")) Then
						buttonType = "Delete"
					ElseIf (buttonElementName.StartsWith("Save")) Then
						buttonType = "Save"
					ElseIf (buttonElementName.StartsWith("Export")) Then
						buttonType = "Export"
					End If

					If (buttonType IsNot Nothing) AndAlso (buttonType.Trim <> "") Then
						AddUniqueControlName(buttonType, oneToManyForeignKeyName, "ButtonBar", buttonElementName, shouldValidateDuplicateCompositorName)
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Prefers a RedirectURL property and falls back to Button-RedirectURL. Returns an empty string
	''' when the compositor or both properties are missing.
	''' </summary>
	Private Function GetButtonRedirectURL(ByVal buttonName As String) As String
		Dim redirectURL As String = ""
		If CdfComponent.IsCompositorExisting(buttonName) Then
			Dim compositor As Cdf.ComponentAttributeGroup = CdfComponent.GetCompositor(buttonName, False)
			If compositor.IsPropertyExists("RedirectURL", False) Then
				redirectURL = compositor.GetPropertyString("RedirectURL", False, Nothing)
			ElseIf compositor.IsPropertyExists(String.Format("{0}-{1}", "Button", "RedirectURL"), False) Then
				redirectURL = compositor.GetPropertyString(String.Format("{0}-{1}", "Button", "RedirectURL"), False, Nothing)
			End If
		End If
		Return redirectURL
	End Function

	''' <summary>
	''' A parent without a Name uses the component's own event bindings, and a named parent uses its
	''' compositor's bindings. An unknown name yields an empty list, so nothing is treated as tied
	''' to the table.
	''' </summary>
	Private Function GetAllEventBindings(ByVal parentElement As Xml.XmlElement) As IList
		Dim parentElementName As String = GetElementAttribute(parentElement, "Name")
		If (parentElementName.Equals("")) Then
			Return Me.CdfComponent.GetEventBindingsForSelf()
		End If
		If (CdfComponent.IsCompositorExisting(parentElementName)) Then
			Dim selfCompositor = CdfComponent.GetCompositor(parentElementName, False)
			Return selfCompositor.GetAllEventBindings()
		End If
		Return New ArrayList
	End Function

	''' <summary>
	''' Reads the text node just before the FieldValue element, upper-cased, because that raw markup
	''' holds the cell's styling. An explicit Text-Align of right or center wins. Otherwise the
	''' theme sets the default, Right for right-to-left themes and Left otherwise; a table_cellr
	''' class flips it to the opposite side and table_cellc gives Center. Example: in a
	''' left-to-right theme, text containing class="table_cellr" gives Right. With no preceding text
	''' node the result is Left.
	''' </summary>
	Private Function GetJustificationValue(ByVal parent As Xml.XmlElement) As TableProperties.JustificationChoices
		' assume left justified
		Dim justification As TableProperties.JustificationChoices = TableProperties.JustificationChoices.Left

		If TypeOf parent.PreviousSibling Is Xml.XmlText Then
			Dim styles As String
			Dim explicitJustification As Boolean
			Dim previousSibling As Xml.XmlText = CType(parent.PreviousSibling, Xml.XmlText)
			styles = StringUtils.InvariantUCase(previousSibling.InnerText)

			explicitJustification = False
			If (styles.IndexOf(StringUtils.InvariantUCase("Text-Align:Right"), StringComparison.InvariantCulture) > 0) Then
				justification = TableProperties.JustificationChoices.Right
				explicitJustification = True
			ElseIf (styles.IndexOf(StringUtils.InvariantUCase("Text-Align:Center"), StringComparison.InvariantCulture) > 0) Then
				justification = TableProperties.JustificationChoices.Center
				explicitJustification = True
			End If

			If Not explicitJustification Then
				Dim leftJustification As TableProperties.JustificationChoices
				If AppWizardUtils.IsRightToLeftTheme(Me.PreDefinedPageProps.PanelProps.PanelTemplateObj.Theme) Then
					justification = TableProperties.JustificationChoices.Right
					leftJustification = TableProperties.JustificationChoices.Left
				Else
					justification = TableProperties.JustificationChoices.Left
					leftJustification = TableProperties.JustificationChoices.Right
				End If

				If (styles.IndexOf(StringUtils.InvariantUCase("table_cellr"), StringComparison.InvariantCulture) > 0) Then
					justification = leftJustification
				ElseIf (styles.IndexOf(StringUtils.InvariantUCase("table_cellc"), StringComparison.InvariantCulture) > 0) Then
					justification = TableProperties.JustificationChoices.Center
				End If
			End If
		End If
		Return justification
	End Function

	''' <summary>
	''' Builds the qualified name, so "Name" becomes "GEN:NAME". XmlElement.GetAttribute returns an
	''' empty string, not Nothing, when the attribute is absent.
	''' </summary>
	Private Function GetElementAttribute(ByVal element As Xml.XmlElement, ByVal attributeName As String) As String
		Dim realAttributeName As String
		realAttributeName = ImlNameSpace & ":" & attributeName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
		Return element.GetAttribute(realAttributeName)
	End Function

	Private Function FindElement(ByVal parent As Xml.XmlNode, ByVal type As String, Optional ByVal name As String = "") As Xml.XmlElement
		Dim xpath As String
		xpath = ".//" & ImlNameSpace & ":" & type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
		If (name IsNot Nothing) AndAlso (name.Trim <> "") Then
			xpath &= "[@" & ImlNameSpace & ":" & "NAME" & "='" & name & "']"
		End If

		Return CType(parent.SelectSingleNode(xpath, NameSpaceMgr), Xml.XmlElement)
	End Function

	''' <summary>
	''' Returns every GEN:TEMPLATE descendant at any depth, in document order.
	''' </summary>
	Private Function FindTemplateElements(ByVal parent As Xml.XmlNode) As Xml.XmlNodeList
		Dim xpath As String
		xpath = ".//" & ImlNameSpace & ":" & "Template".ToUpper(System.Globalization.CultureInfo.InvariantCulture)

		Return parent.SelectNodes(xpath, NameSpaceMgr)
	End Function

	''' <summary>
	''' Unlike FindElement, this matches direct children only ("./"), so deeper elements with the
	''' same tag are not returned.
	''' </summary>
	Private Function GetElementsByTagName(ByVal parent As Xml.XmlElement, ByVal name As String) As Xml.XmlNodeList
		Dim xpath As String
		xpath = "./" & ImlNameSpace & ":" & name.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

		Return parent.SelectNodes(xpath, NameSpaceMgr)
	End Function

	Private Function ExtractFieldNameFromLabelName(ByVal vbFieldName As String) As String
		Dim idxEnd As Integer
		Dim fieldName As String
		idxEnd = vbFieldName.LastIndexOf("Label", StringComparison.InvariantCulture)
		fieldName = vbFieldName.Substring(0, idxEnd)

		Return fieldName
	End Function

	''' <summary>
	''' Always validates duplicates; the return value is always "".
	''' </summary>
	Private Function AddUniqueControlName(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String, ByVal controlName As String) As String

		AddUniqueControlName(objectName, oneToManyForeignKeyName, templateGenTagName, controlName, True)
		Return ""
	End Function


	''' <summary>
	''' Keeps two registries in PanelProps. ControlNamesMap maps a key from
	''' PanelBuilder.GenerateKey(object, foreign key, tag) to the first control name registered
	''' under it; later registrations under the same key leave it unchanged. UsedControlNames holds
	''' every registered name upper-cased, so names differing only in case, e.g. Orders and ORDERS,
	''' count as a duplicate. A duplicate throws when validation is on and is ignored otherwise.
	''' </summary>
	Private Function AddUniqueControlName(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String, ByVal controlName As String, ByVal shouldValidateDuplicateCompositorName As Boolean) As String
		Dim originalPanelControlsKey As String = PanelBuilder.GenerateKey(objectName, oneToManyForeignKeyName, templateGenTagName)
		If Not (Me.PreDefinedPageProps.PanelProps.ControlNamesMap.ContainsKey(originalPanelControlsKey)) Then
			Me.PreDefinedPageProps.PanelProps.ControlNamesMap.Add(originalPanelControlsKey, controlName)
		End If

		If (Me.PreDefinedPageProps.PanelProps.UsedControlNames.ContainsKey(StringUtils.InvariantUCase(controlName))) Then
			If (shouldValidateDuplicateCompositorName) Then
				Throw New Exception("The template cannot be edited because of duplicate compositor name [" & controlName & "].")
			End If
		Else
			Me.PreDefinedPageProps.PanelProps.UsedControlNames.Add(StringUtils.InvariantUCase(controlName), "")
		End If


		Return ""
	End Function

	''' <summary>
	''' Checks UsedControlNames ignoring case; used to keep labels already claimed by earlier
	''' registrations out of later pairing pools.
	''' </summary>
	Private Function IsAlreadyUsedControlName(ByVal ctl As Xml.XmlElement) As Boolean
		Dim elementName As String
		elementName = GetElementAttribute(ctl, "Name")
		Return (Me.PreDefinedPageProps.PanelProps.UsedControlNames.ContainsKey(StringUtils.InvariantUCase(elementName)))
	End Function

#End Region


End Class
End Namespace
