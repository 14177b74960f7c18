' Translates page-designer edits of one record or table panel into calls on a PanelBinder built
' from a component definition, so that fields, labels, filters, searches, buttons and totals show
' up as named compositors. Each Add method resolves the item's field against the table definition
' held by RecInfo and passes the resolved column plus RecInfo's name to the matching Bind call.
' Each Delete method removes the compositor by name. Filter changes also rebuild the shared filter
' buttons from the current set of live text-box filters. RecInfo must be set before any member
' that reads it is called.
Namespace DesignerUI.PageBuilder

	''' <summary>
	''' Holds one PanelBinder per definition and routes every bind, remove and rename call through
	''' it; RecInfo is the panel whose table definition, name and panel type drive the field
	''' lookups.
	''' </summary>
	Friend Class CBFEditor
		''' <summary>
		''' Created once in the constructor from the component definition and never replaced, so
		''' every compositor this editor adds, removes or renames lives in that one definition.
		''' </summary>
		Private WithEvents PanelBinderObj As Designer.PanelBinder
		''' <summary>
		''' Supplies the table definition used to resolve field names, the record name passed as the
		''' owning control, and the panel type that decides editability and button behaviour.
		''' </summary>
		Private WithEvents RecInfo As RecordInfo
		''' <summary>
		''' The definition is checked before the binder is built, so a missing definition fails here
		''' rather than on the first bind call.
		''' </summary>
		Friend Sub New(ByVal definition As Designer.Cdf.ComponentDefinition, ByVal recordInfo As RecordInfo)
			If definition Is Nothing Then
				Throw New ArgumentNullException("The component definition cannot be nothing.")
			End If

			PanelBinderObj = New Designer.PanelBinder(definition)
			Me.RecInfo = recordInfo
		End Sub

		''' <summary>
		''' RecInfo stays Nothing with this overload, so only members that never read RecInfo can be
		''' used: the Delete methods, Rename, UpdateRecord and UpdateSortOrder.
		''' </summary>
		Friend Sub New(ByVal definition As Designer.Cdf.ComponentDefinition)
			If definition Is Nothing Then
				Throw New ArgumentNullException("The component definition cannot be nothing.")
			End If

			PanelBinderObj = New Designer.PanelBinder(definition)
		End Sub

		''' <summary>
		''' Binds a field value to its column, throwing ArgumentException when the field name
		''' matches no column in RecInfo's table definition.
		''' </summary>
		Friend Sub AddFieldValue(ByVal fieldValue As FieldValueInfo)
			If fieldValue Is Nothing Then
				Throw New ArgumentNullException("The filed value info cannot be nothing.")
			End If

			Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(fieldValue.FieldName)
			If columnDef Is Nothing Then
				Throw New ArgumentException("The field does not exist in the table definition.")
			End If

            ' The first bind of a field takes its editability from the column and panel type. A
            ' field that already has a compositor keeps whatever its current display style says,
            ' so a rebind does not undo a style the user set.
            Dim editable As Boolean = False
            If PanelBinderObj.CompositorExists(fieldValue.Name) = False Then
                If GalvaVik.Designer.AppWizardUtils.IsEditable(columnDef, Me.RecInfo.PanelType) Then
                    editable = True
                End If
            Else
                editable = Me.PanelBinderObj.IsDisplayStyleEditable(fieldValue.Name)
            End If

            ' The table-panel flag comes from the field's own parent record, while editability
            ' above comes from RecInfo's panel type.
            PanelBinderObj.BindFieldValue(fieldValue.Name, columnDef, editable, False, Me.RecInfo.Name, GalvaVik.Designer.PanelTemplateManager.IsTablePanel(fieldValue.ParentRecord.PanelType))
        End Sub

		''' <summary>
		''' Needs no RecInfo, so it also works with the single-argument constructor.
		''' </summary>
		Friend Sub DeleteFieldValue(ByVal fieldValue As FieldValueInfo)
			PanelBinderObj.RemoveCompositor(fieldValue.Name)
        End Sub

		''' <summary>
		''' Unlike field values, a label whose field matches no column is skipped without error and
		''' nothing is bound.
		''' </summary>
		Friend Sub AddFieldLabel(ByVal fieldLabel As FieldLabelInfo)
			If fieldLabel Is Nothing Then
				Throw New ArgumentNullException("The field label cannot be nothing.")
			End If

			Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(fieldLabel.FieldName)
			If columnDef Is Nothing = False Then
				PanelBinderObj.BindFieldLabel(fieldLabel.Name, Me.RecInfo.Name, "", fieldLabel.Hyperlink, Nothing, columnDef, Me.RecInfo.Name, False)
			End If
		End Sub

		Friend Sub DeleteFieldLabel(ByVal FieldLabel As FieldLabelInfo)
			PanelBinderObj.RemoveCompositor(FieldLabel.Name)
		End Sub

		''' <summary>
		''' The column lookup only happens for shown filters. A hidden filter returns first, so a
		''' hidden filter naming an unknown field does not throw.
		''' </summary>
		Friend Sub AddFilter(ByVal filter As FilterInfo, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
			If filter Is Nothing Then
				Throw New ArgumentNullException("The field filter cannot be nothing.")
			End If
			If Not filter.IsShown Then
				Return
			End If

			Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(filter.FieldName)
			If columnDef Is Nothing = True Then
				Throw New ArgumentException("The field does not exist in the table definition.")
			End If

			' The range-filter names and text are passed through so the binder can build From/To
			' parts. Every shown filter is bound before BindFilterButton runs, so the button scan
			' below can find its compositor.
			PanelBinderObj.BindFieldFilter(filter.Name, filter.ParentRecord.Name, "", columnDef, Me.RecInfo.Name, False, Me.RecInfo.TableDefinition, filter.FromFilterName, filter.ToFilterName, filter.RangeFilterText)

			' Rebuilds the filter buttons so they include the newly bound filter.
			BindFilterButton(filter, deviceSize)
		End Sub

		''' <summary>
		''' The compositor is removed before the buttons are rebuilt, so the scan no longer finds
		''' this filter under its own name.
		''' </summary>
		Friend Sub DeleteFilter(ByVal filter As FilterInfo, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
			Me.PanelBinderObj.RemoveCompositor(filter.Name)
			BindFilterButton(filter, deviceSize)
		End Sub

		''' <summary>
		''' Rebinds the above-table filter button and the filter's above-column button, each with
		''' the list of filter names it should apply. For a Small device the template becomes
		''' "..\Shared\ThemeButtonMobile.html"; every other size uses "..\Shared\ThemeButton.html".
		''' </summary>
		Friend Sub BindFilterButton(ByVal filter As FilterInfo, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
			Dim mobileStr As String = ""
			Select Case deviceSize
				Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
					mobileStr = "Mobile"
			End Select


			Dim aboveTableFilterHit As Boolean = False
			' Names of qualifying filters shown above the table; it is passed to the parent
			' record's above-table button.
			Dim aboveTableFilterNonDeletedNames As New ArrayList(5)
			' Receives at most the given filter's own name, and only when that filter qualifies;
			' it drives that filter's own above-column button.
			Dim aboveColumnFilterNonDeleted As New ArrayList(5)

			Dim i As Integer = 0
			Dim nextFilter As FilterInfo
			' Walks the parent record's filters by index from 0 and stops at the first Nothing, so
			' the filters must be numbered without gaps.
			While True
				nextFilter = filter.ParentRecord.GetFilter(i)
				If nextFilter Is Nothing Then
					Exit While
				End If

				' Filters marked for deletion are ignored. The compositor is looked up first under
				' the filter's own name; the ElseIf branches then try the From name and then the
				' To name, which covers range filters bound only as their two ends.
				If Not (nextFilter.GetActionType() = BaseInfo.ActionType.Delete) AndAlso Me.PanelBinderObj.CompositorExists(nextFilter.Name) = True Then

					Dim group As Designer.Cdf.ComponentAttributeGroup = Me.PanelBinderObj.CdfComponent.GetCompositor(nextFilter.Name, False)

					If group.IsAttributePresent("FieldDisplayStyle") = True Then
						Dim displayStyle As String = group.GetAttribute("FieldDisplayStyle", Nothing)
						' Only text-box filters count toward a button. Other display styles are
						' left out of both lists.
						If displayStyle.Equals("TextBox") Then
							If nextFilter.Format = FilterInfo.FilterFormatType.AboveTable Then
								aboveTableFilterNonDeletedNames.Add(nextFilter.Name)
							Else
								' Non-above-table filters count only when their name matches the
								' filter being processed, compared in invariant upper case so that
								' "city" and "City" match.
								If BaseClasses.Utils.StringUtils.InvariantUCase(nextFilter.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(filter.Name)) Then
									aboveColumnFilterNonDeleted.Add(nextFilter.Name)
								End If
							End If
						End If
					End If
				ElseIf Not (nextFilter.GetActionType() = BaseInfo.ActionType.Delete) Then
					' A range filter qualifies through its From compositor. The To compositor is
					' consulted only when the From one is missing.
					If (nextFilter.FromFilterName IsNot Nothing) AndAlso PanelBinderObj.CompositorExists(nextFilter.FromFilterName) = True Then
						Dim group As Designer.Cdf.ComponentAttributeGroup = Me.PanelBinderObj.CdfComponent.GetCompositor(nextFilter.FromFilterName, False)

						If group.IsAttributePresent("FieldDisplayStyle") = True Then
							Dim displayStyle As String = group.GetAttribute("FieldDisplayStyle", Nothing)
							If displayStyle.Equals("TextBox") Then
								If nextFilter.Format = FilterInfo.FilterFormatType.AboveTable Then
									aboveTableFilterNonDeletedNames.Add(nextFilter.Name)
								Else
									If BaseClasses.Utils.StringUtils.InvariantUCase(nextFilter.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(filter.Name)) Then
										aboveColumnFilterNonDeleted.Add(nextFilter.Name)
									End If
								End If
							End If
						End If
					ElseIf (nextFilter.ToFilterName IsNot Nothing) AndAlso PanelBinderObj.CompositorExists(nextFilter.ToFilterName) = True Then
						Dim group As Designer.Cdf.ComponentAttributeGroup = Me.PanelBinderObj.CdfComponent.GetCompositor(nextFilter.ToFilterName, False)

						If group.IsAttributePresent("FieldDisplayStyle") = True Then
							Dim displayStyle As String = group.GetAttribute("FieldDisplayStyle", Nothing)
							If displayStyle.Equals("TextBox") Then
								If nextFilter.Format = FilterInfo.FilterFormatType.AboveTable Then
									aboveTableFilterNonDeletedNames.Add(nextFilter.Name)
								Else
									If BaseClasses.Utils.StringUtils.InvariantUCase(nextFilter.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(filter.Name)) Then
										aboveColumnFilterNonDeleted.Add(nextFilter.Name)
									End If
								End If
							End If
						End If
					End If
				End If

				i += 1
			End While

			' The button is bound only when a non-blank name exists. It is rebound even with an
			' empty list, which lets it drop filters that no longer qualify.
			If filter.ParentRecord.AboveTableFilterButtonName IsNot Nothing AndAlso filter.ParentRecord.AboveTableFilterButtonName.Trim() <> "" Then
				PanelBinderObj.BindFieldFilterButton(filter.ParentRecord.AboveTableFilterButtonName, "Button", "", "..\Shared\ThemeButton" & mobileStr & ".html", aboveTableFilterNonDeletedNames, filter.ParentRecord.Name, "Table", Me.RecInfo.Name, False)
			End If
			' Taken from the filter itself rather than the parent record, so each filter can carry
			' its own column button.
			If filter.AboveColumnFilterButtonName IsNot Nothing AndAlso filter.AboveColumnFilterButtonName.Trim() <> "" Then
				PanelBinderObj.BindFieldFilterButton(filter.AboveColumnFilterButtonName, "Button", "", "..\Shared\ThemeButton" & mobileStr & ".html", aboveColumnFilterNonDeleted, filter.ParentRecord.Name, "Table", Me.RecInfo.Name, False)
			End If
		End Sub

		''' <summary>
		''' Rebinds the record or table itself from the passed record rather than RecInfo. The
		''' parent name stays Nothing for a top-level record.
		''' </summary>
		Friend Sub UpdateRecord(ByVal record As RecordInfo)
			Dim parentRecName As String = Nothing
			If record.ParentRecord IsNot Nothing Then
				parentRecName = record.ParentRecord.Name
			End If

			' Table panels bind as a table and also get their sort order applied. Other panels
			' bind as a single record with an add-mode flag.
			If record.IsTablePanel Then
				PanelBinderObj.BindTable(record.Name, record.TableDefinition.TableName, record.ForeignKeyName, parentRecName, record.QueryDef, record.DataSource, record.DataSourceArg, record.InsideControl, record.InsideItemTemplate)

				' The dialog title is only rebound after a table name change and when a non-blank
				' title exists, so an unchanged table keeps its current title.
				If record.TableNameWasChanged AndAlso record.TitleName IsNot Nothing AndAlso record.TitleName.Trim() <> "" Then
					PanelBinderObj.BindDialogTitle(record.TitleName, record.TableDefinition.TableName, record.PanelType, True, True, record.InsideControl, record.InsideItemTemplate)
				End If

				UpdateSortOrder(record.Name, record.DefaultSortOrder, record.SecondarySortOrder)
			Else
				' Add mode requires the exact panel type string "Add One Record"; any other
				' spelling or case binds as a non-add record.
				Dim isAddRecordPanel As Boolean = (record.PanelType = "Add One Record")

				PanelBinderObj.BindRecord(record.Name, record.TableDefinition.TableName, record.ForeignKeyName, parentRecName, isAddRecordPanel, record.QueryDef, record.DataSource, record.DataSourceArg, record.InsideControl, record.InsideItemTemplate)

				If record.TableNameWasChanged AndAlso record.TitleName IsNot Nothing AndAlso record.TitleName.Trim() <> "" Then
					PanelBinderObj.BindDialogTitle(record.TitleName, record.TableDefinition.TableName, record.PanelType, False, True, record.InsideControl, record.InsideItemTemplate)
				End If
			End If
		End Sub

		''' <summary>
		''' Passes both sort orders straight to the binder for the named table control.
		''' </summary>
		Friend Sub UpdateSortOrder(ByVal tableControlName As String, ByVal defaultSortOrder As String, ByVal secondarySortOrder As String)
			PanelBinderObj.BindOrderBy(tableControlName, defaultSortOrder, secondarySortOrder)
		End Sub

		''' <summary>
		''' Binds a search box over several columns, with an optional label and button taken from
		''' the search's markup elements.
		''' </summary>
		Friend Sub AddSearch(ByVal search As SearchInfo)
			If search Is Nothing Then
				Throw New ArgumentNullException("The search filter cannot be nothing.")
			End If

			' A search with no field list returns without binding anything and without error.
			If search.Fields Is Nothing Then
				Return
			End If

			Dim correspondingButtonName, correspondingButtonURL, correspondingButtonType As String

			Dim fieldNames As Array = search.Fields
			Dim fieldDefs As New ArrayList(5)
			Dim fieldName As String
			' Field names that match no column are dropped without error. The binder may therefore
			' get fewer columns than listed, or an empty array.
			For Each fieldName In fieldNames
				Dim colDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(fieldName)
				If colDef IsNot Nothing Then
					fieldDefs.Add(colDef)
				End If
			Next

			Dim correspondingLabelName As String = ""
			correspondingButtonName = ""
			correspondingButtonURL = ""
			correspondingButtonType = ""
			' The label and button names are read from their NAME attributes, and the button image
			' from IMAGEURL. Absent elements leave these as empty strings.
			If search.CorrespondingLabel IsNot Nothing Then correspondingLabelName = search.CorrespondingLabel("NAME")
			If search.CorrespondingButton IsNot Nothing Then
				correspondingButtonName = search.CorrespondingButton("NAME")
				correspondingButtonURL = search.CorrespondingButton("IMAGEURL")
			End If
			If search.CorrespondingButton IsNot Nothing Then
				' The button type is the tag name after its prefix. For "asp:ImageButton", IndexOf
				' gives 3 and Substring(4) yields "ImageButton". With no colon, IndexOf returns
				' -1, so the whole tag name is used.
				correspondingButtonType = search.CorrespondingButton.TagName.Substring(search.CorrespondingButton.TagName.IndexOf(":") + 1)
				correspondingButtonType = ConvertToButtonType(correspondingButtonType)
			End If
			' Both the IMAGEURL attribute value and search.CorrespondingButtonURL are passed, as
			' separate arguments.
			PanelBinderObj.BindSearchFilter(search.Name, Me.RecInfo.Name, "", correspondingLabelName, search.Operator, search.IsCaseSensitive, CType(fieldDefs.ToArray(GetType(GalvaVik.Designer.SchemaManagement.ColumnDefinition)), GalvaVik.Designer.SchemaManagement.ColumnDefinition()), correspondingButtonName, correspondingButtonType, correspondingButtonURL, search.CorrespondingButtonURL, Me.RecInfo.Name, False)
		End Sub

		''' <summary>
		''' Maps a tag suffix to its canonical spelling regardless of case, so "imagebutton" returns
		''' "ImageButton". Any type other than Button, ImageButton or LinkButton throws, which
		''' aborts AddSearch before anything is bound.
		''' </summary>
		Private Function ConvertToButtonType(ByVal buttonType As String) As String
			If BaseClasses.Utils.StringUtils.InvariantUCase(buttonType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Button")) Then
				Return "Button"
			ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(buttonType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("ImageButton")) Then
				Return "ImageButton"
			ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(buttonType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("LinkButton")) Then
				Return "LinkButton"
			Else
				Throw New ArgumentException("The passed button type [" & buttonType & "] is not supported.")
			End If
		End Function

		Friend Sub DeleteSearch(ByVal search As SearchInfo)
			PanelBinderObj.RemoveCompositor(search.Name)
		End Sub

		''' <summary>
		''' Binds a button whose look and post behaviour depend on its action type, using the table
		''' or record compositor type of RecInfo.
		''' </summary>
		Friend Sub AddButton(ByVal button As ButtonInfo, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
			Dim mobileStr As String = ""
			Select Case deviceSize
				Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
					mobileStr = "Mobile"
			End Select


			If button Is Nothing Then
				Throw New ArgumentNullException("The button cannot be nothing.")
			End If

			' The defaults describe a plain text button that does not post back and belongs to the
			' record's naming container. Each Case overrides only what differs, and an action type
			' with no Case is bound with these defaults unchanged.
			Dim recName As String = Me.RecInfo.Name
			Dim compositorType As String = "Record"
			If Me.RecInfo.IsTablePanel Then compositorType = "Table"
			Dim buttonType As String = "Button"
			Dim hyperlink As String = ""
			Dim imgsrc As String = ""
			Dim postAction As String = ""
			Dim postBack As String = "False"
			Dim descriptionTagValue As String = ""
			Dim redirectUrl As String = ""
			Dim destTableName As String = ""
			Dim includeInImportExportDialog As String = ""
			Dim allowRowLevelUsage As Boolean = False
			Dim buttonText As String = ""
			' Never changed below, so every button is bound allowing multiple clicks.
			Dim allowMultipleClicks As Boolean = True
			Dim namingContainerNames As New ArrayList(1)
			' Cancel, OK and record-panel Save clear this to Nothing and add "page" instead, which
			' places them at page level rather than inside the record.
			Dim namingContainerName As String = recName
			Dim executeEvenOnErrors As Boolean = False
			Dim confirmMessage As String = Nothing
			Dim imageMouseOverSelected As String = Nothing
			Dim imageSelected As String = Nothing

			' Toolbar buttons use ImageButton with a normal, mouse-over and selected image. Their
			' includeInImportExportDialog value is a "Btn:" text key. Row-level buttons use "Txt:"
			' keys and set executeEvenOnErrors.
			Select Case button.ButtonActionType
				Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.NewButton
					namingContainerNames.Add("page")
					buttonType = "ImageButton"
                    postAction = "Redirect"
                    ' New, Copy and Edit redirect to a page computed from the button's table alias
                    ' and an action word, and sit in the page naming container.
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetNewPageRedirectURL(button.TableAlias, "Add", "Page")
					imgsrc = "../Images/ButtonBarNew.gif"
					includeInImportExportDialog = "Btn:Add"
					allowRowLevelUsage = True
					imageMouseOverSelected = "../Images/ButtonBarNewOver.gif"
					imageSelected = "../Images/ButtonBarNew.gif"

				Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.AddButton
					buttonType = "ImageButton"
					namingContainerNames.Add(recName)
					postAction = "AddRecord"
					imgsrc = "../Images/ButtonBarNew.gif"
					includeInImportExportDialog = "Btn:Add"
					allowRowLevelUsage = True
					imageMouseOverSelected = "../Images/ButtonBarNewOver.gif"
					imageSelected = "../Images/ButtonBarNew.gif"

				' Cancel resets the data and redirects "Back" as a text button.
				Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.CancelButton
					buttonText = "Btn:Cancel"
					postAction = "ResetData"
					redirectUrl = "Back"
					namingContainerNames.Add("page")
					namingContainerName = Nothing

				Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.CopyButton
					namingContainerNames.Add("page")
					buttonType = "ImageButton"
                    postAction = "Redirect"
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetCopyPageRedirectURL(button.TableAlias, "Copy", "Page")
					imgsrc = "../Images/ButtonBarCopy.gif"
					includeInImportExportDialog = "Btn:Copy"
					allowRowLevelUsage = True
					imageMouseOverSelected = "../Images/ButtonBarCopyOver.gif"
					imageSelected = "../Images/ButtonBarCopy.gif"

				Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.EditButton
					namingContainerNames.Add("page")
					buttonType = "ImageButton"
                    postAction = "Redirect"
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetEditPageRedirectURL(button.TableAlias, "Edit", "Page")
                    imgsrc = "../Images/ButtonBarEdit.gif"
                    includeInImportExportDialog = "Btn:Edit"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarEditOver.gif"
                    imageSelected = "../Images/ButtonBarEdit.gif"

                ' In an "Edit Multiple Records" panel the delete is tagged "DeleteOnUpdate"; other
                ' panels get no description tag. A confirmation message key is also set.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.DeleteButton
                    buttonType = "ImageButton"
                    namingContainerNames.Add(recName)
                    imgsrc = "../Images/ButtonBarDelete.gif"
                    postAction = "DeleteRecord"
                    confirmMessage = "DeleteConfirm"
                    includeInImportExportDialog = "Btn:Delete"
                    allowRowLevelUsage = True
                    If Me.RecInfo.PanelType = "Edit Multiple Records" Then descriptionTagValue = "DeleteOnUpdate"
                    imageMouseOverSelected = "../Images/ButtonBarDeleteOver.gif"
                    imageSelected = "../Images/ButtonBarDelete.gif"

                ' Both export action types share the CSV export action and image.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.ExportButton, GalvaVik.Designer.PanelTemplate.ButtonActionTypes.ExportCSVButton
                    namingContainerNames.Add(recName)
                    buttonType = "ImageButton"
                    postAction = "ExportData"
                    imgsrc = "../Images/ButtonBarCSVExport.gif"
                    includeInImportExportDialog = "Btn:Export"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarCSVExportOver.gif"
                    imageSelected = "../Images/ButtonBarCSVExport.gif"

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.ExportExcelButton
                    namingContainerNames.Add(recName)
                    buttonType = "ImageButton"
                    postAction = "ExportDataExcel"
                    imgsrc = "../Images/ButtonBarExcelExport.gif"
                    includeInImportExportDialog = "Btn:ExportExcel"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarExcelExportOver.gif"
                    imageSelected = "../Images/ButtonBarExcelExport.gif"
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.PDFButton
                    namingContainerNames.Add(recName)
                    buttonType = "ImageButton"
                    postAction = "ReportData"
                    imgsrc = "../Images/ButtonBarPDFExport.gif"
                    includeInImportExportDialog = "Btn:PDF"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarPDFExportOver.gif"
                    imageSelected = "../Images/ButtonBarPDFExport.gif"

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.OKButton
                    namingContainerNames.Add("page")
                    buttonText = "Btn:OK"
                    redirectUrl = "Back"
                    namingContainerName = Nothing
                    ' OK posts back only on "Edit One Record" and "Add One Record" panels;
                    ' elsewhere it only redirects back.
                    If Me.RecInfo.PanelType = "Edit One Record" OrElse Me.RecInfo.PanelType = "Add One Record" Then postBack = "True"

                ' Save always posts back with UpdateData. A record panel gets a page-level text
                ' button that redirects back. A table panel gets a toolbar image button. Any other
                ' panel type keeps the default type and naming container.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.SaveButton
                    postAction = "UpdateData"
                    postBack = "True"

                    If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(Me.RecInfo.PanelType) Then
                        namingContainerNames.Add("page")
                        buttonText = "Btn:Save"
                        redirectUrl = "Back"
                        destTableName = "updatedata"
                        namingContainerName = Nothing
                    ElseIf GalvaVik.Designer.PanelTemplateManager.IsTablePanel(Me.RecInfo.PanelType) Then
                        namingContainerNames.Add(recName)
                        buttonType = "ImageButton"
                        imgsrc = "../Images/ButtonBarSave.gif"
                        includeInImportExportDialog = "Btn:Save"
                        allowRowLevelUsage = True
                        imageMouseOverSelected = "../Images/ButtonBarSaveOver.gif"
                        imageSelected = "../Images/ButtonBarSave.gif"
                    End If

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RefreshButton
                    namingContainerNames.Add(recName)
                    buttonType = "ImageButton"
                    postAction = "ResetData"
                    imgsrc = "../Images/ButtonBarRefresh.gif"
                    includeInImportExportDialog = "Btn:Refresh"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarRefreshOver.gif"
                    imageSelected = "../Images/ButtonBarRefresh.gif"

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.ResetButton
                    namingContainerNames.Add(recName)
                    buttonType = "ImageButton"
                    postAction = "ResetFilters"
                    imgsrc = "../Images/ButtonBarReset.gif"
                    includeInImportExportDialog = "Btn:Reset"
                    allowRowLevelUsage = True
                    imageMouseOverSelected = "../Images/ButtonBarResetOver.gif"
                    imageSelected = "../Images/ButtonBarReset.gif"

                ' Row Edit, View and Copy only set a redirect URL and add no naming container.
                ' Only Row Copy also sets the Redirect post action.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowEditButton
                    buttonType = "ImageButton"
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetEditPageRedirectURL(button.TableAlias, "Edit", "Page")
                    imgsrc = "../Images/icon_edit.gif"
                    includeInImportExportDialog = "Txt:EditRecord"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowViewButton
                    buttonType = "ImageButton"
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetViewPageRedirectURL(button.TableAlias, "", "Page")
                    imgsrc = "../Images/icon_view.gif"
                    includeInImportExportDialog = "Txt:ViewRecord"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowCopyButton
                    buttonType = "ImageButton"
                    redirectUrl = GalvaVik.Designer.PanelBuilder.GetCopyPageRedirectURL(button.TableAlias, "Copy", "Page")
                    imgsrc = "../Images/icon_copy.gif"
                    postAction = "Redirect"
                    includeInImportExportDialog = "Txt:CopyRecord"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True

                ' Expand/collapse and update-panels rows set only an image and text key, with no
                ' post action or redirect.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton
                    buttonType = "ImageButton"
                    imgsrc = "../Images/icon_expandcollapserow.gif"
                    includeInImportExportDialog = "Txt:ExpandCollapseRow"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True

                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton
                    buttonType = "ImageButton"
                    imgsrc = "../Images/icon_updatepanels.gif"
                    includeInImportExportDialog = "Txt:UpdatePanels"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True

                ' Row delete mirrors the toolbar delete but uses its own confirmation key and also
                ' runs even on errors.
                Case GalvaVik.Designer.PanelTemplate.ButtonActionTypes.RowDeleteButton
                    buttonType = "ImageButton"
                    namingContainerNames.Add(recName)
                    imgsrc = "../Images/icon_delete.gif"
                    postAction = "DeleteRecord"
                    confirmMessage = "DeleteRecordConfirm"
                    includeInImportExportDialog = "Btn:Delete"
                    allowRowLevelUsage = True
                    executeEvenOnErrors = True
                    If Me.RecInfo.PanelType = "Edit Multiple Records" Then descriptionTagValue = "DeleteOnUpdate"
            End Select

			' The same theme template rule as the filter buttons applies, with "Mobile" inserted
			' for Small devices.
			PanelBinderObj.BindButton(button.Name, buttonType, recName, compositorType, "", imgsrc, hyperlink, postBack, postAction, False, descriptionTagValue, namingContainerNames, redirectUrl, destTableName, includeInImportExportDialog, allowRowLevelUsage, buttonText, allowMultipleClicks, "..\Shared\ThemeButton" & mobileStr & ".html", namingContainerName, executeEvenOnErrors, confirmMessage, imageMouseOverSelected, imageSelected)
		End Sub

		Friend Sub DeleteButton(ByVal button As ButtonInfo)
			PanelBinderObj.RemoveCompositor(button.Name)
		End Sub

		''' <summary>
		''' Page and grand totals both throw ArgumentException when the field matches no column,
		''' then bind against RecInfo's name.
		''' </summary>
		Friend Sub AddPageTotal(ByVal pageTotal As PageTotalInfo)
			If pageTotal Is Nothing Then
				Throw New ArgumentNullException("The page total cannot be nothing.")
			End If

			Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(pageTotal.FieldName)
			If columnDef Is Nothing = True Then
				Throw New ArgumentException("The field does not exist in the table definition.")
			End If

			PanelBinderObj.BindPageTotal(pageTotal.Name, columnDef, Me.RecInfo.Name, False)
		End Sub

		Friend Sub DeletePageTotal(ByVal pageTotal As PageTotalInfo)
			PanelBinderObj.RemoveCompositor(pageTotal.Name)
		End Sub

		Friend Sub AddGrandTotal(ByVal grandTotal As GrandTotalInfo)
			If grandTotal Is Nothing Then
				Throw New ArgumentNullException("The grand total cannot be nothing.")
			End If

			Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Me.RecInfo.TableDefinition.GetColumnByAnyName(grandTotal.FieldName)
			If columnDef Is Nothing = True Then
				Throw New ArgumentException("The field does not exist in the table definition.")
			End If

			PanelBinderObj.BindGrandTotal(grandTotal.Name, columnDef, Me.RecInfo.Name, False)
		End Sub

		Friend Sub DeleteGrandTotal(ByVal grandTotal As GrandTotalInfo)
			PanelBinderObj.RemoveCompositor(grandTotal.Name)
		End Sub

		''' <summary>
		''' Renames the compositor in the binder only. Info objects that still hold the old name
		''' must be updated by the caller, or later Delete calls will target a name that no longer
		''' exists.
		''' </summary>
		Friend Sub Rename(ByVal oldName As String, ByVal newName As String)
			PanelBinderObj.RenameCompositor(oldName, newName)
		End Sub

	End Class
End Namespace
