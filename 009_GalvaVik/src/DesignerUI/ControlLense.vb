Imports System
Imports System.Collections
Imports System.Windows.Forms
Imports System.Xml
Imports System.IO
Imports System.Resources
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.ImlParser

Namespace DesignerUI
    ''' <summary>
    ''' Lense subclass holding one cached component definition per instance, together with the CBF
    ''' path it was loaded for and that file's last write time, shared by the button and compositor
    ''' lookups.
    ''' </summary>
    Friend Class ControlLense
        Inherits Lense

        Private Const DotNETSuffix As String = " (.NET)"
        'Different Class XML Paths
        Private Const withPK As String = "With Primary Key"
        Private Const withoutPK As String = "Without Primary Key"
        ''' <summary>
        ''' Placeholder inside descriptor method names; for control-level members
        ''' AddDirectoryAndFiles replaces it with the parent node's text, so with a control named
        ''' Save1 a method name ${ControlName}_Click becomes Save1_Click before the parser is asked
        ''' whether it exists.
        ''' </summary>
        Friend Const parameterizedControlName As String = "${ControlName}"
        ''' <summary>
        ''' Relative path appended to CodeTelescopeApplicationFolder; it begins and ends with a
        ''' backslash so a class folder name such as Page can be concatenated without another
        ''' separator.
        ''' </summary>
        Friend Const codeTelescopeMethodsFunctionsPropertiesFolder As String = "\DesignerUI\CodeTelescope\MethodsFunctionsProperties\"
        ''' <summary>
        ''' Leaf folder names joined to the path above by PopulatePresentationLayerFunctions for
        ''' page classes, table classes and record classes respectively.
        ''' </summary>
        Friend Const PageClassFolder As String = "Page"
        Friend Const TableClassFolder As String = "Table Class"
        Friend Const RecordClassFolder As String = "Record Class"
        ''' <summary>
        ''' Set to the OverridesEventsProperties.xml path each time presentation-layer functions are
        ''' populated; that document is loaded before any tree building starts.
        ''' </summary>
        Private totalPathToXMLfile As String = ""
        ''' <summary>
        ''' Marks base-function descriptors: a descriptor whose file name ends with this text yields
        ''' generated function names with the same text appended.
        ''' </summary>
        Const dynamicBaseFunctionEndsWith As String = "_Base"
        ''' <summary>
        ''' Element name under /CodeTelescope whose text GetFunctionIdentifierInFile returns and
        ''' NamingPolicy uses when building generated function names.
        ''' </summary>
        Friend Const FUNCTION_IDENTIFIER_TAG As String = "identifier"
        ''' <summary>
        ''' Cached component definition; Nothing means the next GetButtonsFromCbf or
        ''' GetCompositorsFromCbf call loads it.
        ''' </summary>
        Private _cbf As GalvaVik.Designer.Cdf.ComponentDefinition
        ''' <summary>
        ''' Settings.CBFFilepath value the cached definition belongs to; a different configured path
        ''' forces a reload.
        ''' </summary>
        Private _cbfPath As String
        ''' <summary>
        ''' UTC last write time of the CBF file when the cache was last loaded; only a strictly
        ''' newer write time triggers a reload.
        ''' </summary>
        Private _lastCBFChange As Date


        ''' <summary>
        ''' Starts with no cached component definition and no recorded path, so the first button or
        ''' compositor lookup loads it.
        ''' </summary>
        Friend Sub New(ByVal settings As TelescopeSettings)
            MyBase.New(settings)
            totalPathToXMLfile = ""
            ' For fine grain updates of the component definition file.
            _cbf = Nothing
            _cbfPath = ""
        End Sub

        ' When the files are parsed, the cbf might not be loaded to the cache if we dont clear the pointers. 
        Friend Sub ClearCBFPointer()
            ' The cache entry is only removed when a path was recorded and the file still exists;
            ' either way the local pointer and path are cleared, which forces the next lookup to
            ' reload the definition.
            If _cbfPath <> "" AndAlso System.IO.File.Exists(_cbfPath) Then
                ' remove the old one.
                CacheUtils.RemoveComponentDefinition(_cbfPath)
            End If
            _cbf = Nothing
            _cbfPath = ""
        End Sub

        ''' <summary>
        ''' Plain Button controls keep their properties under a Button- prefix, so CommandName
        ''' becomes Button-CommandName for them; ImageButton, LinkButton, PushButton and other types
        ''' keep the bare name.
        ''' </summary>
        Friend Shared Function GetBtnPropertyName(ByVal propName As String, ByVal ButtonType As String) As String
            If (StringUtils.InvariantEquals(ButtonType, "Button", True)) Then
                Return "Button-" & propName
            End If
            Return propName
        End Function

        ' In result.xml, read the value of <mode> tag from the Config.xml. 
        Private Function GetModeContentsInItem(ByVal item As XmlNode) As String
            If (item.HasChildNodes) Then
                Dim elements As XmlNodeList = item.ChildNodes
                Dim element As XmlNode
                For Each element In elements
                    If (element.Name.Equals("mode")) Then
                        Return element.InnerText
                    End If
                Next element
            End If
        End Function

        ''' <summary>
        ''' Same scan as GetModeContentsInItem, returning the first direct child named exactly name,
        ''' or Nothing.
        ''' </summary>
        Private Function GetNameContentsInItem(ByVal item As XmlNode) As String
            If (item.HasChildNodes) Then
                Dim elements As XmlNodeList = item.ChildNodes
                Dim element As XmlNode
                For Each element In elements
                    If (element.Name.Equals("name")) Then
                        Return element.InnerText
                    End If
                Next element
            End If
        End Function


        ' Get type from the xml file.
        Private Function IsParameterSubstitutionRequired(ByVal type As TelescopeShared.NodeTypes) As Boolean
            ' Returns False for the ten override and event types bound to page, record, table,
            ' record-control and table-control classes and True for every other type, including
            ' control-level ones such as OverridesButton or EventsFieldValue, whose method names
            ' carry the control placeholder and whose class must be looked up in the layout.
            Dim result As Boolean = False
            If (type = TelescopeShared.NodeTypes.OverridesPage) Or (type = TelescopeShared.NodeTypes.OverridesRC) Or (type = TelescopeShared.NodeTypes.OverridesTC) Or (type = TelescopeShared.NodeTypes.OverridesRecordControl) Or (type = TelescopeShared.NodeTypes.OverridesTableControl) Or (type = TelescopeShared.NodeTypes.EventsRecordControl) Or (type = TelescopeShared.NodeTypes.EventsTableControl) Or (type = TelescopeShared.NodeTypes.EventsPage) Or (type = TelescopeShared.NodeTypes.EventsRC) Or (type = TelescopeShared.NodeTypes.EventsTC) Then
                result = False
            Else
                result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' Loads the whole descriptor and returns the /CodeTelescope/type element, or Nothing when
        ''' absent; a missing or malformed file throws from Load and the exception reaches the
        ''' caller.
        ''' </summary>
        Private Function GetTypeInFile(ByVal file As String) As XmlNode
            Dim document As XmlDocument = New XmlDocument()
            document.Load(file)
            Dim result As String = ""
            If (Not IsNothing(document)) Then
                Dim node As XmlNode
                Dim xmlpath As String = "/CodeTelescope/type"
                node = document.SelectSingleNode(xmlpath)
                Return node
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns /CodeTelescope/operation, whose text AddDynamicFunctions compares with
        ''' ButtonOperations names to choose which buttons to list.
        ''' </summary>
        Private Function GetOperationInFile(ByVal file As String) As XmlNode
            Dim document As XmlDocument = New XmlDocument()
            document.Load(file)
            If (Not IsNothing(document)) Then
                Dim node As XmlNode
                Dim xmlpath As String = "/CodeTelescope/operation"
                node = document.SelectSingleNode(xmlpath)
                Return node
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the identifier element's text, or an empty string when the element is missing,
        ''' so NamingPolicy receives a string rather than Nothing.
        ''' </summary>
        Private Function GetFunctionIdentifierInFile(ByVal file As String) As String
            Dim document As XmlDocument = New XmlDocument()
            document.Load(file)
            If (Not IsNothing(document)) Then
                Dim node As XmlNode
                Dim xmlpath As String = "/CodeTelescope/" & FUNCTION_IDENTIFIER_TAG
                node = document.SelectSingleNode(xmlpath)
                If (Not IsNothing(node)) Then
                    Return node.InnerText
                End If
            End If
            Return ""
        End Function


        'gets the controltype, mainly for the radiobutton
        Private Function GetControlTypeInFile(ByVal file As String) As XmlNode
            ' controlType decides the dynamic path in AddDynamicFunctions: Button selects the
            ' command-based button search, any other value is used as a compositor type.
            Dim document As XmlDocument = New XmlDocument()
            document.Load(file)
            Dim result As String = ""
            If (Not IsNothing(document)) Then
                Dim node As XmlNode
                Dim xmlpath As String = "/CodeTelescope/controlType"
                node = document.SelectSingleNode(xmlpath)
                Return node
            End If
            Return Nothing
        End Function

        'get the control sub-type, mainly for the button
        Private Function GetControlSubTypeInFile(ByVal file As String) As XmlNode
            ' controlSubType is passed to GetCompositorsFromCbf as the field display style filter;
            ' when absent the caller uses an empty string, which matches every compositor of the
            ' type.
            Dim document As XmlDocument = New XmlDocument()
            document.Load(file)
            Dim result As String = ""
            If (Not IsNothing(document)) Then
                Dim node As XmlNode
                Dim xmlpath As String = "/CodeTelescope/controlSubType"
                node = document.SelectSingleNode(xmlpath)
                Return node
            End If
            Return Nothing
        End Function


        ' Get type from the xml file.
        Private Function GetModeInFile(ByVal file As String) As String
            ' Unlike the other readers, load and parse errors are swallowed here: an unreadable
            ' file gives an empty string, a readable file without a mode element gives ADVANCED,
            ' and otherwise the element text is returned.
            Dim document As XmlDocument = New XmlDocument()
            Dim result As String = ""
            Try
                document.Load(file)
                If (Not IsNothing(document)) Then
                    Dim node As XmlNode
                    Dim xmlpath As String = "/CodeTelescope/mode"
                    node = document.SelectSingleNode(xmlpath)
                    If (Not IsNothing(node)) Then
                        result = node.InnerText
                    Else
                        result = "ADVANCED"
                    End If
                End If
            Catch e As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' A nested folder is shown only when at least one of its XML descriptors has a mode other
        ''' than empty or ADVANCED; a folder holding only advanced or unreadable descriptors is
        ''' hidden, and this check does not consult TelescopeSettings.ShowAll.
        ''' </summary>
        Private Function CanDirectoryBeAdded(ByVal dirPath As String) As Boolean
            ' Should directory be added.
            Dim AddDirectory As Boolean = False
            'Add the directories
            Dim filters() As String = Directory.GetFiles(dirPath)
            If (Not IsNothing(filters)) Then
                Dim filter As String
                For Each filter In filters
                    'Only XML files can be added
                    ' Each xml file in the filters, contains the name of the function that will go in the tree. The filters also have a
                    ' file named Config.xml that has a specific structure. 
                    If ((filter.EndsWith(".xml")) And (filter.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("CONFIG.XML") = False)) Then
                        Dim mode As String = ""
                        ' A descriptor without a mode element reads as ADVANCED, so it never makes
                        ' a folder visible by itself.
                        mode = GetModeInFile(filter)
                        'if mode file is not there or mode is advanced
                        If (Not ((mode = "") Or (mode.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("ADVANCED")))) Then
                            AddDirectory = True
                        End If
                    End If
                Next filter
            End If
            Return AddDirectory
        End Function

        ''' <summary>
        ''' Delegates to ApplicationFunctions to map a code file path to its layout file path.
        ''' </summary>
        Private Function GetLayoutPathFromFilePath(ByVal filePath As String) As String
            Return ApplicationFunctions.GetLayoutPathFromFilePath(filePath)
        End Function

        ''' <summary>
        ''' The //GEN:* query is evaluated from the document root whatever node is passed, so the
        ''' array holds every element in the GEN namespace in document order; the GEN prefix must
        ''' already be registered in nameSpaceMgr.
        ''' </summary>
        Private Shared Function GetAllElements(ByVal parent As Xml.XmlNode, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement()
            Dim item As XmlNode
            Dim childList As ArrayList = New ArrayList(100)
            For Each item In parent.SelectNodes("//GEN:*", nameSpaceMgr)
                childList.Add(item)
            Next item

            Return CType(childList.ToArray(GetType(XmlElement)), XmlElement())
        End Function

        ' Given a control name in the layout file, find out the MVC grouping in which it is contained.
        Private Function GetClassName(ByVal selectedControl As String, ByVal filePath As String) As String

            ' Parses the layout file, serializes it to XML, finds the first element whose GEN:NAME
            ' equals selectedControl, walks up to its nearest GEN:TABLE or GEN:RECORD ancestor and
            ' returns that ancestor's name, converted for item templates; an empty string means
            ' the control sits directly on the page.
            Dim layoutPath As String = ""
            layoutPath = GetLayoutPathFromFilePath(filePath)
            Dim completeCbf As ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(layoutPath)

            Dim controlNode As XmlElement = Nothing
            Dim parser As FastImlParser = New FastImlParser()
            Try
                ' Any parse or serialization failure lands in the empty Catch and the function
                ' returns Nothing; VB's = treats Nothing as equal to an empty string, so the
                ' caller's page-name fallback still applies.
                Dim root As LanrodexRootElement = parser.Parse(CommonUtils.ReadTextFile(layoutPath), ".html")
                Dim xmlVisitor As LanrodexXmlSerializer = New LanrodexXmlSerializer()
                controlNode = xmlVisitor.Visit(root)

                ' The prefix must be registered before GetAllElements runs, because its XPath uses
                ' GEN.
                Dim nameSpaceMgr As XmlNamespaceManager = New XmlNamespaceManager(controlNode.OwnerDocument.NameTable)
                nameSpaceMgr.AddNamespace("GEN", LanrodexXmlSerializer.NameSpaceUri)

                'first find the control that matches the selected item
                Dim controls As XmlElement() = GetAllElements(controlNode, nameSpaceMgr)
                Dim control As XmlElement
                For Each control In controls
                    ' XmlElement.GetAttribute returns an empty string for a missing attribute, so
                    ' unnamed elements simply fail the comparison below.
                    Dim controlName As String = control.GetAttribute("GEN:NAME")

                    ' The comparison is ordinal and case-sensitive, and only the first matching
                    ' element counts because every branch inside returns.
                    If (controlName.Equals(selectedControl)) Then
                        'now find its parent, who could be an Itemtemplate
                        Dim foundParent As Boolean = False
                        Dim parent As XmlNode = control.ParentNode
                        Dim parentIsATemplate As Boolean = False
                        ' Climbs ancestors until a table or record element is found or the parent
                        ' becomes Nothing above the document; parentIsATemplate latches True once
                        ' any ItemTemplate ancestor is passed on the way up.
                        Do While (Not (IsNothing(parent))) AndAlso (foundParent = False)

                            'is this parent a table or a record?
                            foundParent = IsParentFound(parent.Name)

                            'Find out if the parent is an Itemtemplate
                            If (parentIsATemplate = False) Then
                                parentIsATemplate = IsItemTemplateParent(parent.Name)
                            End If

                            'if not, go up one level
                            If (foundParent = False) Then
                                parent = parent.ParentNode

                            End If
                        Loop

                        If foundParent Then

                            ' A control under an ItemTemplate belongs to the record control
                            ' generated for that template, so the found ancestor's name goes
                            ' through NamingPolicy.GetItemTemplateRecordControlId, the same
                            ' conversion GetCompositorsFromCbf and GetButtonsFromCbf apply to
                            ' InsideItemTemplate controls.
                            If parentIsATemplate Then
                                'find this parent's name in the cbf
                                Dim parentName As String = ExtractClassName(parent.OuterXml)
                                Return NamingPolicy.GetItemTemplateRecordControlId(parentName)
                            End If

                            'find this parent's name in the cbf
                            Return ExtractClassName(parent.OuterXml)
                        End If
                        ' A matching control with no table or record ancestor belongs to the page,
                        ' signalled by an empty string.
                        Return ""
                    End If
                Next control
            Catch
                ' If unable to parse the IML file then just skip.
            End Try
        End Function


        ' extract the class/table/control name from the xml string.
        Private Function ExtractClassName(ByVal outerXmlString As String) As String
            ' Reads the GEN:NAME value out of the outer XML by text search. Example: for an
            ' element whose text is <GEN:TABLE GEN:NAME="Orders" ...>, startLocation is the index
            ' of GEN:NAME, CalculateEndIndex gives the index of the quote closing the first quoted
            ' value, and the text between the substring's first and last quotes is Orders.
            If (Not IsNothing(outerXmlString)) Then
                Dim startLocation As Integer = outerXmlString.IndexOf("GEN:NAME")
                Dim endLocation As Integer = CalculateEndIndex(outerXmlString)
                ' GEN:NAME must be the first quoted attribute; when another attribute comes first,
                ' startLocation is past endLocation and the function returns Nothing.
                If (startLocation >= 0 And startLocation < endLocation) Then
                    Dim substring As String = ""
                    substring = outerXmlString.Substring(startLocation, endLocation - startLocation + 1)
                    If Not (substring.Equals("")) Then
                        'the quote following the GEN:NAME
                        startLocation = substring.IndexOf("""") + 1
                        Dim count As Integer = substring.LastIndexOf("""") - startLocation
                        Return substring.Substring(startLocation, count)
                    End If
                End If
            End If
        End Function

        ' For a string that starts with " , find the next "
        Private Function CalculateEndIndex(ByVal outerXmlString As String) As Integer
            ' Finds the first double quote and steps forward one character at a time to the next
            ' one, returning its index; for a"bc" the first quote is at 1 and the result is 4. A
            ' quote at index 0 yields -1, and with no closing quote Substring throws
            ' ArgumentOutOfRangeException.
            Dim firstQuoteLocation As Integer
            Dim result As Integer
            firstQuoteLocation = outerXmlString.IndexOf("""")
            If firstQuoteLocation > 0 Then
                result = firstQuoteLocation + 1
                Dim nextString As String = outerXmlString.Substring(result, 1)
                Do While nextString <> """"
                    result = result + 1
                    nextString = outerXmlString.Substring(result, 1)
                Loop
                Return result
            End If
            Return -1 ' This should never happen.
        End Function

        ''' <summary>
        ''' Compared upper-cased with the invariant culture, so GEN:ItemTemplate and
        ''' gen:itemtemplate both qualify.
        ''' </summary>
        Private Function IsItemTemplateParent(ByVal elementName As String) As Boolean
            If (elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:ITEMTEMPLATE")) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only table and record elements end the upward walk in GetClassName; a Nothing name
        ''' counts as not found.
        ''' </summary>
        Private Function IsParentFound(ByVal elementName As String) As Boolean
            If (Not IsNothing(elementName)) Then
                If (elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:TABLE")) OrElse (elementName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("GEN:RECORD")) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Inserts a folder node for dir at insertLocation under parentNode, recurses into
        ''' subfolders listed in dir's config.xml, then turns each descriptor into a child node.
        ''' parentClassNode is the class or control whose members are listed, and its Type picks
        ''' every descriptor's node type. Icon index is 2 for functions, 3 for events and
        ''' non-insertable items, 5 for overrides and 8 for properties; 3 and 5 rise by one when the
        ''' method is already defined.
        ''' </summary>
        Private Sub AddDirectoryAndFiles(ByVal parser As CodeParser, ByVal parentNode As TelescopeShared.TelescopeTreeNode, ByVal dir As String, ByRef parentClassNode As TelescopeShared.TelescopeTreeNode, ByVal insertLocation As Integer, ByVal imagePath As String, Optional ByVal dirType As String = Nothing, Optional ByVal collapsable As Boolean = False, Optional ByVal selected As Boolean = False)
            'Add the name of the directory to the tree and the directory structure to Tree
            ' Set the name.
            Dim folderName As String = dir.Substring(dir.LastIndexOf("\") + 1)
            Dim node As TelescopeShared.TelescopeTreeNode
            ' dirType, when given, is stored on the folder node through the three-argument
            ' constructor; it comes from the folder's type in the parent config.xml.
            If (Not IsNothing(dirType)) Then
                node = New TelescopeShared.TelescopeTreeNode(folderName, TelescopeShared.NodeTypes.DirectoryGroupings, dirType)
            Else
                node = New TelescopeShared.TelescopeTreeNode(folderName, TelescopeShared.NodeTypes.DirectoryGroupings)
            End If
            Dim DynamicAliasMap As Hashtable
            Dim file As String
            Dim isDynamic As Boolean = False
            Dim filters() As String
            Dim folders() As String
            Dim PropertyGroupParentNode As TelescopeShared.TelescopeTreeNode
            ' The icon is only applied when the image file exists on disk and Lense.ImgIndices
            ' maps it to a non-negative index; otherwise the node keeps its default image.
            If (Not IsNothing(imagePath)) Then
                If (System.IO.File.Exists(imagePath)) Then
                    Dim imageIndex As Integer = Lense.ImgIndices.Item(imagePath)
                    If (imageIndex >= 0) Then
                        node.ImageIndex = imageIndex
                        node.SelectedImageIndex = imageIndex
                    End If
                End If
            End If

            ' The folder node is attached before its children are built, so nested folders added
            ' by the recursion below land under it at their own insert positions.
            parentNode.Nodes.Insert(insertLocation, node)
            folders = Directory.GetDirectories(dir)
            node.Nodes.Clear()
            filters = Directory.GetFiles(dir)
            'Add the filter nodes
            Dim MethodTree As Hashtable = New Hashtable()
            If (Not IsNothing(filters)) Then
                For Each filter As String In filters
                    'The config.xml should be added in
                    If (filter.EndsWith("config.xml")) Then
                        'For each filter, add the entry in the header array
                        'Get the array list from the file from the XML tag result and the maintain
                        Dim folderNodes As XmlNodeList = GetFolders(filter)
                        If (Not IsNothing(folderNodes)) Then
                            Dim counter As Integer = 0
                            Dim FolderNode As XmlNode
                            Dim folder As String
                            Dim folderType As String
                            Dim collapsableFolder As Boolean
                            Dim selectedFolder As Boolean
                            Dim path As String
                            ' counter counts only folders actually added, so it is both the insert
                            ' position and the key into the image table read from the same
                            ' config.xml; if the first listed folder is hidden, the second is
                            ' added at position 0 with image 0.
                            For Each FolderNode In folderNodes
                                folder = GetFolderName(FolderNode)
                                folderType = GetFolderType(FolderNode)
                                collapsableFolder = IsFolderCollapsable(FolderNode)
                                selectedFolder = IsFolderSelected(FolderNode)
                                For Each nodeName In folders
                                    ' The match is an upper-cased EndsWith, so a listed name
                                    ' Events also matches a directory ending in MyEvents, and an
                                    ' empty listed name matches every subdirectory; each match is
                                    ' added.
                                    If (nodeName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith(folder.ToUpper(System.Globalization.CultureInfo.InvariantCulture))) Then
                                        ' GetImages reparses config.xml on every match;
                                        ' Hashtable.Item returns Nothing for a missing key, and
                                        ' the recursive call then leaves the folder without an
                                        ' icon.
                                        path = Me.GetImages(filter).Item(counter)
                                        If (CanDirectoryBeAdded(nodeName)) Then
                                            ' Recursion passes the same parentClassNode down, so
                                            ' descriptors in nested folders are typed against the
                                            ' same class as those at the top.
                                            AddDirectoryAndFiles(parser, node, nodeName, parentClassNode, counter, path, folderType, collapsableFolder, selectedFolder)
                                            counter += 1
                                        End If
                                    End If
                                Next
                            Next FolderNode
                        End If
                    End If
                Next filter

                'For Each filter. The config.xml is taken care of before the loop and should not come into this loop.
                filters = Directory.GetFiles(dir)
                ' Collects the ordering list from config.xml's Files section; when present it
                ' decides which built nodes are attached and in what order.
                Dim names As ArrayList = New ArrayList
                ' Descriptor nodes are built under this holder first and attached to the folder
                ' node afterwards, so they can be filtered and ordered by the list.
                PropertyGroupParentNode = New TelescopeShared.TelescopeTreeNode("", TelescopeShared.NodeTypes.GeneralGroupings)
                isDynamic = False
                ' Maps each generated function name to the descriptor file name it came from, so
                ' the ordering step can place generated nodes at their descriptor's listed
                ' position.
                DynamicAliasMap = New Hashtable

                For Each file In filters
                    'file can be Config.xml or result.xml type of file.
                    If (file.EndsWith(".xml") And (file.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("CONFIG.XML") = False)) Then
                        ' Each xml file in the filters, contains the name of the function that will go in the tree. The filters also have a
                        ' file named Config.xml that has a specific structure. 
                        Dim mode As String = ""
                        ' Descriptors whose mode cannot be read are skipped entirely; a missing
                        ' mode element counts as ADVANCED and is handled by the ShowAll check
                        ' below.
                        mode = GetModeInFile(file)
                        If Not (mode = "") Then
                            Dim xmlTag As String = "/CodeTelescope/type"
                            Dim MethodFunctionPropertyNode As XmlNode = GetTypeInFile(file)
                            Dim imageIndex As Integer = -1
                            Dim isDynamicFile As Boolean = False
                            Dim NodeType As TelescopeShared.NodeTypes
                            ' Type text starting with DYNAMIC produces no node itself; it marks
                            ' the descriptor for expansion into one node per matching control,
                            ' with the node type chosen from OVERRIDE, EVENT or neither in that
                            ' text and from whether the class is a page, a table control or
                            ' anything else, which is treated as a record control.
                            If Not (IsNothing(MethodFunctionPropertyNode)) AndAlso StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).StartsWith(StringUtils.InvariantUCase("DYNAMIC")) Then
                                'set flag to create underlying PAGE Function 
                                'but need to create TREENODE on THIS/Requested Level
                                'and also set Flag toMAKE IT DYNAMIC along with Hashtable Storage
                                If StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("OVERRIDE")) >= 0 Then
                                    If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicOverridePage
                                        imageIndex = 5
                                    ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicOverrideTC
                                        imageIndex = 5
                                    Else
                                        NodeType = TelescopeShared.NodeTypes.DynamicOverrideRC
                                        imageIndex = 5
                                    End If
                                ElseIf StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("EVENT")) >= 0 Then
                                    If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicEventPage
                                        imageIndex = 3
                                    ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicEventTC
                                        imageIndex = 3
                                    Else
                                        NodeType = TelescopeShared.NodeTypes.DynamicEventRC
                                        imageIndex = 3
                                    End If
                                Else
                                    If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicNonInsertablePage
                                        imageIndex = 3
                                    ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                        NodeType = TelescopeShared.NodeTypes.DynamicNonInsertableTC
                                        imageIndex = 3
                                    Else
                                        NodeType = TelescopeShared.NodeTypes.DynamicNonInsertableRC
                                        imageIndex = 3
                                    End If
                                End If
                                ' Routes this descriptor to AddDynamicFunctions instead of
                                ' creating a single static node.
                                isDynamicFile = True
                            ElseIf Not (IsNothing(MethodFunctionPropertyNode)) AndAlso StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("OVERRIDE")) >= 0 Then
                                If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesPage
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesTC
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RecordControl Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesRC
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Table Then
                                    ' Table and Record parents map to the TableControl and
                                    ' RecordControl variants, which
                                    ' IsParameterSubstitutionRequired exempts, while control
                                    ' parents such as FieldValue, Button or the filters get their
                                    ' own types and later have the control placeholder
                                    ' substituted.
                                    NodeType = TelescopeShared.NodeTypes.OverridesTableControl
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Record Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesRecordControl
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldValue Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesFieldValue
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Button Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesButton
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.CategoryFilter Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesCategoryFilter
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.SearchFilter Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesSearchFilter
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Labels Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesLabels
                                    imageIndex = 5
                                    ' Can be literal reached though code behind code problem. we throw exceptions if Literals of tableGroup control is accessing override and property methods.
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Literals Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesLiterals
                                    imageIndex = 5
                                    ' Can be literal reached though code behind code problem. we throw exceptions if FieldSort of tableGroup control is accessing override and property methods.
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldSort Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesFieldSort
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Html Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesHtml
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Menu Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesMenu
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RadioButton Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesRadioButton
                                    imageIndex = 5
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldFilter Then
                                    NodeType = TelescopeShared.NodeTypes.OverridesFieldFilter
                                    imageIndex = 5
                                End If
                            ElseIf Not IsNothing(MethodFunctionPropertyNode) AndAlso StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("EVENT")) >= 0 Then
                                If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                    NodeType = TelescopeShared.NodeTypes.EventsPage
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                    NodeType = TelescopeShared.NodeTypes.EventsTC
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RecordControl Then
                                    NodeType = TelescopeShared.NodeTypes.EventsRC
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Table Then
                                    NodeType = TelescopeShared.NodeTypes.EventsTableControl
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Record Then
                                    NodeType = TelescopeShared.NodeTypes.EventsRecordControl
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldValue Then
                                    NodeType = TelescopeShared.NodeTypes.EventsFieldValue
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Button Then
                                    NodeType = TelescopeShared.NodeTypes.EventsButton
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.CategoryFilter Then
                                    NodeType = TelescopeShared.NodeTypes.EventsCategoryFilter
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.SearchFilter Then
                                    NodeType = TelescopeShared.NodeTypes.EventsSearchFilter
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Labels Then
                                    NodeType = TelescopeShared.NodeTypes.EventsLabels
                                    imageIndex = 3
                                    ' Can be literal reached though code behind code problem. we throw exceptions if Literals of tableGroup control is accessing override and property methods.
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.DropdownDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.CheckBoxDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.TextBoxDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LabelDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LinkButtonDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LiteralDotNet Then
                                    ' All six .NET control types share the label event type.
                                    NodeType = TelescopeShared.NodeTypes.EventsLabels
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Literals Then
                                    NodeType = TelescopeShared.NodeTypes.EventsLiterals
                                    imageIndex = 3
                                    ' Can be literal reached though code behind code problem. we throw exceptions if FieldSort of tableGroup control is accessing override and property methods.
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldSort Then
                                    NodeType = TelescopeShared.NodeTypes.EventsFieldSort
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldValueLiteral Then
                                    NodeType = TelescopeShared.NodeTypes.EventsFieldValueLiteral
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Html Then
                                    NodeType = TelescopeShared.NodeTypes.EventsHtml
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Menu Then
                                    NodeType = TelescopeShared.NodeTypes.EventsMenu
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RadioButton Then
                                    NodeType = TelescopeShared.NodeTypes.EventsRadioButton
                                    imageIndex = 3
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldFilter Then
                                    NodeType = TelescopeShared.NodeTypes.EventsFieldFilter
                                    imageIndex = 3
                                End If
                            ElseIf Not IsNothing(MethodFunctionPropertyNode) AndAlso StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("PROPERTY")) >= 0 Then
                                If parentClassNode.Type = TelescopeShared.NodeTypes.PageClass Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyPage
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.TableControl Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyTC
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RecordControl Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyRC
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Table Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyTC
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Record Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyRC
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldValue Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyFieldValue
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Button Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyButton
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.CategoryFilter Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyCategoryFilter
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.SearchFilter Then
                                    NodeType = TelescopeShared.NodeTypes.PropertySearchFilter
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Labels Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyLabels
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.DropdownDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.CheckBoxDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.TextBoxDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LabelDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LinkButtonDotNet OrElse parentClassNode.Type = TelescopeShared.NodeTypes.LiteralDotNet Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyLabels
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Literals Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyLiterals
                                    imageIndex = 8
                                    ' Can be literal reached though code behind code problem. we throw exceptions if FieldSort of tableGroup control is accessing override and property methods.
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldSort Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyFieldSort
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldValueLiteral Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyLiterals
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Html Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyHtml
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.Menu Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyMenu
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.RadioButton Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyRadioButton
                                    imageIndex = 8
                                ElseIf parentClassNode.Type = TelescopeShared.NodeTypes.FieldFilter Then
                                    NodeType = TelescopeShared.NodeTypes.PropertyFieldFilter
                                    imageIndex = 8
                                End If
                            Else
                                ' A descriptor without a type element stops the whole folder: a
                                ' message box is shown and the method returns before any built
                                ' nodes are attached and before the folder is expanded or
                                ' collapsed.
                                If (IsNothing(MethodFunctionPropertyNode)) Then
                                    MessageBox.Show("Type is not defined", "Type not defined", MessageBoxButtons.OK)
                                    Return
                                End If
                                ' DACCF anywhere in the type text gives a plain function with icon
                                ' 2, an exact Noninsertable match gives icon 3 and so is checked
                                ' against the parser, and anything else is a commonly called
                                ' function with icon 2.
                                If StringUtils.InvariantUCase(MethodFunctionPropertyNode.InnerText).IndexOf(StringUtils.InvariantUCase("DACCF")) >= 0 Then
                                    NodeType = TelescopeShared.NodeTypes.Functions
                                    imageIndex = 2
                                ElseIf StringUtils.InvariantEquals(MethodFunctionPropertyNode.InnerText, TelescopeShared.NodeTypes.Noninsertable.ToString, True) Then
                                    NodeType = TelescopeShared.NodeTypes.Noninsertable
                                    imageIndex = 3
                                Else
                                    NodeType = TelescopeShared.NodeTypes.CommonlyCalledFunctions
                                    imageIndex = 2
                                End If
                            End If

                            ' File name without its folder and with its first .xml removed, so
                            ' ...\Overrides\LoadData.xml gives LoadData; this becomes the node
                            ' text, the default method name and the key matched against the
                            ' ordering list.
                            Dim stringFileName As String = file.Substring(file.LastIndexOf("\") + 1).Remove(file.Substring(file.LastIndexOf("\") + 1).IndexOf(".xml"), ".xml".Length)
                            ' In case this is a dynamic file where we do not put the node in the tree.
                            Dim innerText As String = ""
                            ' A static descriptor becomes exactly one node whose value is the
                            ' descriptor path.
                            If Not isDynamicFile Then
                                ' Add the following line to create the static function file all the time.
                                Dim childClassNode As TelescopeShared.TelescopeTreeNode
                                Dim type As TelescopeShared.NodeTypes = NodeType
                                childClassNode = New TelescopeShared.TelescopeTreeNode(stringFileName, NodeType, file)
                                ' Icons 3 and 5 have implemented variants at 4 and 6; the parser
                                ' decides which one is shown.
                                Select Case imageIndex
                                    Case 3, 5
                                        ' if the override or event or Non-Insertable method is not overriden then dont increment the image Index
                                        Dim filename As String = stringFileName
                                        ' The class searched for the method is the parent node's
                                        ' text on the database layer and its Value on other
                                        ' layers.
                                        If Settings.Layer = TelescopeShared.TelescopeLevels.Layers_DatabaseLayer Then
                                            innerText = parentClassNode.Text
                                        Else
                                            innerText = parentClassNode.Value
                                        End If
                                        ' For event descriptors the method name comes from
                                        ' codeTelescopeUserControl.GetMethodName on the descriptor
                                        ' file rather than from the file name.
                                        If MethodFunctionPropertyNode.InnerText.ToUpper(System.Globalization.CultureInfo.InvariantCulture).IndexOf("EVENT") >= 0 Then
                                            filename = codeTelescopeUserControl.GetMethodName(file)
                                        End If
                                        Dim parameterizedSubstitutionRequired As Boolean = False
                                        parameterizedSubstitutionRequired = IsParameterSubstitutionRequired(type)
                                        ' For control-level members the class is the record or
                                        ' table control enclosing the control in the layout, found
                                        ' by GetClassName on the code file path for this node.
                                        If (parameterizedSubstitutionRequired) Then
                                            Dim pageFileName As String = Settings.CodeBehindFilename
                                            innerText = GetClassName(parentClassNode.Text, Settings.GetCodePathForFile(Settings.Filepath, parentClassNode, False))
                                            If (innerText = "") Then
                                                ' Falls back to the code-behind file name up to its
                                                ' first dot with dashes turned to underscores, so
                                                ' Orders-Edit.aspx.vb gives Orders_Edit; a name
                                                ' without a dot makes IndexOf return -1 and
                                                ' Substring throw.
                                                innerText = pageFileName.Substring(0, pageFileName.IndexOf("."))
                                                innerText = innerText.Replace("-", "_")
                                            End If
                                            ' The placeholder in the method name is replaced with
                                            ' the control's node text, so the parser looks for the
                                            ' method generated for that control.
                                            filename = filename.Replace(parameterizedControlName, parentClassNode.Text)
                                        End If

                                        ' A defined method moves the icon to its implemented
                                        ' variant, 3 to 4 or 5 to 6.
                                        Dim flag As Boolean = parser.IsMethodDefined(innerText, filename)
                                        If flag Then
                                            imageIndex += 1
                                        End If
                                End Select
                                childClassNode.ImageIndex = imageIndex
                                childClassNode.SelectedImageIndex = imageIndex
                                ' ADVANCED descriptors are listed only when the shared ShowAll
                                ' setting is on; any other mode is always listed.
                                If (mode.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("ADVANCED")) Then
                                    If TelescopeSettings.ShowAll Then
                                        PropertyGroupParentNode.Nodes.Add(childClassNode)
                                    End If
                                Else
                                    PropertyGroupParentNode.Nodes.Add(childClassNode)
                                End If
                            Else
                                ' Dynamic descriptors always use the parent node's Value as the
                                ' class name, whatever the layer, and add zero or more generated
                                ' nodes to the holder.
                                innerText = parentClassNode.Value
                                AddDynamicFunctions(PropertyGroupParentNode, file, NodeType, stringFileName, DynamicAliasMap, innerText, parser, imageIndex)
                            End If
                        End If
                    ElseIf file.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("CONFIG.XML") Then
                        ' Any config.xml, in any case, marks the folder as ordered and appends
                        ' each Files entry's name in file order; a config.xml without a Files
                        ' section still marks it ordered with an empty list, which leaves the
                        ' folder with no descriptor nodes.
                        isDynamic = True
                        Dim fileNodeList As XmlNodeList
                        fileNodeList = GetFiles(file)
                        If (Not IsNothing(fileNodeList)) Then
                            Dim counter As Integer = 0
                            Dim FileNode As XmlNode
                            Dim fileName As String
                            For Each FileNode In fileNodeList
                                fileName = GetFileName(FileNode)
                                names.Insert(counter, fileName)
                                counter += 1
                            Next FileNode
                        End If
                    End If
                Next file

                ' When dealing with dynamic files there is issue if the trusted file which is being shipped for this directory further has files wich need to be added to
                ' the designer tree. If that is there then we need to do the below logic
                If isDynamic Then
                    ' With an ordering list, nodes are attached in list order; a node qualifies
                    ' when its text matches a listed name or when its generated name maps through
                    ' DynamicAliasMap to a listed descriptor, so names Save, Load and built nodes
                    ' Load, Save, Extra attach Save then Load, and Extra is not attached.
                    Dim index As Integer = 0
                    Dim childIndex As Integer = 0
                    Dim max As Integer = names.Count - 1
                    For index = 0 To max
                        Dim methodName As String
                        methodName = CType(names(index), String)
                        Dim childClassNode As TelescopeShared.TelescopeTreeNode
                        For Each childClassNode In PropertyGroupParentNode.Nodes
                            ' The alias test lets generated nodes such as Save1_Click sit where
                            ' their descriptor file name appears in the list, even though their
                            ' text differs from it.
                            If StringUtils.InvariantEquals(childClassNode.Text, methodName, True) OrElse _
                                (DynamicAliasMap.Count > 0) AndAlso (DynamicAliasMap.ContainsKey(childClassNode.Text) AndAlso StringUtils.InvariantEquals(methodName, CType(DynamicAliasMap(childClassNode.Text), String), True)) Then
                                node.Nodes.Insert(childIndex, childClassNode)
                                childIndex += 1
                            End If
                        Next
                    Next
                Else
                    ' Without an ordering list every built node is attached in directory-listing
                    ' order.
                    Dim childClassNode As TelescopeShared.TelescopeTreeNode
                    For Each childClassNode In PropertyGroupParentNode.Nodes
                        node.Nodes.Add(childClassNode)
                    Next
                End If
            End If
            ' A collapsable folder is collapsed; otherwise the folder and all its descendants are
            ' expanded.
            If Not IsNothing(collapsable) Then
                If collapsable Then
                    node.Collapse()
                Else
                    node.ExpandAll()
                End If
            Else
                node.ExpandAll()
            End If
        End Sub

        ''' <summary>
        ''' Returns compositor groups whose Type equals compositorType, that sit inside a control
        ''' whose id equals parentClassName, and, when fieldValStyle is non-empty, whose
        ''' FieldDisplayStyle matches it. Groups without InsideControl, that is page-level ones,
        ''' never match.
        ''' </summary>
        Private Function GetCompositorsFromCbf(ByVal compositorType As String, ByVal fieldValStyle As String, ByVal parentClassName As String) As ArrayList
            Dim matches As New ArrayList()
            ' No configured CBF path means no matches, and the cache is left untouched.
            If Settings.CBFFilepath = "" Then Return matches

            ' Get the component definition file if we don't have it yet.
            If IsNothing(_cbf) OrElse _cbfPath <> Settings.CBFFilepath Then
                ' The definition is loaded from the layout path in Settings.Filepath, while path
                ' changes and staleness are tracked on the CBF file itself.
                _cbf = PagePropertiesPageUtils.GetComponentDefinition(Settings.Filepath)
                _cbfPath = Settings.CBFFilepath
                SharedUtils.UpdateDateIfInFuture(Settings.CBFFilepath)
                ' Keep track of when this CBF was last changed.
                _lastCBFChange = File.GetLastWriteTimeUtc(Settings.CBFFilepath)
            Else
                ' Check if the CDF file has been updated
                SharedUtils.UpdateDateIfInFuture(Settings.CBFFilepath)
                Dim lastChanged As DateTime = (File.GetLastWriteTimeUtc(Settings.CBFFilepath))
                ' Reload only when the file is strictly newer than the recorded time; an equal or
                ' older time keeps the cached definition.
                If DateTime.Compare(lastChanged, _lastCBFChange) > 0 Then
                    _cbf = PagePropertiesPageUtils.GetComponentDefinition(Settings.Filepath)
                    _lastCBFChange = lastChanged
                End If
            End If

            If Not IsNothing(_cbf) Then
                Dim controls() As Designer.Cdf.ComponentAttributeGroup
                Dim Control As Designer.Cdf.ComponentAttributeGroup
                ' GetCompositors with an empty string supplies the candidates; groups without a
                ' Type attribute are skipped first.
                controls = _cbf.GetCompositors("")
                For Each Control In controls
                    'foreach control, see if its one of the passed types
                    If Control.IsAttributePresent("Type") = False Then Continue For
                    ' The type check runs before any parent check, so only compositors of the
                    ' requested type pay for the parent lookup.
                    Dim controlType As String = Control.GetAttribute("Type", Nothing)
                    If StringUtils.InvariantEquals(controlType, compositorType, True) = False Then Continue For

                    'type matches, now check if it links to the passed parent class
                    Dim foundParent As Boolean = True
                    If foundParent Then
                        If Control.IsAttributePresent("InsideControl") Then
                            Dim parentName As String = ""
                            'is this control inside a table field?
                            parentName = Control.GetAttribute("InsideControl", Nothing)
                            'now, find out if it is a child control in an Itemtemplate group
                            Dim parentId As String = parentName
                            If Control.IsAttributePresent("InsideItemTemplate") Then
                                'see if this is an item template container
                                Dim isInItemTemplateString As String = Control.GetAttribute("InsideItemTemplate", Nothing)
                                ' InsideItemTemplate is compared lower-cased with True, so True or
                                ' TRUE both route the parent through NamingPolicy, matching the id
                                ' GetClassName produces for item-template controls.
                                If (StringUtils.InvariantLCase(isInItemTemplateString).Equals(StringUtils.InvariantLCase(Boolean.TrueString))) Then
                                    parentId = NamingPolicy.GetItemTemplateRecordControlId(parentName)
                                End If
                            End If
                            ' parentClassName is the className AddDynamicFunctions received, which
                            ' is the parent class node's Value.
                            If StringUtils.InvariantEquals(parentId, parentClassName, True) Then
                                'if no fieldstyle has been specified, see if its radiobutton that lists all field styles
                                If fieldValStyle = "" Then
                                    ' An empty style acts as a wildcard and lists every compositor
                                    ' of the type in the class; otherwise a group without
                                    ' FieldDisplayStyle is excluded.
                                    matches.Add(Control)
                                    'otherwise, see if it has the same fieldval style attribute
                                ElseIf Control.IsAttributePresent("FieldDisplayStyle") AndAlso _
                                        StringUtils.InvariantEquals(Control.GetAttribute("FieldDisplayStyle", Nothing), fieldValStyle, True) Then
                                    matches.Add(Control)
                                End If
                            End If
                        End If
                    End If
                Next Control
            End If
            Return matches
        End Function

        ' Returns all the buttons ive defined in the layer that are listed to do the passed action.
        ' If buttontype is passed, restricts the list according to whether or not the buttons belong to the passed treenode
        Private Function GetButtonsFromCbf(ByVal buttonAction As TelescopeShared.ButtonOperations, ByVal btnType As TelescopeShared.NodeTypes, ByVal parentClassName As String) As ArrayList
            ' Returns the button groups in the cached definition that belong to the class given by
            ' btnType and parentClassName and whose command corresponds to buttonAction.
            Dim matches As New ArrayList()
            If Settings.CBFFilepath = "" Then Return matches

            ' Get the component definition file if we don't have it yet.
            If IsNothing(_cbf) OrElse _cbfPath <> Settings.CBFFilepath Then
                ' Same reload rule as GetCompositorsFromCbf; both share _cbf, _cbfPath and
                ' _lastCBFChange, so whichever runs first loads the definition for both.
                _cbf = PagePropertiesPageUtils.GetComponentDefinition(Settings.Filepath)
                _cbfPath = Settings.CBFFilepath
                SharedUtils.UpdateDateIfInFuture(Settings.CBFFilepath)
                ' Keep track of when this CBF was last changed.
                _lastCBFChange = File.GetLastWriteTimeUtc(Settings.CBFFilepath)
            Else
                ' Check if the CDF file has been updated
                SharedUtils.UpdateDateIfInFuture(Settings.CBFFilepath)
                Dim lastChanged As DateTime = (File.GetLastWriteTimeUtc(Settings.CBFFilepath))
                If DateTime.Compare(lastChanged, _lastCBFChange) > 0 Then
                    _cbf = PagePropertiesPageUtils.GetComponentDefinition(Settings.Filepath)
                    _lastCBFChange = lastChanged
                End If
            End If

            If Not IsNothing(_cbf) Then
                Dim controls() As Designer.Cdf.ComponentAttributeGroup
                Dim Control As Designer.Cdf.ComponentAttributeGroup
                controls = _cbf.GetCompositors("")
                For Each Control In controls
                    'foreach control, see if its one of the passed types
                    If Control.IsAttributePresent("Type") = False Then Continue For
                    ' Only groups of type Button, ImageButton, LinkButton or PushButton pass the
                    ' filter below.
                    Dim controlType As String = Control.GetAttribute("Type", Nothing)
                    'Timebeing We would be able to add the button, textbutton and Imagebutton only.
                    If Not (StringUtils.InvariantEquals(controlType, "Button", True) OrElse _
                    StringUtils.InvariantEquals(controlType, "ImageButton", True) OrElse _
                    StringUtils.InvariantEquals(controlType, "LinkButton", True) OrElse _
                    StringUtils.InvariantEquals(controlType, "PushButton", True)) Then Continue For
                    'Continue to skip the control which is of less interest here.

                    'type matches, now check if it links to the passed parent class
                    Dim foundParent As Boolean = False

                    ' Page-level dynamic types take only buttons outside any control; every other
                    ' type takes buttons whose InsideControl, converted through NamingPolicy when
                    ' inside an item template, equals parentClassName.
                    If btnType = TelescopeShared.NodeTypes.DynamicEventPage OrElse btnType = TelescopeShared.NodeTypes.DynamicOverridePage OrElse btnType = TelescopeShared.NodeTypes.DynamicNonInsertablePage Then
                        ' See if this control is present on the page or not
                        If Not Control.IsAttributePresent("InsideControl") Then
                            foundParent = True
                        End If
                    Else
                        ' Button is present on the tablegroup /recordcontrol/field group/control group
                        If Control.IsAttributePresent("InsideControl") Then
                            Dim isInItemTemplate As Boolean = False
                            ' InsideItemTemplate must equal Boolean.TrueString for the
                            ' item-template conversion to apply.
                            If Control.IsAttributePresent("InsideItemTemplate") AndAlso StringUtils.InvariantEquals(Control.GetAttribute("InsideItemTemplate", Nothing), Boolean.TrueString, True) Then
                                isInItemTemplate = True
                            End If
                            Dim parentName As String = ""
                            'is this control inside a table field?
                            parentName = Control.GetAttribute("InsideControl", Nothing)
                            Dim parentId As String = ""

                            'now, find out if it is a child control in an Itemtemplate group
                            If isInItemTemplate Then
                                parentId = NamingPolicy.GetItemTemplateRecordControlId(parentName)
                            Else
                                parentId = parentName
                            End If

                            If StringUtils.InvariantEquals(parentId, parentClassName, True) Then
                                foundParent = True
                            End If
                        End If
                    End If
                    If foundParent Then
                        ' Plain buttons store the command under Button-CommandName; groups without
                        ' the property are skipped.
                        Dim CommandAction As String = GetBtnPropertyName("CommandName", controlType)
                        If Control.IsPropertyExists(CommandAction, False) Then
                            'if found, find out the operation its mapped to
                            Dim command As String = Control.GetPropertyString(CommandAction, False, Nothing)
                            ' Each operation selects one command: Add AddRecord, Delete
                            ' DeleteRecord, Excel ExportData, PDF ReportData, Word ExportToWord,
                            ' Import ImportCSV, Reset ResetFilters, Redirect Redirect, Refresh
                            ' ResetData, Save UpdateData, Search Search, Signout LogOut, and
                            ' UpdatePanels and ExpandCollapseRow by the same name.
                            Select Case buttonAction
                                Case TelescopeShared.ButtonOperations.Add
                                    If Not StringUtils.InvariantEquals(command, "AddRecord", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                ' Custom takes every button whose command is none of the fifteen
                                ' standard commands listed below.
                                Case TelescopeShared.ButtonOperations.Custom
                                    ' check to see if its not a standard button. 
                                    If StringUtils.InvariantEquals(command, "AddRecord", True) OrElse _
                                       StringUtils.InvariantEquals(command, "DeleteRecord", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ExportData", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ReportData", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ExportDataExcel", True) OrElse _
                                       StringUtils.InvariantEquals(command, "Redirect", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ResetData", True) OrElse _
                                       StringUtils.InvariantEquals(command, "UpdateData", True) OrElse _
                                       StringUtils.InvariantEquals(command, "Search", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ImportCSV", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ResetFilters", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ExportToWord", True) OrElse _
                                       StringUtils.InvariantEquals(command, "UpdatePanels", True) OrElse _
                                       StringUtils.InvariantEquals(command, "ExpandCollapseRow", True) OrElse _
                                       StringUtils.InvariantEquals(command, "LogOut", True) Then
                                        Continue For
                                    End If
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.UpdatePanels
                                    If Not StringUtils.InvariantEquals(command, "UpdatePanels", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.ExpandCollapseRow
                                    If Not StringUtils.InvariantEquals(command, "ExpandCollapseRow", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Delete
                                    If Not StringUtils.InvariantEquals(command, "DeleteRecord", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Excel
                                    If Not StringUtils.InvariantEquals(command, "ExportData", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.PDF
                                    If Not StringUtils.InvariantEquals(command, "ReportData", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Word
                                    If Not StringUtils.InvariantEquals(command, "ExportToWord", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Import
                                    If Not StringUtils.InvariantEquals(command, "ImportCSV", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Reset
                                    If Not StringUtils.InvariantEquals(command, "ResetFilters", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Redirect
                                    If Not StringUtils.InvariantEquals(command, "Redirect", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Refresh
                                    If Not StringUtils.InvariantEquals(command, "ResetData", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Save
                                    If Not StringUtils.InvariantEquals(command, "UpdateData", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Search
                                    If Not StringUtils.InvariantEquals(command, "Search", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                Case TelescopeShared.ButtonOperations.Signout
                                    If Not StringUtils.InvariantEquals(command, "LogOut", True) Then Continue For
                                    matches.Add(Control)
                                    Continue For
                                ' Operations without a case here, such as Export, match no button.
                                Case Else
                                    Continue For
                            End Select
                        End If
                    End If
                Next Control
            End If
            Return matches
        End Function

        ''' <summary>
        ''' Builds one generated node for a single control: NamingPolicy derives the function name
        ''' from the control's Name, its type and the descriptor's identifier, the node keeps the
        ''' descriptor path and control name, and its icon rises by one when the parser finds the
        ''' function in className.
        ''' </summary>
        Private Sub AddDynamicFunctionForThisControl(ByVal control As ComponentAttributeGroup, ByVal controlType As String, ByVal File As String, ByVal fileName As String, ByVal className As String, ByVal functionType As TelescopeShared.NodeTypes, ByVal Parser As CodeParser, ByRef DynamicAliasMap As Hashtable, ByVal imageIndex As Integer, ByVal parentNode As TelescopeShared.TelescopeTreeNode)
            ' First Compute the name of the function that this button is going to call. and based upon the function add it to the list
            ' Build the function name for buttons that are not compositors
            Dim functionName As String = NamingPolicy.GetCodeGenFunctionName(CStr(control.GetAttribute("Name", Nothing)), controlType, GetFunctionIdentifierInFile(File))
            'This one is for base functions
            If StringUtils.InvariantUCase(fileName).EndsWith(StringUtils.InvariantUCase(dynamicBaseFunctionEndsWith)) Then
                ' The suffix test upper-cases both sides, so a descriptor named Click_base also
                ' gets _Base appended.
                functionName = functionName & dynamicBaseFunctionEndsWith
            End If
            ' An empty generated name adds nothing and records no alias.
            If Not functionName = "" Then
                Dim newChildNode As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode(functionName, functionType, File, control.GetAttribute("Name", Nothing))
                Dim newImageIndex As Integer = imageIndex
                ' The same className that selected the buttons is searched, so a defined handler
                ' shows the implemented icon, 3 to 4 or 5 to 6.
                If Parser.IsMethodDefined(className, functionName) Then
                    newImageIndex += 1
                End If
                newChildNode.ImageIndex = newImageIndex
                newChildNode.SelectedImageIndex = newImageIndex
                parentNode.Nodes.Add(newChildNode)
                ' The first descriptor to produce a name keeps it in the alias map, so the
                ' ordering step places that node under the first descriptor's listed position.
                If Not DynamicAliasMap.ContainsKey(functionName) Then
                    DynamicAliasMap.Add(functionName, fileName)
                End If
            End If

        End Sub

        'In case of dynamic populating of functions also we first add the button and then tree structure above it
        Private Function AddDynamicFunctions(ByRef parentNode As TelescopeShared.TelescopeTreeNode, ByVal file As String, ByVal functionType As TelescopeShared.NodeTypes, ByVal fileName As String, ByRef DynamicAliasMap As Hashtable, ByVal className As String, ByVal parser As CodeParser, ByVal imageIndex As Integer) As Boolean
            ' Check the file for type of Button and then get button pressed
            Dim controlType As XmlNode = GetControlTypeInFile(file)
            ' Reads the descriptor's control type and sub-type, then lists matching controls and
            ' adds one node each; nothing is added when controlType is missing or when a Button
            ' descriptor has no operation element.
            Dim controlSubType As XmlNode = GetControlSubTypeInFile(file)
            ' Button is compared through StringUtils.InvariantEquals; any other control type takes
            ' the compositor path.
            If Not (IsNothing(controlType)) AndAlso StringUtils.InvariantEquals(controlType.InnerText, "Button", True) Then
                Dim button As XmlNode = GetOperationInFile(file)
                If Not IsNothing(button) Then
                    Dim buttonsList As ArrayList
                    Dim Control As Designer.Cdf.ComponentAttributeGroup
                    ' Operation text is compared with ButtonOperations names in order, and text
                    ' matching none of them, including an empty operation, falls through to
                    ' Signout.
                    If StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Add.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Add, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Custom.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Custom, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Delete.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Delete, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Export.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Export, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.PDF.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.PDF, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.UpdatePanels.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.UpdatePanels, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.ExpandCollapseRow.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.ExpandCollapseRow, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Excel.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Excel, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Reset.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Reset, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Import.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Import, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Word.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Word, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Redirect.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Redirect, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Refresh.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Refresh, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Save.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Save, functionType, className)
                    ElseIf StringUtils.InvariantEquals(button.InnerText, TelescopeShared.ButtonOperations.Search.ToString, True) Then
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Search, functionType, className)
                    Else
                        buttonsList = GetButtonsFromCbf(TelescopeShared.ButtonOperations.Signout, functionType, className)
                    End If
                    For Each Control In buttonsList
                        AddDynamicFunctionForThisControl(Control, "Button", file, fileName, className, functionType, parser, DynamicAliasMap, imageIndex, parentNode)
                    Next
                End If
            Else
                ' get the name of the radioButton
                If IsNothing(controlType) = False Then
                    ' A non-Button control type is looked up as a compositor type, and the
                    ' sub-type, when present, narrows by field display style.
                    Dim controlName As String = controlType.InnerText
                    Dim controlSubTypeName As String = ""
                    If controlSubType IsNot Nothing Then
                        controlSubTypeName = controlSubType.InnerText
                    End If
                    Dim radioButtonList As ArrayList = GetCompositorsFromCbf(controlName, controlSubTypeName, className)
                    'take out common method elements list.
                    Dim Control As Designer.Cdf.ComponentAttributeGroup
                    For Each Control In radioButtonList
                        ' Compositors pass their own type text to NamingPolicy, while buttons
                        ' always pass Button.
                        AddDynamicFunctionForThisControl(Control, controlType.InnerText, file, fileName, className, functionType, parser, DynamicAliasMap, imageIndex, parentNode)
                    Next
                End If
            End If

        End Function

        ''' <summary>
        ''' Returns the first child whose upper-cased name is NAME, or an empty string; these names
        ''' form the ordering list from config.xml's Files section.
        ''' </summary>
        Private Function GetFileName(ByVal fileNode As XmlNode) As String
            If (Not IsNothing(fileNode)) Then
                Dim nodeList As XmlNodeList = fileNode.ChildNodes
                Dim fileNodeElement As XmlNode
                For Each fileNodeElement In nodeList
                    If (fileNodeElement.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("NAME")) Then
                        Return fileNodeElement.InnerText
                    End If
                Next fileNodeElement
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Returns the first NAME child of a Folders entry, or an empty string, which
        ''' AddDirectoryAndFiles' EndsWith test would match against every subdirectory.
        ''' </summary>
        Private Function GetFolderName(ByVal folderNode As XmlNode) As String
            If (Not IsNothing(folderNode)) Then
                Dim nodeList As XmlNodeList = folderNode.ChildNodes
                Dim folderNodeElement As XmlNode
                For Each folderNodeElement In nodeList
                    If (folderNodeElement.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("NAME")) Then
                        Return folderNodeElement.InnerText
                    End If
                Next folderNodeElement
            End If
            Return ""
        End Function


        ' Images present in a particular Config.xml file, get the implementation of Image icon temporarily here rather than adding get and set in Lense.vb and Telescope.vb.
        ' Translates the <imageIcon> type to the actual image location.
        Private Function GetImages(ByVal xmlPath As String) As Hashtable
            ' Reads /codeTelescope/Folders and numbers each TYPE child from 0, mapping it to
            ' CodeTelescopeTreeIcon plus the type plus .gif in the images folder; a second folder
            ' of type Events maps 1 to CodeTelescopeTreeIconEvents.gif, and a folder without a
            ' type gets no number, shifting later folders down.
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(xmlPath)
            Dim imageList As Hashtable = New Hashtable
            If (Not IsNothing(doc)) Then
                Dim node As XmlNode
                ' XPath is case-sensitive, so config.xml needs the root codeTelescope in this
                ' casing, unlike the /CodeTelescope descriptors.
                Dim foldersPath As String = "/codeTelescope/Folders"
                node = doc.SelectSingleNode(foldersPath)
                If (Not (IsNothing(node))) Then
                    Dim nodeList As XmlNodeList = node.ChildNodes
                    Dim folderNode As XmlNode
                    Dim counter As Integer = 0
                    For Each folderNode In nodeList
                        Dim nodeListofFolder As XmlNodeList = folderNode.ChildNodes
                        Dim folderNodeElement As XmlNode
                        For Each folderNodeElement In nodeListofFolder
                            If (folderNodeElement.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TYPE")) Then
                                ' Hashtable.Add cannot meet a duplicate key here because counter
                                ' only increases.
                                Dim ImageName As String = "CodeTelescopeTreeIcon" + folderNodeElement.InnerText + ".gif"
                                Dim ImagePath As String = CodeTelescopeApplicationFolder + Lense.codeTelescopeImagesfolder + ImageName
                                imageList.Add(counter, ImagePath)
                                counter += 1
                            End If
                        Next folderNodeElement
                    Next folderNode
                End If
            Else
                MessageBox.Show("Unable to open config.xml file.", "Unable to config.xml file.", MessageBoxButtons.OK)
            End If
            Return imageList
        End Function

        ''' <summary>
        ''' Returns the children of /codeTelescope/Files in document order, or Nothing when
        ''' config.xml has no Files section.
        ''' </summary>
        Private Function GetFiles(ByVal xmlPath As String) As XmlNodeList
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(xmlPath)
            If (Not IsNothing(doc)) Then
                Dim node As XmlNode
                Dim filesPath As String = "/codeTelescope/Files"
                node = doc.SelectSingleNode(filesPath)
                If (Not (IsNothing(node))) Then
                    Return node.ChildNodes
                End If
            Else
                MessageBox.Show("Unable to open config.xml file.", "Unable to config.xml file.", MessageBoxButtons.OK)
            End If
            Return Nothing
        End Function
        ' Check whether folder is collapsible or not
        Private Function IsFolderCollapsable(ByVal FolderNode As XmlNode) As Boolean
            ' Any COLLAPSE child whose text is TRUE in any case makes the folder collapsable; a
            ' missing element or other text gives False.
            Dim collpsable As Boolean = False
            If Not IsNothing(FolderNode) Then
                Dim nodeList As XmlNodeList = FolderNode.ChildNodes
                If Not IsNothing(nodeList) Then
                    Dim nodeListofFolder As XmlNode
                    For Each nodeListofFolder In nodeList
                        If (nodeListofFolder.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("COLLAPSE")) Then
                            If nodeListofFolder.InnerText.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TRUE") Then
                                collpsable = True
                            End If
                        End If
                    Next nodeListofFolder
                Else
                    collpsable = False
                End If
            Else
                collpsable = False ' File does not contain a folder node.
            End If
            Return collpsable
        End Function

        ' Get the type of the folder
        Private Function GetFolderType(ByVal FolderNode As XmlNode) As String
            ' Returns the first TYPE child's text; with no TYPE child the function ends without a
            ' Return and yields Nothing, which AddDirectoryAndFiles treats as no folder type.
            If Not IsNothing(FolderNode) Then
                Dim nodeList As XmlNodeList = FolderNode.ChildNodes
                If Not IsNothing(nodeList) Then
                    Dim nodeListofFolder As XmlNode
                    For Each nodeListofFolder In nodeList
                        If (nodeListofFolder.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TYPE")) Then
                            Return nodeListofFolder.InnerText
                        End If
                    Next nodeListofFolder
                Else
                    Return "" ' File does not contain a folder node.
                End If
            Else
                Return "" ' File does not contain a folder node.
            End If
        End Function


        ' Check whether folder is selected or not
        Private Function IsFolderSelected(ByVal FolderNode As XmlNode) As Boolean
            ' Same rule as IsFolderCollapsable, for a SELECTED child.
            Dim Selected As Boolean = False
            If Not IsNothing(FolderNode) Then
                Dim nodeList As XmlNodeList = FolderNode.ChildNodes
                If Not IsNothing(nodeList) Then
                    Dim nodeListofFolder As XmlNode
                    For Each nodeListofFolder In nodeList
                        If (nodeListofFolder.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("SELECTED")) Then
                            If nodeListofFolder.InnerText.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TRUE") Then
                                Selected = True
                            End If
                        End If
                    Next nodeListofFolder
                Else
                    Selected = False
                End If
            Else
                Selected = False ' File does not contain a folder node.
            End If
            Return Selected
        End Function

        ' Get the different folders
        Private Function GetFolders(ByVal xmlPath As String) As XmlNodeList
            ' Returns the children of /codeTelescope/Folders in document order, or Nothing when
            ' config.xml has no Folders section.
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(xmlPath)
            If (Not IsNothing(doc)) Then
                Dim node As XmlNode
                Dim foldersPath As String = "/codeTelescope/Folders"
                node = doc.SelectSingleNode(foldersPath)
                If (Not (IsNothing(node))) Then
                    Return node.ChildNodes
                End If
            Else
                MessageBox.Show("Unable to open config.xml file.", "Unable to config.xml file.", MessageBoxButtons.OK)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Fills one class node from a descriptor folder: its children are cleared and each folder
        ''' listed in the config.xml that exists on disk is added under it in list order, with the
        ''' class node acting as both tree parent and parentClassNode.
        ''' </summary>
        Private Sub AddTreeContents(ByVal parser As CodeParser, ByRef parentNode As TelescopeShared.TelescopeTreeNode, ByVal currentFolder As String)

            If (Directory.Exists(currentFolder)) Then
                'Figure out the header's xml file
                Dim filters() As String = Directory.GetFiles(currentFolder, "config.xml")
                Dim filter As String
                If (IsNothing(filters) = False) Then
                    ' A missing folder or a folder without config.xml returns before the clear, so
                    ' the class node keeps its current children.
                    If filters.Length <= 0 Then Exit Sub 'do nothing

                    Dim MethodTree As Hashtable = New Hashtable()

                    Dim DynamicAliasMap As Hashtable = New Hashtable
                    Dim images As Hashtable = New Hashtable

                    'Get only the first header file
                    filter = filters(0)
                    'Get the hashtable from the file from the XML tag result
                    Dim type As String = ""
                    Dim folder As String = ""
                    Dim nodeEnumerator As XmlNodeList = Nothing
                    ' Only the first config.xml found is read.
                    nodeEnumerator = Me.GetFolders(filter) 'gets the folders

                    'Clear the tree
                    parentNode.Nodes.Clear()
                    ' Inner tree-building state is reset per call, since AddTreeContents runs once
                    ' per class node being filled.
                    Dim counter As Integer = 0
                    Dim selected As Boolean = False
                    Dim collapse As Boolean
                    Dim folderPath As String = ""
                    Dim imagePath As String = ""
                    Dim imageCount As Integer = 0

                    For Each node As XmlNode In nodeEnumerator
                        folder = Me.GetFolderName(node)
                        type = Me.GetFolderType(node)
                        collapse = Me.IsFolderCollapsable(node)
                        folderPath = currentFolder & "\" & folder
                        ' imageCount advances only for folders that exist, so it is both the image
                        ' key and the insertion index; a missing first folder gives the second one
                        ' image 0.
                        imagePath = Me.GetImages(filter).Item(imageCount)
                        If (Directory.Exists(folderPath)) Then
                            ' Top-level folders skip CanDirectoryBeAdded and are added whenever
                            ' the directory exists, unlike nested folders.
                            AddDirectoryAndFiles(parser, parentNode, folderPath, parentNode, imageCount, imagePath, type, collapse)
                            imageCount += 1
                        End If
                    Next node
                End If
            End If
        End Sub

        ''' <summary>
        ''' Matches the icon name against the Lense.IconIndices member names with both upper-cased
        ''' and returns that member's numeric value, or -1 when none matches, as for an empty or
        ''' misspelled name.
        ''' </summary>
        Friend Shared Function GetNodeImageIndex(ByVal imageIcon As String) As Integer
            Dim IconNames() As String = System.Enum.GetNames(GetType(Lense.IconIndices))
            Dim count As Integer
            For count = 0 To IconNames.Length - 1
                If StringUtils.InvariantUCase(IconNames(count)).Equals(StringUtils.InvariantUCase(imageIcon)) Then
                    Dim toReturn As Integer
                    toReturn = CType(System.Enum.Parse(GetType(Lense.IconIndices), IconNames(count)), Integer)
                    Return toReturn
                End If
            Next
            Return -1
        End Function

        ' Add hierarchy part from the XML to the input tree view at the end.
        Private Function AddHierarchy(ByVal tree As TreeView, ByVal type As String, ByVal AddPresentationLayerHierarchy As Boolean) As TelescopeShared.TelescopeTreeNode
            ' Appends a single chain, not a branching tree: the type's first hierarchy item goes
            ' at the root of tree, each later item nests under the previous one, and the deepest
            ' node is returned so members can be attached to it.
            Dim parentNode As TelescopeShared.TelescopeTreeNode
            Dim HierarchyFilePath As String = ""
            ' Presentation and data access layers read different hierarchy files under the
            ' designer path.
            If AddPresentationLayerHierarchy Then
                HierarchyFilePath = SharedUtils.GetDesignerPath("", "") + "\DesignerUI\CodeTelescope\XML\PresentationLayerHierarchy.xml"
            Else
                HierarchyFilePath = SharedUtils.GetDesignerPath("", "") + "\DesignerUI\CodeTelescope\XML\DataAccessLayerHierarchy.xml"
            End If
            ' A missing hierarchy file, an empty type or a missing tree returns Nothing before
            ' anything is added.
            If File.Exists(HierarchyFilePath) Then
                If type = "" OrElse IsNothing(tree) Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            ' An exception midway leaves the nodes built so far in the tree, and the deepest of
            ' them is still returned.
            Try
                Dim typeNode As XmlNode = GetTypeNode(type, HierarchyFilePath)
                If IsNothing(typeNode) Then
                    Return Nothing
                End If
                Dim itemList As ArrayList = GetHierarchyItems(typeNode)
                Dim maxNumberOfItems As Integer = itemList.Count
                For index As Integer = 0 To maxNumberOfItems - 1
                    Dim item As ControlLense.Hierarchy = CType(itemList(index), ControlLense.Hierarchy)
                    Dim itemName As String = item.GetHierarchyName
                    Dim itemType As String = item.GetHierarchyType
                    ' The XML stores type names, so TelescopeSettings.GetNodeType maps each to a
                    ' NodeTypes value.
                    Dim mappedNodeType As TelescopeShared.NodeTypes = TelescopeSettings.GetNodeType(itemType)
                    Dim imageIcon As String = item.GetImageIcon
                    Dim selectedImageIcon As String = item.GetSelectedImageIcon
                    ' The first item is attached to the TreeView itself, later ones to the
                    ' previously created node.
                    If IsNothing(parentNode) Then
                        Dim node As TelescopeShared.TelescopeTreeNode
                        node = New TelescopeShared.TelescopeTreeNode(itemName, mappedNodeType)
                        node.ImageIndex = GetNodeImageIndex(imageIcon)
                        node.SelectedImageIndex = GetNodeImageIndex(selectedImageIcon)
                        tree.Nodes.Add(node)
                        parentNode = node
                    Else
                        Dim node As TelescopeShared.TelescopeTreeNode
                        node = New TelescopeShared.TelescopeTreeNode(itemName, mappedNodeType)
                        node.ImageIndex = GetNodeImageIndex(imageIcon)
                        node.SelectedImageIndex = GetNodeImageIndex(selectedImageIcon)
                        parentNode.Nodes.Add(node)
                        parentNode = node
                    End If
                Next
            Catch e As Exception
                'do nothing
            End Try
            ' Nothing when the type was not found or has no items.
            Return parentNode
        End Function

        ' For a given type name, return the XmlNode
        Private Function GetHierarchyItems(ByVal nodeType As XmlNode) As ArrayList
            ' Turns each item under the type's hierarchy element into a Hierarchy record from its
            ' name, type, imageIcon and selectedImageIcon children; missing children stay empty
            ' strings, which GetNodeImageIndex turns into -1, and no hierarchy element gives an
            ' empty list.
            Dim itemList As New ArrayList()
            Dim hierarchyNode As XmlNode = GetHierarchyNode(nodeType)
            If IsNothing(hierarchyNode) Then
                Return itemList
            End If
            ' Items are the children of the hierarchy element's first child node.
            Dim itemsNode As XmlNode = GetItemsNode(hierarchyNode)
            Dim itemsList As XmlNodeList = itemsNode.ChildNodes
            Dim counter As Integer = 0
            For Each item As XmlNode In itemsList
                Dim name As String = ""
                Dim type As String = ""
                Dim imageIcon As String = ""
                Dim selectedImageIcon As String = ""
                Dim elementList As XmlNodeList = item.ChildNodes
                For Each element As XmlNode In elementList
                    If StringUtils.InvariantEquals(element.Name, "name", True) Then
                        name = element.InnerText
                    ElseIf StringUtils.InvariantEquals(element.Name, "type", True) Then
                        type = element.InnerText
                    ElseIf StringUtils.InvariantEquals(element.Name, "imageIcon", True) Then
                        imageIcon = element.InnerText
                    ElseIf StringUtils.InvariantEquals(element.Name, "selectedImageIcon", True) Then
                        selectedImageIcon = element.InnerText
                    End If
                Next
                Dim hierarchy As ControlLense.Hierarchy = New ControlLense.Hierarchy(name, type, imageIcon, selectedImageIcon)
                ' Inserting at counter appends, keeping file order.
                itemList.Insert(counter, hierarchy)
                counter += 1
            Next
            Return itemList
        End Function

        Private Function GetItemsNode(ByVal hierarchyNode As XmlNode) As XmlNode
            ' Takes the first child node, whatever its kind.
            Return hierarchyNode.FirstChild
        End Function

        ''' <summary>
        ''' Returns the first child of the type entry named hierarchy, or Nothing.
        ''' </summary>
        Private Function GetHierarchyNode(ByVal nodeType As XmlNode) As XmlNode
            Dim elementList As XmlNodeList = nodeType.ChildNodes
            For Each element As XmlNode In elementList
                If StringUtils.InvariantEquals(element.Name, "hierarchy", True) Then
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ' For a given type name, return the XmlNode
        Private Function GetTypeNode(ByVal type As String, ByVal hierarchyFilePath As String) As XmlNode
            ' Loads the hierarchy file and returns the first child of the root whose name child
            ' equals type.
            Dim xmlpath As String = "/codeTelescope"
            Dim hierarchyDocument As XmlDocument = New XmlDocument()
            hierarchyDocument.Load(hierarchyFilePath)
            Dim rootNode As XmlNode
            ' XPath is case-sensitive, so the root must be codeTelescope in this casing; otherwise
            ' rootNode is Nothing and reading ChildNodes throws, which AddHierarchy catches.
            rootNode = hierarchyDocument.SelectSingleNode(xmlpath)
            Dim nodeList As XmlNodeList
            nodeList = rootNode.ChildNodes
            Dim currentNode As XmlNode
            Dim internalNode As XmlNode
            Dim found As Boolean = False
            For Each currentNode In nodeList
                Dim elementList As XmlNodeList = currentNode.ChildNodes
                For Each internalNode In elementList
                    ' The first matching entry wins; later entries with the same name are ignored.
                    If StringUtils.InvariantEquals(internalNode.Name, "name", True) AndAlso StringUtils.InvariantEquals(internalNode.InnerText, type, True) Then
                        Return currentNode
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads OverridesEventsProperties.xml, then maps the class node's type to a descriptor
        ''' folder and fills the node from it; a load failure throws before the Try and reaches the
        ''' caller.
        ''' </summary>
        Friend Function PopulatePresentationLayerFunctions(ByRef parentClassNode As TelescopeShared.TelescopeTreeNode, ByVal Parser As CodeParser) As Boolean
            Dim OverridesNode As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Overrides and Events", TelescopeShared.NodeTypes.GeneralGroupings)
            Dim OverridesMethodsNode As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Overrides", TelescopeShared.NodeTypes.GeneralGroupings)
            Dim EventsNode As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Events", TelescopeShared.NodeTypes.GeneralGroupings)
            Dim isDynamic As Boolean
            Dim [Class] As String
            Dim propertiesNode As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Properties", TelescopeShared.NodeTypes.GeneralGroupings)
            Dim CommonlyCalledFunctions As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Commonly Called Functions", TelescopeShared.NodeTypes.GeneralGroupings)
            Dim RarelyCalledFunctions As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode("Rarely Called Functions", TelescopeShared.NodeTypes.GeneralGroupings)

            totalPathToXMLfile = (Lense.CodeTelescopeApplicationFolder + "\DesignerUI\CodeTelescope\XML\OverridesEventsProperties.xml")
            Dim doc As XmlDocument = New XmlDocument
            If totalPathToXMLfile.EndsWith(".xml") Then
                ' Parsing happens before the node is touched, so a malformed file leaves the tree
                ' unchanged.
                doc.Load(totalPathToXMLfile)
            Else
                doc = Nothing
            End If
            If IsNothing(doc) Then
                Return False
            End If
            [Class] = parentClassNode.Value

            Try
                ' PageClass uses Page, Record uses Record Control, Table uses Table Control,
                ' TableControl uses Table Class and RecordControl uses Record Class; any exception
                ' while filling returns False.
                Select Case parentClassNode.Type
                    Case TelescopeShared.NodeTypes.PageClass
                        Dim xmlFolderName As String = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + PageClassFolder
                        AddTreeContents(Parser, parentClassNode, xmlFolderName)

                    Case TelescopeShared.NodeTypes.Record
                        Dim xmlFolderName As String
                        xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "Record Control"
                        AddTreeContents(Parser, parentClassNode, xmlFolderName)

                    Case TelescopeShared.NodeTypes.Table
                        Dim xmlFolderName As String
                        xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "Table Control"
                        AddTreeContents(Parser, parentClassNode, xmlFolderName)

                    Case TelescopeShared.NodeTypes.TableControl
                        Dim xmlFolderName As String
                        xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + TableClassFolder
                        AddTreeContents(Parser, parentClassNode, xmlFolderName)

                    Case TelescopeShared.NodeTypes.RecordControl
                        Dim xmlFolderName As String
                        xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + RecordClassFolder
                        AddTreeContents(Parser, parentClassNode, xmlFolderName)

                    Case Else
                        ' Other node types get no functions and report False.
                        Return False

                End Select
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        'Populates the Code telescope tree, for a tablegroup class woth functions and properties
        'The Code function/property that is populated is specified in the xml file based on Type. If type is not specified then title of the xml is chosen
        Private Function PopulateBusinessLayerFunctions(ByRef parentClassNode As TelescopeShared.TelescopeTreeNode, ByVal Parser As CodeParser) As Boolean
            ' Clears the class node, then maps its data-access class type to a Functions folder
            ' plus the With or Without Primary Key subfolder; DAQueryRecordClass has only the
            ' with-key variant.
            parentClassNode.Nodes.Clear()

            Dim xmlFolderName As String = ""
            Dim xmlPath As String
            Dim tablename As String = Settings.TableName
            Dim pkFolderName As String
            ' A type without a case leaves the folder path empty, Directory.Exists then fails
            ' inside AddTreeContents, and the node stays empty.
            Select Case parentClassNode.Type
                Case TelescopeShared.NodeTypes.DATableClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DATableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName
                Case TelescopeShared.NodeTypes.DATableClassWithoutPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DATableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlPath + pkFolderName

                Case TelescopeShared.NodeTypes.DARecordClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DARecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName
                Case TelescopeShared.NodeTypes.DARecordClassWithoutPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DARecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlPath + pkFolderName

                Case TelescopeShared.NodeTypes.DAViewTableClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName
                Case TelescopeShared.NodeTypes.DAViewTableClassWithoutPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlPath + pkFolderName

                Case TelescopeShared.NodeTypes.DAViewRecordClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName
                Case TelescopeShared.NodeTypes.DAViewRecordClassWithoutPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlPath + pkFolderName

                Case TelescopeShared.NodeTypes.DAQueryTableClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName
                Case TelescopeShared.NodeTypes.DAQueryTableClassWithoutPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlPath + pkFolderName

                Case TelescopeShared.NodeTypes.DAQueryRecordClassWithPK
                    xmlPath = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlPath + pkFolderName

            End Select

            ' Runs even when no case matched, relying on AddTreeContents to ignore a missing
            ' folder.
            AddTreeContents(Parser, parentClassNode, xmlFolderName)
        End Function

        ' Populate Data Access layer functions.
        Private Function PopulateDataAccessFunctions(ByVal parentClassNode As TelescopeShared.TelescopeTreeNode, ByVal Parser As CodeParser) As Boolean

            ' Get the current table being selected in the DAL and then check whether it has PK or not and based upon this 
            ' populate function subtrees.
            Dim originalText As String = parentClassNode.Text
            ' Requires a definition for Settings.TableName from the primary loader before filling;
            ' the node is cleared first, so a failed lookup leaves it empty.
            Dim textToUse As String = parentClassNode.Text
            parentClassNode.Nodes.Clear()
            Dim xmlFolderName As String
            Dim tableName As String
            Dim pkFolderName As String
            Dim actionNodeText As String
            Dim IsDataViewTable As Boolean
            Dim tableColumnTypeList As Hashtable
            Dim TD As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tableName1 As String = ""
            tableName1 = Settings.TableName
            Dim errored As Boolean = False
            Try
                ' Any exception from the loader is caught and turned into a False result.
                TD = tableDefinitionLoader.GetTableDefinition(tableName1)
            Catch e As Exception
                errored = True
            End Try

            ' Stops before any folder mapping when the table definition could not be loaded.
            If errored Then
                Return False
            End If

            Dim table_type As BaseClasses.Data.TableDefinition.TableTypes = TD.TableType
            IsDataViewTable = False

            Dim pkNotThere As Boolean = Not (TD.IsHasPrimaryKey)

            If (pkNotThere And IsDataViewTable) Then
                IsDataViewTable = True
            Else
                IsDataViewTable = False
            End If

            tableColumnTypeList = NamingPolicy.GetColumnIdentifiers(TD)

            xmlFolderName = ""
            tableName = Settings.TableName
            actionNodeText = StringUtils.InvariantReplace(parentClassNode.Text, "...", "")
            ' Same folder mapping as PopulateBusinessLayerFunctions, extended with the Sql,
            ' ViewSql and QuerySql table classes.
            Select Case parentClassNode.Type
                Case TelescopeShared.NodeTypes.DASqlTableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DASqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DASqlTableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DASqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAViewSqlTableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewSqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DAViewSqlTableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewSqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAQuerySqlTableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQuerySqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DAQuerySqlTableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQuerySqlTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DATableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DATableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DATableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DATableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DARecordClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DARecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DARecordClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DARecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAViewTableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DAViewTableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAViewRecordClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DAViewRecordClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAViewRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAQueryTableClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
                Case TelescopeShared.NodeTypes.DAQueryTableClassWithoutPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryTableClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withoutPK
                    xmlFolderName = xmlFolderName + pkFolderName

                Case TelescopeShared.NodeTypes.DAQueryRecordClassWithPK
                    xmlFolderName = Lense.CodeTelescopeApplicationFolder + codeTelescopeMethodsFunctionsPropertiesFolder + "DAQueryRecordClass\Functions"
                    pkFolderName = ""
                    pkFolderName = "\" + withPK
                    xmlFolderName = xmlFolderName + pkFolderName
            End Select

            ' An unmatched type leaves xmlFolderName empty, so nothing is added.
            AddTreeContents(Parser, parentClassNode, xmlFolderName)
        End Function

        ''' <summary>
        ''' Entry point for filling a class node: gets the parser for the node from Settings and
        ''' dispatches by layer; the database and business layers report True whatever their
        ''' populator did, the presentation layer returns its populator's result, and exceptions
        ''' reach the caller.
        ''' </summary>
        Friend Function FillFunctions(ByRef parentClassNode As TelescopeShared.TelescopeTreeNode) As Boolean
            ' Get the parser
            Try
                ' The parser is resolved per node so IsMethodDefined checks the code file behind
                ' that class.
                Dim Parser As CodeParser = Settings.GetParser(parentClassNode)
                If Settings.Layer = TelescopeShared.TelescopeLevels.Layers_DatabaseLayer Then
                    PopulateDataAccessFunctions(parentClassNode, Parser)
                ElseIf Settings.Layer = TelescopeShared.TelescopeLevels.Layers_BusinessLayer Then
                    PopulateBusinessLayerFunctions(parentClassNode, Parser)
                Else
                    ' Any layer other than database or business is treated as presentation.
                    Return PopulatePresentationLayerFunctions(parentClassNode, Parser)
                End If
                Return True
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Delegates to the base stub to show the description.
        ''' </summary>
        Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            StubShowDescription(browser)
        End Sub

        ''' <summary>
        ''' Delegates tree building to the base StubPopulateTree; the Nothing returned converts to
        ''' False.
        ''' </summary>
        Friend Overrides Function PopulateTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
            ' Populate the class tree alone
            StubPopulateTree(tree)
            Return Nothing
        End Function

        ' The values in the telescope tree are literals. The description in XML file can not contain literals. Hence need to map that in Types.
        Private Class Hierarchy
            ''' <summary>
            ''' Read-only record of one hierarchy item: display name, type text mapped later by
            ''' TelescopeSettings.GetNodeType, and icon names resolved later by GetNodeImageIndex.
            ''' </summary>
            Private _hierarchyName As String
            Private _hierarchyType As String
            Private _imageIcon As String
            Private _selectedImageIcon As String

            ''' <summary>
            ''' Stores the four strings as given; empty strings are kept and handled by the callers'
            ''' lookups.
            ''' </summary>
            Friend Sub New(ByVal hierarchyName As String, ByVal hierarchyType As String, ByVal imageIcon As String, ByVal selectedImageIcon As String)
                Me._hierarchyName = hierarchyName
                Me._hierarchyType = hierarchyType
                Me._imageIcon = imageIcon
                Me._selectedImageIcon = selectedImageIcon
            End Sub

            Friend Function GetHierarchyName() As String
                Return _hierarchyName
            End Function

            Friend Function GetHierarchyType() As String
                Return _hierarchyType
            End Function

            Friend Function GetImageIcon() As String
                Return _imageIcon
            End Function

            Friend Function GetSelectedImageIcon() As String
                Return _selectedImageIcon
            End Function
        End Class

    End Class
End Namespace
