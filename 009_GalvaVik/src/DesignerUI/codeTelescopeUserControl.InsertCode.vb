' Inserts generated event-handler or override code into a code-behind class when the user picks
' the insert-code menu item on a telescope tree node. miInsertCode_Click drives the whole path: it
' works out the target class name, loads a code template from the XML file named by the tree
' selection value (GetCodeFromXML, plus GetConstructorCodeFromXML for C# events), substitutes
' control names into the template, and hands the text to CodeParser. GetClassName parses the page
' layout into XML and walks up from a named control to its enclosing GEN:TABLE or GEN:RECORD
' element, reading that element's name with ExtractClassName and CalculateEndIndex. The type
' checks all read the shared Telescope.Settings.TreeSelectionType, so they reflect whatever node
' was selected last.
#Region " Imports "

Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

#End Region

Namespace DesignerUI
Partial Friend Class codeTelescopeUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns True for every selection type outside the listed overrides, dynamic and events
    ''' kinds, including OverridesTableControl, OverridesRecordControl and the events kinds not
    ''' listed such as EventsButton. When True, miInsertCode_Click replaces the placeholder with the
    ''' parent node text and resolves the class name through GetClassName. Dynamic types are
    ''' excluded here because AdjustCodeForDynamicFunctions handles their substitution instead.
    ''' </summary>
    Private Function IsParameterSubstitutionRequired() As Boolean
        Dim isParamRequired As Boolean = False
        If Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.OverridesPage AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.OverridesRC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.OverridesTC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicEventPage AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicEventRC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicEventTC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicOverridePage AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicOverrideRC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.DynamicOverrideTC AndAlso _
            Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.EventsRecordControl AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.EventsTableControl AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.EventsPage AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.EventsRC AndAlso Telescope.Settings.TreeSelectionType <> TelescopeShared.NodeTypes.EventsTC Then
            isParamRequired = True
        Else
            isParamRequired = False
        End If
        Return isParamRequired
    End Function

    ''' <summary>
    ''' Gate for insertion: True for the page, RC, TC, table and record control overrides, the
    ''' dynamic event and override kinds, and the events families. For any other type
    ''' miInsertCode_Click does nothing at all, with no message.
    ''' </summary>
    Private Function IsInsertEditDeleteCommentValidForSelectedType() As Boolean
        If Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesPage OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesRC OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesTC OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesTableControl OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesRecordControl _
            OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventPage OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventRC OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventTC _
            OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverridePage OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideRC OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideTC Then
            Return True

        ElseIf Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsPage OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRC _
           OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTC OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRecordControl OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTableControl _
           OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsButton OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsCategoryFilter OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsSearchFilter OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldFilter _
           OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValue OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLabels OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLiterals _
           OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldSort OrElse Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValueLiteral Then
            Return True

        End If
        Return False
    End Function

    Private Function GetLayoutPathFromFilePath(ByVal filePath As String) As String
        Return ApplicationFunctions.GetLayoutPathFromFilePath(filePath)
    End Function

    ''' <summary>
    ''' The XPath is absolute, so it selects every GEN-prefixed element in the whole owner document
    ''' in document order, not just the descendants of parent. The caller must register the GEN
    ''' prefix on nameSpaceMgr first, or SelectNodes cannot resolve it. The capacity of 100 is only
    ''' an initial size.
    ''' </summary>
    Private Shared Function GetAllElements(ByVal parent As System.Xml.XmlNode, ByVal nameSpaceMgr As System.Xml.XmlNamespaceManager) As System.Xml.XmlElement()
        Dim element As System.Xml.XmlNode
        Dim elemArray As New ArrayList(100)
        Dim path As String = "//GEN:*"

        For Each element In parent.SelectNodes(path, nameSpaceMgr)
            elemArray.Add(element)
        Next

        ' The cast succeeds because a name test such as GEN:* matches elements only.
        Return DirectCast(elemArray.ToArray(GetType(System.Xml.XmlElement)), System.Xml.XmlElement())
    End Function

    ''' <summary>
    ''' Returns the name of the GEN:TABLE or GEN:RECORD element that encloses the first element
    ''' whose GEN:NAME equals selectedControl (case-sensitive). If a GEN:ITEMTEMPLATE lies between
    ''' them, the name is passed through NamingPolicy.GetItemTemplateRecordControlId. Returns ""
    ''' when the control has no such ancestor, and Nothing when no element matches or any step
    ''' throws. The caller's comparison with "" treats both the same, because VB string equality
    ''' counts Nothing as "".
    ''' </summary>
    Private Function GetClassName(ByVal selectedControl As String, ByVal filePath As String) As String
        Dim className As String = Nothing
        Dim layoutFilePath As String = ""
        Dim compDef As ComponentDefinition
        Dim rootElement As System.Xml.XmlElement = Nothing

        layoutFilePath = GetLayoutPathFromFilePath(filePath)
        compDef = PagePropertiesPageUtils.GetComponentDefinition(layoutFilePath)
        Dim fastParser As New ImlParser.FastImlParser
        Dim lanroDexRootElement As ImlParser.LanrodexRootElement

        Try
            ' The layout file is parsed as HTML and then turned into an XmlElement tree, so that
            ' XPath and ParentNode navigation can be used on it.
            lanroDexRootElement = fastParser.Parse(CommonUtils.ReadTextFile(layoutFilePath), ".html")
            Dim serializer As ImlParser.LanrodexXmlSerializer

            serializer = New ImlParser.LanrodexXmlSerializer
            rootElement = serializer.Visit(lanroDexRootElement)

            Dim namespaceManager As New System.Xml.XmlNamespaceManager(rootElement.OwnerDocument.NameTable)
            namespaceManager.AddNamespace("GEN", ImlParser.LanrodexXmlSerializer.NameSpaceUri)

            Dim allElements As System.Xml.XmlElement() = GetAllElements(rootElement, namespaceManager)
            For Each element As System.Xml.XmlElement In allElements
                ' GetAttribute returns "" when the attribute is absent, so unnamed elements never
                ' match a non-empty selectedControl.
                Dim controlName As String = element.GetAttribute("GEN:NAME")
                If controlName.Equals(selectedControl) Then
                    Dim parentFound As Boolean = False
                    Dim parentNode As System.Xml.XmlNode = element.ParentNode
                    Dim isRecordControl As Boolean = False
                    ' The walk climbs until it reaches a table or record element or runs off the
                    ' top; the document node's ParentNode is Nothing, which ends the loop.
                    ' isRecordControl latches True once any ancestor on the way was an item
                    ' template.
                    Do Until IsNothing(parentNode) OrElse parentFound
                        parentFound = IsParentFound(parentNode.Name)
                        If Not isRecordControl Then
                            isRecordControl = IsItemTemplateParent(parentNode.Name)
                        End If
                        If parentFound = False Then
                            parentNode = parentNode.ParentNode
                        End If
                    Loop
                    If parentFound Then
                        If isRecordControl Then
                            ' The ancestor's outer XML is searched as text, so the first GEN:NAME
                            ' occurring in that markup is the one read.
                            Dim uniqueId As String = ExtractClassName(parentNode.OuterXml)
                            className = NamingPolicy.GetItemTemplateRecordControlId(uniqueId)
                        Else
                            className = ExtractClassName(parentNode.OuterXml)
                        End If
                    Else
                        className = ""
                    End If
                    Exit For

                End If

            Next
        Catch ex As Exception
        End Try

        Return className
    End Function

    ''' <summary>
    ''' Reads the value of the GEN:NAME attribute from raw markup. GEN:NAME must start before the
    ''' closing quote of the first quoted value (see CalculateEndIndex), which in practice means it
    ''' must be the first attribute. Example: `&lt;GEN:TABLE GEN:NAME="OrdersTable" ...&gt;` gives
    ''' GEN:NAME at 11 and endIndex 32. The substring `GEN:NAME="OrdersTable"` then has quotes at 9
    ''' and 21, giving length 11 and the result "OrdersTable".
    ''' </summary>
    Private Function ExtractClassName(ByVal outerXmlString As String) As String
        Dim controlNameIndex As Integer
        Dim endIndex As Integer
        Dim name As String
        If Not IsNothing(outerXmlString) Then
            controlNameIndex = outerXmlString.IndexOf("GEN:NAME")
            endIndex = CalculateEndIndex(outerXmlString)
            If controlNameIndex >= 0 And controlNameIndex < endIndex Then
                Dim controlNameAttributeString As String = ""
                controlNameAttributeString = outerXmlString.Substring(controlNameIndex, endIndex - controlNameIndex + 1)
                If controlNameAttributeString <> "" Then
                    controlNameIndex = controlNameAttributeString.IndexOf("""") + 1
                    Dim length As Integer = controlNameAttributeString.LastIndexOf("""") - controlNameIndex
                    name = controlNameAttributeString.Substring(controlNameIndex, length)
                    Return name
                End If
            End If
        End If
        Return name
    End Function

    ''' <summary>
    ''' Returns the index of the quote that closes the first quoted value in the string. It returns
    ''' -1 when there is no quote or the string starts with one. The scan goes one character at a
    ''' time; with no closing quote, Substring runs past the end and throws, which GetClassName's
    ''' Catch absorbs.
    ''' </summary>
    Private Function CalculateEndIndex(ByVal outerXmlString As String) As Integer
        Dim firstQuoteIndex As Integer = outerXmlString.IndexOf("""")
        Dim secondQuoteIndex As Integer
        Dim letter As String
        If firstQuoteIndex > 0 Then
            secondQuoteIndex = firstQuoteIndex + 1
            letter = outerXmlString.Substring(secondQuoteIndex, 1)
            Do Until letter = """"
                secondQuoteIndex += 1
                letter = outerXmlString.Substring(secondQuoteIndex, 1)
            Loop
            Return secondQuoteIndex

        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Element names include their prefix as written, and the comparison upper-cases with the
    ''' invariant culture, so gen:itemTemplate also matches.
    ''' </summary>
    Private Function IsItemTemplateParent(ByVal elementName As String) As Boolean
        If elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:ITEMTEMPLATE") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A Nothing name counts as not found, so the ancestor walk simply continues upward.
    ''' </summary>
    Private Function IsParentFound(ByVal elementName As String) As Boolean
        If Not IsNothing(elementName) Then
            If elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:TABLE") OrElse elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:RECORD") Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' For dynamic node types, replaces every case-insensitive occurrence of
    ''' parameterizedControlName in constructorCode and then in code with node.AdditionalInfo; both
    ''' strings are ByRef, so the caller's copies change. Matching is done on upper-cased copies,
    ''' but Remove and Insert act on the original text at the same index. Each search restarts at
    ''' index 0, so the replacement text must not itself contain the placeholder. When
    ''' AdditionalInfo is Nothing, nothing is replaced.
    ''' </summary>
    Private Function AdjustCodeForDynamicFunctions(ByVal node As TelescopeShared.TelescopeTreeNode, ByRef code As String, ByRef constructorCode As String) As Boolean
        If node.Type = TelescopeShared.NodeTypes.DynamicEventPage OrElse node.Type = TelescopeShared.NodeTypes.DynamicEventRC OrElse node.Type = TelescopeShared.NodeTypes.DynamicEventTC OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverridePage OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverrideRC OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverrideTC Then
            'We need to replace the dynamic wild card with the actual component name	

            Dim c As Integer

            c = StringUtils.InvariantUCase(constructorCode).IndexOf(StringUtils.InvariantUCase(parameterizedControlName))
            While (c >= 0) AndAlso Not IsNothing(node.AdditionalInfo)
                constructorCode = constructorCode.Remove(c, StringUtils.InvariantUCase(parameterizedControlName).Length)
                constructorCode = constructorCode.Insert(c, node.AdditionalInfo)
                c = StringUtils.InvariantUCase(constructorCode).IndexOf(StringUtils.InvariantUCase(parameterizedControlName))
            End While

            c = StringUtils.InvariantUCase(code).IndexOf(StringUtils.InvariantUCase(parameterizedControlName))
            While (c >= 0) AndAlso Not IsNothing(node.AdditionalInfo)
                code = code.Remove(c, StringUtils.InvariantUCase(parameterizedControlName).Length)
                code = code.Insert(c, node.AdditionalInfo)
                c = StringUtils.InvariantUCase(code).IndexOf(StringUtils.InvariantUCase(parameterizedControlName))
            End While
        End If
    End Function

    ''' <summary>
    ''' Maps a button's command to its handler template file. It looks up the compositor named
    ''' item.ItemName in the current CDF, reads its Type, asks ControlLense which property holds
    ''' CommandName for that type, and compares that value case-insensitively. Example: a
    ''' CommandName of "exportdataexcel" gives "Button_Excel_Click.xml". Returns Nothing when there
    ''' is no CDF, no compositor, no Type, no such property, an unlisted command, or an exception.
    ''' </summary>
    Friend Shared Function GetButtonFileName(ByVal item As DesignAndPreviewPage.GotoItem) As String
        Dim fileName As String = Nothing
        Try
            Dim cdf As ComponentDefinition = Main.MainForm.Instance.CurrentStateManager.CDF
            If cdf Is Nothing = False Then
                Dim compositor As ComponentAttributeGroup = Nothing
                If cdf.IsCompositorExisting(item.ItemName) Then
                    compositor = cdf.GetCompositor(item.ItemName, False)
                End If
                If compositor Is Nothing = False AndAlso compositor.IsAttributePresent("Type") Then
                    Dim btnType As String = compositor.GetAttribute("Type", Nothing)
                    Dim btnPropertyName As String = ControlLense.GetBtnPropertyName("CommandName", btnType)
                    If compositor.IsPropertyExists(btnPropertyName, False) Then
                        Dim commandName As String = compositor.GetPropertyString(btnPropertyName, False, Nothing)
                        Select Case StringUtils.InvariantUCase(commandName)
                            Case StringUtils.InvariantUCase("AddRecord")
                                fileName = "Button_Add_Click.xml"

                            Case StringUtils.InvariantUCase("DeleteRecord")
                                fileName = "Button_Delete_Click.xml"

                            Case StringUtils.InvariantUCase("ExportData")
                                fileName = "Button_Export_Click.xml"

                            Case StringUtils.InvariantUCase("ReportData")
                                fileName = "Button_PDF_Click.xml"

                            Case StringUtils.InvariantUCase("ExportDataExcel")
                                fileName = "Button_Excel_Click.xml"

                            Case StringUtils.InvariantUCase("ExportToWord")
                                fileName = "Button_Word_Click.xml"

                            Case StringUtils.InvariantUCase("Redirect")
                                fileName = "Button_Redirect_Click.xml"

                            Case StringUtils.InvariantUCase("ImportCSV")
                                fileName = "Button_Import_Click.xml"

                            Case StringUtils.InvariantUCase("ResetData")
                                fileName = "Button_Refresh_Click.xml"

                            Case StringUtils.InvariantUCase("UpdateData")
                                fileName = "Button_Save_Click.xml"

                            Case StringUtils.InvariantUCase("Search")
                                fileName = "Button_Search_Click.xml"

                            Case StringUtils.InvariantUCase("LogOut")
                                fileName = "Button_Signout_Click.xml"

                            Case StringUtils.InvariantUCase("ResetFilters")
                                fileName = "Button_Reset_Click.xml"

                            Case StringUtils.InvariantUCase("ExpandCollapseRow")
                                fileName = "Button_ExpandCollapseRow_Click.xml"

                            Case StringUtils.InvariantUCase("UpdatePanels")
                                fileName = "Button_UpdatePanels_Click.xml"
                        End Select
                    End If

                End If
            End If
        Catch ex As Exception
            '' do nothing
        End Try
        Return fileName
    End Function

    ''' <summary>
    ''' Returns True regardless of its arguments.
    ''' </summary>
    Friend Shared Function InsertOrEditCode(ByVal currentCodeBehindFilePath As String, ByVal item As WebBrowserControl.GotoItem) As Boolean

        Dim bSuccess As Boolean = True

        Return bSuccess

    End Function

    '' Modify to return just constructor code for a particular pagetype and code signature
    Friend Shared Function GetConstructorCodeFromXML(ByVal xmlPath As String, ByVal signatureType As String) As String
        ' Only C# templates carry constructor code, so the C# tag name is used and any other
        ' application language returns "".
        Dim codeTagName As String = csTagNameInXMLFiles
        ' This checks the application's code language, whereas miInsertCode_Click decides whether
        ' to call here from Telescope.Settings.GetLanguageSelected.
        If ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
            '' no action needed
        Else
            '' Do nothing for VB
            Return ""
        End If
        Dim signatures As System.Xml.XmlNodeList = GetSignatures(xmlPath, codeTagName)
        ' With an empty signatureType, the first signature wins. Otherwise the first signature
        ' with a child element named type (any case) whose text equals signatureType
        ' case-insensitively is used; signatures without a type child never match. No match gives
        ' "".
        For Each signature As System.Xml.XmlNode In signatures
            If signatureType <> "" Then
                Dim child As System.Xml.XmlNode
                Dim sigTypeValue As String
                For Each child In signature.ChildNodes
                    If StringUtils.InvariantUCase(child.Name).Equals(StringUtils.InvariantUCase("type")) Then
                        sigTypeValue = child.InnerText
                        If StringUtils.InvariantUCase(sigTypeValue).Equals(StringUtils.InvariantUCase(signatureType)) Then
                            Return ExtractConstructorCodeForSignature(signature)
                        End If
                    End If
                Next
            Else
                Return ExtractConstructorCodeForSignature(signature)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Same signature matching as GetConstructorCodeFromXML, but the tag follows the application
    ''' language: the VB tag for VB, and the C# tag for anything else. Example: a signatureType of
    ''' "ImageButton" selects the signature whose type reads imagebutton, while "" takes the first
    ''' signature in the file.
    ''' </summary>
    Friend Shared Function GetCodeFromXML(ByVal xmlPath As String, ByVal signatureType As String) As String
        Dim signature As System.Xml.XmlNode
        Dim strCode As String = ""
        Dim codeTagName As String = ""

        If ApplicationFunctions.GetApplicationCodeLanguage = System.Management.CodeLanguage.VB Then
            codeTagName = vbTagNameInXMLFiles
        Else
            codeTagName = csTagNameInXMLFiles
        End If

        Dim signatures As System.Xml.XmlNodeList = GetSignatures(xmlPath, codeTagName)
        Dim sigCount As Integer = GetSignatureCount(xmlPath, codeTagName)

        For Each signature In signatures
            If signatureType <> "" Then
                Dim child As System.Xml.XmlNode
                Dim sigTypeValue As String
                For Each child In signature.ChildNodes
                    If StringUtils.InvariantUCase(child.Name).Equals(StringUtils.InvariantUCase("type")) Then
                        sigTypeValue = child.InnerText
                        If StringUtils.InvariantUCase(sigTypeValue).Equals(StringUtils.InvariantUCase(signatureType)) Then
                            strCode = ExtractCodeForSignature(signature)

                            Return strCode
                        End If
                    End If
                Next
            Else
                strCode = ExtractCodeForSignature(signature)

                Return strCode
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' First tries to append constructorCode to the end of an existing constructor, a method named
    ''' className in class className. If that fails, it wraps the code in a new parameterless
    ''' constructor and inserts it at the start of the class. Example: C# className "Orders" with
    ''' code X gives "public Orders()" + CRLF + "{X}" + CRLF. For a language other than C# or VB,
    ''' the empty string is inserted. Returns False, after showing a message, only when the second
    ''' insert also fails.
    ''' </summary>
    Friend Shared Function InsertConstructorCode(ByRef parsedFile As CodeParser, ByVal className As String, ByVal constructorCode As String, ByVal isPageClassCustomization As Boolean) As Boolean
        Dim success As Boolean = True
        Dim generatedConstructorCode As String
        If Not parsedFile.InsertCodeAtMethodEndForCC(className, className, constructorCode, isPageClassCustomization) Then
            generatedConstructorCode = ""
            Select Case AppInfoSettings.Current.GetCodeLanguageFromString
                Case Management.CodeLanguage.CSharp
                    generatedConstructorCode = "public " & className & "()" & vbCrLf & "{" & constructorCode & "}" & vbCrLf
                Case Management.CodeLanguage.VB
                    generatedConstructorCode = "Public Sub New()" & constructorCode & "End Sub" & vbCrLf
            End Select
            If Not parsedFile.InsertCodeAtClassBeginningForCC(className, generatedConstructorCode, isPageClassCustomization) Then
                success = False
                MessageBox.Show("Unable to insert constructor code.", "Unable to insert constructor code.", MessageBoxButtons.OK)
            End If

        End If
        Return success
    End Function

    ''' <summary>
    ''' For dynamic node types, AdditionalInfo holds the component name, which miInsertCode_Click
    ''' looks up in the CDF; other types give "".
    ''' </summary>
    Private Function GetCompositorName(ByVal node As TelescopeShared.TelescopeTreeNode) As String
        If node.Type = TelescopeShared.NodeTypes.DynamicEventPage OrElse node.Type = TelescopeShared.NodeTypes.DynamicEventRC OrElse node.Type = TelescopeShared.NodeTypes.DynamicEventTC OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverridePage OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverrideRC OrElse node.Type = TelescopeShared.NodeTypes.DynamicOverrideTC Then
            Return CStr(node.AdditionalInfo)
        End If
        Return ""
    End Function

    Private Sub miInsertCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInsertCode.Click
        ' Stops when Telescope.AskToBuildCode(True) returns False.
        If Telescope.AskToBuildCode(True) = False Then Exit Sub

        Dim compDef As ComponentDefinition
        compDef = PagePropertiesPageUtils.GetComponentDefinition(Telescope.Settings.Filepath)

        Dim parsedFile As CodeParser
        Dim isPageClassCustomization As Boolean
        Dim selectedTVNode As TelescopeShared.TelescopeTreeNode
        ' DirectCast passes Nothing through but throws if the selected node is some other TreeNode
        ' type.
        selectedTVNode = DirectCast(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
        Dim parentClassNode As TelescopeShared.TelescopeTreeNode
        parentClassNode = TelescopeSettings.GetParentClassNode(selectedTVNode)

        ' Code can only be inserted into a class, so a node with no parent class node ends the
        ' command.
        If IsNothing(parentClassNode) Then Exit Sub

        isPageClassCustomization = Telescope.Settings.CheckIfPageClassCustomization(selectedTVNode)
        Dim filePath As String = ""
        If Not IsNothing(TreeView1.SelectedNode) Then
            filePath = Telescope.Settings.GetCodePathForFile(Telescope.Settings.Filepath, TreeView1.SelectedNode, isPageClassCustomization)
        End If
        Dim commentText As String = selectedTVNode.Text
        parsedFile = CodeManager.GetParsedFile(filePath, True)

        Dim className As String = ""
        Dim isDynamicTreeNode As Boolean = False
        ' In the database layer the parent node's text is the class name. Elsewhere the node value
        ' is a path, and only the file name without .aspx is kept. Example:
        ' "Pages\Orders\EditOrders.aspx" becomes "EditOrders". A backslash only at index 0 is not
        ' stripped, because of the > 0 test.
        If Telescope.Settings.Layer = TelescopeShared.TelescopeLevels.Layers_DatabaseLayer Then
            className = parentClassNode.Text
        Else
            isDynamicTreeNode = IsParameterSubstitutionRequired()

            className = parentClassNode.Value


            If className.IndexOf("\") > 0 Then
                Dim slashIndex As Integer = className.LastIndexOf("\")
                className = className.Substring(slashIndex + 1)
            End If

            If className.IndexOf(".aspx") > 0 Then
                className = className.Replace(".aspx", "")
            End If
        End If

        ' Handle only events, dynamic events, overrides and dynamic overrides for insert code.
        If IsInsertEditDeleteCommentValidForSelectedType() Then
            Dim fileName As String = ""
            ' The tree selection value is the path of the XML template file that holds the code
            ' signatures.
            fileName = Telescope.Settings.TreeSelectionValue

            Dim strCode As String = ""
            Dim signatureTypeStr As String = ""
            Dim strConstructorCode As String = ""
            Dim btnName As String = GetCompositorName(selectedTVNode)
            Dim fullControlName As String = ""

            ' Only an ImageButton compositor selects a typed signature; every other case passes
            ' "", which takes the first signature in the template.
            If Not IsNothing(compDef) AndAlso compDef.IsCompositorExisting(btnName) Then
                Dim theAttribGrp As ComponentAttributeGroup = compDef.GetCompositor(btnName, False)
                If theAttribGrp.IsAttributePresent("Type") Then
                    Dim btnType As String = theAttribGrp.GetAttribute("Type", Nothing)
                    If StringUtils.InvariantUCase(btnType).Equals(StringUtils.InvariantUCase("ImageButton")) Then
                        fullControlName = "ImageButton"
                    End If
                End If
            End If

            strCode = GetCodeFromXML(fileName, fullControlName)
            signatureTypeStr = GetTypeofSignatures(fileName)
            ' Constructor code is fetched only for EVENT templates when C# is the selected
            ' language, matching the condition under which it is inserted below.
            If StringUtils.InvariantUCase(signatureTypeStr).Equals(StringUtils.InvariantUCase("EVENT")) AndAlso StringUtils.InvariantUCase(Telescope.Settings.GetLanguageSelected()).Equals(StringUtils.InvariantUCase("CSHARP")) Then
                strConstructorCode = GetConstructorCodeFromXML(fileName, fullControlName)
            End If

            ' This branch covers the non-dynamic types that IsParameterSubstitutionRequired
            ' accepts. The placeholder becomes the parent node text, and the class becomes the
            ' table or record that encloses that control in the layout. If that lookup gives "" or
            ' Nothing, the code-behind file name up to its first dot is used, so
            ' "EditOrders.aspx.cs" gives "EditOrders".
            If isDynamicTreeNode Then
                strCode = strCode.Replace(parameterizedControlName, parentClassNode.Text)
                strConstructorCode = strConstructorCode.Replace(parameterizedControlName, parentClassNode.Text)

                Dim oldClassName As String = Telescope.Settings.CodeBehindFilename
                className = GetClassName(parentClassNode.Text, filePath)
                If className = "" Then
                    className = oldClassName.Substring(0, oldClassName.IndexOf("."))
                End If
            End If

            ' Runs for every node, but only dynamic types change anything, and those never took
            ' the branch above.
            AdjustCodeForDynamicFunctions(selectedTVNode, strCode, strConstructorCode)

            If strCode.Equals("") = False Then
                ' Saves everything before the code file is changed.
                FileMenuHandler.Save(True)
                Dim success As Boolean = True
                If StringUtils.InvariantUCase(signatureTypeStr).Equals(StringUtils.InvariantUCase("EVENT")) AndAlso StringUtils.InvariantUCase(Telescope.Settings.GetLanguageSelected()).Equals(StringUtils.InvariantUCase("CSHARP")) Then

                    ' For C# events the constructor part is inserted first, and if that fails the
                    ' method body below is not inserted.
                    success = success And InsertConstructorCode(parsedFile, className, strConstructorCode, isPageClassCustomization)

                End If

                If success Then


                    ' On success, PartialRefreshRequired and EditedFilePath are set so that later
                    ' refresh code can pick up the edited file.
                    If parsedFile.InsertCodeAtClassEndForCC(className, strCode, isPageClassCustomization) Then
                        Telescope.Settings.PartialRefreshRequired = True
                        EditedFilePath = filePath
                    Else
                        MessageBox.Show("Unable to insert code.", "Unable to insert code.", MessageBoxButtons.OK)
                    End If
                End If
            Else
                ' An empty template result, whether from a missing file entry or no matching
                ' signature, ends here with a message and nothing inserted.
                MessageBox.Show("Unable to find source code.", "Unable to find source code.", MessageBoxButtons.OK)
            End If

        End If

    End Sub

End Class
End Namespace
