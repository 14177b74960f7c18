' Turns a parsed page layout, held as XmlElement trees, into compositor definitions through calls
' to PanelBinderObj, and separately patches generated ASPX text with increment and decrement
' button markup. BindTable is the main table path: it binds the table compositor, its toggle-all
' checkbox and its sort order. It then hands the same parent element and TablePropertiesList to
' BindFieldLabels, to BindFieldValues and BindAlignments for the RecordRow item template, and
' finally to BindPageTotals and BindGrandTotals. Most binders first resolve a tag name with
' GetControlName and then look for the element with FindElement, so a component is bound only when
' both a name and a matching layout element exist. The methods share the instance state
' PanelBinderObj, PanelProps and RootNode, and BindHeader and BindFooter also replace the
' XmlSerializer field.
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf.Generated
Imports System.Xml

Namespace Designer
Partial Friend Class PanelBuilder

    ''' <summary>
    ''' Adds increment/decrement buttons to the pagination text boxes if applicable.
    ''' For the current page textbox and the page size textbox append increment decrement buttons right after the enclosing cell or row.
    ''' </summary>
    Friend Shared Function addIncrementDecrementButtons(ByVal aspxContent As String, ByVal textBoxName As String, ByVal compositor As GalvaVik.Designer.Cdf.ComponentAttributeGroup, Optional ByVal after622 As Boolean = False) As String
        ' Both gates run before any searching, so when the feature is not licensed, or the
        ' compositor does not call for the buttons, the caller gets aspxContent back exactly as
        ' passed in.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.IncrementDecrementButton) Then
            Return aspxContent
        End If

        If Not ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(compositor, after622) Then
            Return aspxContent
        End If

        ' position holds the insertion point for the current pass, and the second pass also uses
        ' the first pass's value as its search start.
        Dim position As Integer = -1
        Dim aspxContentModified As String
        Dim aspxContentModified2 As String
        Dim indexOfLabelTagClose As Integer
        Dim indexOfTdTagClose As Integer
        Dim indexOfTrTagClose As Integer
        Dim indexOfTextBoxTag As Integer
        Dim aspxContentAsUpperInvariant As String
        Dim incrementDecrementButtonsComponent As String = ""

        ' The search runs on an uppercased copy so that the text box name matches in any letter
        ' case. The indices found in the copy are then applied directly to the original
        ' aspxContent, so the copy must line up with the original character for character.
        aspxContentAsUpperInvariant = StringUtils.InvariantUCase(aspxContent)
        indexOfTextBoxTag = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase(textBoxName), StringComparison.InvariantCulture)
        'If the textBoxName could not be found, return.  
        If indexOfTextBoxTag < 0 Then
            Return aspxContent
        End If

        indexOfLabelTagClose = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase("</b>"), indexOfTextBoxTag, StringComparison.InvariantCulture)
        ' Closing cell and row tags are searched for only from the text box onward, so the buttons
        ' land after the cell or row that holds the text box rather than after an earlier one.
        indexOfTdTagClose = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase("</td>"), indexOfTextBoxTag, StringComparison.InvariantCulture)
        indexOfTrTagClose = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase("</tr>"), indexOfTextBoxTag, StringComparison.InvariantCulture)

        ' If all the tags could not be found, return.
        If indexOfTdTagClose < 0 AndAlso indexOfTrTagClose < 0 Then
            Return aspxContent
        End If

        ' Picks whichever closing tag comes first after the text box. Example: with the text box
        ' at 100, </td> at 140 and </tr> at 160, position is 140 + 5 = 145, right after </td>.
        ' With no </td> and </tr> at 160, position is 160 + 5 = 165. A missing tag reports -1, and
        ' the conditions treat that as absent.
        If indexOfTdTagClose >= 0 AndAlso (indexOfTrTagClose < 0 OrElse indexOfTdTagClose < indexOfTrTagClose) Then
            position = indexOfTdTagClose + StringUtils.InvariantUCase("</td>").Length
        Else
            position = indexOfTrTagClose + StringUtils.InvariantUCase("</tr>").Length
        End If

        ' The snippet is an ASP.NET expression block that calls
        ' SystemUtils.GenerateIncrementDecrementButtons at render time. It passes the control
        ' found as _CurrentPage, the tag PaginationTextBox1 and three empty string arguments, and
        ' the surrounding CRLFs keep the block on its own line.
        incrementDecrementButtonsComponent = vbCrLf & "<%" & "= SystemUtils.GenerateIncrementDecrementButtons(" &
                           "true" & ", FindControl(" & """" & "_CurrentPage" & """" & ")" & "," &
                           """" & "PaginationTextBox1" & """" & "," & """" & "" & """" & "," & """" & "" & """" & "," & """" & "" & """" & ")" & " %>" & vbCrLf

        ' Insert returns a new string, so aspxContent itself keeps the version without buttons.
        aspxContentModified = aspxContent.Insert(position, incrementDecrementButtonsComponent)

        ' Repeat the same process for the page size textbox
        aspxContentAsUpperInvariant = StringUtils.InvariantUCase(aspxContentModified)
        ' The case-insensitive search is repeated on the modified text, starting at the first
        ' insertion point. The occurrence found in the first pass lies before that point, so this
        ' search moves on to the next occurrence of the name.
        indexOfTextBoxTag = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase(textBoxName), position, StringComparison.InvariantCulture)

        ' If the textBoxName could not be found, return.
        If indexOfTextBoxTag < 0 Then
            Return aspxContent
        End If

        indexOfTdTagClose = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase("</td>"), indexOfTextBoxTag, StringComparison.InvariantCulture)
        indexOfTrTagClose = aspxContentAsUpperInvariant.IndexOf(StringUtils.InvariantUCase("</tr>"), indexOfTextBoxTag, StringComparison.InvariantCulture)

        ' If all the tags could not be found, return.
        If indexOfTdTagClose < 0 AndAlso indexOfTrTagClose < 0 Then
            Return aspxContent
        End If

        ' Uses the same selection rule as the first pass, but the indices now point into
        ' aspxContentModified, which is the string the second insertion is applied to.
        If indexOfTdTagClose >= 0 AndAlso (indexOfTrTagClose < 0 OrElse indexOfTdTagClose < indexOfTrTagClose) Then
            position = indexOfTdTagClose + StringUtils.InvariantUCase("</td>").Length
        Else
            position = indexOfTrTagClose + StringUtils.InvariantUCase("</tr>").Length
        End If

        ' The second snippet targets the _PageSize control and is tagged PaginationTextBox2;
        ' otherwise it matches the first snippet.
        incrementDecrementButtonsComponent = vbCrLf & "<%" & "= SystemUtils.GenerateIncrementDecrementButtons(" &
                           "true" & ", FindControl(" & """" & "_PageSize" & """" & ")" & "," &
                           """" & "PaginationTextBox2" & """" & "," & """" & "" & """" & "," & """" & "" & """" & "," & """" & "" & """" & ")" & " %>" & vbCrLf
        aspxContentModified2 = aspxContentModified.Insert(position, incrementDecrementButtonsComponent)

        ' When both passes succeed, the result holds both insertions, with the current page
        ' buttons earlier in the text.
        Return aspxContentModified2
    End Function

    ''' <summary>
    ''' Looks for buttonName first as a Button and then as an ImageButton, and returns the type that
    ''' matched through buttonType. All three outputs are reset first, so a plain Button yields
    ''' empty imageUrl and cssClass. Only the ImageButton branch reads the image URL and CSS class
    ''' attributes, whose keys are GEN: followed by the uppercased attribute name. If neither
    ''' element is found, buttonType is left as ImageButton and both strings stay empty.
    ''' </summary>
    Private Shared Sub GetButtonInfo(ByVal parent As XmlElement, ByVal buttonName As String, ByVal nameSpaceMgr As XmlNamespaceManager, ByRef buttonType As String, ByRef imageUrl As String, ByRef cssClass As String)
        buttonType = "Button"
        imageUrl = ""
        cssClass = ""
        Dim buttonElement As XmlElement = PanelBuilder.FindElement(parent, buttonType, buttonName, nameSpaceMgr)
        If buttonElement Is Nothing Then
            buttonType = "ImageButton"
            buttonElement = PanelBuilder.FindElement(parent, buttonType, buttonName, nameSpaceMgr)
            If buttonElement IsNot Nothing Then
                If imageUrl Is Nothing OrElse imageUrl.Trim() = "" Then
                    Dim imageUrlAttribute As XmlAttribute = buttonElement.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeImageURL))
                    If imageUrlAttribute IsNot Nothing Then
                        imageUrl = imageUrlAttribute.InnerText
                    End If
                End If
                If cssClass Is Nothing OrElse cssClass.Trim() = "" Then
                    Dim cssClassAttribute As XmlAttribute = buttonElement.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeCssClass))
                    If cssClassAttribute IsNot Nothing Then
                        cssClass = cssClassAttribute.InnerText
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the category filter that sits inside its group element. The group name falls back to
    ''' ComponentNameCategoryGroup when GetControlName gives nothing, but the filter itself must
    ''' have both a name and an element or nothing is bound. The compositor is created with its
    ''' table, CSS class and event attributes only once. The list of categorized fields and the
    ''' inside attributes are rewritten on every call, so changes to the table properties reach a
    ''' filter that already exists.
    ''' </summary>
    Private Sub BindCategoryFilter(ByVal parent As XmlElement, ByVal parentName As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String)
        Dim categoryFilterGroupName As String = ComponentNameCategoryGroup
        Dim categoryFilterName As String = "CategoryFilter"

        categoryFilterGroupName = Me.GetControlName(ComponentNameCategoryGroup)
        If (categoryFilterGroupName Is Nothing OrElse categoryFilterGroupName.Trim() = "") Then
            categoryFilterGroupName = ComponentNameCategoryGroup
        End If


        categoryFilterName = Me.GetControlName("CategoryFilter")
        ' Without the group element the method ends, because the filter element is searched for
        ' only inside the group.
        Dim categoryfilterGrpElm As System.Xml.XmlElement = Me.FindElement(parent, ComponentTypeGroup, categoryFilterGroupName)
        If categoryfilterGrpElm Is Nothing Then
            Return
        End If

        Dim categoryFilterElement As XmlElement = Me.FindElement(categoryfilterGrpElm, "CategoryFilter", categoryFilterName)

        ' A filter element found under a blank name is still skipped, because every compositor
        ' call below is keyed by categoryFilterName.
        If categoryFilterElement IsNot Nothing AndAlso categoryFilterName IsNot Nothing AndAlso categoryFilterName.Trim() <> "" Then
            If Not PanelBinderObj.CompositorExists(categoryFilterName) Then

                PanelBinderObj.CreateCompositor(categoryFilterName, "CategoryFilter")
                PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(categoryFilterName, "InternalUse:Table", tablePropsList.TableDef.TableName)
                ' The passthrough keys are built by formatting the container CSS class patterns
                ' with the filter name, so each filter gets its own keys.
                PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(categoryFilterName, String.Format(PathContainerCssClass,
                                                                            categoryFilterName), CategoryPathCssClass)
                PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(categoryFilterName, String.Format(SubcategoryContainerCssClass,
                                                                            categoryFilterName), SubCategoryCssClass)
                PanelBinderObj.BindEvents(categoryFilterName, "CategoryFilter", tableTagName, ComponentNameTableSuffix, parentName)
            End If

            Dim categoryFields As String = ""
            Dim tableProperty As TableProperties
            ' Collects the names of fields marked Categorize into a comma list in table order. For
            ' fields A, B and C with only A and C marked, the list is "A,C". With no field marked
            ' it is an empty string, and that empty string is still written.
            For Each tableProperty In tablePropsList
                If tableProperty.Categorize Then
                    If categoryFields.Length > 0 Then
                        categoryFields += ","
                    End If
                    categoryFields += tableProperty.FieldName
                End If
            Next

            ' Keep track of which fields are used as grouping fields on this table.
            PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(categoryFilterName, ComponentNameDataGridGroupSuffix, categoryFields)

            ' Add detail lock requirement for the category filter
            PanelBinderObj.SetInsideAttributes(categoryFilterName, tableTagName, False)
        End If
    End Sub

    ''' <summary>
    ''' Binds a table panel in this order: the table compositor and its data source, the toggle-all
    ''' checkbox, the sort order and the field labels. Next come the per-row buttons, field values
    ''' and alignments inside the RecordRow item template, then the total-items label and text, and
    ''' last the page and grand totals. Each optional part is skipped when its control name is blank
    ''' or its layout element is missing.
    ''' </summary>
    Private Sub BindTable(ByVal parent As XmlElement, ByVal parentName As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String)
        ' Bind the table.
        Dim tableName As String = tablePropsList.TableDef.TableName
        Dim join As String = ""

        ' A one-to-many foreign key, when present, is passed by name as the join; otherwise the
        ' join stays an empty string.
        If tablePropsList.OneToManyForeignKey IsNot Nothing Then
            join = tablePropsList.OneToManyForeignKey.Name
        End If

        Dim dataSource As String = "TableOrQuery" ' Default to Table or Query binding.
        ' Any non-blank DataSource on the panel replaces the TableOrQuery default, and a value of
        ' only whitespace counts as blank.
        If PanelProps.DataSource IsNot Nothing AndAlso PanelProps.DataSource.Trim() <> "" Then
            dataSource = PanelProps.DataSource
        End If
        PanelBinderObj.BindTable(tableTagName, tableName, join, parentName, PanelProps.QueryDef, dataSource, PanelProps.DataSourceArg, Nothing, False)

        ' Bind the toggle all checkbox if there is one.
        Dim toggleAllTagName As String = Me.GetControlName(ComponentNameToggleAll)
        If toggleAllTagName IsNot Nothing AndAlso toggleAllTagName.Trim() <> "" Then
            Dim buttonSelection As XmlElement = Me.FindElement(parent, ComponentNameSelectionButton, toggleAllTagName)
            If buttonSelection IsNot Nothing Then
                PanelBinderObj.BindSelection(toggleAllTagName, tableTagName, False)

                ' The onclick passthrough wires the checkbox to the client-side
                ' toggleAllCheckboxes function and passes the checkbox itself as the argument.
                PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(toggleAllTagName, "onclick",
                                                                            "toggleAllCheckboxes(this);")
            End If
        End If

        ' The sort order is bound only if a compositor named tableTagName exists, which is checked
        ' after the BindTable call above.
        If PanelBinderObj.CompositorExists(tableTagName) Then
            PanelBinderObj.BindOrderBy(tableTagName, PanelProps.DefaultSortOrder, PanelProps.SecondarySortOrder)
        End If

        ' Bind field labels.
        BindFieldLabels(parent, tablePropsList, tableTagName, True, False, ComponentNameFieldLabel, False)

        ' Bind field values in the "RecordRow" item template.
        Dim recordRowTagName As String = Me.GetControlName("RecordRow")
        ' Every row-level binding depends on the RecordRow template. Without it no row buttons,
        ' values or alignments are bound, though the total items and totals below still are.
        If recordRowTagName IsNot Nothing AndAlso recordRowTagName.Trim() <> "" Then
            Dim itemTemplateElement As XmlElement = Me.FindElement(parent, ComponentTypeItemTemplate, recordRowTagName)
            If itemTemplateElement IsNot Nothing Then

                ' Set the page redirect URLs.
                Dim editPageRedirectURL As String = EditPageURLNonEditable
                Dim viewPageRedirectURL As String = ViewPageURLNonViewable
                Dim copyPageRedirectURL As String = NewPageRedirectURL
                ' Each redirect URL starts as a non-editable or non-viewable placeholder and is
                ' replaced with a real page URL only when the table definition allows editing or
                ' viewing. The copy URL follows the edit permission.
                If tablePropsList.TableDef.CanEditRecords Then
                    editPageRedirectURL = Me.GetEditPageRedirectURL(tablePropsList)
                    copyPageRedirectURL = Me.GetCopyPageRedirectURL(tablePropsList)
                End If
                If tablePropsList.TableDef.CanViewRecords Then
                    viewPageRedirectURL = Me.GetViewPageRedirectURL(tablePropsList)
                End If

                ' Bind the buttons.
                If PanelProps.EditImageButtonSelected Then

                    ' Bind the Edit button if there is one.
                    Dim editButtonName As String = Me.GetControlName(ComponentNameRecordRowEditButton)
                    If editButtonName IsNot Nothing AndAlso editButtonName.Trim() <> "" Then
                        ' Edit uses the redirect command with the edit page URL, so on a table
                        ' that cannot be edited it redirects to the EditPageURLNonEditable
                        ' placeholder.
                        BindButton(itemTemplateElement, tableTagName, ComponentNameTableSuffix, tableTagName,
                                    editButtonName, editButtonName, Boolean.FalseString, ButtonRedirectCommandName, "", Nothing,
                                    editPageRedirectURL, "", EditIconPath, EditRecordToolTip,
                                    True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, True, Nothing, Nothing, Nothing)
                    End If
                End If

                ' Delete and Copy reuse the EditImageButtonSelected flag, so all three edit-row
                ' buttons are switched on or off together. View and selection each have their own
                ' flag.
                If PanelProps.EditImageButtonSelected Then
                    ' Bind the Delete button if there is one.
                    Dim deleteButtonName As String = Me.GetControlName(ComponentNameRecordRowDeleteButton)
                    If deleteButtonName IsNot Nothing AndAlso deleteButtonName.Trim() <> "" Then
                        ' Set the CommandArg="<%# GetRecordValue("ProductID") %>" on the button.
                        Dim recordAttributes As ArrayList = New ArrayList(1)
                        ' The only record attribute is the control ID derived from the table's
                        ' component name. BindButton receives it in the same argument slot that
                        ' the sign-in OK button uses for its canned command arguments.
                        recordAttributes.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))

                        BindButton(itemTemplateElement, tableTagName, ComponentNameTableSuffix, tableTagName, deleteButtonName, deleteButtonName, Boolean.FalseString, ButtonDeleteCommandName, "", recordAttributes, "", "",
                                        DeleteIconPath, DeleteRecordToolTip, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, True, Nothing, Nothing, Nothing)

                        ' Add the confirm message
                        PanelBinderObj.CreateOrUpdateCompositorTypedPassThroughAttribute(deleteButtonName, "ConfirmMessage",
                                                                                         "DeleteRecordConfirm", PassThroughValueType.String)
                    End If
                End If

                If PanelProps.EditImageButtonSelected Then
                    ' Bind the Copy button if there is one.
                    Dim copyButtonName As String = Me.GetControlName(ComponentNameRecordRowCopyButton)
                    If copyButtonName IsNot Nothing AndAlso copyButtonName.Trim() <> "" Then
                        Dim recordAttributes As ArrayList = New ArrayList(1)
                        recordAttributes.Add(NamingPolicy.GetControlIdFromComponentName(tableTagName))
                        ' Copy uses the redirect command like Edit and points at
                        ' copyPageRedirectURL, which stays NewPageRedirectURL when the table
                        ' cannot be edited.
                        BindButton(itemTemplateElement, tableTagName, ComponentNameTableSuffix, tableTagName, copyButtonName, copyButtonName, Boolean.FalseString, ButtonRedirectCommandName, "", Nothing, copyPageRedirectURL, "",
                                        CopyIconPath, CopyRecordToolTip, True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, True, Nothing, Nothing, Nothing)
                    End If
                End If

                ' Bind the View button if there is one.
                If PanelProps.ViewImageButtonSelected Then
                    Dim viewButtonName As String = Me.GetControlName(ComponentNameRecordRowViewButton)
                    If viewButtonName IsNot Nothing AndAlso viewButtonName.Trim() <> "" Then
                        ' View redirects to viewPageRedirectURL, which is the non-viewable
                        ' placeholder when the table does not allow viewing.
                        BindButton(itemTemplateElement, tableTagName, ComponentNameTableSuffix, tableTagName, viewButtonName, viewButtonName, Boolean.FalseString, ButtonRedirectCommandName, "", Nothing,
                                            viewPageRedirectURL, "", ViewIconPath, ViewRecordToolTip,
                                            True, "", False, PanelProps.PanelTemplateObj.FilePath, Not tablePropsList.IsNew, tableTagName, True, Nothing, Nothing, Nothing)
                    End If
                End If

                ' Bind the row selection button if there is one.
                If PanelProps.SelectionButtonSelected Then
                    Dim selectionButtonName As String = Me.GetControlName(ComponentNameRecordRowSelection)
                    If selectionButtonName IsNot Nothing AndAlso selectionButtonName.Trim() <> "" Then
                        ' The per-row selection button is searched for inside the item template
                        ' rather than the whole panel, and it is bound with True where the
                        ' toggle-all checkbox above used False.
                        Dim buttonSelection As XmlElement = Me.FindElement(itemTemplateElement, ComponentNameSelectionButton, selectionButtonName)
                        If buttonSelection IsNot Nothing Then
                            PanelBinderObj.BindSelection(selectionButtonName, tableTagName, True)
                        End If
                    End If
                End If


                ' Values and alignments both search only the RecordRow template element.
                ' BindAlignments removes elements from that element as it runs.
                BindFieldValues(itemTemplateElement, tablePropsList, ComponentNameTableFieldValue, tableTagName, True)
                BindAlignments(itemTemplateElement, tablePropsList, ComponentNameAlignTableFieldValue)
            End If
        End If

        ' Bind Total Items
        '<TotalItems>
        Dim totalItemsTagName As String = Me.GetControlName(ComponentNameTotalItems)
        If totalItemsTagName IsNot Nothing AndAlso totalItemsTagName.Trim() <> "" Then
            ' The total-items label compositor is created only when its element exists. Its name
            ' is then recorded on the table through the comma-separated PaginationTotalItems
            ' passthrough, and it is given inside attributes tied to the table.
            Dim totalItemsCompositor As XmlElement = Me.FindElement(parent, ComponentNameFieldLabelSuffix, totalItemsTagName)
            If totalItemsCompositor IsNot Nothing Then
                PanelBinderObj.CreateCompositor(totalItemsTagName, ComponentNameFieldLabelSuffix)

                PanelBinderObj.CreateOrUpdateCommaSeperatedPassthroughAttribute(tableTagName, "PaginationTotalItems", totalItemsTagName)

                PanelBinderObj.SetInsideAttributes(totalItemsTagName, tableTagName, False)
            End If

            ' The text part is looked up apart from the label element, but only when a total-items
            ' name exists, because it sits inside that check.
            Dim totalItemsTextTagName As String = Me.GetControlName(ComponentNameTotalItemsText)
            If totalItemsTextTagName IsNot Nothing AndAlso totalItemsTextTagName.Trim() <> "" Then
                Dim totalItemsTextCompositor As XmlElement = Me.FindElement(parent, ComponentAttributeButtonText, totalItemsTextTagName)
                If totalItemsTextCompositor IsNot Nothing Then
                    PanelBinderObj.BindText(totalItemsTextTagName, TotalItemsText, True, tableTagName, False)
                End If
            End If
        End If

        ' Both totals are bound with isInsideItemTemplate set to False, and each returns early
        ' when its group is not selected.
        BindPageTotals(parent, tablePropsList, tableTagName, False)
        BindGrandTotals(parent, tablePropsList, tableTagName, False)

    End Sub

    ' Binds the top skip navigation link
    Private Sub BindSkipNavigationLink()
        ' The link is bound at most once: a null or blank name does nothing, and an existing
        ' compositor with that name is left untouched.
        Dim linkTagName As String = GetControlName(ComponentNameSkipNavigationLink)
        If (linkTagName IsNot Nothing) Then
            If (linkTagName.TrimStart() = "") Then
                Return
            End If
            If (Not PanelBinderObj.CdfComponent.IsCompositorExisting(linkTagName)) Then
                PanelBinderObj.BindHyperLink(linkTagName, SkipNavigationLinkUrl, SkiphyperLinkText, True,
                            SkiphyperLinkText, True, SkipNavigationLinkCssClass, Nothing, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Binds the header user control and, the first time, builds its component definition file. The
    ''' FILE attribute is resolved twice: once against the panel template's folder and once against
    ''' the Shared application folder. The template copy must exist, and it is copied into Shared
    ''' when the Shared copy is missing. The compositor is bound only for new panels or when one
    ''' already exists, and the component XML is generated only if absent, so later runs keep an
    ''' existing definition.
    ''' </summary>
    Private Sub BindHeader()
        '<Header>
        Dim headerTagName As String = Me.GetControlName(ComponentNameHeader)
        If (headerTagName IsNot Nothing) Then
            If (headerTagName.Trim() = "") Then
                Return
            End If
            ' Get the header file.
            Dim headerElement As XmlElement = Me.FindElement(Me.RootNode, "Header", headerTagName)
            If (headerElement IsNot Nothing) Then
                ' FILE is read in the serializer's namespace. GetAttribute returns an empty string
                ' when the attribute is missing, and the blank check below treats that as no
                ' header.
                Dim headerLayoutAttribute As String = headerElement.GetAttribute("FILE", ImlParser.LanrodexXmlSerializer.NameSpaceUri)

                If (headerLayoutAttribute IsNot Nothing AndAlso headerLayoutAttribute.Trim() <> "") Then
                    ' Get the full path to the header in the application
                    Dim headerFilePath As String = FileUtils.GetFullPathFromRelativePath(PanelProps.PanelTemplateObj.FilePath, headerLayoutAttribute)
                    Dim headerFileAbsolutePath As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), headerLayoutAttribute)
                    ' Nothing is bound when the template copy of the header is missing, even if a
                    ' Shared copy exists.
                    If IO.File.Exists(headerFilePath) Then
                        If Not IO.File.Exists(headerFileAbsolutePath) Then
                            ' The Common folder might have been updated in AppWizard, copy the header file from Common directory 
                            ' to shared directory
                            Dim text As String = CommonUtils.ReadTextFile(headerFilePath)
                            SharedUtils.WriteTextFile(headerFileAbsolutePath, text, False, True, "UTF8")
                        End If

                        If (PanelProps.IsNew OrElse PanelBinderObj.CompositorExists(headerTagName)) Then
                            ' The layout path is stored with backslash separators, so a relative
                            ' value such as a/b.ascx is bound as a\b.ascx.
                            PanelBinderObj.BindHeader(headerTagName, headerLayoutAttribute.Replace("/", "\"), Nothing, False)
                            Dim headerFileName As String = System.IO.Path.GetFileNameWithoutExtension(headerFilePath)
                            Dim directoryAbsoluteFilePath As String = AppWizardUtils.ExtractDirectoryName(headerFileAbsolutePath)
                            Dim componentDirectory As String = IO.Path.GetFileName(IO.Path.GetDirectoryName(directoryAbsoluteFilePath))
                            ' The component XML is named after the header file without its
                            ' extension and is placed in the application folder named by
                            ' componentDirectory.
                            Dim componentPath As String = SharedUtils.GetApplicationPath(componentDirectory, headerFileName & ".xml", "")
                            If Not IO.File.Exists(componentPath) Then
                                Dim headerAbsoluteComponentName As String = headerFileName
                                Dim linkElementName As String = "Header"
                                Dim linkDescription As String = "(Description)"
                                Dim parser As New ImlParser.FastImlParser()
                                ' The Shared copy of the header is parsed and serialized back to
                                ' XML. The logo is bound from that tree into the new component
                                ' before the component is written out, and the XmlSerializer field
                                ' is replaced on the way.
                                Dim lanrodexRoot As ImlParser.LanrodexRootElement = parser.ParseFile(headerFileAbsolutePath)
                                XmlSerializer = New ImlParser.LanrodexXmlSerializer()
                                Dim linkRootElement As XmlElement = CType(XmlSerializer.Visit(lanrodexRoot), XmlElement)
                                Dim headerComponent As Cdf.ComponentDefinition = CreateComponent(headerFileName, headerAbsoluteComponentName, directoryAbsoluteFilePath, componentDirectory, linkElementName, linkDescription)

                                BindLogo(linkRootElement, headerComponent)

                                headerComponent.PrintToFile(componentPath)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub BindFooter()
        '<Footer>
        Dim footerTagName As String = Me.GetControlName(ComponentNameFooter)
        If (footerTagName IsNot Nothing) Then
            If (footerTagName.Trim() = "") Then
                Return
            End If
            ' Get the footer file.
            Dim footerElement As XmlElement = Me.FindElement(Me.RootNode, "Footer", footerTagName)
            If (footerElement IsNot Nothing) Then
                Dim footerLayoutAttribute As String = footerElement.GetAttribute("FILE", ImlParser.LanrodexXmlSerializer.NameSpaceUri)
                'There is a file attribute but no specified file.
                If (footerLayoutAttribute IsNot Nothing AndAlso footerLayoutAttribute.Trim() <> "") Then
                    ' Get the full path to the footer in the application
                    Dim footerFilePath As String = FileUtils.GetFullPathFromRelativePath(PanelProps.PanelTemplateObj.FilePath, footerLayoutAttribute)
                    Dim footerFileAbsolutePath As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), footerLayoutAttribute)
                    If IO.File.Exists(footerFilePath) Then
                        If Not IO.File.Exists(footerFileAbsolutePath) Then
                            ' The Common folder might have been updated in AppWizard, copy the footer file from Common directory 
                            ' to shared directory
                            Dim text As String = CommonUtils.ReadTextFile(footerFilePath)
                            SharedUtils.WriteTextFile(footerFileAbsolutePath, text, False, True, "UTF8")
                        End If

                        ' As with the header, a panel that is not new binds the footer only if its
                        ' compositor is already there, so a footer removed from an existing panel
                        ' is not added back.
                        If (PanelProps.IsNew OrElse PanelBinderObj.CompositorExists(footerTagName)) Then
                            ' Bind the footer control
                            PanelBinderObj.BindFooter(footerTagName, footerLayoutAttribute.Replace("/", "\"), Nothing, False)
                            Dim footerFileName As String = IO.Path.GetFileNameWithoutExtension(footerFilePath)
                            Dim linkAbsoluteName As String = footerFileName
                            Dim directoryAbsoluteFilePath As String = AppWizardUtils.ExtractDirectoryName(footerFileAbsolutePath)
                            Dim componentDirectory As String = IO.Path.GetFileName(IO.Path.GetDirectoryName(directoryAbsoluteFilePath))
                            Dim linkElementName As String = "Footer"
                            Dim linkDescription As String = "(Description)"
                            Dim componentPath As String = SharedUtils.GetApplicationPath(componentDirectory, footerFileName & ".xml", "")
                            If Not IO.File.Exists(componentPath) Then
                                Dim parser As New ImlParser.FastImlParser()
                                Dim lanrodexRoot As ImlParser.LanrodexRootElement = parser.ParseFile(footerFileAbsolutePath)
                                XmlSerializer = New ImlParser.LanrodexXmlSerializer()
                                Dim linkRootElement As XmlElement = CType(XmlSerializer.Visit(lanrodexRoot), XmlElement)
                                Dim linkCompDef As Cdf.ComponentDefinition = CreateComponent(footerFileName, linkAbsoluteName, directoryAbsoluteFilePath, componentDirectory, linkElementName, linkDescription)
                                PanelBinder.BindHTML(ComponentNameCopyright, "Copyright © " & System.DateTime.Now.ToString("yyyy") & " Your Company Name. All rights reserved.", False, Nothing, False, linkCompDef)
                                linkCompDef.PrintToFile(componentPath)

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the sign-in user control and then its OK and Cancel buttons. Unlike the header and
    ''' footer, the control is bound only when the Shared copy of its layout file exists, and
    ''' nothing is copied into Shared.
    ''' </summary>
    Private Sub BindSignIn()
        ' Bind a user control if one was selected.
        Dim userControlTagName As String = Me.GetControlName(ComponentNameSignIn)
        If userControlTagName IsNot Nothing AndAlso userControlTagName.Trim() <> "" Then
            ' Get the control file.
            Dim userControlElement As XmlElement = Me.FindElement(Me.RootNode, "USE", userControlTagName)
            If userControlElement IsNot Nothing Then
                Dim userControlLayoutAttribute As String = userControlElement.GetAttribute("FILE", ImlParser.LanrodexXmlSerializer.NameSpaceUri)
                If userControlLayoutAttribute IsNot Nothing AndAlso userControlLayoutAttribute.Trim() <> "" Then
                    ' Get the full path to the user control in the application
                    Dim userControlPath As String = FileUtils.GetFullPathFromRelativePath(PanelProps.PanelTemplateObj.FilePath, userControlLayoutAttribute)
                    Dim userControlAbsolutePath As String = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), userControlLayoutAttribute)
                    If IO.File.Exists(userControlAbsolutePath) Then
                        'Bind the signin control
                        PanelBinderObj.CreateCompositor(userControlTagName, "UserControl")
                        ' The Layout attribute receives the relative path with forward slashes
                        ' turned into backslashes, in the same way as the header and footer.
                        PanelBinderObj.CreateOrUpdateCompositorAttribute(userControlTagName, "Layout", userControlLayoutAttribute.Replace("/", "\"))
                    End If
                End If
            End If
        End If

        ' Bind the OK button if there is one.
        If PanelProps.OKButtonSelected Then
            Dim okButtonName As String = Me.GetControlName(ComponentNameOkButton)
            If okButtonName IsNot Nothing AndAlso okButtonName.Trim() <> "" Then
                Dim cannedCommandArgs As ArrayList = New ArrayList(1)
                cannedCommandArgs.Add(NamingPolicy.GetControlIdFromComponentName(ComponentNameSignIn))
                ' OK is bound under ComponentNameSignIn with the login command and a canned
                ' argument holding the sign-in control's ID. It uses the root node as the element
                ' to search, and it does not depend on the user control having been bound above.
                BindButton(CType(Me.RootNode, XmlElement), ComponentNameSignIn, "UserControl", "", okButtonName, okButtonName, Boolean.TrueString, ButtonLoginCommmandName, "", cannedCommandArgs, "", "", "", "", False, OKButtonText, True,
                            PanelProps.PanelTemplateObj.FilePath, True, Nothing, False, Nothing, Nothing, Nothing)
            End If
        End If

        ' Bind the Cancel button if there is one.
        If PanelProps.CancelButtonSelected Then
            Dim cancelButtonName As String = Me.GetControlName(ComponentNameCancelButton)
            If cancelButtonName IsNot Nothing AndAlso cancelButtonName.Trim() <> "" Then
                ' Cancel redirects to ButtonRedirectURL and is bound under the page consumers with
                ' the Page type rather than under the sign-in control.
                BindButton(CType(Me.RootNode, XmlElement), ParentPageConsumers, "Page", "", cancelButtonName, cancelButtonName, Boolean.FalseString, ButtonRedirectCommandName, "", Nothing,
                                ButtonRedirectURL, "", "", "", False, CancelButtonText, True, LinkButtonCssClass,
                                PanelProps.PanelTemplateObj.FilePath, False, True, Nothing, False, PanelBinderObj, Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds or removes one label per field. For filter labels the field's Filter flag decides;
    ''' otherwise a field needs both ShowField and ShowLabel. An enabled label is bound only when
    ''' its element is found in parent, and sorting is allowed only when enableSorting is set and
    ''' the field is Sortable. A disabled field has any existing label compositor removed, so
    ''' switching a field off also clears its earlier binding.
    ''' </summary>
    Private Sub BindFieldLabels(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String, ByVal enableSorting As Boolean, ByVal IsFilterLabel As Boolean, ByVal genTagName As String, ByVal isInsideItemTemplate As Boolean)
        ' Bind the field labels.
        Dim tableProperty As TableProperties
        For Each tableProperty In tablePropsList

            ' Process the field if it is enabled for the component.
            Dim enabled As Boolean = True
            If IsFilterLabel Then
                enabled = tableProperty.Filter
            ElseIf Not tableProperty.ShowField OrElse Not tableProperty.ShowLabel Then
                enabled = False
            End If
            ' The name is resolved before the enabled check because both branches need it.
            Dim fieldLabelTagName As String = Me.GetControlName(tableProperty.FieldName, genTagName)
            If enabled Then

                ' Bind the label if there is one.
                If fieldLabelTagName IsNot Nothing AndAlso fieldLabelTagName.Trim() <> "" Then
                    Dim labelElement As XmlElement = Me.FindElement(parent, ComponentNameFieldLabel, fieldLabelTagName)
                    If labelElement IsNot Nothing Then
                        ' The column is looked up by any of its names, and its display name is
                        ' combined with the property's DisplayName before binding.
                        Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition = tablePropsList.TableDef.GetColumnByAnyName(tableProperty.FieldName)
                        Dim displayName As String = PanelBinder.GetDisplayName(column, tableProperty.DisplayName)
                        If enableSorting Then
                            PanelBinderObj.BindFieldLabel(fieldLabelTagName, tableTagName, tableTagName, tableProperty.Sortable, displayName, column, tableTagName, isInsideItemTemplate)
                        Else
                            PanelBinderObj.BindFieldLabel(fieldLabelTagName, tableTagName, tableTagName, False, displayName, column, tableTagName, isInsideItemTemplate)
                        End If
                    End If
                End If
            Else
                ' Remove the label if there is one.
                If fieldLabelTagName IsNot Nothing AndAlso fieldLabelTagName.Trim() <> "" Then
                    If PanelBinderObj.CompositorExists(fieldLabelTagName) Then
                        PanelBinderObj.RemoveCompositor(fieldLabelTagName)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binds one FieldValue per shown field whose element is found in parent, passing the field's
    ''' Editable flag. Hidden fields are skipped without any existing binding being removed, which
    ''' differs from BindFieldLabels.
    ''' </summary>
    Private Sub BindFieldValues(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal genTagName As String, ByVal parentTagName As String, ByVal isInsideItemTemplate As Boolean)
        ' Bind the field values.
        Dim tableProperty As TableProperties
        For Each tableProperty In tablePropsList

            ' Process the field if it is enabled for the component.
            If tableProperty.ShowField Then

                ' Bind a value if there is one.
                Dim fieldValueTagName As String = Me.GetControlName(tableProperty.FieldName, genTagName)
                If fieldValueTagName IsNot Nothing AndAlso fieldValueTagName.Trim() <> "" Then
                    Dim valueElement As XmlElement = Me.FindElement(parent, "FieldValue", fieldValueTagName)
                    If valueElement IsNot Nothing Then
                        PanelBinderObj.BindFieldValue(fieldValueTagName, tablePropsList.TableDef.GetColumnByAnyName(tableProperty.FieldName), tableProperty.Editable, False, parentTagName, isInsideItemTemplate)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces each shown field's alignment element in parent with a text node holding a style
    ''' attribute. After this runs the element is gone from the layout tree, so a second call finds
    ''' nothing to replace. Center always gives text-align: center. Under a right-to-left theme Left
    ''' maps to right alignment; otherwise Right does. Every other case yields an empty text node.
    ''' </summary>
    Private Sub BindAlignments(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal componentName As String)
        ' Bind the field alignments.
        Dim replacementTextStartTag As String
        Dim replacementText As XmlText
        Dim isRightToLeft As Boolean
        Dim tableProperty As TableProperties
        For Each tableProperty In tablePropsList

            ' Process the field if it is enabled for the component.
            If tableProperty.ShowField Then

                ' Bind the alignment if one is given.
                Dim alignTagName As String = Me.GetControlName(tableProperty.FieldName, componentName)
                If alignTagName IsNot Nothing AndAlso alignTagName.Trim() <> "" Then
                    Dim alignElement As XmlElement = Me.FindElement(parent, ComponentNameAlignSuffix, alignTagName)
                    If alignElement IsNot Nothing Then

                        ' Set the style of the <GEN:ALIGN> element.
                        replacementTextStartTag = ""
                        If tableProperty.Justification = TableProperties.JustificationChoices.Center Then
                            replacementTextStartTag = "style=""text-align: center;"""
                        Else
                            isRightToLeft = AppWizardUtils.IsRightToLeftTheme(Me.PanelProps.PanelTemplateObj.Theme)
                            ' Example: a field set to Left under a right-to-left theme gets
                            ' style="text-align: right;", while the same field under a
                            ' left-to-right theme gets an empty string.
                            If (Not isRightToLeft AndAlso tableProperty.Justification = TableProperties.JustificationChoices.Right) OrElse
                                (isRightToLeft AndAlso
                                 tableProperty.Justification = TableProperties.JustificationChoices.Left) Then
                                replacementTextStartTag = "style=""text-align: right;"""
                            End If
                        End If
                        replacementText = parent.OwnerDocument.CreateTextNode(replacementTextStartTag)

                        ' ReplaceChild requires alignElement to be a direct child of parent, and
                        ' the new text node keeps the element's place among its siblings.
                        parent.ReplaceChild(replacementText, alignElement)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binds a page total for each field marked both PageTotal and ShowField whose FieldStatistic
    ''' element sits inside the page total group. It then adds the page total label text if no
    ''' compositor with that name exists yet. A blank group name or a missing group element ends the
    ''' method before any binding.
    ''' </summary>
    Private Sub BindPageTotals(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String, ByVal isInsideItemTemplate As Boolean)
        ' Bind the page totals if a page total group was selected.
        Dim pageTotalGroupTagName As String = Me.GetControlName(ComponentNamePageTotalGroup)
        If pageTotalGroupTagName IsNot Nothing Then
            If (pageTotalGroupTagName.Trim() = "") Then
                Return
            End If
            Dim pageTotalLabelTagName As String = Me.GetControlName("PageTotalLabel")
            Dim pageTotalGroupElement As XmlElement = Me.FindElement(parent, ComponentTypeGroup, pageTotalGroupTagName)
            If pageTotalGroupElement Is Nothing Then
                Return
            End If

            Dim tableProperty As TableProperties
            For Each tableProperty In tablePropsList
                ' A field marked PageTotal but hidden gets no page total, even if its statistic
                ' element is in the layout.
                If tableProperty.PageTotal AndAlso tableProperty.ShowField Then
                    Dim fieldTagName As String = Me.GetControlName(tableProperty.FieldName, "PageTotal")
                    If fieldTagName IsNot Nothing AndAlso fieldTagName.Trim() <> "" Then
                        Dim fieldStatisticElement As XmlElement = Me.FindElement(pageTotalGroupElement, "FieldStatistic", fieldTagName)
                        If fieldStatisticElement IsNot Nothing Then
                            PanelBinderObj.BindPageTotal(fieldTagName, tablePropsList.TableDef.GetColumnByAnyName(tableProperty.FieldName), tableTagName,
                                                         isInsideItemTemplate)
                        End If
                    End If
                End If
            Next
            ' The label text is bound whenever the group element exists, even if no field
            ' qualified for a total.
            If Not PanelBinderObj.CompositorExists(pageTotalLabelTagName) Then
                PanelBinderObj.BindPageTotalText(pageTotalLabelTagName, tableTagName, isInsideItemTemplate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as BindPageTotals, driven by the GrandTotal flag, the grand total
    ''' group element and the GrandTotalLabel name.
    ''' </summary>
    Private Sub BindGrandTotals(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String, ByVal isInsideItemTemplate As Boolean)
        ' Bind the grand totals if a grand total group was selected.
        Dim grandTotalGroupTagName As String = Me.GetControlName(ComponentNameGrandTotalGroup)
        If grandTotalGroupTagName IsNot Nothing Then
            If (grandTotalGroupTagName.Trim() = "") Then
                Return
            End If
            Dim grandTotalLabelTagName As String = Me.GetControlName("GrandTotalLabel")
            Dim grandTotalGroupElement As XmlElement = Me.FindElement(parent, ComponentTypeGroup, grandTotalGroupTagName)
            If grandTotalGroupElement Is Nothing Then
                Return
            End If

            Dim tableProperty As TableProperties
            For Each tableProperty In tablePropsList
                If tableProperty.GrandTotal AndAlso tableProperty.ShowField Then
                    Dim fieldTagName As String = Me.GetControlName(tableProperty.FieldName, "GrandTotal")
                    If fieldTagName IsNot Nothing AndAlso fieldTagName.Trim() <> "" Then
                        Dim fieldStatisticElement As XmlElement = Me.FindElement(grandTotalGroupElement, "FieldStatistic", fieldTagName)
                        If fieldStatisticElement IsNot Nothing Then
                            PanelBinderObj.BindGrandTotal(fieldTagName, tablePropsList.TableDef.GetColumnByAnyName(tableProperty.FieldName), tableTagName,
                                                          isInsideItemTemplate)
                        End If
                    End If
                End If
            Next
            ' Because of the existence check, the label text is bound once and later runs keep the
            ' existing label compositor.
            If Not PanelBinderObj.CompositorExists(grandTotalLabelTagName) Then
                PanelBinderObj.BindGrandTotalText(grandTotalLabelTagName, tableTagName, isInsideItemTemplate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a FieldStatistic compositor with its type, scope, table and field only when none
    ''' with that name exists. An existing compositor keeps its old attributes, so later calls with
    ''' different values have no effect.
    ''' </summary>
    Private Sub CreateFieldStatistic(ByVal fieldStatisticName As String, ByVal fieldStatisticType As String, ByVal fieldStatisticScope As String,
        ByVal tableName As String, ByVal fieldName As String)
        If Not PanelBinderObj.CompositorExists(fieldStatisticName) Then
            PanelBinderObj.CreateCompositor(fieldStatisticName, "FieldStatistic")
            PanelBinderObj.CreateOrUpdateCompositorAttribute(fieldStatisticName, "FieldStatisticType", fieldStatisticType)
            PanelBinderObj.CreateOrUpdateCompositorAttribute(fieldStatisticName, "FieldStatisticScope", fieldStatisticScope)
            PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(fieldStatisticName, ComponentNameTableSuffix, tableName)
            PanelBinderObj.CreateOrUpdateCompositorPassthroughAttribute(fieldStatisticName, "Field", fieldName)
        End If
    End Sub

End Class
End Namespace
