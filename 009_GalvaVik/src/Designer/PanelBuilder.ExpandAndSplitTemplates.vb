' Turns a panel template's XML tree (RootNode) into final page markup by running a fixed pipeline.
' GetHTML first fixes the template tag, records the default record and table component names from
' the root, and gives every named tag a unique, usually table-prefixed name. It then branches on
' panel type. Record and table panels replace ForEach placeholders with one instance per field and
' bind the results. Sign-in, sign-out and generic panels only bind. Menu, footer and header
' components return a single GEN tag instead. Page-level buttons are split and bound last, then
' RootNode is serialized, merged with any record HTML and has its global placeholders substituted.
Imports System.Windows.Forms
Imports System.Xml
Imports GalvaVik.Designer.LayoutDefintion
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses
Imports System.Collections.Generic
Imports System.Text
Imports ImlParser = GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.CSharpParser
Imports Cdf = GalvaVik.Designer.Cdf
Imports GalvaVik.Generated

Namespace Designer
	Partial Friend Class PanelBuilder

#Region "Methods"

		'---------------------------------------------------------------------

		Friend Function GetHTML(ByVal ignoreComponents As Hashtable, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
			' Stays Nothing for every branch except record panels, so MergePanels receives Nothing
			' as the record HTML for all other panel types.
			Dim recordHtml As String = Nothing

			UpdateTemplateTag()

			' Must run before GiveAllTagsUniqueNames, because renaming rewrites the root's
			' GEN:Name attribute and the defaults have to be read from the name as the template
			' wrote it.
			SetupDefaultTagNames()

			GiveAllTagsUniqueNames(ignoreComponents)

			' Record panels expand the ForEach placeholders first, so the binders below work on
			' the per-field elements. The one-to-many HTML is generated separately and merged in
			' at the end.
			If PanelProps.PanelTemplateObj.IsRecordPanel Then
				ExpandRecordTemplate()

				BindRecordTemplate()

				recordHtml = GenerateOneToManyHtml()

			ElseIf PanelProps.PanelTemplateObj.IsTablePanel Then

				' Table expansion splits the button bar, the filters, the header, the rows and the
				' totals. It must complete before BindTableView runs.
				ExpandTableTemplate()

				BindTableTemplate(deviceSize)

			ElseIf PanelProps.PanelTemplateObj.PanelType = "Sign In" Then
				BindSignInTemplate()

			ElseIf PanelProps.PanelTemplateObj.PanelType = "Sign Out" Then
				BindSignOutTemplate()

			Else

				' Menu, footer and header components leave the method early. Page-level buttons,
				' the one-to-many flags and the serialization of RootNode are all skipped, and the
				' result is only the GEN tag string.
				If PanelProps.PanelTemplateObj.IsMenuPanel AndAlso PanelProps.PanelTemplateObj.IsComponent Then
					Return ReplaceGlobalVariables(BindMenuComponent())
				End If

				If PanelProps.PanelTemplateObj.IsFooterPanel AndAlso PanelProps.PanelTemplateObj.IsComponent Then
					Return ReplaceGlobalVariables(BindFooterComponent())
				End If

				If PanelProps.PanelTemplateObj.IsHeaderPanel AndAlso PanelProps.PanelTemplateObj.IsComponent Then
					Return ReplaceGlobalVariables(BindHeaderComponent())
				End If

				BindGenericTemplate()

			End If


			' Expansion comes before binding because BindPageLevelButtons looks up the buttons
			' that SplitCapture has just placed in the tree.
			ExpandPageLevelButtons()

			BindPageLevelButtons()

			' Marks every one-to-many table list whose Selected flag is off as new, and every
			' selected one as not new. This changes PanelProps itself, not only the returned HTML.
			For Each tableProps As TablePropertiesList In PanelProps.OneToManyTablePropertiesLists
				tableProps.IsNew = Not tableProps.Selected
			Next

			UpdatePlaceHolderTag()

			' Serialization happens only after every rename, split, bind and removal above,
			' because all of them edit RootNode in place.
			Dim parentHtml As String = XmlSerializer.GetImlDocument(Me.RootNode)
			Return ReplaceGlobalVariables(MergePanels(parentHtml, recordHtml))
		End Function

		''' <summary>
		''' Substitutes the application-wide placeholders in the HTML. The braced token is replaced
		''' first. If the bare word went first, "{ProjectTemplate}" would turn into "{Name}" and
		''' leave its braces behind. For an application named Foo, "{ProjectTemplate}.css" becomes
		''' "Foo.css". The bare replacement also hits the word inside longer text, so
		''' "MyProjectTemplate" becomes "MyFoo".
		''' </summary>
		Private Function ReplaceGlobalVariables(html As String) As String
			'Get rid of global tags       
			Dim stringBuilder As New StringBuilder(html)

			stringBuilder.Replace("{ProjectTemplate}", ApplicationFunctions.GetApplicationName())
			stringBuilder.Replace("{IE_Compatibility}", ApplicationFunctions.GetIECompatibilityString())
			stringBuilder.Replace("ProjectTemplate", ApplicationFunctions.GetApplicationName()) 'Properties use ProjectTemplate as global without the {}

			Return stringBuilder.ToString()
		End Function

		''' <summary>
		''' Returns the control name for the table or record component, depending on the panel type.
		''' Any other panel type gets an empty string rather than Nothing.
		''' </summary>
		Friend Function GetExpandedComponentName() As String
			If PanelProps.PanelTemplateObj.IsTablePanel Then
				Return GetControlName(TableComponentName)
			ElseIf PanelProps.PanelTemplateObj.IsRecordPanel Then
				Return GetControlName(RecordComponentName)
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Finds the element of type "Template" whose name is templateTagName and returns its
		''' parent, the node that holds the template marker. Returns Nothing when no such element
		''' exists under rootElement.
		''' </summary>
		Private Function GetSubTemplateRoot(ByVal rootElement As XmlNode, ByVal templateTagName As String) As XmlNode
			Dim tagElement As XmlElement = FindElement(rootElement, "Template", templateTagName)

			If tagElement Is Nothing Then
				Return Nothing
			End If

			Return tagElement.ParentNode
		End Function

#Region "Table Definition String"
		''' <summary>
		''' Prepares placeholder panel properties from a table definition. It sets the table name by
		''' panel type and builds the default field list with every field shown, labelled and
		''' sortable. It then stores that list on pProps and selects the default page buttons for
		''' record panels.
		''' </summary>
		Private Shared Sub InitializePlaceHolderPanel(ByVal pProps As PanelProperties, ByVal tableDef As SchemaManagement.XmlTableDefinition)
			' This method call sets up the initial panel layout for Record, table,
			' record set list entries.  We initialize them to all the fields bound in
			' field label mode.  NOTE:  No control will automatically be bound in the
			' the ASP page itself!  The user must dropdown the field combo to bind the
			' first record field.  This was done otherwise all record fields would
			' show up on the ASP page, even though the record template by itself
			' has no fields (only placeholders) in it.

			If PanelTemplateManager.IsRecordPanel(pProps.PanelTemplateObj.PanelType) Then
				' Panel types that are neither record, table nor information-display keep whatever
				' TableName tableDef already has. The name chosen here becomes the TableDef of the
				' list stored on pProps, and RenameTag prefixes component names with that
				' TableDef's TableName.
				tableDef.TableName = "Record"
			ElseIf PanelTemplateManager.IsTablePanel(pProps.PanelTemplateObj.PanelType) Then
				tableDef.TableName = ComponentNameTableSuffix
			ElseIf PanelTemplateManager.IsInformationDisplayPanel(pProps.PanelTemplateObj.PanelType) Then
				tableDef.TableName = ""
			End If

			Dim tProps As TableProperties
			' Only exclude the primary key for TablePanels, not for records.
			Dim tblPropsList As TablePropertiesList = AppWizardUtils.GetDefaultTableProps(tableDef, pProps.PanelTemplateObj, Nothing, False, False, Nothing, Nothing)
			'The tblPropsList object will not
			' contain a tblPropsList.TableDef object so I will assign
			' it below appropriately.

			For Each tProps In tblPropsList
				' Each field of the default list is switched on for value display, label display
				' and sorting, whatever GetDefaultTableProps chose.
				tProps.ShowField = True
				tProps.ShowLabel = True
				tProps.Sortable = True
			Next
			' These two totals are set only on the loop variable's final value, which is the last
			' field in the list.
			tProps.PageTotal = True
			tProps.GrandTotal = True

			tblPropsList.TableDef = tableDef
			' Replaces any list pProps already held.
			pProps.TablePropsList = tblPropsList

			If pProps.PanelTemplateObj.IsRecordPanel Then
				' Add and Edit record panels start with Save and Cancel selected. Every other
				' record panel, such as Show One Record, starts with only OK. BindPageLevelButtons
				' reads these flags to decide which buttons to bind.
				If pProps.PanelTemplateObj.PanelType = "Add One Record" OrElse pProps.PanelTemplateObj.PanelType = "Edit One Record" Then
					pProps.SaveButtonSelected = True
					pProps.CancelButtonSelected = True
				Else
					pProps.OKButtonSelected = True
				End If
			End If
		End Sub

		' This string defines the table for the PlaceHolder tables


		Private Function GetPlaceHolderTableDefinition() As String

			' The definition is built once, cached in _tableDefinitionString, and returned from
			' the cache on later calls.
			If _tableDefinitionString IsNot Nothing Then
				Return _tableDefinitionString
			End If
			' Describes a generic table of three int columns, FirstField, SecondField and
			' ThirdField. Only FirstField is marked as primary key, and create, edit, delete and
			' view are all set to Y.
			_tableDefinitionString = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>" &
				"<XMLDefinition Generator=""GalvaVik Designer"" Version=""2.1"" Type=""GENERIC"">" &
				"<ColumnDefinition>" &
				"<Column InternalName=""0"" Priority=""1"" ColumnNum=""0""><columnName>FirstField</columnName><columnType>Number</columnType><columnDBType>int</columnDBType><columnLengthSet>10.0</columnLengthSet><columnPK>Y</columnPK></Column>" &
				"<Column InternalName=""1"" Priority=""2"" ColumnNum=""1""><columnName>SecondField</columnName><columnType>Number</columnType><columnDBType>int</columnDBType><columnLengthSet>10.0</columnLengthSet></Column>" &
				"<Column InternalName=""2"" Priority=""3"" ColumnNum=""2""><columnName>ThirdField</columnName><columnType>Number</columnType><columnDBType>int</columnDBType><columnLengthSet>10.0</columnLengthSet></Column>" &
				"</ColumnDefinition>" &
				"<TableName>Table</TableName>" &
				"<Version>1</Version>" &
				"<TableCodeName>Table</TableCodeName>" &
				"<TableAliasName>Table_</TableAliasName>" &
				"<ConnectionName>FakeName</ConnectionName>" &
				"<canCreateRecords Source=""Database"">Y</canCreateRecords>" &
				"<canEditRecords Source=""Database"">Y</canEditRecords>" &
				"<canDeleteRecords Source=""Database"">Y</canDeleteRecords>" &
				"<canViewRecords Source=""Database"">Y</canViewRecords>" &
				"<ConcurrencyMethod>BinaryChecksum</ConcurrencyMethod>" &
				"<AppShortName>FakeAppName</AppShortName>" &
				"</XMLDefinition>"

			Return _tableDefinitionString
		End Function
#End Region

#Region "Record Template Methods"

		''' <summary>
		''' Does nothing when the template has no record component. Otherwise the record's ForEach,
		''' found by its mapped control name, is replaced by one instance per field in
		''' PanelProps.TablePropsList.
		''' </summary>
		Private Sub ExpandRecordTemplate()
			Dim record As XmlElement = GetRecordComponent()

			If record IsNot Nothing Then
				Dim recordFieldForEachName As String = GetControlName(ComponentNameRecordForEach)
				Dim recordFieldForEachCmp As XmlElement = FindElement(record, ComponentTypeForEach, recordFieldForEachName)
				SplitRecordFieldsForEach(recordFieldForEachCmp, PanelProps.TablePropsList)
			End If
		End Sub

		'---------------------------------------------------------------------
		' Once the record template was expanded and split into fields , buttons and 
		' set up any captures or conditional layouts, bind those controls to fields 
		' and call additional binders to complete record template binding
		'---------------------------------------------------------------------
		Private Sub BindRecordTemplate()
			' Header and menu are bound only for the first panel, and the footer is bound after
			' the record, in the same order as the page.
			If PanelProps.IsFirstPanel Then
				BindHeader()

				BindMenu()
			End If

			BindRecord()

			If PanelProps.IsFirstPanel Then
				BindFooter()
			End If
		End Sub

		'---------------------------------------------------------------------
		Private Sub BindTableTemplate(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
			' Same framing as the record template, with deviceSize passed through so the table
			' view can bind for the target device.
			If PanelProps.IsFirstPanel Then
				BindHeader()

				BindMenu()
			End If

			BindTableView(Me.RootNode, PanelProps.ParentName, PanelProps.TablePropsList, deviceSize)

			If PanelProps.IsFirstPanel Then
				BindFooter()
			End If
		End Sub

		'---------------------------------------------------------------------
		Private Sub BindSignInTemplate()
			' Sign-in panels bind the header and footer but no menu. The dialog title is bound
			' with no extra argument and the last flag off.
			If PanelProps.IsFirstPanel Then
				BindHeader()

			End If

			BindDialogTitle(Me.RootNode, PanelProps.TablePropsList, Nothing, False)

			BindSignIn()

			If PanelProps.IsFirstPanel Then
				BindFooter()
			End If
		End Sub
		'---------------------------------------------------------------------
		Private Sub BindSignOutTemplate()


			' Sign-out panels bind a dialog title, a confirmation message and two buttons, framed
			' by the header and footer on the first panel.
			If PanelProps.IsFirstPanel Then
				BindHeader()

			End If

			BindDialogTitle(Me.RootNode, PanelProps.TablePropsList, Nothing, False)

			Dim forgetSignInButton As String
			Dim okButton As String

			' Dynamic ComponentName
			Dim signOutMessage As String = GetControlName(ComponentNameSignOutMessage)

			' The message is bound only when the template maps a non-blank control name for it and
			' a field-label element with that name exists. The compositor is created before the
			' button-text attribute is set on it.
			If signOutMessage IsNot Nothing AndAlso Not signOutMessage.Trim() = "" Then
				Dim signOutMessageElement As XmlElement = FindElement(RootNode, ComponentNameFieldLabelSuffix, signOutMessage)
				If signOutMessageElement IsNot Nothing Then
					Me.PanelBinderObj.CreateCompositor(signOutMessage, ComponentNameFieldLabelSuffix)
					Me.PanelBinderObj.CreateOrUpdateCompositorTypedPassThroughAttribute(signOutMessage,
																ComponentAttributeButtonText,
																"Txt:SuccessfullySignOut",
																Cdf.Generated.PassThroughValueType.Text)
				End If
			End If


			' Add the OK Buttons
			okButton = GetControlName(ComponentNameOkButton)
			' OK is bound only when the template maps a non-blank name. It redirects to
			' ../Default.aspx and is consumed by the parent page.
			If okButton IsNot Nothing AndAlso Not okButton.Trim() = "" Then
				BindButton(DirectCast(RootNode, System.Xml.XmlElement), ParentPageConsumers, "Page", "", okButton, okButton, Boolean.FalseString, "", "", Nothing, "../Default.aspx", "", "", "", False, OKButtonText, True, PanelProps.PanelTemplateObj.FilePath, True, Nothing, False, Nothing, Nothing, Nothing)
			End If


			' Add the Forget Sign In Button
			forgetSignInButton = GetControlName(ComponentNameForgetSignInButton)
			' Bound under the same non-blank rule, with the command name
			' "ForgetSignInInformation", a tooltip and no redirect URL.
			If forgetSignInButton IsNot Nothing AndAlso Not forgetSignInButton.Trim() = "" Then
				BindButton(DirectCast(RootNode, System.Xml.XmlElement), ParentPageConsumers, "Page", "", forgetSignInButton, forgetSignInButton, Boolean.FalseString, "ForgetSignInInformation", "", Nothing, "", "", "", ForgetButtonToolTip, True, ForgetButtonText, True, PanelProps.PanelTemplateObj.FilePath, True, Nothing, False, Nothing, Nothing, Nothing)
			End If

			If PanelProps.IsFirstPanel Then
				BindFooter()
			End If
		End Sub
		'---------------------------------------------------------------------
		Private Function BindMenuComponent() As String
			' Builds a GEN:Menu tag that points at the menu file relative to the application
			' directory. The binder receives the path as computed, while the FILE attribute gets
			' forward slashes. If the relative path is Menus\Top.html, FILE becomes
			' ../Menus/Top.html.
			Dim html As String = "<GEN:Menu FILE=""{0}"" NAME=""{1}"" />"
			Dim menuPath As String = "../" & utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), PanelProps.PanelTemplateObj.FilePath)

			' The same constant is passed for all three naming arguments, so the unique name is
			' derived from the horizontal menu component name alone.
			Dim nameToUse As String = GenerateUniqueControlName(ComponentNameMenuHorizantal, ComponentNameMenuHorizantal, ComponentNameMenuHorizantal)

			Me.PanelBinderObj.BindMenu(nameToUse, menuPath, Nothing, False)

			Return String.Format(html, menuPath.Replace("\", "/"), nameToUse)

		End Function

		'---------------------------------------------------------------------
		Private Function BindFooterComponent() As String
			' Works the same way as BindMenuComponent for a footer, except that the literal
			' "Footer" is the second naming argument.
			Dim html As String = "<GEN:Footer FILE=""{0}"" NAME=""{1}"" />"
			Dim footerPath As String = "../" & utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), PanelProps.PanelTemplateObj.FilePath)

			Dim nameToUse As String = GenerateUniqueControlName(ComponentNameFooter, "Footer", ComponentNameFooter)

			Me.PanelBinderObj.BindFooter(nameToUse, footerPath, Nothing, False)

			Return String.Format(html, footerPath.Replace("\", "/"), nameToUse)

		End Function

		'---------------------------------------------------------------------
		Private Function BindHeaderComponent() As String
			' Works the same way as BindMenuComponent for a header, with "Header" as the second
			' naming argument and the path kept in menuPath.
			Dim html As String = "<GEN:Header FILE=""{0}"" NAME=""{1}""/>"
			Dim menuPath As String = "../" & utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), PanelProps.PanelTemplateObj.FilePath)

			Dim nameToUse As String = GenerateUniqueControlName(ComponentNameHeader, "Header", ComponentNameHeader)

			Me.PanelBinderObj.BindHeader(nameToUse, menuPath, Nothing, False)

			Return String.Format(html, menuPath.Replace("\", "/"), nameToUse)

		End Function

		'---------------------------------------------------------------------

		Private Sub BindGenericTemplate()

			' Generic panels always bind the skip-navigation link, header, menu and footer, with
			' no first-panel check.
			BindSkipNavigationLink()

			BindHeader()

			BindMenu()

			BindFooter()
		End Sub

		'---------------------------------------------------------------------

		Private Sub ExpandPageLevelButtons()
			' Buttons live beside the record or table component, so its parent is searched for
			' them. Other panel types search the whole root.
			Dim pageButtonsGroup As XmlElement = Me.RootNode
			If PanelProps.PanelTemplateObj.IsRecordPanel Then
				pageButtonsGroup = GetRecordComponent().ParentNode
			ElseIf PanelProps.PanelTemplateObj.IsTablePanel Then
				pageButtonsGroup = GetTableComponent().ParentNode
			End If

			' Each SplitCapture call uses the mapped begin and end capture names, the default
			' button component name and the prefixed "Button" control type. The order is Save,
			' Cancel, Print, then OK.
			SplitCapture(pageButtonsGroup, GetControlName(ComponentNameCaptureSaveButtonBegin), GetControlName(ComponentNameCaptureSaveButtonEnd), ComponentNameRecordSaveButton, NamingPolicy.GetAscxControlNamePrefix() & "Button")

			SplitCapture(pageButtonsGroup, GetControlName(ComponentNameCaptureCancelButtonBegin), GetControlName(ComponentNameCaptureCancelButtonEnd), ComponentNameCancelButton, NamingPolicy.GetAscxControlNamePrefix() & "Button")

			SplitCapture(pageButtonsGroup, GetControlName(ComponentNameCapturePrintButtonBegin), GetControlName(ComponentNameCapturePrintButtonEnd), ComponentNamePrintButton, NamingPolicy.GetAscxControlNamePrefix() & "Button")

			SplitCapture(pageButtonsGroup, GetControlName(ComponentNameCaptureOkButtonBegin), GetControlName(ComponentNameCaptureOkButtonEnd), ComponentNameOkButton, NamingPolicy.GetAscxControlNamePrefix() & "Button")

		End Sub

		'---------------------------------------------------------------------
		Private Sub BindPageLevelButtons()
			' These flags become True only when a button's mapped name differs from its default
			' and the renamed element has been removed. They decide whether the whole button group
			' is removed at the end.
			Dim cancelButtonExists As Boolean
			Dim okButtonExists As Boolean
			Dim printButtonExists As Boolean
			Dim saveButtonExists As Boolean

			' Chooses the same search scope as ExpandPageLevelButtons, so the buttons placed by
			' SplitCapture are found here.
			Dim pageButtonsGroup As XmlElement = Me.RootNode
			If PanelProps.PanelTemplateObj.IsRecordPanel Then
				pageButtonsGroup = GetRecordComponent().ParentNode
			ElseIf PanelProps.PanelTemplateObj.IsTablePanel Then
				pageButtonsGroup = GetTableComponent().ParentNode
			End If
			'------------------------------------------------------------
			' Optimization to optimize the _compositor tag if the button is not selected
			'------------------------------------------------------------

			Dim hasCancelWasNotSelected As Boolean = False
			' Only on Add and Edit record panels is a deselected Cancel or Save allowed to drop
			' its compositor. On other panel types the compositor stays.
			Dim hasOkWasNotSelected As Boolean = False
			If PanelProps.PanelTemplateObj.PanelType = "Add One Record" OrElse PanelProps.PanelTemplateObj.PanelType = "Edit One Record" Then
				hasCancelWasNotSelected = Not (PanelProps.CancelButtonSelected)
				hasOkWasNotSelected = Not (PanelProps.SaveButtonSelected)
			End If

			Dim hasOkWasNotSelectedOtherCase As Boolean = False
			' Only Show One Record panels drop the OK compositor when OK is not selected.
			If PanelProps.PanelTemplateObj.PanelType = "Show One Record" Then
				hasOkWasNotSelectedOtherCase = Not (PanelProps.OKButtonSelected)
			End If
			'------------------------------------------------------------

			'----------------------------------
			' Bind the Cancel Button
			'----------------------------------
			cancelButtonExists = False
			' Every button block follows the same pattern. It skips the button when the mapped
			' name is blank, binds it with the parent page as its only consumer when selected, and
			' otherwise may remove its compositor. It then handles the case where the mapped name
			' differs from the default.
			Dim cancelButtonName As String = GetControlName(ComponentNameCancelButton)
			If cancelButtonName IsNot Nothing AndAlso Not cancelButtonName.Trim() = "" Then
				If PanelProps.CancelButtonSelected Then


					Dim consumers As New ArrayList(1)
					consumers.Add(ParentPageConsumers)

					' Cancel carries the redirect command and redirect URL.
					BindButton(pageButtonsGroup, "Page", "Page", "", ComponentNameCancelButton, cancelButtonName, Boolean.FalseString, ButtonRedirectCommandName, "", consumers, ButtonRedirectURL, "", "", "", False, CancelButtonText, True, LinkButtonCssClass, PanelProps.PanelTemplateObj.FilePath, False, True, Nothing, False, PanelBinderObj, Nothing, Nothing, Nothing)


				Else
					If hasCancelWasNotSelected Then
						'Panel is ShowOneRecord or NewOrEdit - these panels have a Cancel button
						' and cancel button is considered the parent, 
						'there is no need to reove compositor tag for the parent
						PanelBinderObj.RemoveCompositor(ComponentNameCancelButton)
					End If
				End If

				' A mapped name that differs from the default constant means the element under
				' that name is removed from the tree, and Cancel counts as existing for the group
				' check.
				If ComponentNameCancelButton <> cancelButtonName Then
					Dim cancelButtonTagName As String = GetButtonType(cancelButtonName, pageButtonsGroup)
					Dim renamedCancelButtonElement As XmlElement = FindElement(pageButtonsGroup, cancelButtonTagName, cancelButtonName)
					renamedCancelButtonElement.ParentNode.RemoveChild(renamedCancelButtonElement)

					cancelButtonExists = True
				End If

			End If

			'----------------------------------
			' Bind the OK Button
			'----------------------------------
			okButtonExists = False
			Dim okButtonName As String = GetControlName(ComponentNameOkButton)

			If okButtonName IsNot Nothing AndAlso Not okButtonName.Trim() = "" Then
				If PanelProps.OKButtonSelected Then

					Dim consumers As New ArrayList(1)
					consumers.Add(ParentPageConsumers)

					' OK has no command name but still redirects through ButtonRedirectURL.
					BindButton(pageButtonsGroup, "Page", "Page", "", ComponentNameOkButton, okButtonName, Boolean.FalseString, "", "", consumers, ButtonRedirectURL, "", "", "", False, OKButtonText, True, LinkButtonCssClass, PanelProps.PanelTemplateObj.FilePath, False, True, Nothing, False, PanelBinderObj, Nothing, Nothing, Nothing)


				Else
					If hasOkWasNotSelectedOtherCase Then
						PanelBinderObj.RemoveCompositor(ComponentNameOkButton)
					End If
				End If

				If ComponentNameOkButton <> okButtonName Then
					Dim okButtonTagName As String = GetButtonType(okButtonName, pageButtonsGroup)
					Dim renamedOKButtonElement As XmlElement = FindElement(Me.RootNode, okButtonTagName, okButtonName)
					renamedOKButtonElement.ParentNode.RemoveChild(renamedOKButtonElement)

					okButtonExists = True
				End If
			End If


			'----------------------------------
			' Bind the Save Button
			'----------------------------------
			saveButtonExists = False
			Dim recordSaveButtonName As String = GetControlName(ComponentNameRecordSaveButton)

			If recordSaveButtonName IsNot Nothing AndAlso Not recordSaveButtonName.Trim() = "" Then

				If PanelProps.SaveButtonSelected Then


					Dim consumers As New ArrayList(1)
					consumers.Add(ParentPageConsumers)

					' Save is the only page button bound with Boolean.TrueString in that position.
					' It carries the update command and the update-data redirect argument.
					BindButton(pageButtonsGroup, "Page", "Page", "", ComponentNameRecordSaveButton, recordSaveButtonName, Boolean.TrueString, ButtonUpdateCommandName, "", consumers, ButtonRedirectURL, ButtonRedirectArgumentUpdateData, "", "", False, SaveButtonText, True, LinkButtonCssClass, PanelProps.PanelTemplateObj.FilePath, False, True, Nothing, False, PanelBinderObj, Nothing, Nothing, Nothing)


				Else
					' hasOkWasNotSelected comes from SaveButtonSelected on Add and Edit panels, so
					' this removes the Save compositor only there.
					If hasOkWasNotSelected Then
						PanelBinderObj.RemoveCompositor(ComponentNameRecordSaveButton)
					End If

				End If

				If ComponentNameRecordSaveButton <> recordSaveButtonName Then
					Dim saveButtonTagName As String = GetButtonType(recordSaveButtonName, pageButtonsGroup)
					Dim renamedSaveButtonElement As XmlElement = FindElement(Me.RootNode, saveButtonTagName, recordSaveButtonName)
					renamedSaveButtonElement.ParentNode.RemoveChild(renamedSaveButtonElement)

					saveButtonExists = True
				End If
			End If

			'----------------------------------
			' Bind the Print Button
			'----------------------------------
			printButtonExists = False
			Dim printButtonName As String = GetControlName(ComponentNamePrintButton)
			If printButtonName IsNot Nothing AndAlso Not printButtonName.Trim() = "" Then
				If PanelProps.PrintButtonSelected Then


					Dim consumers As New ArrayList(1)
					consumers.Add(ParentPageConsumers)

					' Print uses the "Print" command with no redirect URL.
					BindButton(pageButtonsGroup, "Page", "Page", "", ComponentNamePrintButton, printButtonName, Boolean.FalseString, "Print", "", consumers, "", "", "", "", False, PrintButtonText, True, LinkButtonCssClass, PanelProps.PanelTemplateObj.FilePath, False, True, Nothing, False, PanelBinderObj, Nothing, Nothing, Nothing)


					'add Print attribute
					'Note: when the user modifies the button text property on the ASPX page, the button's text is automatically reset by the modifier code to reset the attribute --  Button-HtmlAttributes-onclick.
					If ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35 Then
						' On .NET 2.0 or 3.5 the print script is set as the OnClientClick
						' passthrough, and otherwise as an onClick HTML attribute. Returning false
						' from the click handler stops the browser's default action after
						' printing.
						PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(ComponentNamePrintButton,
																					"Button-OnClientClick",
																					"window.print();return false;")
					Else
						PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(ComponentNamePrintButton,
																					"Button-HtmlAttributes-onClick",
																					"window.print();return false;")
					End If

				Else
					' Unlike the other buttons, a deselected Print always loses its compositor,
					' whatever the panel type.
					PanelBinderObj.RemoveCompositor(ComponentNamePrintButton)
				End If

				If ComponentNamePrintButton <> printButtonName Then
					Dim printButtonTagName As String = GetButtonType(printButtonName, pageButtonsGroup)
					Dim renamedPrintButtonElement As XmlElement = FindElement(Me.RootNode, printButtonTagName, printButtonName)
					renamedPrintButtonElement.ParentNode.RemoveChild(renamedPrintButtonElement)

					printButtonExists = True
				End If
			End If

			' Now of all of the page buttons exist, then we remove the page buttons group
			If cancelButtonExists AndAlso okButtonExists AndAlso saveButtonExists Then
				' The group is removed only when Cancel, OK and Save were all renamed and removed;
				' Print's flag plays no part. If Save keeps its default name, saveButtonExists
				' stays False and the group stays.
				Dim pageButtonsGroupName As String = GetControlName(ComponentNamePageButtonsGroup)
				If pageButtonsGroupName IsNot Nothing AndAlso Not pageButtonsGroupName.Trim() = "" Then
					Dim groupBoxElement As XmlElement = FindElement(pageButtonsGroup, ComponentTypeGroup, pageButtonsGroupName)
					If groupBoxElement IsNot Nothing Then
						groupBoxElement.ParentNode.RemoveChild(groupBoxElement)
					End If
				End If
			End If
		End Sub

#End Region 'Record Template Methods
#Region "Table Template Methods"

		'---------------------------------------------------------------------
		Private Sub ExpandTableTemplate()
			' Split and Bind the Table View
			ExpandTableView()
		End Sub

		'---------------------------------------------------------------------
		Private Sub ExpandTableView()
			' Split and Bind the Button Bar
			Dim buttonBarForEachName As String = GetControlName(ComponentNameButtonBarForEach)
			' Replaces the button-bar ForEach with one instance per field.
			Dim buttonBarForEachCmp As XmlElement = FindElement(RootNode, ComponentTypeForEach, buttonBarForEachName)
			SplitButtonBarForEach(buttonBarForEachCmp, PanelProps.TablePropsList)

			' Split and bind the Field Filter Bar
			Dim fieldFilterBarName As String = GetControlName(ComponentNameFieldFilterBar)
			Dim fieldFilterBarForEachCmp As XmlElement = FindElement(RootNode, ComponentTypeForEach, fieldFilterBarName)
			' The field filter bar ForEach is looked up by the mapped field-filter-bar name
			' itself.
			SplitFieldFilterBarForEach(fieldFilterBarForEachCmp, PanelProps.TablePropsList)

			' Split and Bind the Category Filter
			Dim categoryFilterName As String = GetControlName(ComponentNameCategoryGroup)
			SplitCategoryFilter(RootNode, categoryFilterName, PanelProps.TablePropsList)

			Dim searchGridName As String = GetControlName(TableComponentName)
			Dim searchButtonName As String = GetControlName("SearchButton")

			' Split and Bind the Search Filter
			Dim searchFilterName As String = GetControlName(ComponentNameSearchGroup)
			' The search filter also receives the grid's control name and the mapped
			' "SearchButton" name, so the filter is linked to the table and its button.
			SplitSearchFilter(RootNode, searchFilterName, searchGridName, searchButtonName, PanelProps.TablePropsList)

			' Split and Bind the table view
			Dim tableRootForEach As XmlElement = GetTableComponent()
			' Header, toggle-all, row and total processing all need the table component. Without
			' it only the bars and filters above are expanded.
			If tableRootForEach IsNot Nothing Then
				' table header split & bind
				Dim tableHeaderForEachName As String = GetControlName(ComponentNameTableHeaderForEach)
				Dim tableHeaderForEachCmp As XmlElement = FindElement(tableRootForEach, ComponentTypeForEach, tableHeaderForEachName)
				SplitTableHeaderForEach(tableHeaderForEachCmp, PanelProps.TablePropsList)

				'Remove the ToggleAll Button, if not referenced, to avoid CDF error.
				If Not PanelProps.TablePropsList.TableDef.HasPrimayKey Then
					' A table definition without a primary key loses its toggle-all selection
					' button, which is searched for only inside the table component.
					Dim toggleAllItemName As String = GetControlName(ComponentNameToggleAll)
					If toggleAllItemName IsNot Nothing AndAlso Not toggleAllItemName.Trim() = "" Then
						Dim toggleAllItemElement As XmlElement = FindElement(tableRootForEach, ComponentNameSelectionButton, toggleAllItemName)
						If toggleAllItemElement IsNot Nothing Then
							toggleAllItemElement.ParentNode.RemoveChild(toggleAllItemElement)
						End If
					End If
				End If

				' Split and Bind the record row
				Dim recordRowName As String = GetControlName("RecordRow")
				' The record row is an item template mapped from "RecordRow". Its fields are split
				' first, and then the row's image and selection buttons are pruned according to
				' the panel flags.
				Dim recordRowCmp As XmlElement = FindElement(tableRootForEach, ComponentTypeItemTemplate, recordRowName)
				If (recordRowCmp IsNot Nothing) Then
					Dim itemTemplateForEachName As String = GetControlName(ComponentNameItemTemplateForEach)
					Dim itemTemplateForEach As XmlElement = FindElement(recordRowCmp, ComponentTypeForEach, itemTemplateForEachName)
					SplitTableFieldsForEach(itemTemplateForEach, PanelProps.TablePropsList)

					Dim recordRowViewButtonName As String = GetControlName(ComponentNameRecordRowViewButton)
					Dim recordRowViewCmp As XmlElement = FindElement(recordRowCmp, "ImageButton", recordRowViewButtonName)

					Dim recordRowEditButtonName As String = GetControlName(ComponentNameRecordRowEditButton)
					Dim recordRowEditCmp As XmlElement = FindElement(recordRowCmp, "ImageButton", recordRowEditButtonName)

					Dim recordRowDeleteButtonName As String = GetControlName(ComponentNameRecordRowDeleteButton)
					Dim recordRowDeleteCmp As XmlElement = FindElement(recordRowCmp, "ImageButton", recordRowDeleteButtonName)

					Dim recordRowSelectionName As String = GetControlName(ComponentNameRecordRowSelection)
					Dim recordRowSelectionCmp As XmlElement = FindElement(recordRowCmp, ComponentNameSelectionButton, recordRowSelectionName)

					' Each row button is removed only when its element was found and the matching
					' panel flag is off.
					If Not PanelProps.ViewImageButtonSelected AndAlso recordRowViewCmp IsNot Nothing Then
						recordRowViewCmp.ParentNode.RemoveChild(recordRowViewCmp)
					End If
					If Not PanelProps.EditImageButtonSelected AndAlso recordRowEditCmp IsNot Nothing Then
						recordRowEditCmp.ParentNode.RemoveChild(recordRowEditCmp)
					End If
					If Not PanelProps.EditImageButtonSelected AndAlso recordRowDeleteCmp IsNot Nothing Then
						recordRowDeleteCmp.ParentNode.RemoveChild(recordRowDeleteCmp)
					End If
					If Not PanelProps.SelectionButtonSelected AndAlso recordRowSelectionCmp IsNot Nothing Then
						recordRowSelectionCmp.ParentNode.RemoveChild(recordRowSelectionCmp)
					End If

					' Split and Bind the pagetotal group
					SplitPageTotalForEach(tableRootForEach, PanelProps.TablePropsList)
					' Split and Bind the grand total group
					SplitGrandTotalForEach(tableRootForEach, PanelProps.TablePropsList)
				End If
			End If
		End Sub

#End Region

		''' <summary>
		''' The root is renamed on its own and its return value is ignored, so the children are
		''' still walked even when the root's name is in ignoreComponents.
		''' </summary>
		Private Sub GiveAllTagsUniqueNames(ignoreComponents As Hashtable)
			'Rename the root tag FakeRoot tag, if parent requires that template
			RenameTag(RootNode, ignoreComponents)
			GiveTagUniqueName(RootNode.FirstChild, ignoreComponents)
		End Sub

		''' <summary>
		''' Walks the tree depth-first. It descends through FirstChild and then moves through
		''' NextSibling, so every sibling also adds one level of recursion.
		''' </summary>
		Private Sub GiveTagUniqueName(node As XmlNode, ignoreComponents As Hashtable)
			If node IsNot Nothing Then

				If node.Name Is Nothing Then Return
				' A node with a blank name ends the walk here, and its later siblings are not
				' visited either, because the NextSibling call below is never reached.
				If node.Name.Trim = "" Then Return
				Dim giveTagUniqueNameToChildren As Boolean = RenameTag(node, ignoreComponents)

				If giveTagUniqueNameToChildren Then
					'when asking for the firstChild, node could be the GEN:Template node
					GiveTagUniqueName(node.FirstChild, ignoreComponents)
				End If
				'process next sibling
				GiveTagUniqueName(node.NextSibling, ignoreComponents)
			End If 'node<>nothing
		End Sub

		''' <summary>
		''' Returns False only for an element whose GEN:Name is in ignoreComponents, which keeps
		''' that element and its subtree unrenamed. It returns True for non-elements, GEN:Template
		''' nodes and elements without a usable name.
		''' </summary>
		Private Function RenameTag(node As XmlNode, ignoreComponents As Hashtable) As Boolean
			Dim userDefineName As String
			If TypeOf node Is XmlElement AndAlso Not utils.StringUtils.InvariantUCase(node.Name).Equals(utils.StringUtils.InvariantUCase("GEN:Template")) Then

				Dim element As XmlElement = CType(node, XmlElement)
				Dim nameAttribute As XmlAttribute = element.Attributes("GEN:" & utils.StringUtils.InvariantUCase("Name"))
				If nameAttribute IsNot Nothing AndAlso nameAttribute.InnerText IsNot Nothing AndAlso Not nameAttribute.InnerText.Trim = "" Then
					' This literal value is replaced with ComponentNameTable before the name is
					' prefixed and made unique.
					If nameAttribute.InnerText.Equals("]]") Then
						nameAttribute.InnerText = ComponentNameTable
					End If
					userDefineName = nameAttribute.InnerText
					If ignoreComponents IsNot Nothing AndAlso ignoreComponents.Contains(userDefineName) Then
						'do not rename the tag, and do not go down to the child level
						Return False
					Else
						'suffix table name to the component name if
						' 1. not BC/EOT (don't need the table prefix in the css.name)
						' 2. don't suffix the name if it is OK, Cancel and Save button
						If Not userDefineName = ComponentNameOkButton AndAlso
						   Not userDefineName = ComponentNameCancelButton AndAlso
						   Not userDefineName = ComponentNameRecordSaveButton AndAlso
						   Not userDefineName = ComponentNamePageButtonsGroup AndAlso
						   Not userDefineName = ComponentNamePrintButton AndAlso
						   PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.TableDef IsNot Nothing Then
							' Prefixes the table name unless the component is OK, Cancel, Save,
							' Print or the page button group. With TableName "Record",
							' "FieldValue" becomes "RecordFieldValue", while the OK button keeps
							' its default name.
							userDefineName = PanelProps.TablePropsList.TableDef.TableName & userDefineName
						End If

						Dim tablename As String = userDefineName
						If PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.TableDef IsNot Nothing Then
							tablename = PanelProps.TablePropsList.TableDef.TableName
						End If

						' Passes the table name, the unprefixed attribute value and the prefixed
						' name, and writes the generated unique name back into the attribute.
						nameAttribute.InnerText = GenerateUniqueControlName(tablename, nameAttribute.InnerText, userDefineName)

					End If
				End If
			End If
			Return True
		End Function

		''' <summary>
		''' Resets the record and table names to their defaults on every call. A root that is
		''' GEN:Record or GEN:Table with a non-blank GEN:Name overrides the matching one, and an ISD
		''' root element keeps both defaults.
		''' </summary>
		Private Sub SetupDefaultTagNames()
			If RootNode Is Nothing Then Return
			RecordComponentName = ComponentNameRecord                    ' Record default name
			TableComponentName = ComponentNameTable                      ' Table default name
			If RootNode.Name IsNot Nothing Then
				If RootNode.Name.Trim = "" Then Return
				If utils.StringUtils.InvariantUCase(RootNode.Name).Equals(utils.StringUtils.InvariantUCase("root:isdrootelement")) Then
					Return
				End If
				If TypeOf RootNode Is XmlElement Then
					Dim rootElement As XmlElement
					If utils.StringUtils.InvariantUCase(RootNode.Name).Equals(utils.StringUtils.InvariantUCase("GEN:Record")) Then
						rootElement = CType(RootNode, XmlElement)
						Dim nameAttrib As XmlAttribute = rootElement.Attributes("GEN:" & utils.StringUtils.InvariantUCase("Name"))
						If nameAttrib IsNot Nothing AndAlso nameAttrib.InnerText IsNot Nothing AndAlso Not nameAttrib.InnerText.Trim = "" Then
							RecordComponentName = nameAttrib.InnerText
						End If
					End If
					If utils.StringUtils.InvariantUCase(RootNode.Name).Equals(utils.StringUtils.InvariantUCase("GEN:Table")) Then
						rootElement = CType(RootNode, XmlElement)
						Dim nameAttrib As XmlAttribute = rootElement.Attributes("GEN:" & utils.StringUtils.InvariantUCase("Name"))
						If nameAttrib IsNot Nothing AndAlso nameAttrib.InnerText IsNot Nothing AndAlso Not nameAttrib.InnerText.Trim = "" Then
							TableComponentName = nameAttrib.InnerText
						End If
					End If
				End If
			End If

		End Sub

#End Region				 ' Methods
#Region "Split ForEach"
		''' <summary>
		''' Replaces a ForEach element with the instance nodes the parser builds from namesMap. With
		''' instances A, B, C, C goes before the ForEach, then B before C, then A before B, giving
		''' A, B, C. The ForEach is always removed, even when namesMap is Nothing or empty and
		''' nothing is inserted.
		''' </summary>
		Friend Shared Sub SplitForEach(forEachNode As XmlElement, namesMap As Hashtable, Optional groupNamesList As ArrayList = Nothing)
			If forEachNode IsNot Nothing Then
				If namesMap IsNot Nothing AndAlso namesMap.Count > 0 Then
					Dim nextNode As XmlNode
					'CDF Support for instance => List of nodes
					Dim instancesList As ArrayList = ImlParser.LanrodexAppUtil.SplitForEach(forEachNode, namesMap, groupNamesList)

					Dim position As Integer

					'Take each xmlNode element and insert it into the place before?? the ForEach node
					Dim sibling As XmlNode = forEachNode

					' Move instances, so the ordering will be preserved.
					For position = 0 To instancesList.Count - 1
						nextNode = CType(instancesList(instancesList.Count - 1 - position), XmlNode)

						forEachNode.ParentNode.InsertBefore(nextNode, sibling)
						sibling = nextNode
					Next position

				End If
				'Remove that ForEach node
				forEachNode.ParentNode.RemoveChild(forEachNode)
			End If
		End Sub

		'---------------------------------------------------------------------
		'---------------------------------------------------------------------
		Private Sub SplitRecordFieldsForEach(recordForEachNode As XmlElement, tablePropsList As TablePropertiesList)
			' Record fields are split into value-label instances with the field-label suffix and
			' "FieldValue".
			SplitFieldsForEach(recordForEachNode, ComponentNameRecordFieldValueLabel, ComponentNameFieldLabelSuffix, "FieldValue", "", tablePropsList)
		End Sub


		'---------------------------------------------------------------------
		Private Sub SplitTableHeaderForEach(forEachHeaderRow As XmlElement, tablePropsList As TablePropertiesList)
			' Table header cells are split into field labels only, with no value component name.
			SplitFieldsForEach(forEachHeaderRow, ComponentNameFieldLabel, ComponentNameFieldLabelSuffix, "", "", tablePropsList)
		End Sub

		'---------------------------------------------------------------------
		Private Sub SplitTableFieldsForEach(forEachNode As XmlElement, tablePropsList As TablePropertiesList)
			' Table row cells are split into aligned field values with the align suffix.
			SplitFieldsForEach(forEachNode, ComponentNameAlignTableFieldValue, ComponentNameAlignSuffix, ComponentNameTableFieldValue, "", tablePropsList)
		End Sub

#End Region

	End Class
End Namespace
