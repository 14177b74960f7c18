Imports System.Text

Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
	Partial Class PanelBuilder


#Region " Constants "

#End Region

#Region " Instantiate Panel "

		''' <summary>
		''' Instantiates a PanelProperties object from the file system, 
		''' filling in values for all controls on the panel and the
		''' panel itself.
		''' </summary>
		''' <param name="recInfo">The record for which you want to
		''' instantiate a panel.</param>
		''' <returns>A <see cref="PanelProperties" /> object populated 
		''' with controls and the panel itself, according to the values
		''' in the file system.</returns>
		Friend Shared Function InstantiatePanelProps(ByVal recInfo As RecordInfo, ByVal schemaMgr As SchemaManagement.SchemaManager) _
				As PanelProperties

			If recInfo Is Nothing Then
				Throw New ArgumentNullException("recInfo")
			End If
			' TableDefinition may be Nothing only when there is a parent record to take the table
			' from.
			If recInfo.TableDefinition Is Nothing AndAlso _
					recInfo.ParentRecord Is Nothing Then
				Throw New ArgumentNullException("recInfo.TableDefinition")
			End If
			If schemaMgr Is Nothing Then
				Throw New ArgumentNullException("schemaMgr")
			End If

			Dim panelPageProps As New PanelProperties(recInfo.ParentPage.MasterDictionary)
			panelPageProps.IsFirstPanel = recInfo.IsFirstPanelOnPage

			'set path based on wether this existed when last analyzed
			'if it existed, then the action is a reference and not a creation so theme doesn't matter.
			If Not (recInfo Is Nothing) AndAlso IO.File.Exists(recInfo.PanelPath) Then
				Dim template As PanelTemplate = PanelTemplateManager.GetTemplateByFullPath( _
					recInfo.PanelPath)
				panelPageProps.PanelTemplateObj.FilePath = template.FilePath
				panelPageProps.PanelTemplateObj.PanelType = template.PanelType
				panelPageProps.PanelTemplateObj.Theme = template.Theme
				panelPageProps.PanelTemplateObj.Printable = template.Printable

				'Need to fix template name for "Multiple Templates" type of panel
				If panelPageProps.PanelTemplateObj.PanelType = "Multiple Templates" Then
					If (Not recInfo.TemplateName Is Nothing) AndAlso recInfo.TemplateName.Trim() <> "" Then
						For Each templateTagInfoObject As TemplateTagInfo In template.TemplateTags
							' The tag name is matched case-insensitively. If several tags match,
							' the last one sets the type.
							If StringUtils.InvariantUCase(templateTagInfoObject.Name).Equals(StringUtils.InvariantUCase(recInfo.TemplateName)) Then
								panelPageProps.PanelTemplateObj.PanelType = templateTagInfoObject.Type
							End If
						Next
					End If
				End If
			Else 'otherwise set to 'create' based on defaults
				panelPageProps.PanelTemplateObj.FilePath = recInfo.PanelPath
				panelPageProps.PanelTemplateObj.PanelType = recInfo.PanelType
				panelPageProps.PanelTemplateObj.Theme = _
					AppInfoSettings.Current.GetOptionString( _
					"Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
			End If

			panelPageProps.SecondarySortOrder = recInfo.SecondarySortOrder
			panelPageProps.DefaultSortOrder = recInfo.DefaultSortOrder
			panelPageProps.QueryDef = recInfo.QueryDef
			If Not (recInfo.DataSource Is Nothing) AndAlso _
						recInfo.DataSource.Trim() <> "" Then
				panelPageProps.DataSource = recInfo.DataSource
			End If
			If Not (recInfo.DataSourceArg Is Nothing) AndAlso _
					recInfo.DataSourceArg.Trim() <> "" Then
				panelPageProps.DataSourceArg = recInfo.DataSourceArg
			End If

			Dim childTable As ChildTableInfo
			Dim xmlTableDef As SchemaManagement.XmlTableDefinition

			' A child panel of a record panel that has no stored path or type is built from the
			' parent alone. It returns early, so the button handling and stored field settings
			' further down never apply to it.
			If ((Not recInfo.ParentRecord Is Nothing) AndAlso (Not recInfo.ParentRecord.IsTablePanel)) AndAlso _
				((recInfo.PanelPath Is Nothing) OrElse _
					(recInfo.PanelPath.Trim = "") OrElse _
					(recInfo.PanelType Is Nothing OrElse _
					recInfo.PanelType.Trim() = "")) Then

				panelPageProps.SaveButtonSelected = True

				' The default is an editable grid with Save. A "Show One Record" parent gets a
				' read-only grid with no Save, and an "Add One Record" parent keeps the editable
				' type but drops Save and Edit.
				panelPageProps.PanelTemplateObj.PanelType = "Edit Multiple Records"
				If recInfo.ParentRecord.PanelType = "Show One Record" Then
					panelPageProps.SaveButtonSelected = False
					panelPageProps.PanelTemplateObj.PanelType = "Show Multiple Records"
				ElseIf recInfo.ParentRecord.PanelType = "Add One Record" Then
					panelPageProps.SaveButtonSelected = False
					panelPageProps.EditButtonSelected = False
				End If

				If IO.File.Exists(recInfo.ParentRecord.PanelPath) Then

					'get the parent template to know whether or not it was a printable panel
					Dim parentTemplate As PanelTemplate = PanelTemplateManager.GetTemplateByFullPath(recInfo.ParentRecord.PanelPath)

					'keep printable panels printable
					panelPageProps.PanelTemplateObj.Printable = parentTemplate.Printable

				End If

				'Figure out intelligently what template should be used.
				FindAppropriateTemplate(panelPageProps)


				childTable = recInfo.ParentRecord.GetChildTable(recInfo.ForeignKeyName)

				If Not childTable Is Nothing Then
					xmlTableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(childTable.TableAlias)
				Else
					xmlTableDef = recInfo.TableDefinition
				End If

				' Get the default table props that are pleasing to the markup generation routines and 
				' call the results 'markup table props'.  
				Dim childMarkupTableProps As TablePropertiesList = _
					AppWizardUtils.GetDefaultTableProps(xmlTableDef, _
						panelPageProps.PanelTemplateObj, _
						xmlTableDef.GetForeignKey(recInfo.ForeignKeyName), _
						True, _
						AppWizardUtils.IsRightToLeftTheme(panelPageProps.PanelTemplateObj.Theme), _
						schemaMgr, Nothing)
				panelPageProps.TablePropsList = childMarkupTableProps

				panelPageProps.ParentName = recInfo.ParentRecord.Name

				Return panelPageProps

			End If

			'Orphan Record

			Dim tableDef As SchemaManagement.XmlTableDefinition = _
				recInfo.TableDefinition
			' The foreign key is only set when the record names one. Without it the default props
			' are built for a standalone table.
			Dim foreignKeyToUse As SchemaManagement.ForeignKey = Nothing
			If Not (recInfo.ForeignKeyName Is Nothing) AndAlso recInfo.ForeignKeyName.Trim <> "" Then

				tableDef = recInfo.TableDefinition
				If Not recInfo.TableAlias Is Nothing AndAlso recInfo.TableAlias.Trim() <> "" Then

					' A table alias swaps in the currently linked definition before the foreign
					' key is looked up on it.
					tableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(recInfo.TableAlias)
				End If
				foreignKeyToUse = tableDef.GetForeignKey(recInfo.ForeignKeyName)

				If ((panelPageProps.PanelTemplateObj.FilePath Is Nothing) OrElse _
					(panelPageProps.PanelTemplateObj.FilePath.Trim() = "") OrElse _
						(panelPageProps.PanelTemplateObj.PanelType Is Nothing OrElse _
						panelPageProps.PanelTemplateObj.PanelType.Trim() = "")) Then

					FindAppropriateTemplate(panelPageProps)
				End If

				panelPageProps.ParentName = recInfo.ParentRecord.Name
			End If

			Dim noFieldValues As Boolean = False
			' A record with no field value at index 0 counts as holding no field settings. The
			' default table props are then kept as they are, and the stored-settings pass below is
			' skipped.
			If recInfo.GetFieldValue(0) Is Nothing Then
				noFieldValues = True
			End If

			' Get the default table props that are pleasing to the markup generation routines and 
			' call the result 'markup table props'.  
			Dim markupTableProps As TablePropertiesList = _
				AppWizardUtils.GetDefaultTableProps(tableDef, _
					panelPageProps.PanelTemplateObj, _
					foreignKeyToUse, _
					noFieldValues, _
					AppWizardUtils.IsRightToLeftTheme(panelPageProps.PanelTemplateObj.Theme), _
					schemaMgr, Nothing)
			panelPageProps.TablePropsList = markupTableProps

			' updating tablesPropList based on the info stored with the record
			If Not noFieldValues Then

				' Keys are the stored field index padded to six digits, so the list's string order
				' matches numeric order. For example, index 7 becomes "000007" and sorts before
				' index 12, "000012".
				Dim sortedMarkupTableProps As New SortedList(25)
				' Configured columns with no stored value index get keys from 888889 upward. They
				' sort after every indexed column, in the order they were met.
				Dim unconfiguredCounter As Long = 888888

				For Each tableProp As TableProperties In markupTableProps

					Dim configurationIndex As Long = -1

					Dim aFieldDef As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(tableProp.FieldName)

					' The lookups below use the column's own table name, so a column that comes
					' from another table is matched under that table.
					Dim tableName As String = aFieldDef.TableDef.TableName

					' is the panel storing this column?
					Dim fieldConfigured As Boolean = False

					' Every flag is cleared first, so only what the record stores turns a flag on.
					' A column with no stored setting at all is dropped from the list below.
					tableProp.ShowField = False
					Dim fieldValue As FieldValueInfo = recInfo.GetFieldValue(tableName, aFieldDef.UniqueName)
					If Not fieldValue Is Nothing AndAlso fieldValue.IsShown Then
						tableProp.ShowField = True
						fieldConfigured = True
						configurationIndex = fieldValue.Index
					End If

					tableProp.ShowLabel = False
					tableProp.Sortable = False
					Dim fieldLabel As FieldLabelInfo = recInfo.GetFieldLabel(tableName, aFieldDef.UniqueName)
					If Not fieldLabel Is Nothing AndAlso fieldLabel.IsShown Then
						tableProp.ShowLabel = True
						' Sorting on a column follows whether its label is stored as a hyperlink.
						tableProp.Sortable = fieldLabel.Hyperlink
						fieldConfigured = True
					End If

					tableProp.Filter = False
					Dim fieldFilter As FilterInfo = recInfo.GetFilter(tableName, aFieldDef.UniqueName, FilterInfo.FilterFormatType.AboveTable)
					If Not fieldFilter Is Nothing AndAlso fieldFilter.IsShown Then
						tableProp.Filter = True
						fieldConfigured = True
					End If

					tableProp.Searchable = False
					Dim fieldSearch As SearchInfo = recInfo.GetSearch(tableName, aFieldDef.UniqueName)
					If Not fieldSearch Is Nothing AndAlso fieldSearch.IsShown Then
						tableProp.Searchable = True
						fieldConfigured = True
					End If

					tableProp.PageTotal = False
					Dim fieldPageTotal = recInfo.GetPageTotal(tableName, aFieldDef.UniqueName)
					If Not fieldPageTotal Is Nothing AndAlso fieldPageTotal.IsShown Then
						tableProp.PageTotal = True
						fieldConfigured = True
					End If

					tableProp.GrandTotal = False
					Dim fieldGrandTotal = recInfo.GetGrandTotal(tableName, aFieldDef.UniqueName)
					If Not fieldGrandTotal Is Nothing AndAlso fieldGrandTotal.IsShown Then
						tableProp.GrandTotal = True
						fieldConfigured = True
					End If

					If fieldConfigured Then
						' put this into the index
						If configurationIndex >= 0 Then
							Dim key As String = configurationIndex.ToString()
							key = key.PadLeft(6, "0"c)
							' When two columns share a stored index, the first one kept wins and
							' the later one is dropped.
							If Not sortedMarkupTableProps.Contains(key) Then
								sortedMarkupTableProps.Add(key, tableProp)
							End If
						Else
							unconfiguredCounter = unconfiguredCounter + 1
							If Not sortedMarkupTableProps.Contains(unconfiguredCounter.ToString()) Then
								sortedMarkupTableProps.Add(unconfiguredCounter.ToString(), tableProp)
							End If
						End If
					End If
				Next

				' Clearing existing collection
				markupTableProps.Clear()

				For Each tp As TableProperties In sortedMarkupTableProps.Values
					markupTableProps.Add(tp)
				Next

			End If

			'Dont' show the table columns that are part of a 1:m
			If (panelPageProps.PanelTemplateObj.IsRecordPanel) Then

				Dim oneToMany As String = "Edit Multiple Records"
				If (panelPageProps.PanelTemplateObj.PanelType = "Show One Record") Then
					oneToMany = "Show Multiple Records"
				End If

				Dim childTableNumber As Integer = 0
				' Child tables are read by index until the first missing one. A gap in the
				' numbering ends the loop early.
				Do
					childTable = recInfo.GetChildTable(childTableNumber)
					If childTable Is Nothing Then
						Exit Do
					End If
					childTableNumber = childTableNumber + 1
					Dim xmlChildTableDef As SchemaManagement.XmlTableDefinition = _
						schemaMgr.GetCurrentlyLinkedTableDefinition( _
							tableDef.Connection.DatabaseServer, _
							tableDef.Connection.DatabaseName, _
							childTable.TableAlias)


					' Every child table must be linked in the same database as the main table, or
					' the whole panel build fails.
					If xmlChildTableDef Is Nothing Then
						Throw New Exception("The child table " & childTable.TableAlias & " is not linked.")
					End If

					' Get the default table props that are pleasing to the markup generation routines and 
					' call the result 'markup table props'.  
					markupTableProps = _
						AppWizardUtils.GetDefaultTableProps(xmlChildTableDef, _
							panelPageProps.PanelTemplateObj, _
							xmlChildTableDef.GetForeignKey(childTable.Name), _
							True, _
							AppWizardUtils.IsRightToLeftTheme(panelPageProps.PanelTemplateObj.Theme), _
							schemaMgr, _
							Nothing)
					' Child tables found here are always marked selected.
					markupTableProps.Selected = True
					panelPageProps.OneToManyTablePropertiesLists.Add( _
						markupTableProps)

				Loop

			End If

#Region " Handle buttons "

			' Each button defaults to off and is turned on only when the record holds an entry for
			' it that is shown.
			panelPageProps.AddButtonSelected = False
			Dim addButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.AddButton)
			If Not addButtonInfo Is Nothing Then
				panelPageProps.AddButtonSelected = addButtonInfo.IsShown
			End If

			panelPageProps.CancelButtonSelected = False
			Dim cancelButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.CancelButton)
			If Not cancelButtonInfo Is Nothing Then
				panelPageProps.CancelButtonSelected = cancelButtonInfo.IsShown
			End If

			panelPageProps.DeleteButtonSelected = False
			Dim deleteButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.DeleteButton)
			If Not deleteButtonInfo Is Nothing Then
				panelPageProps.DeleteButtonSelected = deleteButtonInfo.IsShown
			End If

			panelPageProps.EditButtonSelected = False
			Dim editButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.EditButton)
			If Not editButtonInfo Is Nothing Then
				panelPageProps.EditButtonSelected = editButtonInfo.IsShown
			End If

			panelPageProps.ExportButtonSelected = False
			Dim exportButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.ExportButton)
			If Not exportButtonInfo Is Nothing Then
				panelPageProps.ExportButtonSelected = exportButtonInfo.IsShown
			End If

			panelPageProps.NewButtonSelected = False
			Dim newButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.NewButton)
			If Not newButtonInfo Is Nothing Then
				panelPageProps.NewButtonSelected = newButtonInfo.IsShown
			End If

			panelPageProps.OKButtonSelected = False
			Dim okButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.OKButton)
			If Not okButtonInfo Is Nothing Then
				panelPageProps.OKButtonSelected = okButtonInfo.IsShown
			End If

			panelPageProps.SaveButtonSelected = False
			Dim saveButtonInfo As ButtonInfo = recInfo.GetButton( _
				PanelTemplate.ButtonActionTypes.SaveButton)
			If Not saveButtonInfo Is Nothing Then
				panelPageProps.SaveButtonSelected = saveButtonInfo.IsShown
			End If

#End Region

			Return panelPageProps
		End Function


#End Region

		''' <summary>
		''' Merges panels, meaning it inserts the panelHtml into the
		''' pageHtml.  This supports putting multiple panels on one page.
		''' </summary>
		''' <param name="pageHtml">The Html of an asp.net page.</param>
		''' <param name="panelHtml">Html of an asp.net panel.</param>
		''' <returns>The merged pageHtml and panelHtml.</returns>
		Friend Shared Function MergePanels(ByVal pageHtml As String, _
		ByVal panelHtml As String) As String

			Dim mergedHtml As New StringBuilder(5000)

			'put in the pageHtml first
			If Not pageHtml Is Nothing Then
				' A Nothing page gives the panel alone, preceded by a line break. A blank panel
				' gives back the page unchanged.
				mergedHtml.Append(pageHtml)
			End If

			'now merge in the panelHtml
			If Not (panelHtml Is Nothing) AndAlso _
			panelHtml.Trim <> "" Then

				' The insert block is found in an upper-cased copy, and the positions are then
				' used on mergedHtml. This relies on upper-casing keeping the string the same
				' length.
				Dim upperMerged As String = StringUtils.InvariantUCase(mergedHtml.ToString())

				'if the insert block exists, remove it.
				Dim ibStart As Integer
				ibStart = upperMerged.IndexOf(StringUtils.InvariantUCase("<gen:insert"), System.StringComparison.InvariantCulture)
				If ibStart >= 0 Then
					Dim ibEnd As Integer
					' The closing tag is searched for only after the opening tag. Only the first
					' gen:insert block on the page is handled.
					ibEnd = upperMerged.IndexOf(StringUtils.InvariantUCase("</gen:insert>"), ibStart, System.StringComparison.InvariantCulture)
					If ibEnd >= 0 Then 'then this is a gen:insert block
						' The removal runs through the end of the closing tag. If there is no
						' closing tag, nothing is removed, but the panel is still inserted in
						' front of the opening tag.
						mergedHtml.Remove(ibStart, ibEnd + "</GEN:INSERT>".Length - ibStart)
					End If
				End If

				'if the insert block was there, insert panelHtml into the pageHtml
				If ibStart >= 0 Then
					' Both inserts go at the same position, so the line break ends up after
					' panelHtml.
					mergedHtml.Insert(ibStart, vbCrLf)
					mergedHtml.Insert(ibStart, panelHtml)
				Else 'ibStart < 0
					' With no insert block, the panel goes at the end of the page, after a line
					' break.
					mergedHtml.Append(vbCrLf)
					mergedHtml.Append(panelHtml)
				End If

			End If

			Return mergedHtml.ToString()

		End Function

		''' <summary>
		''' The first standard template whose type and printable flag both match sets FilePath. The
		''' theme's templates are tried only if FilePath is still empty. With no match anywhere,
		''' FilePath keeps whatever it held before.
		''' </summary>
		Private Shared Sub FindAppropriateTemplate(ByVal templateToFix As PanelProperties)
			'Figure out intelligently what template should be used.
			Dim template As PanelTemplate
			For Each template In PanelTemplateManager.GetStandardRecordAndTableTemplates()
				If template.PanelType = templateToFix.PanelTemplateObj.PanelType _
				AndAlso template.Printable = templateToFix.PanelTemplateObj.Printable Then

					templateToFix.PanelTemplateObj.FilePath = template.FilePath
					Exit For
				End If
			Next template

			If templateToFix.PanelTemplateObj.FilePath Is Nothing OrElse _
					templateToFix.PanelTemplateObj.FilePath.Trim() = "" Then

				For Each template In _
					PanelTemplateManager.GetTemplatesByTheme(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large))
					If template.PanelType = templateToFix.PanelTemplateObj.PanelType _
					AndAlso template.Printable = templateToFix.PanelTemplateObj.Printable Then

						templateToFix.PanelTemplateObj.FilePath = template.FilePath
						Exit For
					End If
				Next template
			End If
		End Sub

#Region " Get IDs of controls to which to write "

		' These IDs are not like the ones in the designer.Designer.vb file,
		' mainly because here they don't change with different versions.

		'comp-001: Controls written to by default: IsFile, IsForm, HasQueryString
		'comp-002: Controls written to by default: IsVirtual, DataSort, ImageDimensionsCallout
		'comp-003: Controls written to by default: PDFPrintFormat

		Friend Shared Function GetFieldLabelName(ByVal fieldName As String) As String
			'comp-005
			Return GetFinalName(fieldName, ComponentNameFieldLabelSuffix)
		End Function

		''' <summary>
		''' Field value controls take the bare converted field name with no suffix.
		''' </summary>
		Friend Shared Function GetFieldValueName(ByVal fieldName As String) As String
			'comp-004
			Return GetFinalName(fieldName, "")
		End Function

		Friend Shared Function GetPageTotalName(ByVal fieldName As String) As String
			'comp-004
			Return GetFinalName(fieldName, "PageTotal")
		End Function

		Friend Shared Function GetGrandTotalName(ByVal fieldName As String) As String
			'comp-004
			Return GetFinalName(fieldName, "GrandTotal")
		End Function

		Friend Shared Function GetFieldFilterName(ByVal fieldName As String) As String

			Return GetFinalName(fieldName, ComponentNameFilterSuffix)
		End Function

		Friend Shared Function GetSearchName(ByVal tableName As String) As String
			Return GetFinalName(tableName, ComponentNamePanelSearchArea)
		End Function

		Friend Shared Function GetPageTotalHeaderName(ByVal tableName As String) As String
			'comp-009
			Return GetFinalName(tableName, "PageTotalLabel")
		End Function

		Friend Shared Function GetGrandTotalHeaderName(ByVal tableName As String) As String
			'comp-009
			Return GetFinalName(tableName, "GrandTotalLabel")
		End Function

		Friend Shared Function GetPageTotalGroupName(ByVal tableName As String) As String
			'comp-010
			Return GetFinalName(tableName, "PageTotal")
		End Function

		Friend Shared Function GetGrandTotalGroupName(ByVal tableName As String) As String
			'comp-010
			Return GetFinalName(tableName, "GrandTotal")
		End Function

		Friend Shared Function GetTableName(ByVal tableName As String) As String
			'comp-008
			Return GetFinalName(tableName, ComponentNameTable)
		End Function

		''' <summary>
		''' Builds a control name as objectName followed by the suffix, converted to a VB name and
		''' mapped past reserved words. For example, "Order" with "Label" starts as "OrderLabel".
		''' </summary>
		Private Shared Function GetFinalName(ByVal objectName As String, ByVal suffixNames As String) _
			As String

			Dim result As String
			result = objectName & suffixNames

			result = BaseClasses.Data.BaseColumn.GetVbName(result)

			result = ReservedWords.Instance.GetFinalName(result)
			' If the mapped name is still reserved, the character "0" is appended.
			If ReservedWords.Instance.IsReserved(result) Then
				result = result & 0
			End If

			Return result
		End Function

#End Region

	End Class
End Namespace
