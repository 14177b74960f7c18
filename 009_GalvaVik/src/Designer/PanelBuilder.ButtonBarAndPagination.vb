' Generates the design-time bindings for a data panel's button bar, search filter and pagination
' control, writing compositor definitions through PanelBinderObj and PanelBinder into the panel
' being built. BindButtonBar and BindSearch resolve control names with GetControlName and quietly
' skip any control whose name is empty or whose element is absent from the parent layout.
' BindPagination binds the pagination compositor on the panel, then passes the template path and
' the destination path to CreatePaginationComponent. That method copies the template layout once,
' generates its child-component XML and patches the layout's references. addPrintButton and
' IsSignInPagePresent are standalone helpers over page text and the application directory.
Imports System.IO
Imports System.Web.UI
Imports System.Windows.Forms
Imports System.Xml

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Shared.Commands.PanelBuilder

Imports NamingPolicy = GalvaVik.Designer.NamingPolicy
Imports SchemaUtils = GalvaVik.Designer.SchemaUtils
Imports PageUtils = GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports SharedUtils = GalvaVik.Designer.SharedUtils
Imports CommonUtils = GalvaVik.Designer.CommonUtils
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition


Namespace Designer

Partial Class PanelBuilder


	'Binds the button bar and returns the name of the buttonBar DataGridPanel that was created
	Private Sub BindButtonBar(ByVal parent As XmlElement, ByVal parentName As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String)

		' Shared by every button block below. Only the delete block sets it, and it resets it to
		' Nothing right after binding so no later button inherits the delete confirmation.
		Dim confirm As String = Nothing
		' image and mouseover are overwritten by each block just before its BindButton call, so
		' each button receives its own pair and values from an earlier block never reach a later
		' one.
		Dim image As String
		Dim mouseover As String = Nothing

		'set default value as the first button image and moseover value

		image = Nothing
		' The add button acts on the table control itself. It targets tableTagName with the table
		' suffix, and its list holds the table's control id.
		If PanelProps.AddButtonSelected Then
			Dim buttonId As String = GetControlName(ComponentNameAddButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = NewButtonImageOver
				image = NewButtonImage
				' Among the trailing arguments are the template file path and Not
				' tablePropsList.IsNew, which tells BindButton whether the table already existed.
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonAddCommandName, "", disableList, "", "", NewButtonImage, _
				  AddButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

		End If

		If PanelProps.DeleteButtonSelected Then
			Dim buttonId As String = GetControlName(ComponentNameDeleteButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim btnCommandArg As String = ""
				' Only the "Edit Multiple Records" panel type gets a delete command argument.
				' Every other type passes an empty string.
				If PanelProps.PanelTemplateObj.PanelType = "Edit Multiple Records" Then
					btnCommandArg = ButtonDeleteCommandArgument
				End If
				mouseover = DeleteButtonImageOver
				image = DeleteButtonImage
				confirm = "DeleteConfirm"
				Dim disableList As New ArrayList(10)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))

				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonDeleteCommandName, btnCommandArg, disableList, "", "", DeleteButtonImage, _
				  DeleteButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)

				' The confirmation is also stored on the button as a typed string pass-through
				' attribute, "ConfirmMessage" = "DeleteConfirm".
				PanelBinderObj.CreateOrUpdateCompositorTypedPassThroughAttribute(buttonId, "ConfirmMessage", "DeleteConfirm", PassThroughValueType.String)
				' Reset so that the Save, New, Edit and later buttons are bound with no
				' confirmation.
				confirm = Nothing

			End If

		End If

		If PanelProps.SaveButtonSelected Then
			Dim buttonId As String = GetControlName(ComponentNameSaveButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = SaveButtonImageOver
				image = SaveButtonImage

				' Save is the only button in this method that passes Boolean.TrueString in the
				' seventh argument. All others pass FalseString.
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.TrueString, _
				  ButtonUpdateCommandName, "", disableList, "", "", SaveButtonImage, SaveButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

		End If

		' New and Edit are page-level redirect buttons. They target "Page" rather than the table,
		' carry a redirect URL built from the table properties, and list ParentPageConsumers
		' instead of the table's control id.
		If PanelProps.NewButtonSelected Then
			Dim disableList As New ArrayList(1)
			disableList.Add(ParentPageConsumers)

			Dim buttonId As String = GetControlName(ComponentNameNewButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				mouseover = NewButtonImageOver
				image = NewButtonImage
				' The New button reuses the add button's image and AddButtonText. It differs from
				' Add in its redirect command, its target and its URL.
				BindButton(parent, "Page", "Page", parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonRedirectCommandName, "", disableList, GetNewPageRedirectURL(tablePropsList), "", NewButtonImage, _
				  AddButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

		End If

		If PanelProps.EditButtonSelected Then
			Dim disableList As New ArrayList(1)
			disableList.Add(ParentPageConsumers)

			Dim buttonId As String = GetControlName(ComponentNameEditButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				mouseover = EditButtonImageOver
				image = EditButtonImage
				BindButton(parent, "Page", "Page", parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonRedirectCommandName, "", disableList, GetEditPageRedirectURL(tablePropsList), "", EditButtonImage, _
				  EditButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

		End If

		' From here on, buttons are gated by license features rather than panel properties. Each
		' one is bound whenever its feature is enabled and the layout holds a name for it.
		If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Export) Then
			Dim buttonId As String = GetControlName(ComponentNameExportButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = ExportButtonImageOver
				image = ExportButtonImage
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonExportCommandName, "", disableList, "", "", ExportButtonImage, _
				  ExportButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

		End If

		' The Reporting feature gates two buttons: the PDF report button here and the Excel export
		' button below.
		If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting) Then
			Dim buttonId As String = GetControlName(ComponentNamePDFButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = ReportButtonImageOver
				image = ReportButtonImage

				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonReportCommanName, "", disableList, "", "", ReportButtonImage, _
				  ReportButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If
		End If

		If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting) Then
			Dim buttonId As String = GetControlName(ComponentNameExportExcelButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = ExportExcelButtonImageOver
				image = ExportExcelButtonImage
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonExportExcelCommandName, "", disableList, "", "", ExportExcelButtonImage, ExportExcelButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If
		End If

		'bind the quick copy button
		If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons) Then
			Dim buttonId As String = GetControlName(ComponentNameCopyButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = CopyButtonImageOver
				image = CopyButtonImage

				' Copy is a redirect to the URL from GetCopyPageRedirectURL, like New and Edit.
				' Its list, however, holds the table's control id rather than ParentPageConsumers.
				BindButton(parent, "Page", "Page", parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonRedirectCommandName, "", disableList, GetCopyPageRedirectURL(tablePropsList), "", CopyButtonImage, _
				  CopyButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If
		End If

		'bind the refresh button
		If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton) Then
			' The RefreshButton feature covers both Refresh, which sends the reset command, and
			' Reset, which sends the reset-filter command.
			Dim buttonId As String = GetControlName(ComponentNameRefreshButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = RefreshButtonImageOver
				image = RefreshButtonImage
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonResetCommandName, "", disableList, "", "", RefreshButtonImage, _
				  RefreshButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If

			' buttonId is reused from the refresh lookup. A missing refresh name does not stop the
			' reset button from being bound.
			buttonId = GetControlName(ComponentNameResetButton, "ButtonBar")
			If Not buttonId Is Nothing AndAlso buttonId.Trim() <> "" Then
				Dim disableList As New ArrayList(1)
				disableList.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
				mouseover = ResetButtonImageOver
				image = ResetButtonImage
				BindButton(parent, tableTagName, ComponentNameTableSuffix, parentName, buttonId, buttonId, Boolean.FalseString, _
				  ButtonResetFilterCommandName, "", disableList, "", "", ResetButtonImage, _
				  ResetButtonText, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, False, confirm, mouseover, image)
			End If
		End If
	End Sub

	'Binds the search filter group and returns the name of the searchfilter datagridpanel that was created
	Private Sub BindSearch(ByVal parent As XmlElement, ByVal parentName As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String)

		' Nothing is bound unless the search group exists in the parent and contains a
		' SearchFilter element named by the search area.
		Dim groupId As String = GetControlName(ComponentNameSearchGroup)
		Dim searchAreaName As String = GetControlName(ComponentNameSearchArea)
		Dim searchButton As String = GetControlName("SearchButton")
		Dim searchForText As String = GetControlName(ComponentNameSearchForText)
		Dim groupEl As XmlElement = FindElement(parent, ComponentTypeGroup, groupId)

		If groupId Is Nothing Then Exit Sub
		If groupId.Trim() = "" Then Exit Sub
		If groupEl Is Nothing Then Exit Sub

		Dim searchFilterEl As XmlElement = FindElement(groupEl, "SearchFilter", searchAreaName)
		If searchAreaName Is Nothing Then
			Exit Sub
		ElseIf searchAreaName.Trim() = "" Then
			Exit Sub
		End If
		If searchFilterEl Is Nothing Then Exit Sub

		'figure out what existing record information was set for this table properties list
		Dim fieldList As New ArrayList(10)
		Dim fieldName As String = ""
		Dim searches As ArrayList = Nothing 'this is the collection of existing records that represents the searches
		' Fields come from one of two sources. When RecordInformation exists they are the columns
		' named in its recorded searches; otherwise they are every table property marked
		' Searchable. If RecordInformation exists but holds no searches or no fields, fieldList
		' stays empty and no filter is bound.
		If Not IsNothing(RecordInformation) Then
			searches = RecordInformation.GetSearches
		End If
		If Not IsNothing(RecordInformation) AndAlso Not IsNothing(searches) AndAlso searches.Count > 0 Then
			For Each aSearch As SearchInfo In searches
				If Not IsNothing(aSearch.Fields) AndAlso aSearch.Fields.Length > 0 Then
					For Each fieldName In aSearch.Fields
						' Each recorded name is resolved with GetColumnByAnyName. A field named in
						' two searches is added twice.
						fieldList.Add(tablePropsList.TableDef.GetColumnByAnyName(fieldName))
					Next
				End If
			Next
		End If
		If IsNothing(RecordInformation) Then
			For Each tableProps As TableProperties In tablePropsList
				If tableProps.Searchable Then
					fieldList.Add(tablePropsList.TableDef.GetColumnByAnyName(tableProps.FieldName))
				End If
			Next
		End If

		' The search button's type, image and relative path are read from the button as it sits in
		' the group element.
		If fieldList.Count > 0 Then
			Dim btnType As String = GetButtonType(searchButton, groupEl)
			Dim image As String = GetButtonImageURL(searchButton, groupEl)
			Dim relPath As String = GetButtonRelativePath(searchButton, groupEl)

			' The default is a case-insensitive "Contains" search. A recorded search with an empty
			' operator keeps both defaults, including False for case sensitivity, whatever its
			' IsCaseSensitive says.
			Dim operatorString As String = "Contains"
			Dim isCaseSens As Boolean = False
			If Not IsNothing(RecordInformation) Then
				Dim lSearchInfo As SearchInfo = RecordInformation.GetSearch
				If Not IsNothing(lSearchInfo) AndAlso Not IsNothing(lSearchInfo.Operator) AndAlso lSearchInfo.Operator <> "" Then
					operatorString = lSearchInfo.Operator
					isCaseSens = lSearchInfo.IsCaseSensitive
				End If
			End If

			' The collected ArrayList is converted to a ColumnDefinition array. tableTagName is
			' passed in two argument positions.
			PanelBinderObj.BindSearchFilter(searchAreaName, tableTagName, parentName, searchForText, operatorString, isCaseSens, _
			  CType(fieldList.ToArray(GetType(ColumnDefinition)), ColumnDefinition()), _
			  searchButton, btnType, image, relPath, tableTagName, False)
		End If
	End Sub

	'Create and bind pagination panel and buttons and also addresses that and returns the name of the created pagination datagridpanel
	Private Sub BindPagination(ByVal parent As XmlElement, ByVal parentName As String,
	 ByVal parentIsRoot As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)

		Dim paginationId As String = "Pagination"
		' The layout's name for the pagination control replaces the "Pagination" default, and an
		' empty result ends the method.
		paginationId = GetControlName("Pagination")
		If paginationId Is Nothing Then Exit Sub
		If paginationId.Trim() = "" Then Exit Sub

		Dim paginationEl As XmlElement = FindElement(parent, "Pagination", paginationId)
		If paginationEl Is Nothing Then Exit Sub

		' The FILE attribute is read in the serializer's namespace and holds the relative path of
		' the pagination template. Without it nothing is bound.
		Dim fileName As String = paginationEl.GetAttribute("FILE", GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)
		If fileName Is Nothing Then Exit Sub
		If fileName.Trim() = "" Then Exit Sub

		' Every ".." is replaced by the project template path and slashes become backslashes. For
		' example, "../Pagination/Pagination.html" becomes the template path followed by
		' "\Pagination\Pagination.html".
		Dim fullPath As String = fileName.Replace("..", CommonUtils.GetProjectTemplatePath())
		fullPath = fullPath.Replace("/", "\")
		' The same relative name, resolved against the application's Shared path, gives the
		' destination that CreatePaginationComponent copies the template to.
		Dim componentName As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), fileName)
		If Not File.Exists(fullPath) Then Exit Sub

		' When both the panel and the table already exist, pagination is bound only if a
		' compositor with this id is already present. A new panel or a new table always gets one.
		If Not PanelProps.IsNew AndAlso Not tablePropsList.IsNew AndAlso Not PanelBinderObj.CompositorExists(paginationId) Then Exit Sub

		' Creation, placement inside the table, the layout, the table link, events and label
		' hookups all use the same paginationId. The Layout attribute stores the relative file
		' name with backslashes.
		PanelBinderObj.CreateCompositor(paginationId, "Pagination")
		PanelBinderObj.SetInsideAttributes(paginationId, tableTagName, False)
		PanelBinderObj.CreateOrUpdateCompositorAttribute(paginationId, "Layout", fileName.Replace("/", "\"))
		PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(paginationId, ComponentAttributeInternalUseTableControl, tableTagName)
		PanelBinderObj.BindEvents(paginationId, "Pagination", tableTagName, ComponentNameTableSuffix, parentName)
		PanelBinderObj.HookupPaginationLabels(tableTagName, paginationId)

		' The resolved template path is the source and the Shared-relative path is the
		' destination.
		CreatePaginationComponent(fullPath, componentName, deviceSize)
	End Sub

	Friend Shared Sub CreatePaginationComponent(ByVal sourceLayoutFullPath As String, ByVal destinationLayoutFullPath As String,
	 ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
		' Small devices use the "Mobile" configuration, which only changes the theme button file
		' chosen below. Other sizes leave the suffix empty.
		Dim projectConfigurationName As String = ""
		If deviceSize = DeviceSizeEnum.Small Then
			projectConfigurationName = "Mobile"
		End If

		If Not File.Exists(sourceLayoutFullPath) Then Exit Sub

		' These four strings are handed to BindButton for the page buttons: "<<" for FirstPage,
		' ">>" for LastPage, ">" for NextPage and "<" for PreviousPage.
		Dim rootName As String = "<<"
		Dim currentName As String = "<"
		Dim totalName As String = ">"
		Dim nextName As String = ">>"
		Dim isLayoutCreated As Boolean = False
		' The template is copied only when the destination is missing. isLayoutCreated records the
		' copy so the file can be rewritten after the references are patched below.
		If Not File.Exists(destinationLayoutFullPath) Then
			'write out the layout to a new directory if it doesn't exist
			Dim paginationContent As String = CommonUtils.ReadTextFile(sourceLayoutFullPath)
			SharedUtils.WriteTextFile(destinationLayoutFullPath, paginationContent, False, True, "UTF8")
			isLayoutCreated = True
		End If

		' The template's file name without extension serves as both component name and tag id,
		' e.g. "Pagination" for "Pagination.html".
		Dim layoutName As String = Path.GetFileNameWithoutExtension(sourceLayoutFullPath)

		Dim tagId As String = layoutName
		Dim pagePath As String = AppWizardUtils.ExtractDirectoryName(destinationLayoutFullPath)
		' filePath is the last folder name of pagePath's parent path. When pagePath ends with a
		' separator, as in "C:\App\Shared\", Path.GetDirectoryName gives "C:\App\Shared" and the
		' result is "Shared".
		Dim filePath As String = Path.GetFileName(Path.GetDirectoryName(pagePath))

		'write a new xml file - for the pagination
		Dim arg As String = "Pagination"
		Dim desc As String = "(Description)"
		' pCmp collects every child compositor built below and is printed to the XML file at the
		' end.
		Dim pCmp As ComponentDefinition = CreateComponent(layoutName, tagId, pagePath, filePath, arg, desc)

		' The component XML sits in that folder and is named after the layout. Once it exists,
		' none of the child components are regenerated and the layout is not patched again.
		Dim paginationXml As String = SharedUtils.GetApplicationPath(filePath, layoutName & ".xml", "")

		'write out the componet files for the pagination to the layout directory
		If Not File.Exists(paginationXml) Then
			Dim fastParser As New GalvaVik.Designer.ImlParser.FastImlParser()
			' The destination copy, not the template, is parsed and serialized into an XML
			' document. The namespace manager maps ImlNameSpace to the serializer's namespace URI
			' for lookups inside it.
			Dim lanrodexRoot As GalvaVik.Designer.ImlParser.LanrodexRootElement = fastParser.ParseFile(destinationLayoutFullPath)
			Dim serializer As New GalvaVik.Designer.ImlParser.LanrodexXmlSerializer()
			Dim lanrodexDocument As XmlNode = serializer.Visit(lanrodexRoot)
			Dim nsManager As New XmlNamespaceManager(lanrodexDocument.OwnerDocument.NameTable)
			nsManager.AddNamespace(ImlNameSpace, GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)
			' Small devices get "..\Shared\ThemeButtonMobile.html" and all others get
			' "..\Shared\ThemeButton.html".
			Dim mobilePath As String = "..\Shared\ThemeButton" & projectConfigurationName & ".html"
			Dim button As String
			Dim mouse As String
			Dim disabledImage As String

			'create the 4 buttons
			GetButtonInfo(lanrodexDocument, "FirstPage", nsManager, button, mouse, disabledImage)
			PanelBinder.BindButton("FirstPage", button, "",
										 "", "", FirstButtonMouse, Nothing, Boolean.FalseString, "FirstPage",
										 True, "", Nothing, "", "", FirstPageText, True, rootName, False, mobilePath, Nothing, False, pCmp, Nothing, Nothing, Nothing)
			' Each page button also gets onmouseover and onmouseout pass-throughs that swap
			' between its normal image and its Over image.
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("FirstPage", "onmouseover", "this.src='../Images/ButtonBarFirstOver.gif'", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("FirstPage", "onmouseout", "this.src='../Images/ButtonBarFirst.gif'", pCmp)

			GetButtonInfo(lanrodexDocument, "LastPage", nsManager, button, mouse, disabledImage)
			PanelBinder.BindButton("LastPage", button, "",
									 "", "", LastButtonMouse, Nothing, Boolean.FalseString, "LastPage",
									 True, "", Nothing, "", "", LastPageText, True, nextName, False, mobilePath, Nothing, False, pCmp, Nothing, Nothing, Nothing)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("LastPage", "onmouseover", "this.src='../Images/ButtonBarLastOver.gif'", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("LastPage", "onmouseout", "this.src='../Images/ButtonBarLast.gif'", pCmp)

			GetButtonInfo(lanrodexDocument, "NextPage", nsManager, button, mouse, disabledImage)
			PanelBinder.BindButton("NextPage", button, "",
										 "", "", NextButtonMouse, Nothing, Boolean.FalseString, "NextPage",
										 True, "", Nothing, "", "", NextPageText, True, totalName, False, mobilePath, Nothing, False, pCmp, Nothing, Nothing, Nothing)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("NextPage", "onmouseover", "this.src='../Images/ButtonBarNextOver.gif'", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("NextPage", "onmouseout", "this.src='../Images/ButtonBarNext.gif'", pCmp)

			GetButtonInfo(lanrodexDocument, "PreviousPage", nsManager, button, mouse, disabledImage)
			PanelBinder.BindButton("PreviousPage", button, "",
										 "", "", PreviousButtonMouse, Nothing, Boolean.FalseString, "PreviousPage",
										 True, "", Nothing, "", "", PreviousPageText, True, currentName, False, mobilePath, Nothing, False, pCmp, Nothing, Nothing, Nothing)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PreviousPage", "onmouseover", "this.src='../Images/ButtonBarPreviousOver.gif'", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PreviousPage", "onmouseout", "this.src='../Images/ButtonBarPrevious.gif'", pCmp)

			'create the go button
			Dim go As String = ComponentNamePaginationPageSizeButton
			' The page-size go button is a LinkButton with validation off, command name
			' "PageSize", the link CSS class and GoButtonText as its text.
			PanelBinder.CreateCompositor(go, "LinkButton", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(go, ComponentAttributeCausesValidation, "False", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(go, ComponentAttributeCommandName, "PageSize", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(go, ComponentAttributeCommandName, "PageSize", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(go, ComponentAttributeCssClass, LinkButtonCssClass, pCmp)
			pCmp.CreateOrUpdateCompositorPassthroughAttribute(go, ComponentAttributeButtonText, GoButtonText, PassThroughValueType.String)

			'create the label
			PanelBinder.CreateCompositor(ComponentNamePageText, ComponentAttributeButtonText, pCmp)
			PanelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute(ComponentNamePageText, ComponentAttributeButtonText, PageText, PassThroughValueType.String, pCmp)

			'create the current page text box
			Dim currentPageText As String = "CurrentPage"
			PanelBinder.CreateCompositor(currentPageText, "TextBox", pCmp)
			' MaxLength and Size of "3" limit the entry to three characters, so page numbers up to
			' 999 can be typed. Increment and decrement buttons are enabled.
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(currentPageText, "MaxLength", "3", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(currentPageText, ComponentAttributeCssClass, PaginationPageSizeCssClass, pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(currentPageText, "Size", "3", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute(currentPageText, "EnableIncrementDecrementButtons", "True", pCmp)

			'create of text
			PanelBinder.CreateCompositor(ComponentNameOfText, ComponentAttributeButtonText, pCmp)
			PanelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute(ComponentNameOfText, ComponentAttributeButtonText, OfText, PassThroughValueType.String, pCmp)
			' TotalPages here, and TotalItems below, are created as ComponentNameFieldLabelSuffix
			' compositors with no attributes of their own.
			PanelBinder.CreateCompositor("TotalPages", ComponentNameFieldLabelSuffix, pCmp)

			'create page size text
			PanelBinder.CreateCompositor(ComponentNamePageSizeText, ComponentAttributeButtonText, pCmp)
			PanelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute(ComponentNamePageSizeText, ComponentAttributeButtonText, PageSizeText, PassThroughValueType.String, pCmp)
			' The page-size text box repeats the current-page box's settings.
			PanelBinder.CreateCompositor("PageSize", "TextBox", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PageSize", "MaxLength", "3", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PageSize", ComponentAttributeCssClass, PaginationPageSizeCssClass, pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PageSize", "Size", "3", pCmp)
			PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("PageSize", "EnableIncrementDecrementButtons", "True", pCmp)

			'create the total items | page text
			PanelBinder.CreateCompositor(ComponentNameTotalItemsText, ComponentAttributeButtonText, pCmp)
			PanelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute(ComponentNameTotalItemsText, ComponentAttributeButtonText, _
			  TotalItemsText, _
			  PassThroughValueType.String, pCmp)
			PanelBinder.CreateCompositor(ComponentNameTotalItems, ComponentNameFieldLabelSuffix, pCmp)

			' The XML is written only after all children are added. If anything fails before this
			' point, no XML file exists and the next call regenerates everything.
			pCmp.PrintToFile(paginationXml)

			'Check for any references to the child component in the main page layout
			Dim paginationContent As String = serializer.GetImlDocument(lanrodexDocument)
			Dim paginationUpdated As Boolean = False
			' Layout code that looks up "PageSizeButton" is redirected to "_PageSizeButton". The
			' search is culture-invariant and case-sensitive.
			If paginationContent.ToString.IndexOf("FindControl(""PageSizeButton"")", StringComparison.InvariantCulture) >= 0 Then
				paginationContent = paginationContent.Replace("FindControl(""PageSizeButton"")", "FindControl(""_PageSizeButton"")")
				paginationUpdated = True
			End If

			' The layout is rewritten only if it was just copied or was patched, its content
			' differs from the file on disk, and IsWriteAllowed permits saving it.
			If isLayoutCreated OrElse paginationUpdated Then
				If (Not PageUtils.AreFileAndStringIdentical(destinationLayoutFullPath, paginationContent) AndAlso PageUtils.IsWriteAllowed(destinationLayoutFullPath, False, True, "saved", False)) Then
					SharedUtils.WriteTextFile(destinationLayoutFullPath, paginationContent, False, True, "UTF8")
				End If
			End If
		End If
	End Sub

	Friend Shared Function addPrintButton(ByVal aspxContent As String) As String
		Dim content As String
		Dim index As Integer

		' The placeholder is searched for in an upper-cased copy, so detection ignores case. The
		' replacements below work on the original text with the placeholder exactly as defined.
		content = StringUtils.InvariantUCase(aspxContent)

		'if there is the print button place holder in the content, then
		index = content.IndexOf(StringUtils.InvariantUCase(PrintButtonPlaceHolder), StringComparison.InvariantCulture)
		If index >= 0 Then

			' When the PrintButton feature and the "PrintPageButton" page-header option (default
			' True) are both on, the placeholder becomes the print button markup; otherwise it is
			' removed. Content without the placeholder is returned unchanged.
			If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.PrintButton) And AppInfoSettings.Current.GetOptionBoolean("PrintPageButton", "GeneralAppOptions/WebPageOptions/PageHeader", True) Then

				aspxContent = aspxContent.Replace(PrintButtonPlaceHolder, PrintButtonContent)
			Else
				aspxContent = aspxContent.Replace(PrintButtonPlaceHolder, "")
			End If

		End If

		Return aspxContent
	End Function

	'Check if Sign in Page is present or not
	Private Shared Function IsSignInPagePresent() As Boolean
		Dim signInPresent As Boolean = False

		'check for sign in page of regular app
		Dim signInPage As String = SharedUtils.GetApplicationDirectory() & "\" & Path.GetDirectoryName(ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Large)) & "\" & Path.GetFileNameWithoutExtension(ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Large)) & ".html"
		If Not signInPage Is Nothing AndAlso signInPage.Trim() <> "" Then
			signInPresent = File.Exists(signInPage)
		End If

		'check for sign in page of mobile app
		Dim signInPageMobile As String = SharedUtils.GetApplicationDirectory() & "\" & Path.GetDirectoryName(ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Small)) & "\" & Path.GetFileNameWithoutExtension(ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Small)) & ".html"
		If Not signInPageMobile Is Nothing AndAlso signInPageMobile.Trim() <> "" Then
			' The result is True when either the large-device or the small-device sign-in page
			' exists.
			signInPresent = If((signInPresent OrElse File.Exists(signInPageMobile)), True, False)
		End If

		Return signInPresent
	End Function

End Class

End Namespace
