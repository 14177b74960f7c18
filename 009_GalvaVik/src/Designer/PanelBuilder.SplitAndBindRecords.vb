' Fills in a panel's template XML for one table. Per-field and per-button name lists are built
' with GenerateUniqueControlName and handed to SplitForEach, keyed by the template control name
' that GetControlName resolves. Optional groups (category filter, search, page and grand totals)
' are removed when no field needs them, and capture markers become quoted text. Logo, menu, record
' and table-view parts are then bound through PanelBinderObj, and one-to-many child tables are
' rendered by nested PanelBuilder instances. All methods read the shared PanelProps,
' PanelBinderObj and RootNode.
Imports System.Text

Imports BaseClasses.Utils

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses

Namespace Designer
Friend Partial Class PanelBuilder

	'************************************************************
	' Splits out the fields in the table widget into a set of two
	' elements that can be then be formatted.
	'************************************************************
	Private Sub SplitFieldsForEach(ByVal forEachNode As System.Xml.XmlElement, ByVal firstTagName As String, ByVal firstTagNameSuffix As String, ByVal secondTagName As String, ByVal secondTagNameSuffix As String, ByVal tablePropsList As TablePropertiesList)
		' Each list grows as needed, so 50 is only an initial capacity; the first list gets names
		' for firstTagName and the second for secondTagName, both in tablePropsList order.
		Dim firstArrayListBase As New ArrayList(50)
		Dim secondArrayListBase As New ArrayList(50)
		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList
			'
			' If ShowField is true
			'
			If (tableProps.ShowField) Then
				Dim oneToManyForeignKeyNameLocal As String = ""
				If Not tablePropsList.OneToManyForeignKey Is Nothing Then
					oneToManyForeignKeyNameLocal = tablePropsList.OneToManyForeignKey.Name
				End If

				Dim columnName As String
				columnName = tableProps.FieldName
				' In placeholder mode every field proposes the same base, so "Price" with suffix
				' "Label" proposes "FieldLabel" instead of "PriceLabel"; GenerateUniqueControlName
				' still receives the real FieldName.
				If Me.PanelBinderObj.IsPlaceHolder Then
					columnName = "Field"
				End If
				Dim firstTagNameNext As String
				firstTagNameNext = columnName & firstTagNameSuffix
				Dim secondTagNameNext As String
				secondTagNameNext = columnName & secondTagNameSuffix

				' A name is generated and collected only when its tag is non-blank, so a blank tag
				' adds nothing here and also gets no entry in the hash below.
				If (Not firstTagName Is Nothing) AndAlso ((firstTagName.Trim <> "")) Then
					firstTagNameNext = GenerateUniqueControlName(tableProps.FieldName, firstTagName, firstTagNameNext)

					firstArrayListBase.Add(firstTagNameNext)
				End If
				If (Not secondTagName Is Nothing) AndAlso ((secondTagName.Trim <> "")) Then
					secondTagNameNext = GenerateUniqueControlName(tableProps.FieldName, secondTagName, secondTagNameNext)

					secondArrayListBase.Add(secondTagNameNext)
				End If
			End If
		Next
		' The hash maps each resolved template control name to its ordered list of generated
		' names, one per shown field; SplitForEach then receives it with Nothing as the third
		' argument.
		Dim hash As New Hashtable(2)
		If (Not firstTagName Is Nothing) AndAlso ((firstTagName.Trim <> "")) Then
			Dim firstTagNameTmp As String
			firstTagNameTmp = GetControlName(firstTagName)
			' If the tag's control name resolves to Nothing or blank, the collected list is
			' dropped and that tag is not split.
			If Not firstTagNameTmp Is Nothing Then
				If firstTagNameTmp.Trim <> "" Then
					hash.Add(firstTagNameTmp, firstArrayListBase)
				End If
			End If

		End If
		If (Not secondTagName Is Nothing) AndAlso ((secondTagName.Trim <> "")) Then
			Dim secondTagNameTmp As String
			secondTagNameTmp = GetControlName(secondTagName)
			If Not secondTagNameTmp Is Nothing Then
				If secondTagNameTmp.Trim <> "" Then
					hash.Add(secondTagNameTmp, secondArrayListBase)
				End If
			End If
		End If
		SplitForEach(forEachNode, hash, Nothing)
	End Sub

	''' <summary>
	''' Renders each selected one-to-many table with its own nested PanelBuilder and joins the HTML
	''' in list order; returns Nothing when the record control name is blank, and an empty string
	''' when no list is selected.
	''' </summary>
	Private Function GenerateOneToManyHtml() As String
		Dim tableControlName As String = Me.GetControlName(Me.RecordComponentName)
		If tableControlName Is Nothing Then
			Return Nothing
		ElseIf tableControlName.Trim = "" Then
			Return Nothing
		End If
		Dim returnHtml As New StringBuilder(25000)
		Dim oneToManyList As TablePropertiesList
		For Each oneToManyList In Me.PanelProps.OneToManyTablePropertiesLists
			If (oneToManyList.Selected) Then
				' The child panel is built from the parent's UsedControlNames and is handed the
				' parent's ControlNamesMap, so its control naming draws on the parent's
				' collections.
				Dim oneToManyPanelProps As New PanelProperties(Me.PanelProps.UsedControlNames)
				oneToManyPanelProps.IsFirstPanel = Me.PanelProps.IsFirstPanel
				oneToManyPanelProps.IsNew = Me.PanelProps.IsNew
				' ParentName ties the child panel to the parent's record control.
				oneToManyPanelProps.ParentName = tableControlName
				oneToManyPanelProps.ParentPanelType = Me.PanelProps.PanelTemplateObj.PanelType
				oneToManyPanelProps.TablePropsList = oneToManyList
				oneToManyPanelProps.PanelTemplateObj.Theme = Me.PanelProps.PanelTemplateObj.Theme
				oneToManyPanelProps.PanelTemplateObj.Printable = Me.PanelProps.PanelTemplateObj.Printable
				oneToManyPanelProps.ControlNamesMap = Me.PanelProps.ControlNamesMap

				' Regardless of the panel type we want to show the the one to many
				' as multiple records
				oneToManyPanelProps.PanelTemplateObj.PanelType = "Edit Multiple Records"
				' Only "Show One Record" maps to "Show Multiple Records"; any other parent type,
				' for example "Edit One Record", gives the child "Edit Multiple Records".
				If Me.PanelProps.PanelTemplateObj.PanelType = "Show One Record" Then
					oneToManyPanelProps.PanelTemplateObj.PanelType = "Show Multiple Records"
				End If

				' Runs after PanelType is settled so it sees the final child type; template
				' buttons are set only after the template is chosen.
				Me.FindAppropriateTemplate(oneToManyPanelProps)
				PredefinedPageManger.SetTemplateButtons(oneToManyPanelProps, Me.PanelProps)
				Dim oneToManyPanelBuilder As PanelBuilder = New PanelBuilder(oneToManyPanelProps, Me.PanelBinderObj.CdfComponent)
				' The child renders at the parent's DeviceSize.
				returnHtml.Append(oneToManyPanelBuilder.GetHTML(Me.PanelProps.PanelTemplateObj.DeviceSize))
			End If
		Next
		Return returnHtml.ToString
	End Function

	Private Sub SplitButtonBarForEach(ByVal buttonBarForEach As System.Xml.XmlElement, ByVal tablePropsList As TablePropertiesList)
		Dim c As String
		' Without a ButtonBar control name there is no for-each key, so nothing is split.
		c = Me.GetControlName("ButtonBar")
		If c Is Nothing Then
			Exit Sub
		ElseIf c.Trim = "" Then
			Return
		End If
		Dim firstArrayListBase As New ArrayList(4)

		Dim firstTagNamePrefix As String
		' The prefix comes from PanelProps.TablePropsList's table name, not from the
		' tablePropsList argument.
		firstTagNamePrefix = PanelProps.TablePropsList.TableDef.TableName

		' The list order is the button order: Add or New, Edit, then Copy, PDF, ExportExcel and
		' Export for list or gallery panels, then Refresh and Reset. For table "Orders" on "Show
		' Multiple Records" that proposes eight names, OrdersNewButton through OrdersResetButton;
		' "Edit Multiple Records" proposes four: OrdersAddButton, OrdersEditButton,
		' OrdersRefreshButton and OrdersResetButton.
		If Me.PanelProps.PanelTemplateObj.PanelType = "Edit Multiple Records" Then
			Dim aName As String
			aName = firstTagNamePrefix & "AddButton"
			aName = GenerateUniqueControlName(ComponentNameAddButton, "ButtonBar", aName)
			firstArrayListBase.Add(aName)
		Else
			Dim aName As String
			aName = firstTagNamePrefix & "NewButton"
			aName = GenerateUniqueControlName(ComponentNameNewButton, "ButtonBar", aName)
			firstArrayListBase.Add(aName)
		End If

		Dim bName As String
		bName = firstTagNamePrefix & "EditButton"
		bName = GenerateUniqueControlName(ComponentNameEditButton, "ButtonBar", bName)
		firstArrayListBase.Add(bName)

		If Me.PanelProps.PanelTemplateObj.PanelType = "Show Multiple Records" OrElse _
		 Me.PanelProps.PanelTemplateObj.PanelType = "Show Gallery" Then
			Dim copyButtonName As String
			copyButtonName = firstTagNamePrefix & "CopyButton"
			copyButtonName = GenerateUniqueControlName(ComponentNameCopyButton, "ButtonBar", copyButtonName)
			firstArrayListBase.Add(copyButtonName)
		End If

		If Me.PanelProps.PanelTemplateObj.PanelType = "Show Multiple Records" OrElse _
		  Me.PanelProps.PanelTemplateObj.PanelType = "Show Gallery" Then
			Dim dName As String
			dName = firstTagNamePrefix & "PDFButton"
			dName = GenerateUniqueControlName(ComponentNamePDFButton, "ButtonBar", dName)
			firstArrayListBase.Add(dName)
			Dim exportExcelButtonName As String
			exportExcelButtonName = firstTagNamePrefix & "ExportExcelButton"
			exportExcelButtonName = GenerateUniqueControlName(ComponentNameExportExcelButton, "ButtonBar", exportExcelButtonName)
			firstArrayListBase.Add(exportExcelButtonName)
			Dim exportButtonName As String
			exportButtonName = firstTagNamePrefix & "ExportButton"
			exportButtonName = GenerateUniqueControlName(ComponentNameExportButton, "ButtonBar", exportButtonName)
			firstArrayListBase.Add(exportButtonName)

		End If

		Dim cName As String
		cName = firstTagNamePrefix & "RefreshButton"
		cName = GenerateUniqueControlName(ComponentNameRefreshButton, "ButtonBar", cName)
		firstArrayListBase.Add(cName)


		Dim resetButtonName As String
		resetButtonName = firstTagNamePrefix & "ResetButton"
		resetButtonName = GenerateUniqueControlName(ComponentNameResetButton, "ButtonBar", resetButtonName)
		firstArrayListBase.Add(resetButtonName)

		' A single key, so SplitForEach sees one list holding every button name.
		Dim hash As New Hashtable(1)
		hash.Add(c, firstArrayListBase)
		SplitForEach(buttonBarForEach, hash, Nothing)
	End Sub

	Private Sub SplitFieldFilterBarForEach(ByVal fieldFilterBarForEach As System.Xml.XmlElement, ByVal tablePropsList As TablePropertiesList)
		Dim firstArrayListBase As New ArrayList(50)
		Dim secondArrayListBase As New ArrayList(50)
		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList
			Dim columnDef As ColumnDefinition = tablePropsList.TableDef.GetColumnByAnyName(tableProps.FieldName)
			' Only fields marked Filter that cannot take a range filter get a label/filter pair
			' here.
			If (tableProps.Filter) _
					AndAlso (Not AppWizardUtils.CanHaveRangeFilter(tablePropsList.TableDef, columnDef)) Then
				Dim secondName As String
				secondName = tableProps.FieldName & ComponentNameFieldLabelSuffix
				secondName = GenerateUniqueControlName(tableProps.FieldName, ComponentNameFieldFilterLabel, secondName)
				Dim firstName As String
				firstName = tableProps.FieldName & ComponentNameFilterSuffix
				firstName = GenerateUniqueControlName(tableProps.FieldName, ComponentNameFieldFilter, firstName)
				' The names are crossed over: firstArrayListBase holds label names and
				' secondArrayListBase holds filter names, and the hash below keys them to match.
				firstArrayListBase.Add(secondName)
				secondArrayListBase.Add(firstName)
			End If
		Next

		' When no field qualifies, one placeholder label/filter pair is added so the for-each
		' still gets one entry.
		If firstArrayListBase.Count = 0 Then
			Dim secondName As String
			secondName = "PlaceholderFilterLabel"
			secondName = GenerateUniqueControlName("Field", ComponentNameFieldFilterLabel, secondName)
			firstArrayListBase.Add(secondName)

			Dim firstName As String
			firstName = "PlaceholderFilter"
			firstName = GenerateUniqueControlName("Field", ComponentNameFieldFilter, firstName)
			secondArrayListBase.Add(firstName)
		End If

		Dim hash As New Hashtable(2)
		Dim secondTagName As String
		secondTagName = GetControlName(ComponentNameFieldFilterLabel)
		If (Not secondTagName Is Nothing) AndAlso secondTagName.Trim <> "" Then
			hash.Add(secondTagName, firstArrayListBase)
		End If

		Dim firstTagName As String
		firstTagName = GetControlName(ComponentNameFieldFilter)
		If (Not firstTagName Is Nothing) AndAlso firstTagName.Trim <> "" Then
			hash.Add(firstTagName, secondArrayListBase)
		End If

		' If neither the filter-label nor the filter control name resolves, no split happens.
		If hash.Count = 0 Then
			Exit Sub
		End If

		SplitForEach(fieldFilterBarForEach, hash, Nothing)
	End Sub


	'************************************************************
	' Removes the category filter group if no field is categorized.
	'************************************************************
	Private Sub SplitCategoryFilter(ByVal parentNode As System.Xml.XmlElement, ByVal categoryGroupName As String, ByVal tablePropsList As TablePropertiesList)
		If categoryGroupName Is Nothing Then
			Return
		End If
		If categoryGroupName.Trim() = "" Then
			Return
		End If

		Dim categoryGroupElement As System.Xml.XmlElement
		categoryGroupElement = FindElement(parentNode, ComponentTypeGroup, categoryGroupName)

		If categoryGroupElement Is Nothing Then
			Return
		End If

		' A single categorized field keeps the group; with no fields, or none categorized, the
		' group is removed.
		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList
			If tableProps.Categorize Then
				Return
			End If
		Next

		categoryGroupElement.ParentNode.RemoveChild(categoryGroupElement)
	End Sub

	'************************************************************
	' Populates the search form.
	' Replaces the begin and end Capture nodes, or removes the
	' search group if no field is searchable.
	'************************************************************
	Private Sub SplitSearchFilter(ByVal parentNode As System.Xml.XmlElement, ByVal searchGroupName As String, ByVal parentControlName As String, ByVal captureButtonName As String, ByVal tablePropsList As TablePropertiesList)
		If searchGroupName Is Nothing Then
			Return
		End If
		If searchGroupName.Trim() = "" Then
			Return
		End If

		Dim searchGroupElement As System.Xml.XmlElement
		searchGroupElement = FindElement(parentNode, ComponentTypeGroup, searchGroupName)

		If searchGroupElement Is Nothing Then
			Return
		End If

		' Outside placeholder mode the capture markers are replaced and the group kept whatever
		' the Searchable flags are; only placeholder mode checks Searchable.
		If Not Me.PanelBinderObj.IsPlaceHolder Then
			Dim captureTagNameBegin As String
			captureTagNameBegin = GetControlName(ComponentNameSearchCaptureBegin)

			Dim captureTagNameEnd As String
			captureTagNameEnd = GetControlName(ComponentNameSearchCaptureEnd)

			SplitCapture(searchGroupElement, captureTagNameBegin, captureTagNameEnd, parentControlName, captureButtonName)
			Return
		End If

		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList
			' The first searchable field is enough: capture markers are replaced once and the
			' method returns.
			If tableProps.Searchable Then
				Dim captureTagNameBegin As String
				captureTagNameBegin = GetControlName(ComponentNameSearchCaptureBegin)

				Dim captureTagNameEnd As String
				captureTagNameEnd = GetControlName(ComponentNameSearchCaptureEnd)

				SplitCapture(searchGroupElement, captureTagNameBegin, captureTagNameEnd, parentControlName, captureButtonName)
				Return
			End If
		Next

		' In placeholder mode with no searchable field, the whole search group is dropped.
		searchGroupElement.ParentNode.RemoveChild(searchGroupElement)
	End Sub


	Private Sub SplitPageTotalForEach(ByVal parentNode As System.Xml.XmlElement, ByVal tablePropsList As TablePropertiesList)
		Dim pageTotalGroupName As String
		pageTotalGroupName = GetControlName(ComponentNamePageTotalGroup)

		Dim pageTotalGroupElement As System.Xml.XmlElement
		pageTotalGroupElement = FindElement(parentNode, ComponentTypeGroup, pageTotalGroupName)

		If pageTotalGroupElement Is Nothing Then
			Return
		End If

		Dim pageTotalRowName As String
		pageTotalRowName = GetControlName(ComponentNamePageTotalRow)

		Dim pageTotalRowElement As System.Xml.XmlElement
		pageTotalRowElement = FindElement(pageTotalGroupElement, ComponentTypeForEach, pageTotalRowName)

		' A total group without its row for-each cannot be filled, so it is removed.
		If pageTotalRowElement Is Nothing Then
			pageTotalGroupElement.ParentNode.RemoveChild(pageTotalGroupElement)
			Return
		End If

		Dim nameArrayListHideBase As New ArrayList(100)
		Dim firstArrayListBase As New ArrayList(100)

		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList

			' Every shown field gets a PageTotal column so columns line up with the table; fields
			' without the PageTotal flag are also listed for hiding.
			If tableProps.ShowField Then
				Dim fieldName As String
				fieldName = tableProps.FieldName
				If Me.PanelBinderObj.IsPlaceHolder Then
					fieldName = "Field"
				End If
				Dim newColumn As String
				newColumn = fieldName & "PageTotal"
				newColumn = GenerateUniqueControlName(tableProps.FieldName, "PageTotal", newColumn)
				firstArrayListBase.Add(newColumn)
				If Not tableProps.PageTotal Then
					nameArrayListHideBase.Add(newColumn)
				End If
			End If
		Next

		' Removes the group when no shown field has a page total, including when no field is shown
		' (0 equals 0). With 3 shown fields and 1 flagged, 2 are hidden out of 3, so the group
		' stays.
		If nameArrayListHideBase.Count = firstArrayListBase.Count Then
			pageTotalGroupElement.ParentNode.RemoveChild(pageTotalGroupElement)
			Return
		End If

		Dim tableControlName As String
		tableControlName = GetControlName("PageTotal")
		Dim hash As New Hashtable(100)
		hash.Add(tableControlName, firstArrayListBase)

		' The split runs first; FieldStatistic elements are then looked up by the generated names.
		SplitForEach(pageTotalRowElement, hash, Nothing)

		Dim nameString As String
		Dim nameElement As System.Xml.XmlElement

		For Each nameString In nameArrayListHideBase
			nameElement = FindElement(pageTotalGroupElement, "FieldStatistic", nameString)
			If Not nameElement Is Nothing Then
				Dim groupTotalElement As System.Xml.XmlText
				' Swapping the statistic for a text node keeps a blank in that column's position
				' rather than dropping the column.
				groupTotalElement = pageTotalGroupElement.OwnerDocument.CreateTextNode("&nbsp;")
				pageTotalGroupElement.ReplaceChild(groupTotalElement, nameElement)
			End If
		Next
	End Sub

	Private Sub SplitGrandTotalForEach(ByVal parentNode As System.Xml.XmlElement, ByVal tablePropsList As TablePropertiesList)
		Dim grandTotalGroupName As String
		grandTotalGroupName = GetControlName(ComponentNameGrandTotalGroup)

		Dim grandTotalGroupElement As System.Xml.XmlElement
		grandTotalGroupElement = FindElement(parentNode, ComponentTypeGroup, grandTotalGroupName)

		If grandTotalGroupElement Is Nothing Then
			Return
		End If

		Dim grandTotalRowName As String
		grandTotalRowName = GetControlName(ComponentNameGrandTotalRow)

		Dim grandTotalRowElement As System.Xml.XmlElement
		grandTotalRowElement = FindElement(grandTotalGroupElement, ComponentTypeForEach, grandTotalRowName)

		' Same rules as the page-total method, using the GrandTotal flag and names.
		If grandTotalRowElement Is Nothing Then
			grandTotalGroupElement.ParentNode.RemoveChild(grandTotalGroupElement)
			Return
		End If

		Dim nameArrayListHideBase As New ArrayList(100)

		Dim firstArrayListBase As New ArrayList(100)

		Dim tableProps As TableProperties
		For Each tableProps In tablePropsList

			If tableProps.ShowField Then
				Dim fieldName As String
				fieldName = tableProps.FieldName
				If Me.PanelBinderObj.IsPlaceHolder Then
					fieldName = "Field"
				End If
				Dim newColumn As String
				newColumn = fieldName & "GrandTotal"
				newColumn = GenerateUniqueControlName(tableProps.FieldName, "GrandTotal", newColumn)
				firstArrayListBase.Add(newColumn)
				If Not tableProps.GrandTotal Then
					nameArrayListHideBase.Add(newColumn)
				End If
			End If
		Next

		' A group where no shown field has a grand total, or with no shown fields at all, is
		' removed.
		If nameArrayListHideBase.Count = firstArrayListBase.Count Then
			grandTotalGroupElement.ParentNode.RemoveChild(grandTotalGroupElement)
			Return
		End If

		Dim tableControlName As String
		tableControlName = GetControlName("GrandTotal")

		Dim hash As New Hashtable(100)
		hash.Add(tableControlName, firstArrayListBase)

		SplitForEach(grandTotalRowElement, hash, Nothing)

		Dim nameString As String
		Dim nameElement As System.Xml.XmlElement

		For Each nameString In nameArrayListHideBase
			nameElement = FindElement(grandTotalGroupElement, "FieldStatistic", nameString)
			If Not nameElement Is Nothing Then
				Dim groupTotalElement As System.Xml.XmlText
				' The unflagged field's statistic becomes a text node, so its column stays blank.
				groupTotalElement = grandTotalGroupElement.OwnerDocument.CreateTextNode("&nbsp;")
				grandTotalGroupElement.ReplaceChild(groupTotalElement, nameElement)
			End If
		Next
	End Sub

	'************************************************************
	' If buttonCaptureBegin is not null, creates the new textnodes
	' that replace the original capture node.
	'************************************************************
	Private Sub SplitCapture(ByVal parentNode As System.Xml.XmlElement, ByVal buttonCaptureBegin As String, ByVal buttonCaptureEnd As String, ByVal parentControlName As String, ByVal captureButtonName As String)
		' All four names must be non-blank, or the document is left unchanged.
		If buttonCaptureBegin Is Nothing Then
			Exit Sub
		End If

		If buttonCaptureBegin.Trim = "" Then
			Exit Sub
		End If

		If buttonCaptureEnd Is Nothing Then
			Exit Sub
		End If
		If buttonCaptureEnd.Trim = "" Then
			Exit Sub
		End If

		If (parentControlName Is Nothing) Then
			Exit Sub
		End If
		If (parentControlName.Trim = "") Then
			Exit Sub
		End If

		If (captureButtonName Is Nothing) Then
			Exit Sub
		End If
		If (captureButtonName.Trim = "") Then
			Exit Sub
		End If

		Dim buttonCapture As String
		' With parent "OrdersTableControl" and button "SearchButton" the text becomes
		' "OrdersTableControl$SearchButton", including the surrounding double quotes.
		buttonCapture = "{0}${1}"
		buttonCapture = String.Format(buttonCapture,
			parentControlName, captureButtonName)
		buttonCapture = """" & buttonCapture & """"

		Dim buttonCaptureBeginElement As System.Xml.XmlElement
		buttonCaptureBeginElement = FindElement(parentNode, "Capture", buttonCaptureBegin)

		' Begin and end markers both get the same quoted text; each missing marker is skipped on
		' its own.
		If (Not buttonCaptureBeginElement Is Nothing) Then
			Dim element As System.Xml.XmlText
			element = parentNode.OwnerDocument.CreateTextNode(buttonCapture)
			buttonCaptureBeginElement.ParentNode.ReplaceChild(element, buttonCaptureBeginElement)
		End If

		Dim buttonCaptureEndElement As System.Xml.XmlElement
		buttonCaptureEndElement = FindElement(parentNode, "Capture", buttonCaptureEnd)

		If (Not buttonCaptureEndElement Is Nothing) Then
			Dim element As System.Xml.XmlText
			element = parentNode.OwnerDocument.CreateTextNode(buttonCapture)
			buttonCaptureEndElement.ParentNode.ReplaceChild(element, buttonCaptureEndElement)
		End If
	End Sub

	Private Sub BindLogo(ByVal parentNode As System.Xml.XmlElement, ByVal parentComponent As Cdf.ComponentDefinition)
		Dim logoElement As System.Xml.XmlElement
		logoElement = FindElement(parentNode, "Image", ComponentNameLogo)
		If logoElement Is Nothing Then
			Exit Sub
		End If

		Dim themeName As String
		themeName = GetThemeName()
		' A logo compositor is created with the default ImageUrl only when none exists; an
		' existing one is left as it is.
		If Not PanelBinderObj.CompositorExists(ComponentNameLogo) Then
			PanelBinder.CreateCompositor(ComponentNameLogo, "Image", parentComponent)
			PanelBinder.CreateOrUpdateCompositorAttribute(ComponentNameLogo, "ImageUrl", "../Images/Logo.gif", parentComponent)
			Return
		End If
	End Sub

	Private Sub BindMenu()
		' The menu layout is always read for the small device size, and its template decides
		' whether the horizontal or the vertical logical name is used.
		Dim menuBuilder As New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Small, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Small)
		Dim logicalName As String = ComponentNameMenuHorizantal
		If Not menuBuilder.MenuTemplate.IsHorizontalMenu Then
			logicalName = ComponentNameMenuVertical
		End If

		Dim controlName As String
		controlName = GetControlName(logicalName)
		If controlName Is Nothing Then
			Exit Sub
		End If
		If controlName.Trim = "" Then
			Exit Sub
		End If

		' For an existing panel an already-bound menu compositor stops the method; new panels
		' always rebind.
		If Not Me.PanelProps.IsNew Then
			If Me.PanelBinderObj.CompositorExists(controlName) Then
				Exit Sub
			End If
		End If

		Dim menuElement As System.Xml.XmlElement
		menuElement = FindElement(RootNode, ComponentNameMenuHorizantal, controlName)
		If menuElement Is Nothing Then
			Exit Sub
		End If

		Dim menuLayoutPath As String = AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Small, Nothing)
		If menuLayoutPath Is Nothing Then
			Exit Sub
		End If
		If menuLayoutPath.Trim = "" Then
			Exit Sub
		End If

		Dim relativePath As String
		' The layout path is made relative to the application directory and prefixed with "..\". A
		' relative result of Menus\Top.xml gives ../Menus/Top.xml for GEN:FILE and
		' ..\Menus\Top.xml for the binder.
		relativePath = "..\" & FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Small, Nothing))

		menuElement.SetAttribute("GEN:FILE", relativePath.Replace("\", "/"))
		PanelBinderObj.BindMenu(controlName, relativePath.Replace("/", "\"), Nothing, False)
		' Only new panels add their own menu entry; existing panels stop after binding the layout.
		If Not Me.PanelProps.IsNew Then
			Exit Sub
		End If

		If PanelProps.MenuName Is Nothing Then
			Exit Sub
		End If
		If PanelProps.MenuName.Trim = "" Then
			Exit Sub
		End If

		Dim newHilite As String
		' AddMenu's result is stored as the HiliteSettings pass-through attribute only after
		' Process has run on the builder.
		newHilite = menuBuilder.AddMenu(PanelProps.MenuName, PanelProps.MenuRedirectURL)
		menuBuilder.Process(Nothing)
		PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(controlName,
			"HiliteSettings", newHilite)
	End Sub

	Private Sub BindRecord()
		Dim recordControlName As String
		recordControlName = GetControlName(RecordComponentName)
		If recordControlName Is Nothing Then
			Exit Sub
		End If
		If recordControlName.Trim() = "" Then
			Exit Sub
		End If

		Dim recordComponentElement As System.Xml.XmlElement
		recordComponentElement = GetRecordComponent()
		If recordComponentElement Is Nothing Then
			Exit Sub
		End If

		BindDialogIcon(recordComponentElement, False, recordControlName)
		BindDialogTitle(recordComponentElement, PanelProps.TablePropsList, recordControlName, False)

		Dim isNew As Boolean
		isNew = False
		' Only "Add One Record" counts as new; every other panel type binds to existing data.
		If Me.PanelProps.PanelTemplateObj.PanelType = "Add One Record" Then
			isNew = True
		End If

		Dim dataSource As String = Nothing
		Dim dataSourceArg As String = Nothing
		' The default source is the add command for new records; otherwise it is "URL", with the
		' table's class name as its argument.
		If isNew Then
			dataSource = ButtonAddCommandName
		Else
			dataSource = "URL"
			dataSourceArg = NamingPolicy.GetClassName(PanelProps.TablePropsList.TableDef.TableName)
		End If

		' A non-blank DataSource or DataSourceArg in PanelProps overrides each default on its own,
		' so one can be overridden while the other keeps its default.
		If Not Me.PanelProps.DataSource Is Nothing AndAlso _
		 Me.PanelProps.DataSource.Trim <> "" Then
			dataSource = Me.PanelProps.DataSource
		End If

		If Not Me.PanelProps.DataSourceArg Is Nothing AndAlso _
		 Me.PanelProps.DataSourceArg.Trim <> "" Then
			dataSourceArg = Me.PanelProps.DataSourceArg
		End If

		Dim oneToManyForeignKeyName As String
		oneToManyForeignKeyName = Nothing

		If (Not PanelProps.TablePropsList.OneToManyForeignKey Is Nothing) Then
			oneToManyForeignKeyName = PanelProps.TablePropsList.OneToManyForeignKey.Name
		End If
		' The record itself is bound first, and labels and values are then bound against the same
		' control name.
		PanelBinderObj.BindRecord(recordControlName, PanelProps.TablePropsList.TableDef.TableName, oneToManyForeignKeyName, PanelProps.ParentName, isNew, PanelProps.QueryDef, dataSource, dataSourceArg, Nothing, False)

		BindFieldLabels(recordComponentElement, PanelProps.TablePropsList, recordControlName, False, False, ComponentNameRecordFieldValueLabel, False)
		BindFieldValues(recordComponentElement, PanelProps.TablePropsList, "FieldValue", recordControlName, False)
	End Sub

	Private Function GetRecordComponent() As System.Xml.XmlElement
		Dim controlName As String
		controlName = GetControlName(RecordComponentName)

		Dim recordComponentElement As System.Xml.XmlElement
		recordComponentElement = FindElement(RootNode, "Record", controlName)
		' Falls back to the root node when the template's root is itself a GEN:Record element,
		' compared case-insensitively.
		If recordComponentElement Is Nothing Then
			If (StringUtils.InvariantUCase(RootNode.Name).Equals(StringUtils.InvariantUCase("GEN:Record"))) Then
				recordComponentElement = CType(Me.RootNode, System.Xml.XmlElement)
			End If
		End If
		Return recordComponentElement
	End Function

	Private Function GetTableComponent() As System.Xml.XmlElement
		Dim controlName As String
		controlName = GetControlName(TableComponentName)

		Dim tableComponentElement As System.Xml.XmlElement
		tableComponentElement = FindElement(RootNode, ComponentNameTableSuffix, controlName)
		' Same fallback as for records: a root named GEN:Table, in any case, serves as the table
		' element.
		If tableComponentElement Is Nothing Then
			If (StringUtils.InvariantUCase(RootNode.Name).Equals(StringUtils.InvariantUCase("GEN:Table"))) Then
				tableComponentElement = CType(Me.RootNode, System.Xml.XmlElement)
			End If
		End If
		Return tableComponentElement
	End Function

	Private Sub BindTableView(ByVal parent As System.Xml.XmlElement, ByVal parentName As String, ByVal tablePropsList As TablePropertiesList, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
		Dim tableComponentElement As System.Xml.XmlElement
		tableComponentElement = GetTableComponent()
		If (tableComponentElement Is Nothing) Then
			Exit Sub
		End If
		'
		' Table Component is bound here
		'
		Dim controlName As String
		controlName = GetControlName(TableComponentName)

		' Icon and title are bound on the parent element, the table on the found table element,
		' and the later parts on the parent; all share one control name.
		BindDialogIcon(parent, True, controlName)
		BindDialogTitle(parent, tablePropsList, controlName, True)

		BindTable(tableComponentElement, parentName, tablePropsList, controlName)
		BindButtonBar(parent, parentName, tablePropsList, controlName)
		BindSearch(parent, parentName, tablePropsList, controlName)
		BindFieldLabels(parent, tablePropsList, controlName, False, True, ComponentNameFieldFilterLabel, False)
		BindFieldFilters(parent, parentName, parentName, tablePropsList, controlName, False)
		BindCategoryFilter(parent, parentName, tablePropsList, controlName)
		BindPagination(parent, parentName, parentName, tablePropsList, controlName, deviceSize)
	End Sub

End Class
End Namespace
