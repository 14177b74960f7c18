Imports Microsoft.Practices.EnterpriseLibrary.Caching

Imports PathOnly = System.IO.Path
Imports Path = System.IO.Path
Imports File = System.IO.File
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Text
Imports Navigator
Imports GalvaVik.Globalization

Imports GalvaVik.AspxParser
Imports GalvaVik.Designer.WebDataProviders
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.PageBuilder
Imports BaseClasses.ExceptionType
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Resources

Namespace Designer
    Partial Friend Class MigrationUtils

        ''' <summary>
        ''' Rewrites the layout held in layoutFileContentsBldr and saves the cbf file next to it. In
        ''' test mode it only records unwritable cbf files in ReadOnlyFiles and returns without
        ''' changing anything.
        ''' </summary>
        Private Sub FixPageTemplatesAndBindings(ByVal layoutFilePath As String, ByVal cbfFilePath As String, _
            ByVal layoutFileContentsBldr As StringBuilder, ByVal isPageComponent As Boolean)

            If TestMode = True Then
                ' in test mode, just check that the components can be written to.
                If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFilePath, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(cbfFilePath)
                End If
                Return
            End If

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' "K2" is mapped to "Everest" here and in every helper. Template lookups and the
            ' GEN:FILE relative path must resolve against the same theme folder.
            If theme = "K2" Then theme = "Everest"

            Dim layoutFileRoot As XmlElement = Nothing
            Dim imlParser As New FastImlParser()
            ' Every failure in this block is caught and dropped, including the
            ' InvalidOperationException from GetRecordTemplate or GetTableTemplate when a theme
            ' file is missing. The builder and the cbf file are only rewritten after all other
            ' steps succeed, so an early failure leaves both unchanged.
            Try
                ' read the html file into a string
                Dim cbfFileDoc As New Cdf.ComponentDefinition()
                cbfFileDoc.FromStrXml(CommonUtils.ReadTextFile(cbfFilePath))

                Dim imlRootElement As LanrodexRootElement = imlParser.Parse(layoutFileContentsBldr.ToString(), ".html")
                Dim serializer As New LanrodexXmlSerializer() ' Set the namespace to be GEN: in the parsed XML
                layoutFileRoot = serializer.Visit(imlRootElement)

                Dim nameSpaceMgr As XmlNamespaceManager = New XmlNamespaceManager(layoutFileRoot.OwnerDocument.NameTable)
                ' The GEN prefix must be registered for the "GEN:..." element and attribute
                ' lookups to resolve.
                nameSpaceMgr.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)

                Dim layoutFileTemplate As String = ""

                ' Delete old style templates from the iml file. (Used for older apps.)
                Dim templates As XmlNodeList = GetElementsByTagName(layoutFileRoot, "Template", nameSpaceMgr, True)

                If templates.Count > 0 Then
                    For Each template As XmlElement In templates
                        ' Only the first template carrying GEN:TYPE supplies the old type. The
                        ' types of later templates are discarded, but those templates are still
                        ' removed.
                        If (layoutFileTemplate = "" AndAlso template.HasAttribute("GEN:TYPE")) Then
                            ' The 1st template has the oldtemplate attributes.
                            layoutFileTemplate = template.GetAttribute("GEN:TYPE")
                        End If
                        ' RemoveChild accepts only direct children of layoutFileRoot. Any other
                        ' node throws and falls into the catch below.
                        layoutFileRoot.RemoveChild(template)
                    Next
                End If

                'Set the default theme (Everest) record template into the iml file
                'Set the custom record template into the iml file.
                Dim records As XmlNodeList = GetElementsByTagName(layoutFileRoot, "Record", nameSpaceMgr, True)
                ' The page template is inserted before the record and table templates.
                ' AddTemplateNode always prepends, so it ends up as the root's first child.
                If isPageComponent Then
                    Dim standardPageTemplate As PanelTemplate = PanelTemplateManager.GetStandardPageTemplate(theme)
                    Me.AddTemplateNode(layoutFileRoot, standardPageTemplate)
                End If
                Dim recordTemplate As PanelTemplate = GetRecordTemplate(layoutFileTemplate)
                Dim tableTemplate As PanelTemplate = GetTableTemplate(layoutFileTemplate)

                For Each record As XmlElement In records
                    ' The first record that yields a template fixes it for every later record. If
                    ' the guess returns Nothing, the next record tries again.
                    If recordTemplate Is Nothing Then
                        recordTemplate = GuessRecordTemplate(record, cbfFileDoc, nameSpaceMgr)
                    End If
                    Me.AddTemplateNode(record, recordTemplate)
                Next

                Dim tableNodes As XmlNodeList = GetElementsByTagName(layoutFileRoot, "Table", nameSpaceMgr, True)

                For Each tableNode As XmlElement In tableNodes
                    ' Same rule as for records: the first successful guess is reused for all
                    ' remaining tables.
                    If tableTemplate Is Nothing Then
                        tableTemplate = GuessTableTemplate(tableNode, cbfFileDoc, nameSpaceMgr)
                    End If
                    Me.AddTemplateNode(tableNode, tableTemplate)
                Next

                ' Check if there are any tables in each record. These tables might have been duplicated. 
                ' For any such nested table, set its parent to be the containing record table.
                For Each record As XmlElement In records
                    Dim recordName As String = record.GetAttribute("GEN:NAME")
                    Dim nestedTables As XmlNodeList = GetElementsByTagName(record, "Table", nameSpaceMgr, False) ' this will recurse into the tables. FF always wraps the tables inside a record in a conditional table. Any such conditional tables will be processed too.
                    For Each table As XmlElement In nestedTables
                        Dim nestedTableName As String = table.GetAttribute("GEN:NAME")
                        If cbfFileDoc.IsCompositorExisting(nestedTableName) Then
                            ' Passing False means a missing binding is not created. The existence
                            ' check above guarantees the group is present.
                            Dim tableBindingGroup As ComponentAttributeGroup = cbfFileDoc.GetCompositor(nestedTableName, False) ' we do not want to create a binding if it does not exist.
                            ' Only tables already tied to a parent through ParentIdField get
                            ' ParentControlName. For example, a record named "Orders" produces
                            ' "V_Orders".
                            If tableBindingGroup.IsPropertyExists("ParentIdField", False) Then
                                tableBindingGroup.CreateOrUpdatePassthroughAttribute("ParentControlName", "V_" & recordName)
                            End If
                        End If
                    Next
                Next


                ' The menu path is written one level up by prefixing "..\" to the configured
                ' location.
                Dim defaultPath As String = CType(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                If FindElement(layoutFileRoot, "Menu", "Menu", nameSpaceMgr) IsNot Nothing Then
                    ' An existing binding for this menu is never overwritten. "Menu" and "MenuV"
                    ' are checked independently.
                    If Not PanelBinder.CompositorExists("Menu", cbfFileDoc) Then ' dont add a Menu binding if another one exists.
                        PanelBinder.BindMenu("Menu", "..\" & defaultPath, Nothing, False, cbfFileDoc)
                    End If
                End If
                If FindElement(layoutFileRoot, "Menu", "MenuV", nameSpaceMgr) IsNot Nothing Then
                    If Not PanelBinder.CompositorExists("MenuV", cbfFileDoc) Then ' dont add a Menu binding if another one exists.
                        PanelBinder.BindMenu("MenuV", "..\" & defaultPath, Nothing, False, cbfFileDoc)
                    End If
                End If

                ' Pruning happens before both writes, so the serialized layout and the cbf file
                ' reflect the reduced bindings.
                DeleteUneededBindings(layoutFileRoot, cbfFileDoc, nameSpaceMgr)
                ' Serialize the xml 
                layoutFileContentsBldr.Remove(0, layoutFileContentsBldr.Length)
                layoutFileContentsBldr.Append(serializer.GetImlDocument(layoutFileRoot))
                ' update the cbf file
                cbfFileDoc.PrintToFile(cbfFilePath)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the record is unnamed or has no binding group, which lets the
        ''' caller try the next record. VirtualId is checked before editability, so an add-record
        ''' template wins over edit or show.
        ''' </summary>
        Private Function GuessRecordTemplate(ByVal record As XmlElement, ByVal component As ComponentDefinition, ByVal nameSpaceMgr As XmlNamespaceManager) As PanelTemplate
            If Not record.HasAttribute("GEN:NAME") Then
                Return Nothing
            End If

            Dim recordName As String = record.GetAttribute("GEN:NAME")
            If Not component.IsCompositorExisting(recordName) Then
                Return Nothing
            End If

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            If theme = "K2" Then theme = "Everest"

            Dim recordBindingGroup As ComponentAttributeGroup = component.GetCompositor(recordName, False)
            If recordBindingGroup.IsPropertyExists("VirtualId", False) Then
                Return PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.AddRecord(theme), True)
            End If

            Dim isEditableRecord As Boolean = Me.IsComponentEditable(record, component, nameSpaceMgr)
            If isEditableRecord Then
                Return PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.EditRecord(theme), True)
            Else
                Return PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.ShowRecord(theme), True)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when the table is unnamed or unbound. Otherwise it chooses the edit or
        ''' show table template by editability.
        ''' </summary>
        Private Function GuessTableTemplate(ByVal table As XmlElement, ByVal component As ComponentDefinition, ByVal nameSpaceMgr As XmlNamespaceManager) As PanelTemplate
            If Not table.HasAttribute("GEN:NAME") Then
                Return Nothing
            End If

            Dim tableName As String = table.GetAttribute("GEN:NAME")
            If Not component.IsCompositorExisting(tableName) Then
                Return Nothing
            End If

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            If theme = "K2" Then theme = "Everest"

            Dim isEditableTable As Boolean = Me.IsComponentEditable(table, component, nameSpaceMgr)
            If isEditableTable Then
                Return PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.EditTable(theme), True)
            Else
                Return PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.ShowTable(theme), True)
            End If
        End Function

        ''' <summary>
        ''' Maps an old layout type to a table template. Unknown or blank types return Nothing, so
        ''' the caller falls back to guessing. "Add One Record" maps to the edit table template.
        ''' </summary>
        Private Function GetTableTemplate(ByVal oldPageTemplate As String) As PanelTemplate
            If oldPageTemplate = Nothing OrElse oldPageTemplate.Trim() = "" Then
                ' no value specified, so do nothing
                Return Nothing
            End If

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            If theme = "K2" Then theme = "Everest"

            ' File is using old template definition
            Dim useGridTemplate As PanelTemplate = Nothing

            Select Case oldPageTemplate
                Case "Show One Record", "Show Multiple Records", "Show Gallery"
                    useGridTemplate = PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.ShowTable(theme), True)
                    If useGridTemplate Is Nothing Then
                        ' A missing template file throws here, and the caller's catch ends the
                        ' whole file's migration.
                        Throw New InvalidOperationException("Unable to find template file " & ThemeSettings.Current.ShowTable(theme))
                    End If
                Case "Edit One Record", "Add One Record", "Edit Multiple Records"
                    useGridTemplate = PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.EditTable(theme), True)
                    If useGridTemplate Is Nothing Then
                        Throw New InvalidOperationException("Unable to find template file " & ThemeSettings.Current.EditTable(theme))
                    End If
            End Select

            Return useGridTemplate
        End Function

        ''' <summary>
        ''' "Show Gallery" has no record mapping, so galleries return Nothing and their record
        ''' template is guessed instead.
        ''' </summary>
        Private Function GetRecordTemplate(ByVal oldPageTemplate As String) As PanelTemplate
            If oldPageTemplate = Nothing OrElse oldPageTemplate.Trim() = "" Then
                ' no value specified, so do nothing
                Return Nothing
            End If

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            If theme = "K2" Then theme = "Everest"

            ' File is using old template definition
            Dim template As PanelTemplate = Nothing

            If oldPageTemplate = "Show One Record" OrElse oldPageTemplate = "Show Multiple Records" Then
                template = PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.ShowRecord(theme), True)
                If template Is Nothing Then
                    Throw New InvalidOperationException("Unable to find template file " & ThemeSettings.Current.ShowRecord(theme))
                End If
            ElseIf oldPageTemplate = "Add One Record" Then
                template = PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.AddRecord(theme), True)
                If template Is Nothing Then
                    Throw New InvalidOperationException("Unable to find template file " & ThemeSettings.Current.AddRecord(theme))
                End If
            ElseIf oldPageTemplate = "Edit One Record" OrElse oldPageTemplate = "Edit Multiple Records" Then
                template = PanelTemplateManager.GetTemplateByRelativePath(theme, ThemeSettings.Current.EditRecord(theme), True)
                If template Is Nothing Then
                    Throw New InvalidOperationException("Unable to find template files " & ThemeSettings.Current.EditRecord(theme))
                End If
            End If

            Return template
        End Function

        ''' <summary>
        ''' A Nothing template is a no-op. The new node is always inserted as the first child, and
        ''' GEN:FILE is stored relative to the theme's design folder.
        ''' </summary>
        Private Sub AddTemplateNode(ByVal rootNode As XmlElement, ByVal template As PanelTemplate)
            If template Is Nothing Then Return

            Dim templateNode As XmlElement
            templateNode = rootNode.OwnerDocument.CreateNode(XmlNodeType.Element, ImlNameSpace, "Template", LanrodexXmlSerializer.NameSpaceUri)
            templateNode.SetAttribute("GEN:DESCRIPTION", template.Description)
            templateNode.SetAttribute("GEN:TYPE", template.PanelType)
            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            If theme = "K2" Then theme = "Everest"
            templateNode.SetAttribute("GEN:FILE", BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetDesignThemesPath(theme, ""), template.FilePath))

            ' When rootNode has no children, FirstChild is Nothing and InsertBefore appends the
            ' node.
            rootNode.InsertBefore(templateNode, rootNode.FirstChild)

            ' add a new line after the template node. This will ensure the template is on a line by itself.
            Dim newLine As XmlText
            ' For the document root the line break goes after the template. For nested elements it
            ' goes before, so the template starts on its own line.
            newLine = rootNode.OwnerDocument.CreateTextNode(vbCrLf)
            ' The root node has now been added to the root of the xml doc. It has no parent node.
            If rootNode.ParentNode Is Nothing Then
                rootNode.InsertAfter(newLine, templateNode)
            Else
                ' Add the new line just before the root node
                rootNode.InsertBefore(newLine, templateNode)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the menu file is missing or lacks "left_nav". Because the test is
        ''' "&gt; 0", a match at the first character is not detected.
        ''' </summary>
        Private Function IsHorizontalMenuTheme(ByVal themeName As String) As Boolean
            ' _appPath must be set before these helpers run, or the path starts with
            ' "\OtherComponents".
            Dim fileName As String = _appPath + "\OtherComponents\Menu-" & themeName & ".html"
            If File.Exists(fileName) Then
                Dim fileContents As String = CommonUtils.ReadTextFile(fileName)
                If BaseClasses.Utils.StringUtils.InvariantUCase(fileContents).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("left_nav"), StringComparison.InvariantCulture) > 0 Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns True only when the menu file exists and contains no "&lt;table". A missing file
        ''' gives False, the opposite default of IsHorizontalMenuTheme.
        ''' </summary>
        Private Function ShouldWrapMenuComponentWithTableCell(ByVal themeName As String) As Boolean
            Dim fileName As String = _appPath + "\OtherComponents\Menu-" & themeName & ".html"
            If File.Exists(fileName) Then
                Dim fileContents As String = CommonUtils.ReadTextFile(fileName)
                If BaseClasses.Utils.StringUtils.InvariantUCase(fileContents).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("<table"), StringComparison.InvariantCulture) < 0 Then
                    Return True
                End If
            End If
            Return False
        End Function

        Private Sub Migrate_2_1_3()
            ' Add any changes related to this version.
            Dim thisVersion As New Version(2, 1, 3)
            ' Runs only for applications older than 2.1.3.
            If Me._appVersion < thisVersion Then
                Dim filesToChange As New ArrayList(100)
                GetMigratableFileNames(filesToChange)
                For Each filepath As String In filesToChange
                    Dim fileModified As Boolean = False ' This flag will be set to True if the file gets modified.
                    Dim fileContents As String = ""
                    ' Suffix matching is case-insensitive. Only the exact declaration text is
                    ' replaced, and Replace rewrites every occurrence.
                    If filepath.EndsWith(".SAFE.ASPX.VB", StringComparison.InvariantCultureIgnoreCase) Then
                        'GENWEBDEV-4961: Make ModifyRedirectUrl method in VB public
                        fileContents = CommonUtils.ReadTextFile(filepath)
                        If fileContents.IndexOf("Protected Overrides Sub ModifyRedirectUrl", StringComparison.InvariantCulture) >= 0 Then
                            fileContents = fileContents.Replace("Protected Overrides Sub ModifyRedirectUrl", "Public Overrides Sub ModifyRedirectUrl")
                            fileModified = True
                        End If
                    ElseIf filepath.EndsWith(".SAFE.ASPX.CS", StringComparison.InvariantCultureIgnoreCase) Then
                        'GENWEBDEV-4961: Make ModifyRedirectUrl method in C# public
                        fileContents = CommonUtils.ReadTextFile(filepath)
                        If fileContents.IndexOf("protected override void ModifyRedirectUrl", StringComparison.InvariantCulture) >= 0 Then
                            fileContents = fileContents.Replace("protected override void ModifyRedirectUrl", "public override void ModifyRedirectUrl")
                            fileModified = True
                        End If
                    End If

                    If fileModified Then
                        WriteFile(filepath, fileContents, False)
                        fileModified = False
                        ShowMigrationMessage("Migrated file " & filepath)
                    End If


                    Dim bindingFilepath As String = Nothing
                    ' The binding file is assumed to sit beside the page with the same base name.
                    ' For example, "Orders.html" pairs with "Orders.xml".
                    If BaseClasses.Utils.StringUtils.InvariantUCase(Path.GetExtension(filepath)).Equals(".HTML") Then
                        ' GUESS THE BINDING FILE PATH
                        bindingFilepath = PathOnly.GetDirectoryName(filepath) + "\" & PathOnly.GetFileNameWithoutExtension(filepath) + ".xml"
                    End If
                    If bindingFilepath IsNot Nothing AndAlso File.Exists(bindingFilepath) Then

                        If TestMode Then
                            ' in test mode, just check that the file can be written to.
                            If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(bindingFilepath, False, False, "saved", False) Then
                                ReadOnlyFiles.Add(bindingFilepath)

                            End If
                            Continue For
                        End If


                        ' The binding file is loaded and reprinted only when FixButtonBindings
                        ' reports button groups.
                        Dim bindingFile As New Cdf.ComponentDefinition(bindingFilepath)
                        fileModified = FixButtonBindings(bindingFile)
                        If fileModified Then
                            bindingFile.PrintToFile(bindingFilepath)
                            ShowMigrationMessage("Migrated file " & bindingFilepath)
                        End If

                    End If
                Next
            End If
        End Sub

        Private Function FixButtonBindings(ByVal cbf As Cdf.ComponentDefinition) As Boolean
            Dim buttonEventDescs As New ArrayList(10)

            ' If a button binding has both event bindings and Americium bindings then, delete the event bindings,
            ' select consumers passed thru if any,
            ' Merge the consumers passed thru into the single select consumers control binding.

            ' If there is only event bindings, move the "Redirect" action to Americium RedirectURL binding and delete 
            ' set the select consumers passed thru.

            ' if there is only Americium redirect bindings, just fix the consumers bindings to append control id, not name


            Dim controlsWithBothTypesOfBindings As New ArrayList(10)
            Dim controlsWithOnlyButtonBindings As New ArrayList(10)


            ' find out all the Americium buttons and see if they have both event bindings and Americium bindings.
            Dim saveButtons As New ArrayList(1)
            For Each attrGrp As ComponentAttributeGroup In cbf.GetAttributeGroups.Values
                ' check if there are any event bindings
                If attrGrp.eventBindings IsNot Nothing AndAlso attrGrp.eventBindings.Count > 0 Then
                    buttonEventDescs.Add(attrGrp)
                End If

                If attrGrp.IsAttributePresent("Type") Then
                    Dim ctrlType As String = attrGrp.GetAttribute("Type", Nothing)
                    ' Only these four types are treated as buttons. Any other typed group is
                    ' skipped after its event bindings have been recorded.
                    If ctrlType <> "Button" AndAlso _
                        ctrlType <> "LinkButton" AndAlso _
                        ctrlType <> "ImageButton" AndAlso _
                        ctrlType <> "PushButton" Then
                        Continue For
                    End If
                    Dim redirectAttr As String = "RedirectURL"
                    ' Plain "Button" stores its properties under the "P_Button-" prefix; the other
                    ' three button types use the bare names.
                    If ctrlType = "Button" Then
                        redirectAttr = "P_Button-RedirectURL"
                    End If

                    ' Classification depends only on whether the redirect property exists. Every
                    ' button lands in exactly one of the two lists.
                    If attrGrp.IsPropertyExists(redirectAttr, False) Then
                        controlsWithBothTypesOfBindings.Add(attrGrp)
                    Else
                        controlsWithOnlyButtonBindings.Add(attrGrp)
                    End If

                    If attrGrp.IsAttributePresent("Name") Then
                        Dim ctrlName As String = attrGrp.GetAttribute("Name", Nothing)
                        ' "savebutton" is matched case-insensitively. Save buttons also sit in one
                        ' of the two lists above, so they are processed again below.
                        If ctrlName IsNot Nothing AndAlso ctrlName.Trim() <> "" AndAlso _
                                BaseClasses.Utils.StringUtils.InvariantUCase(ctrlName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("savebutton")) Then
                            saveButtons.Add(attrGrp)
                        End If

                    End If
                End If
            Next

            ' Now we fix the bindings of all the buttons
            ' First fix the save button if we have two save buttons.
            For Each saveBtn As ComponentAttributeGroup In saveButtons
                Dim ctrlType As String = saveBtn.GetAttribute("Type", Nothing)
                Dim consumersName As String = "Consumers"
                If ctrlType = "Button" Then
                    consumersName = "P_Button-Consumers"
                End If
                If saveBtn.IsPropertyExists(consumersName, False) Then
                    Dim savebtnConsumers As String = saveBtn.GetPropertyString(consumersName, False, Nothing)
                    If savebtnConsumers IsNot Nothing AndAlso savebtnConsumers.Trim() <> "" AndAlso _
                        savebtnConsumers.IndexOf("parent:record", StringComparison.InvariantCulture) >= 0 Then
                        Dim consumers As String = savebtnConsumers
                        ' The test is a substring test, so any consumer containing "page" counts.
                        ' For example, "parent:record,page" becomes "page", and "x,parent:record"
                        ' becomes "x,page".
                        If consumers.IndexOf("page", StringComparison.InvariantCulture) >= 0 Then
                            ' Both comma forms are removed so the list stays comma-separated. For
                            ' example, "page,parent:record" becomes "page".
                            consumers = consumers.Replace("parent:record,", "")
                            consumers = consumers.Replace(",parent:record", "")
                        Else
                            consumers = consumers.Replace("parent:record", "page")
                        End If
                        saveBtn.CreateOrUpdatePassthroughAttribute(consumersName, consumers)
                    End If
                End If

            Next

            ' We do not know whether the Americium redirect will alwasy be the same as the consumers (we learned
            'that a button may post back to self and redirect to self)
            ' so we will only delete the event bindings and add the consumers into the ValueList of the 
            ' Americium redirect.


            ' Fix the bindings of the buttons only having event handlers, set just the page as the consumer
            ' (we learned that a button may post back to self and redirect to self)
            For Each btn As ComponentAttributeGroup In controlsWithOnlyButtonBindings

                ' First we find the event bindings to be deleted. Then we find the consumers to be added to the Americium property.
                Dim eventsToBedeleted As ArrayList = DeleteAllButtonEvents(btn, buttonEventDescs, cbf)

                Dim ctrlType As String = btn.GetAttribute("Type", Nothing)
                Dim consumersName As String = "Consumers"
                If ctrlType = "Button" Then
                    consumersName = "P_Button-Consumers"
                End If

                Dim consumersList() As String = Nothing
                If (btn.IsPropertyExists(consumersName, False)) Then
                    Dim consumers As String = btn.GetPropertyString(consumersName, False, Nothing)
                    If consumers IsNot Nothing AndAlso consumers.Trim() <> "" Then
                        consumersList = Regex.Split(consumers, ",")
                    End If
                End If
                Dim newConsumers As String = ""
                If consumersList IsNot Nothing Then
                    For Each consumer As String In consumersList
                        ' The duplicate test is a substring match on the joined string, not an
                        ' exact match. For example, "OrdersTable,Orders" becomes "OrdersTable",
                        ' because "Orders" is already contained in the result.
                        If newConsumers.IndexOf(consumer, StringComparison.InvariantCulture) < 0 Then ' avoid duplicates
                            If newConsumers.Length > 0 Then newConsumers = newConsumers & ","
                            newConsumers = newConsumers & consumer
                        End If
                    Next
                End If
                Dim eventName As String
                For Each eventName In eventsToBedeleted
                    ' all controls have been renamed to Id. So we do not have to deal with that.
                    Dim consumerId As String = NamingPolicy.GetControlIdFromComponentName(eventName)
                    ' Same substring rule: an id contained in an existing consumer name is not
                    ' appended.
                    If newConsumers.IndexOf(consumerId, StringComparison.InvariantCulture) < 0 Then ' avoid duplicates
                        If newConsumers.Length > 0 Then newConsumers = newConsumers & ","
                        newConsumers = newConsumers & consumerId
                    End If
                Next
                If newConsumers.Length > 0 Then
                    btn.CreateOrUpdatePassthroughAttribute(consumersName, newConsumers)
                End If

            Next

            ' Now fix the consumers of the Americium redirects.
            For Each btn As ComponentAttributeGroup In controlsWithBothTypesOfBindings
                Dim btnName As String = btn.GetAttribute("Name", Nothing)
                Dim ctrlType As String = btn.GetAttribute("Type", Nothing)
                Dim consumersName As String = "Consumers"
                Dim argumentName As String = "RedirectArgument"
                Dim urlName As String = "RedirectURL"
                Dim commandName As String = "CommandName"
                If ctrlType = "Button" Then
                    consumersName = "P_Button-Consumers"
                    argumentName = "P_Button-RedirectArgument"
                    urlName = "P_Button-RedirectURL"
                    commandName = "P_Button-CommandName"
                End If


                ' find any Action = Record Redirect. If found, make sure that there is an Americium property 
                ' by the same name. If found, convert the {x} in the from value to {PK} for record id.

                Dim eventsToBedeleted As ArrayList = DeleteAllButtonEvents(btn, buttonEventDescs, cbf)

                Dim consumersList() As String = Nothing
                If (btn.IsPropertyExists(consumersName, False)) Then
                    Dim consumers As String = btn.GetPropertyString(consumersName, False, Nothing)
                    If consumers IsNot Nothing AndAlso consumers.Trim() <> "" Then
                        consumersList = Regex.Split(consumers, ",")
                    End If
                End If
                Dim newConsumers As String = ""
                If consumersList IsNot Nothing Then
                    For Each consumer As String In consumersList
                        If newConsumers.IndexOf(consumer, StringComparison.InvariantCulture) < 0 Then ' avoid duplicates
                            If newConsumers.Length > 0 Then newConsumers = newConsumers & ","
                            newConsumers = newConsumers & consumer
                        End If
                    Next
                End If
                Dim eventName As String
                For Each eventName In eventsToBedeleted
                    ' all controls have been renamed to Id. So we do not have to deal with that.
                    Dim consumerId As String = NamingPolicy.GetControlIdFromComponentName(eventName)
                    If newConsumers.IndexOf(consumerId, StringComparison.InvariantCulture) < 0 Then ' avoid duplicates
                        If newConsumers.Length > 0 Then newConsumers = newConsumers & ","
                        newConsumers = newConsumers & consumerId
                    End If
                Next
                ' With a command name present, the merged consumers are written back. Without one,
                ' the consumers property is removed entirely rather than rewritten.
                If btn.IsPropertyExists(commandName, False) Then
                    ' if we have ConditionalCommand, then the consumers will be valuelist of that.
                    If newConsumers.Length > 0 Then
                        btn.CreateOrUpdatePassthroughAttribute(consumersName, newConsumers)
                    End If
                Else
                    If btn.IsPropertyExists(consumersName, False) Then
                        cbf.RemoveCompositorPassthroughAttribute(btnName, consumersName, False)
                    End If
                End If

                '-- if action is Redirect, convert the from values
                If btn.IsPropertyExists(argumentName, False) Then
                    Dim actionVal As String = btn.GetPropertyString(argumentName, False, Nothing)
                    If actionVal IsNot Nothing AndAlso actionVal.Trim() <> "" AndAlso btn.IsPropertyExists(urlName, False) Then
                        Dim oldVal As String = btn.GetPropertyString(urlName, False, Nothing)
                        If oldVal IsNot Nothing AndAlso oldVal.Trim() <> "" Then
                            Dim fromColumnsList() As String = Regex.Split(actionVal, ",")
                            Dim idx As Integer = 0
                            For Each fromName As String In fromColumnsList
                                ' for each from node generate a from attribute node in the tolist
                                ' if name is ID, then change it to PK
                                If fromName = "ID" Then fromName = "PK"
                                Dim indexreplaceText As String = "{" + fromName + "}"
                                Dim indexSearchText As String = "{" + idx.ToString() + "}"

                                ' Positional placeholders are matched to the argument list by
                                ' index, and ID becomes PK. For example, argument "ID,Name" and
                                ' URL "Show.aspx?a={0}&b={1}" give "Show.aspx?a={PK}&b={Name}".
                                ' Because the test is "> 0", a placeholder at the very start of
                                ' the URL is not replaced.
                                If oldVal.IndexOf(indexSearchText, StringComparison.InvariantCulture) > 0 Then
                                    oldVal = oldVal.Replace(indexSearchText, indexreplaceText)
                                End If
                                idx = idx + 1
                            Next
                            btn.CreateOrUpdatePassthroughAttribute(urlName, oldVal)
                        End If
                    End If

                    ' The argument property is kept only for "UpdateData", compared
                    ' case-insensitively. Every other argument is removed after the URL has been
                    ' converted.
                    If actionVal IsNot Nothing AndAlso actionVal.Trim() <> "" AndAlso _
                        BaseClasses.Utils.StringUtils.InvariantUCase(actionVal).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("UpdateData")) Then
                        ' no change. This is custom action and proggy has to deal with it.
                        ' leave the Op.Name binding alone.
                        ' do nothing
                    Else
                        cbf.RemoveCompositorPassthroughAttribute(btnName, argumentName, False)
                    End If
                End If

            Next
            ' Returns True whenever any button-type group was classified, even if none of its
            ' properties changed. The caller then reprints the binding file.
            If (controlsWithOnlyButtonBindings.Count > 0 OrElse _
                controlsWithBothTypesOfBindings.Count > 0) Then
                Return True
            Else
                Return False
            End If

        End Function


    End Class


End Namespace
