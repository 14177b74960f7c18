' Binds the buttons, filters, icons and titles of a panel template's GEN-namespace XML to
' compositors on the panel binder, and manages the control names and redirect URLs those bindings
' use. Template elements are located by FindElement, whose XPath matches a GEN element type and an
' optional GEN:NAME. Their names come from PanelProps.ControlNamesMap through keys built by
' GenerateKey. New names come from GenerateUniqueControlName, which records each result in both
' the name map and PanelProps.UsedControlNames, so later lookups for the same key return the same
' name. Redirect helpers prefer a URL already set on the table properties, then a generated page
' that exists on disk, and otherwise an instruction URL.
Imports GalvaVik.Designer.CustomEventManagement
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.Theme
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.ProjectManagement
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace Designer
Partial Friend Class PanelBuilder
#Region "Internal Constants"
#End Region

    ''' <summary>
    ''' Binds one filter control per filterable column, then the shared filter button. The button is
    ''' told which filters display as text boxes so it can work with them.
    ''' </summary>
    Private Sub BindFieldFilters(ByVal parent As XmlElement, ByVal parentName As String, ByVal connectorName As String, ByVal tablePropsList As TablePropertiesList, ByVal tableTagName As String, ByVal isInsideItemTemplate As Boolean)
        Dim filterButtonName As String
        Dim tableProps As TableProperties
        Dim textBoxFilters As New ArrayList()
        Dim filterName As String
        Dim filterElement As XmlElement
        Dim columnDef As ColumnDefinition
        Dim displayStyle, buttonType, captureBegin, captureEnd, imageUrl, relativePath As String

        ' Only properties flagged as Filter are considered; a column is skipped when it has no
        ' mapped control name or no matching element in the template.
        For Each tableProps In tablePropsList
            If tableProps.Filter Then
                filterName = GetControlName(tableProps.FieldName, ComponentNameFieldFilter)
                If filterName IsNot Nothing AndAlso filterName.Trim() <> "" Then
                    filterElement = Me.FindElement(parent, ComponentNameFieldFilter, filterName)
                    If filterElement IsNot Nothing Then
                        columnDef = tablePropsList.TableDef.GetColumnByAnyName(tableProps.FieldName)
                        ' Columns that can take a range filter are left unbound here, so they
                        ' never reach the text-box list either.
                        If Not AppWizardUtils.CanHaveRangeFilter(tablePropsList.TableDef, columnDef) Then
                            PanelBinderObj.BindFieldFilter(filterName, tableTagName, parentName, columnDef, tableTagName, isInsideItemTemplate, tablePropsList.TableDef, Nothing, Nothing, Nothing)
                            ' The display style is read back from the compositor the bind just
                            ' created; filters without a FieldDisplayStyle attribute are not
                            ' collected.
                            If PanelBinderObj.CompositorAttributeExists(filterName, "FieldDisplayStyle") Then
                                displayStyle = PanelBinderObj.GetCompositorAttribute(filterName, "FieldDisplayStyle")
                                If displayStyle = "TextBox" Then
                                    textBoxFilters.Add(filterName)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' The filter button name is resolved with the table name as object name, so one button per
        ' table is expected.
        filterButtonName = GetControlName("FilterButton")
        If filterButtonName IsNot Nothing AndAlso filterButtonName.Trim() <> "" Then
            buttonType = GetButtonType(filterButtonName, parent)
            ' Reading the image URL also strips the GEN image URL attribute from the template
            ' element, so a second call for the same button returns Nothing.
            imageUrl = GetButtonImageURL(filterButtonName, parent)
            relativePath = GetButtonRelativePath(filterButtonName, parent)
            PanelBinderObj.BindFieldFilterButton(filterButtonName, buttonType, imageUrl, relativePath, textBoxFilters, tableTagName, ComponentNameTableSuffix, tableTagName, isInsideItemTemplate)
            ' The capture begin and end names are passed to SplitCapture together with the filter
            ' button name; either may be Nothing when the map has no entry.
            captureBegin = GetControlName(ComponentNameFilterCaptureBegin)
            captureEnd = GetControlName(ComponentNameFilterCaptureEnd)
            SplitCapture(parent, captureBegin, captureEnd, tableTagName, filterButtonName)
        End If
    End Sub

    ''' <summary>
    ''' Binds the icon image of a table title or a dialog, depending on isTableTitle, and sets its
    ''' ImageUrl according to the panel type.
    ''' </summary>
    Private Sub BindDialogIcon(ByVal parent As XmlElement, ByVal isTableTitle As Boolean, ByVal parentControlName As String)
        Dim iconElement As XmlElement
        Dim iconName As String
        If isTableTitle Then
            iconName = GetControlName(ComponentNameTableIcon)
        Else
            iconName = GetControlName(ComponentNameDialogIcon)
        End If
        ' A name missing from the map (Nothing) or a blank name both mean the template has no icon
        ' to bind.
        If iconName IsNot Nothing Then
            If iconName.Trim() = "" Then
                Return
            End If
            iconElement = Me.FindElement(parent, "Image", iconName)
            If iconElement IsNot Nothing Then
                Dim themeName As String = GetThemeName()
                PanelBinderObj.CreateCompositor(iconName, "Image")
                ' Add and edit panel types get the edit icon, show types get the view icon; any
                ' other panel type leaves ImageUrl unset on the new compositor.
                Select Case PanelProps.PanelTemplateObj.PanelType
                    Case "Add One Record", "Edit One Record", "Edit Multiple Records"
                        PanelBinderObj.CreateOrUpdateCompositorAttribute(iconName, "ImageUrl", EditIconPath)
                    Case "Show One Record", "Show Multiple Records", "Show Gallery"
                        PanelBinderObj.CreateOrUpdateCompositorAttribute(iconName, "ImageUrl", ViewIconPath)
                End Select
                ' Marks the icon as lying inside parentControlName so that the binder nests it
                ' under that control.
                PanelBinderObj.SetInsideAttributes(iconName, parentControlName, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the title HTML element of a table or dialog through the panel binder, passing the
    ''' table name and panel type the binder needs for the title text.
    ''' </summary>
    Private Sub BindDialogTitle(ByVal parent As XmlElement, ByVal tablePropsList As TablePropertiesList, ByVal parentTagName As String, ByVal isTableTitle As Boolean)
        Dim titleElement As XmlElement
        Dim titleName As String
        If isTableTitle Then
            titleName = GetControlName(ComponentNameTableTitle)
        Else
            titleName = GetControlName(ComponentNameDialogTitle)
        End If
        If titleName IsNot Nothing Then
            If titleName.Trim() = "" Then
                Return
            End If
            titleElement = Me.FindElement(parent, "Html", titleName)
            If titleElement IsNot Nothing Then
                ' The table name stays empty when the panel has no table definition, for example a
                ' panel not tied to a table.
                Dim tableName As String = ""
                If PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.TableDef IsNot Nothing Then
                    tableName = PanelProps.TablePropsList.TableDef.TableName
                End If
                PanelBinderObj.BindDialogTitle(titleName, tableName, PanelProps.PanelTemplateObj.PanelType, isTableTitle, False, parentTagName, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that uses the link button CSS class, the default PanelBinderObj and no
    ''' event creation.
    ''' </summary>
    Private Sub BindButton(ByVal parent As XmlElement, ByVal consumerName As String, ByVal consumerType As String, ByVal commonAncestorName As String, ByVal compositorButtonName As String, ByVal actualButtonName As String, ByVal causesValidation As String, ByVal commandName As String, ByVal commandArgument As String, ByVal consumers As ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal imageUrl As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal containerFilePath As String, ByVal ignoreEdit As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, Optional ByVal ConfirmMsg As String = Nothing, Optional ByVal onmouseover As String = Nothing, Optional ByVal onmouseout As String = Nothing)
        BindButton(parent, consumerName, consumerType, commonAncestorName, compositorButtonName, actualButtonName, causesValidation, commandName, commandArgument, consumers, redirectURL, redirectArgument, imageUrl, toolTip, isToolTipFromResource, text, isTextFromResource, LinkButtonCssClass, containerFilePath, False, ignoreEdit, insideControlName, isInsideItemTemplate, PanelBinderObj, ConfirmMsg, onmouseover, onmouseout)
    End Sub

    ''' <summary>
    ''' Binds one button, searching first for a Button element and then for an ImageButton. A Button
    ''' that refers to a shared IML file also ensures that the file is in the Shared folder and that
    ''' it has a component definition. If neither element is found, nothing is bound.
    ''' </summary>
    Private Sub BindButton(ByVal parent As XmlElement, ByVal consumerName As String, ByVal consumerType As String, ByVal commonAncestorName As String, ByVal compositorButtonName As String, ByVal actualButtonName As String, ByVal causesValidation As String, ByVal commandName As String, ByVal commandArgument As String, ByVal consumers As ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal imageUrl As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal cssClass As String, ByVal containerFilePath As String, ByVal createEvents As Boolean, ByVal ignoreEdit As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal panel As PanelBinder, Optional ByVal ConfirmMsg As String = Nothing, Optional ByVal onmouseover As String = Nothing, Optional ByVal onmouseout As String = Nothing)
        Dim buttonElement As XmlElement
        Dim buttonType As String = "Button"
        buttonElement = Me.FindElement(parent, "Button", actualButtonName)
        If buttonElement Is Nothing Then
            buttonType = "ImageButton"
            buttonElement = Me.FindElement(parent, "ImageButton", actualButtonName)
            If buttonElement IsNot Nothing Then
                ' For image buttons, blank caller values for imageUrl and cssClass are filled from
                ' the element's own GEN attributes; a caller value wins.
                If imageUrl Is Nothing OrElse imageUrl.Trim() = "" Then
                    Dim imageUrlAttr As XmlAttribute = buttonElement.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeImageURL))
                    If imageUrlAttr IsNot Nothing Then
                        imageUrl = imageUrlAttr.InnerText
                    End If
                End If
                If cssClass Is Nothing OrElse cssClass.Trim() = "" Then
                    Dim cssClassAttr As XmlAttribute = buttonElement.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeCssClass))
                    If cssClassAttr IsNot Nothing Then
                        cssClass = cssClassAttr.InnerText
                    End If
                End If
            End If
        End If
        If buttonElement IsNot Nothing Then
            Dim compositorExists As Boolean = False
            compositorExists = panel.CompositorExists(compositorButtonName)
            ' On an existing panel, a button whose compositor is missing is skipped when
            ' ignoreEdit is set. New panels always bind.
            If Not compositorExists AndAlso Not PanelProps.IsNew Then
                If ignoreEdit Then
                    Return
                End If
            End If
            Dim relativeFilePath As String = ""
            ' Only plain Button elements carry a FILE attribute; for ImageButton the relative path
            ' stays empty and is passed on as such.
            If buttonType = "Button" Then
                relativeFilePath = buttonElement.GetAttribute("FILE", LanrodexXmlSerializer.NameSpaceUri)
                If relativeFilePath IsNot Nothing AndAlso relativeFilePath.Trim() <> "" Then
                    Dim sharedFilePath As String
                    ' The source path is resolved against the container file's location, and the
                    ' shared path against the application's Shared directory. The same relative
                    ' path therefore maps into both trees.
                    Dim sourceFilePath As String = FileUtils.GetFullPathFromRelativePath(containerFilePath, relativeFilePath)
                    sharedFilePath = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationPath("Shared", "", ""), relativeFilePath)
                    If File.Exists(sourceFilePath) Then
                        Dim cdfFilePath, description, displayName, generateDirectory, layout, componentName As String
                        Dim isCopied As Boolean = False
                        Dim componentType As String
                        ' The source file is copied into Shared only when the shared copy does not
                        ' exist yet; isCopied records this for the rewrite at the end.
                        If Not File.Exists(sharedFilePath) Then
                            Dim fileText As String = CommonUtils.ReadTextFile(sourceFilePath)
                            SharedUtils.WriteTextFile(sharedFilePath, fileText, False, True, "UTF8")
                            isCopied = True
                        End If
                        componentName = Path.GetFileNameWithoutExtension(sourceFilePath)
                        displayName = componentName
                        layout = AppWizardUtils.ExtractDirectoryName(sharedFilePath)
                        ' The generate directory is the name of the folder that contains the
                        ' layout directory, taken from the shared file's path.
                        generateDirectory = Path.GetFileName(Path.GetDirectoryName(layout))
                        componentType = "Button"
                        description = "(Description)"
                        cdfFilePath = SharedUtils.GetApplicationPath(generateDirectory, componentName & ".xml", "")
                        ' A component definition is built only when its XML file is absent, so
                        ' existing definitions are never overwritten here.
                        If Not File.Exists(cdfFilePath) Then
                            Dim component As ComponentDefinition = CreateComponent(componentName, displayName, layout, generateDirectory, componentType, description)
                            ' The component receives a LinkButton compositor named Button,
                            ' matching the LinkButton element looked up in the parsed shared file
                            ' below.
                            PanelBinder.CreateCompositor("Button", "LinkButton", component)
                            Dim buttonRoot As XmlNode
                            Dim linkButton As XmlElement
                            Dim lanrodexRoot As LanrodexRootElement
                            Dim parser As New FastImlParser()
                            lanrodexRoot = parser.ParseFile(sharedFilePath)
                            ' The serializer field is replaced on each build, and the later
                            ' GetImlDocument call depends on this same instance.
                            XmlSerializer = New LanrodexXmlSerializer()
                            buttonRoot = CType(XmlSerializer.Visit(lanrodexRoot), XmlNode)
                            linkButton = Me.FindElement(buttonRoot, "LinkButton", "Button")
                            If linkButton IsNot Nothing Then
                                ' A CSS class given by the caller has priority; otherwise the
                                ' class comes from the shared file's LinkButton. It may stay blank
                                ' when neither has one.
                                If cssClass Is Nothing OrElse cssClass.Trim() = "" Then
                                    Dim cssAttr As XmlAttribute = linkButton.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeCssClass))
                                    If cssAttr IsNot Nothing Then
                                        cssClass = cssAttr.InnerText
                                    End If
                                End If
                                PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("Button", ComponentAttributeCssClass, cssClass, component)
                            End If
                            component.PrintToFile(cdfFilePath)
                            ' Only a file copied in this call is re-serialized. It is rewritten
                            ' just when the text differs and PageUtils allows the write.
                            If isCopied Then
                                Dim imlDocument As String = XmlSerializer.GetImlDocument(CType(buttonRoot, XmlElement))
                                If Not PageUtils.AreFileAndStringIdentical(sharedFilePath, imlDocument) AndAlso PageUtils.IsWriteAllowed(sharedFilePath, False, True, "saved", False) Then
                                    SharedUtils.WriteTextFile(sharedFilePath, imlDocument, False, True, "UTF8")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Final bind step for both button kinds; relativeFilePath is empty unless a Button
            ' with a FILE attribute was found.
            panel.BindButton(compositorButtonName, buttonType, consumerName, consumerType, commonAncestorName, imageUrl, cssClass, causesValidation, commandName, createEvents, commandArgument, consumers, redirectURL, redirectArgument, toolTip, isToolTipFromResource, text, isTextFromResource, relativeFilePath, insideControlName, isInsideItemTemplate, ConfirmMsg, onmouseover, onmouseout)
        End If
    End Sub

    ''' <summary>
    ''' Returns Button or ImageButton depending on which element type exists with that name, with
    ''' Button checked first; Nothing when neither exists.
    ''' </summary>
    Private Function GetButtonType(ByVal buttonName As String, ByVal parent As XmlElement) As String
        Dim buttonElement As XmlElement
        Dim buttonType As String = Nothing
        buttonElement = Me.FindElement(parent, "Button", buttonName)
        If buttonElement Is Nothing Then
            buttonElement = Me.FindElement(parent, "ImageButton", buttonName)
            If buttonElement IsNot Nothing Then
                buttonType = "ImageButton"
            End If
        Else
            buttonType = "Button"
        End If
        Return buttonType
    End Function

    ''' <summary>
    ''' Reads the GEN image URL of an ImageButton and removes the attribute from the element. Later
    ''' readers of the template therefore no longer see it.
    ''' </summary>
    Private Function GetButtonImageURL(ByVal buttonName As String, ByVal parent As XmlElement) As String
        Dim buttonElement As XmlElement
        Dim imageUrl As String = Nothing
        buttonElement = Me.FindElement(parent, "ImageButton", buttonName)
        If buttonElement IsNot Nothing Then
            Dim imageUrlAttr As XmlAttribute = buttonElement.Attributes("GEN:" & StringUtils.InvariantUCase(ComponentAttributeImageURL))
            If imageUrlAttr IsNot Nothing Then
                imageUrl = imageUrlAttr.InnerText
                buttonElement.RemoveAttribute("GEN:" & StringUtils.InvariantUCase(ComponentAttributeImageURL))
            End If
        End If
        Return imageUrl
    End Function

    ''' <summary>
    ''' Returns the FILE attribute in the serializer namespace for a Button element. GetAttribute
    ''' yields an empty string when the attribute is absent, and the result is Nothing when no such
    ''' Button exists.
    ''' </summary>
    Private Function GetButtonRelativePath(ByVal buttonName As String, ByVal parent As XmlElement) As String
        Dim buttonElement As XmlElement
        Dim relativePath As String = Nothing
        buttonElement = Me.FindElement(parent, "Button", buttonName)
        If buttonElement IsNot Nothing Then
            relativePath = buttonElement.GetAttribute("FILE", LanrodexXmlSerializer.NameSpaceUri)
        End If
        Return relativePath
    End Function

    ''' <summary>
    ''' Removes the first Template element found under the root node; nothing happens when there is
    ''' none.
    ''' </summary>
    Private Sub RemoveTemplateTag()
        Dim templateElement As XmlElement = FindTemplateElement(RootNode)
        If templateElement IsNot Nothing Then
            templateElement.ParentNode.RemoveChild(templateElement)
        End If
    End Sub

    Private Sub UpdateTemplateTag()
        Dim templateElement As XmlElement = FindTemplateElement(RootNode)
        If templateElement IsNot Nothing Then
            Dim relativePath As String
            ' The themes path is taken for the Theme option at the large device size; the template
            ' path is made relative to it.
            Dim themesPath As String = SharedUtils.GetDesignThemesPath(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), "")
            relativePath = FileUtils.GetRelativePathFromFullPath(themesPath, PanelProps.PanelTemplateObj.FilePath)
            ' Backslashes become forward slashes so the stored FILE path uses URL-style
            ' separators.
            templateElement.SetAttribute("FILE", relativePath.Replace("\", "/"))
        End If
    End Sub

    ''' <summary>
    ''' For place-holder generation only, marks the table or record component element with TYPE
    ''' PlaceHolder. Other panel types, or a missing element, are left unchanged.
    ''' </summary>
    Private Sub UpdatePlaceHolderTag()
        If Not PanelBinderObj.IsPlaceHolder Then
            Return
        End If
        Dim componentElement As XmlElement = Nothing
        If PanelTemplateManager.IsTablePanel(PanelProps.PanelTemplateObj.PanelType) Then
            componentElement = GetTableComponent()
        ElseIf PanelTemplateManager.IsRecordPanel(PanelProps.PanelTemplateObj.PanelType) Then
            componentElement = GetRecordComponent()
        End If
        If componentElement IsNot Nothing Then
            componentElement.SetAttribute("TYPE", "PlaceHolder")
        End If
    End Sub

    ''' <summary>
    ''' Only valid when generating a place holder; it throws InvalidOperationException otherwise.
    ''' Returns an empty string for panels that are neither table nor record panels, and Nothing
    ''' when the map lacks the name.
    ''' </summary>
    Private Function GetPLaceHolderComponentName() As String
        If Not PanelBinderObj.IsPlaceHolder Then
            Throw New InvalidOperationException("The function is only supported if generating a place holder.")
        End If
        Dim componentName As String = ""
        If PanelTemplateManager.IsTablePanel(PanelProps.PanelTemplateObj.PanelType) Then
            componentName = GetControlName(TableComponentName)
        ElseIf PanelTemplateManager.IsRecordPanel(PanelProps.PanelTemplateObj.PanelType) Then
            componentName = GetControlName(RecordComponentName)
        End If
        Return componentName
    End Function

    ''' <summary>
    ''' Builds a component definition from six self attributes. The layout path is stored with
    ''' backslashes regardless of the separator passed in.
    ''' </summary>
    Friend Shared Function CreateComponent(ByVal name As String, ByVal displayName As String, ByVal layout As String, ByVal generateDirectory As String, ByVal type As String, ByVal description As String) As ComponentDefinition
        Dim attributes As New ComponentAttributeGroup(Nothing)
        attributes.CreateOrUpdateAttribute("Name", name)
        attributes.CreateOrUpdateAttribute("DisplayName", displayName)
        attributes.CreateOrUpdateAttribute("Layout", layout.Replace("/", "\"))
        attributes.CreateOrUpdateAttribute("GenerateDirectory", generateDirectory)
        attributes.CreateOrUpdateAttribute("Type", type)
        attributes.CreateOrUpdateAttribute("Description", description)
        Return New ComponentDefinition(attributes)
    End Function

    Private Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String) As XmlElement
        Return FindElement(parent, type, name, NameSpaceMgr)
    End Function

    ''' <summary>
    ''' Searches all descendants of parent, not only its children, for the first element of the
    ''' given upper-cased GEN type. With a blank name the first element of that type matches;
    ''' otherwise GEN:NAME must equal name. The result is Nothing when nothing matches.
    ''' </summary>
    Friend Shared Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement
        Dim xpath As String = ".//GEN:" & StringUtils.InvariantUCase(type)
        If name IsNot Nothing AndAlso name.Trim() <> "" Then
            xpath = xpath & "[@GEN:NAME='" & name & "']"
        End If
        Return CType(parent.SelectSingleNode(xpath, nameSpaceMgr), XmlElement)
    End Function

    Private Function FindTemplateElement(ByVal parent As XmlNode) As XmlElement
        Return Me.FindElement(parent, "Template", "")
    End Function

    ''' <summary>
    ''' Uses the table name as the object name when a table definition exists; otherwise the tag
    ''' name itself serves as the object name.
    ''' </summary>
    Private Function GetControlName(ByVal templateGenTagName As String) As String
        Dim objectName As String = templateGenTagName
        If PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.TableDef IsNot Nothing Then
            objectName = PanelProps.TablePropsList.TableDef.TableName
        End If
        Return GetControlName(objectName, templateGenTagName)
    End Function

    ''' <summary>
    ''' Adds the one-to-many foreign key name to the lookup, or an empty string when the panel has
    ''' none, so detail panels get names separate from the main table.
    ''' </summary>
    Private Function GetControlName(ByVal objectName As String, ByVal templateGenTagName As String) As String
        Dim foreignKeyName As String = ""
        If PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.OneToManyForeignKey IsNot Nothing Then
            foreignKeyName = PanelProps.TablePropsList.OneToManyForeignKey.Name
        End If
        Return GetControlName(objectName, foreignKeyName, templateGenTagName)
    End Function

    ''' <summary>
    ''' Looks the name up in the panel's control name map; a missing key gives Nothing, which
    ''' callers treat as the control being absent.
    ''' </summary>
    Private Function GetControlName(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String) As String
        Dim key As String = GenerateKey(objectName, oneToManyForeignKeyName, templateGenTagName)
        Return CStr(PanelProps.ControlNamesMap(key))
    End Function

    ''' <summary>
    ''' Hashtable.Add throws on a duplicate key, so this is only called after a lookup for the same
    ''' key returned Nothing.
    ''' </summary>
    Private Sub AddControlName(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String, ByVal controlName As String)
        Dim key As String = GenerateKey(objectName, oneToManyForeignKeyName, templateGenTagName)
        PanelProps.ControlNamesMap.Add(key, controlName)
    End Sub

    ''' <summary>
    ''' Builds a case-insensitive key from the three parts. Example: fk "Fk1", object "Orders", tag
    ''' "Title" gives "[FK1]&lt;&gt;[ORDERS]&lt;&gt;[TITLE]".
    ''' </summary>
    Friend Shared Function GenerateKey(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String) As String
        Return "[" & StringUtils.InvariantUCase(oneToManyForeignKeyName) & "]<>[" & StringUtils.InvariantUCase(objectName) & "]<>[" & StringUtils.InvariantUCase(templateGenTagName) & "]"
    End Function

    ''' <summary>
    ''' Resolves the panel's one-to-many foreign key name and delegates, so callers only supply
    ''' object, tag and proposed name.
    ''' </summary>
    Friend Function GenerateUniqueControlName(ByVal objectName As String, ByVal templateGenTagName As String, ByVal controlName As String) As String
        Dim foreignKeyName As String = ""
        If PanelProps.TablePropsList IsNot Nothing AndAlso PanelProps.TablePropsList.OneToManyForeignKey IsNot Nothing Then
            foreignKeyName = PanelProps.TablePropsList.OneToManyForeignKey.Name
        End If
        Return GenerateUniqueControlName(objectName, foreignKeyName, templateGenTagName, controlName)
    End Function

    ''' <summary>
    ''' Returns the name already mapped for this key when there is one. Otherwise it derives a
    ''' VB-safe name from controlName, makes it unique and stores it, so repeated calls for the same
    ''' key return the same name.
    ''' </summary>
    Private Function GenerateUniqueControlName(ByVal objectName As String, ByVal oneToManyForeignKeyName As String, ByVal templateGenTagName As String, ByVal controlName As String) As String
        Dim uniqueName As String = GetControlName(objectName, oneToManyForeignKeyName, templateGenTagName)
        If uniqueName Is Nothing Then
            uniqueName = GetUnusedControlName(BaseClasses.Data.BaseColumn.GetVbName(controlName), AccessedControlNamesTracker, PanelProps.UsedControlNames)
            AddControlName(objectName, oneToManyForeignKeyName, templateGenTagName, uniqueName)
        End If
        Return uniqueName
    End Function

    ''' <summary>
    ''' Finds a name not yet used and not reserved. accessedControlNamesMap stores a numeric suffix
    ''' counter per base name, and usedControlNamesMap holds every upper-cased name already handed
    ''' out. Example: the first request for Title yields Title and sets the counter to 0. If Title
    ''' is already used, the recursive call raises the counter to 1 and tries Title1. A later fresh
    ''' request then gives Title2.
    ''' </summary>
    Private Function GetUnusedControlName(ByVal controlName As String, ByVal accessedControlNamesMap As Hashtable, ByVal usedControlNamesMap As Hashtable) As String
        Dim upperName, result As String
        Dim finalName As String = ReservedWords.Instance.GetFinalName(controlName)
        upperName = StringUtils.InvariantUCase(finalName)
        ' The counter is stored as a string, so it is parsed, incremented and written back by
        ' removing and re-adding the key.
        Dim counter As String = CStr(accessedControlNamesMap(upperName))
        If counter IsNot Nothing Then
            counter = (Integer.Parse(counter) + 1).ToString()
            accessedControlNamesMap.Remove(upperName)
            accessedControlNamesMap.Add(upperName, counter)
            result = finalName & counter
        Else
            ' On first use of the horizontal menu name, suffix 1 is added when the component
            ' layout file has the same base name, so the control does not share the layout's name.
            If controlName.Equals(ComponentNameMenuHorizantal) AndAlso Not IsNothing(PanelBinderObj.CdfComponent.GetSelfAttribute("Layout", Nothing)) AndAlso StringUtils.InvariantUCase(Path.GetFileNameWithoutExtension(PanelBinderObj.CdfComponent.GetSelfAttribute("Layout", Nothing))).Equals(StringUtils.InvariantUCase(finalName)) Then
                result = finalName & "1"
            Else
                result = finalName
            End If
            accessedControlNamesMap.Add(upperName, "0")
        End If
        Dim usedFlag As String = CStr(usedControlNamesMap(StringUtils.InvariantUCase(result)))
        ' A used or reserved candidate triggers recursion with the original name. Each pass
        ' increments the counter, so the loop ends on the first free suffix.
        If usedFlag IsNot Nothing OrElse ReservedWords.Instance.IsReserved(result) Then
            result = GetUnusedControlName(controlName, accessedControlNamesMap, usedControlNamesMap)
        Else
            ' The accepted name is recorded in upper case so later checks match
            ' case-insensitively.
            usedControlNamesMap.Add(StringUtils.InvariantUCase(result), "1")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Replaces the attribute in the serializer namespace under its upper-cased name. The old
    ''' attribute is removed before the new one is set.
    ''' </summary>
    Private Sub UpdateNodeAttribute(ByVal element As XmlElement, ByVal attributeName As String, ByVal value As String)
        element.RemoveAttribute(StringUtils.InvariantUCase(attributeName), LanrodexXmlSerializer.NameSpaceUri)
        element.SetAttribute(StringUtils.InvariantUCase(attributeName), LanrodexXmlSerializer.NameSpaceUri, value)
    End Sub

    ''' <summary>
    ''' Prefers the table's configured new-page URL; a blank value falls back to the generated add
    ''' page for the table.
    ''' </summary>
    Private Function GetNewPageRedirectURL(ByVal tablePropsList As TablePropertiesList) As String
        Dim url As String = tablePropsList.NewPageURL
        If url Is Nothing OrElse url.Trim() = "" Then
            url = GetNewPageRedirectURL(tablePropsList.TableDef.TableName, ComponentNameAddButton, "Page")
        End If
        Return url
    End Function

    ''' <summary>
    ''' Shared helper that builds the new-page URL, with NewPageRedirectURL as the fallback
    ''' instruction URL.
    ''' </summary>
    Friend Shared Function GetNewPageRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Return GetRedirectURL(NewPageRedirectURL, tableName, pageAction, suffix)
    End Function

    Friend Shared Function GetImportPageRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Return GetRedirectURL(SelectFileToImportRedirectURL, tableName, pageAction, suffix)
    End Function

    ''' <summary>
    ''' Prefers the table's final edit-page URL; a blank value falls back to the generated edit
    ''' page.
    ''' </summary>
    Private Function GetEditPageRedirectURL(ByVal tablePropsList As TablePropertiesList) As String
        Dim url As String = tablePropsList.FinalEditPageUrl
        If url Is Nothing OrElse url.Trim() = "" Then
            url = GetEditPageRedirectURL(tablePropsList.TableDef.TableName, ComponentNameEditButton, "Page")
        End If
        Return url
    End Function

    Friend Shared Function GetEditPageRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Return GetRedirectURL(EditPageRedirectURL, tableName, pageAction, suffix)
    End Function

    ''' <summary>
    ''' Builds the copy-page URL from the table name with the copy button action; there is no
    ''' table-level URL to prefer here.
    ''' </summary>
    Private Function GetCopyPageRedirectURL(ByVal tablePropsList As TablePropertiesList) As String
        Dim url As String = Nothing
        If url Is Nothing OrElse url.Trim() = "" Then
            url = GetCopyPageRedirectURL(tablePropsList.TableDef.TableName, ComponentNameCopyButton, "Page")
        End If
        Return url
    End Function

    ''' <summary>
    ''' Uses NewPageRedirectURL as the fallback instruction URL for copy pages.
    ''' </summary>
    Friend Shared Function GetCopyPageRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Return GetRedirectURL(NewPageRedirectURL, tableName, pageAction, suffix)
    End Function

    ''' <summary>
    ''' Prefers the table's final view-page URL. The fallback passes an empty page action, so the
    ''' page name is just class name plus suffix, and the primary-key query string is still added.
    ''' </summary>
    Private Function GetViewPageRedirectURL(ByVal tablePropsList As TablePropertiesList) As String
        Dim url As String = tablePropsList.FinalViewPageUrl
        If url Is Nothing OrElse url.Trim() = "" Then
            url = GetViewPageRedirectURL(tablePropsList.TableDef.TableName, "", "Page")
        End If
        Return url
    End Function

    Friend Shared Function GetViewPageRedirectURL(ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Return GetRedirectURL(ViewPageRedirectURL, tableName, pageAction, suffix)
    End Function

    ''' <summary>
    ''' Builds the expected page name and URL for the table. The URL is returned only when that page
    ''' file exists in the application directory; otherwise the instruction URL with the same query
    ''' string is returned. Example: action Edit, class name C, folder F, suffix Page gives
    ''' ../F/EditCPage.aspx plus a query string passing {PK} under the class name.
    ''' </summary>
    Private Shared Function GetRedirectURL(ByVal instructionURL As String, ByVal tableName As String, ByVal pageAction As String, ByVal suffix As String) As String
        Dim pageName, pageFilePath As String
        Dim folderName As String = TableNamingManager.GetFolderNameFromTableUniqueName(tableName)
        tableName = NamingPolicy.GetClassName(tableName)
        pageName = pageAction & tableName & suffix & ".aspx"
        ' A copy action reuses the add page's file name, but still receives the primary-key query
        ' string because its action differs from the add action.
        If StringUtils.InvariantUCase(pageAction).Equals("COPY") Then
            pageName = ComponentNameAddButton & tableName & suffix & ".aspx"
        End If
        Dim queryString, pageURL As String
        pageFilePath = SharedUtils.GetApplicationDirectory() & "\" & folderName & "\" & pageName
        queryString = ""
        If pageAction <> ComponentNameAddButton Then
            queryString = "?" & NamingPolicy.GetClassName(tableName) & "={PK}"
        End If
        ' An import action replaces any primary-key query string with the table name parameter.
        If StringUtils.InvariantUCase(pageAction).Equals("IMPORT") Then
            queryString = "?TableName=" & tableName
        End If
        ' Spaces in the folder name are encoded as %20; the page name itself is not encoded.
        pageURL = "../" & folderName.Replace(" ", "%20") & "/" & pageName & queryString
        If File.Exists(pageFilePath) Then
            Return pageURL
        End If
        Return instructionURL & queryString
    End Function

    ''' <summary>
    ''' Returns the bare button name only when the template has an ImageButton and no Button of that
    ''' name. In every other case, including no match at all, it returns the formatted pagination
    ''' control name.
    ''' </summary>
    Private Shared Function GetPaginationButtonName(ByVal parent As XmlElement, ByVal paginationButton As String, ByVal nameSpaceMgr As XmlNamespaceManager) As String
        Dim buttonElement As XmlElement = FindElement(parent, "Button", paginationButton, nameSpaceMgr)
        If buttonElement Is Nothing Then
            buttonElement = FindElement(parent, "ImageButton", paginationButton, nameSpaceMgr)
            If buttonElement IsNot Nothing Then
                Return paginationButton
            End If
        End If
        Return String.Format(PaginationControlName, paginationButton, "Button")
    End Function

    ''' <summary>
    ''' Takes the text after the first hyphen in the template file name, trimmed. Example:
    ''' Panel-Blue.xml gives Blue. A name without a hyphen is returned whole, since IndexOf gives -1
    ''' and the substring starts at 0.
    ''' </summary>
    Friend Function GetThemeName() As String
        Dim templateName As String = Path.GetFileNameWithoutExtension(PanelProps.PanelTemplateObj.FilePath)
        Dim themeName As String = templateName.Substring(templateName.IndexOf("-", StringComparison.InvariantCulture) + 1)
        Return themeName.Trim()
    End Function

End Class

End Namespace
