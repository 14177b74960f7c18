' Holds one XML definition document in memory, with a root element, a column definition section
' that is always present after loading, and an optional query definition section. The document is
' built empty, read from a string, or read from a file, and older documents are patched before
' use. Form posts flow in through UpdateXml, whose keys carry a delimiter-separated parent tag,
' tag and internal name. Child elements are ordered by a numeric Priority attribute that the move,
' sort and renumber routines rewrite. A cache of elements keyed by root name and internal name is
' shared by the create, read and remove routines.
#Region "Imports statements"

Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports GalvaVik.DesignerUI.PageBuilder

#End Region

Namespace Designer


    '''<exclude/>
    Friend Class XmlDefinition
        'document tag names
        Friend Const _DEFAULT_ROOT_NAME As String = "XMLDefinition"
        ''' <summary>
        ''' Element names that LoadDefinition looks for directly under the root; a missing column
        ''' definition element is created there, while a missing query definition leaves
        ''' QueryDefinition as Nothing.
        ''' </summary>
        Friend Const _DEFAULT_COLUMN_DEFINTION_NAME As String = "ColumnDefinition"
        Friend Const _DEFAULT_COLUMN_TAG_NAME As String = "Column"
        Friend Const _DEFAULT_DATA_DEFINTION_NAME As String = "DataDefinition"
        Friend Const _DEFAULT_QUERY_DEFINITION_NAME As String = "QueryDefinition"

        'form naming conventions
        Friend Const _FORM_COLUMN_PREFIX As String = "COLUMNXML"
        ''' <summary>
        ''' A form key must start with one of these prefixes to be handled by UpdateXml; keys with
        ''' neither prefix are ignored.
        ''' </summary>
        Friend Const _FORM_MISC_PREFIX As String = "MISCXML"

        ''' <summary>
        ''' Separates the tokens of a form key, so it must not occur inside a tag or internal name.
        ''' It is Shared ReadOnly rather than Const because Chr of a value above 127 is not a
        ''' constant expression in Visual Basic.
        ''' </summary>
        Friend Shared ReadOnly _FORM_DELIMITER As String = Chr(236)

        ' document tags
        Friend Const _DATA As String = "Data"

        'attributes
        Friend Const _DATA_INTERNAL_NAME As String = "InternalName"
        ''' <summary>
        ''' Priority is stored as an attribute on each data element, not as a child element, which
        ''' is why GetDataValue and CreateOrUpdateData handle it separately from other tags.
        ''' </summary>
        Friend Const _DATA_PRIORITY As String = "Priority"
        Friend Const _DATA_SOURCE As String = "Source"
        Friend Const _DATA_ATTRIBUTE_UPDATE_RECORDS As String = "Update"
        Friend Const _DATA_ATTRIBUTE_UPDATE_RECORDS_KEY_COLUMN As String = "UpdateKeyColumn"

        ''' <summary>
        ''' Root attribute names; Generator and Version are stamped on newly created roots, and
        ''' Version is rewritten by PatchVersion once patches have run.
        ''' </summary>
        Friend Const _GENERATOR As String = "Generator"
        Friend Const _COMPANY As String = "GalvaVik Designer"
        Friend Const _XMLVersion As String = "Version"
        Friend Const _DOCTYPE As String = "DocType"

        ''' <summary>
        ''' Starts at 999 and drops by one each time CreateOrUpdateData stores a changed priority,
        ''' so the value lives for the whole life of the object and is never reset by
        ''' LoadDefinition.
        ''' </summary>
        Protected adjustment As Integer = 999 'use this to computer the priority on data tag levels, otherwise
        'we will use it acutal value (priority * 1000
        Private _Document As XmlDocument
        Private _Root As XmlElement
        Private _ColumnDefinition As XmlElement
        Protected _QueryDefinition As XmlElement
        ''' <summary>
        ''' Maps "rootElementName&lt;&gt;internalName" to the data element, so entries are keyed by
        ''' the root's tag name rather than by the root instance; RemoveElement is the only place
        ''' that evicts an entry.
        ''' </summary>
        Private _internalNameNodeCache As New Hashtable(100, 0.75)

#Region "Properties"
        ''' <summary>XMLDocument contains a single root element and is valid and complete.</summary>
        Friend Property Document() As XmlDocument
            Get
                Return _Document
            End Get
            Set(ByVal Value As XmlDocument)
                _Document = Value
            End Set
        End Property
        ''' <summary>the single top level element at which insertion operations can occur</summary>
        Friend Property Root() As XmlElement
            Get
                Return _Root
            End Get
            Set(ByVal Value As XmlElement)
                _Root = Value
            End Set
        End Property
        ''' <summary>Every GalvaVik XML definition has a column definition element where column XML is 
        ''' definied</summary>
        Friend Property ColumnDefinition() As XmlElement
            Get
                Return _ColumnDefinition
            End Get
            Set(ByVal Value As XmlElement)
                _ColumnDefinition = Value
            End Set
        End Property
        ''' <summary>The query definition element of the XML definition, if there is one</summary>
        Friend Property QueryDefinition() As XmlElement
            Get
                Return _QueryDefinition
            End Get
            Set(ByVal Value As XmlElement)
                _QueryDefinition = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' An empty string makes LoadDefinition build a fresh document with a generated root and an
        ''' empty column definition.
        ''' </summary>
        Friend Sub New()
            LoadDefinition("")
        End Sub

        ''' <summary>
        ''' If the file does not exist, nothing is loaded and Document, Root and ColumnDefinition
        ''' stay Nothing, which GetXml reports as an empty string.
        ''' </summary>
        Friend Sub New(ByVal fileInfo As FileInfo)
            LoadDefinition(fileInfo)
        End Sub

        Friend Overridable Sub LoadDefinition(ByVal definitionString As String)
            Dim definition As String = definitionString
            Document = New XmlDocument
            ' A Nothing or empty string both fall to the branch that builds a new document.
            If Not IsNothing(definition) AndAlso definition <> "" Then
                'load the definition 
                Document = CacheUtils.GetXmlDocument(definitionString, False)
                ' The loaded text must have XMLDefinition as its top element; otherwise Root is
                ' Nothing and the column definition lookup below fails.
                Root = Document.SelectSingleNode("./XMLDefinition")
            Else
                'create new definition
                Root = Document.CreateElement(_DEFAULT_ROOT_NAME)
                Root.SetAttribute(_GENERATOR, _COMPANY)
                Root.SetAttribute(_XMLVersion, GetVersionMajorMinor)
                Document.AppendChild(Root)
            End If
            'definition must have column elements where subsequent operations will be carried on
            'being tolerant with the existing XML definition, we will have to check whether the column definition
            'element exist or not
            ColumnDefinition = Root.Item(_DEFAULT_COLUMN_DEFINTION_NAME)
            ' An older or hand-edited definition without a column section gets one appended, so
            ' later calls can rely on ColumnDefinition never being Nothing after a load.
            If IsNothing(ColumnDefinition) Then
                ColumnDefinition = Document.CreateElement(_DEFAULT_COLUMN_DEFINTION_NAME)
                Root.AppendChild(ColumnDefinition)
            End If
            ' Stays Nothing when the document has no query definition element; callers must check
            ' before using it.
            QueryDefinition = Root.Item(_DEFAULT_QUERY_DEFINITION_NAME)
            ' Must run after ColumnDefinition is set, because the patches work on that element.
            PatchVersion()
        End Sub

        ''' <summary>
        ''' Same steps as the string overload, but the document is read from disk as UTF-8 and the
        ''' whole load is skipped when the file is missing.
        ''' </summary>
        Friend Sub LoadDefinition(ByVal fileInfo As FileInfo)
            If fileInfo.Exists Then
                Dim definitionDoc As New XmlDocument
                Dim streamReader As StreamReader = Nothing
                Try
                    UpdateDateIfInFuture(fileInfo.FullName)
                    streamReader = New StreamReader(fileInfo.FullName, System.Text.Encoding.UTF8)
                    definitionDoc.Load(streamReader)
                Finally
                    If Not IsNothing(streamReader) Then
                        Try
                            streamReader.Close()
                        Catch
                        End Try
                    End If
                End Try
                ' The reader is closed before the DOM is wired up, so the file is not held open
                ' while the definition is patched.
                Document = New XmlDocument
                If Not IsNothing(definitionDoc) Then
                    Document = definitionDoc
                    Root = Document.SelectSingleNode("./XMLDefinition")
                Else
                    'create new definition
                    Root = Document.CreateElement(_DEFAULT_ROOT_NAME)
                    Root.SetAttribute(_GENERATOR, _COMPANY)
                    Root.SetAttribute(_XMLVersion, GetVersionMajorMinor)
                    Document.AppendChild(Root)
                End If
                'definition must have column elements where subsequent operations will be carried on
                'being tolerant with the existing XML definition, we will have to check whether the column definition
                'element exist or not
                ColumnDefinition = Root.Item(_DEFAULT_COLUMN_DEFINTION_NAME)
                If IsNothing(ColumnDefinition) Then
                    ColumnDefinition = Document.CreateElement(_DEFAULT_COLUMN_DEFINTION_NAME)
                    Root.AppendChild(ColumnDefinition)
                End If
                QueryDefinition = Root.Item(_DEFAULT_QUERY_DEFINITION_NAME)
                ' Runs the version patches on file-loaded documents as well, so both load paths
                ' leave the document in the same shape.
                PatchVersion()
            End If
        End Sub

        ''' <summary>
        ''' Upgrades a definition written by a different version, and stamps the current version
        ''' afterwards so the patches run at most once per document.
        ''' </summary>
        Private Sub PatchVersion()
            If GetXmlVersion <> GetVersionMajorMinor Then
                ' A count of zero means no column carries a Priority attribute, which is taken as
                ' a sign of the older layout where names lived in columnInternalName.
                If GetInternalNameByPriority(ColumnDefinition).Count = 0 Then
                    PatchInternalNames(ColumnDefinition)
                End If
                ' Runs after PatchInternalNames because PatchPriorities only visits elements that
                ' already have an InternalName attribute.
                If GetAllPriorities(ColumnDefinition).Count = 0 Then
                    PatchPriorities(ColumnDefinition)
                End If
                ' Writing the version last means a failure in either patch leaves the old version
                ' in place and the patches are tried again on the next load.
                Root.SetAttribute(_XMLVersion, GetVersionMajorMinor)
            End If
        End Sub

        ''' <summary>Get the doc type from the xml</summary>
        Friend Function GetDocType() As String
            Return Root.GetAttribute(_DOCTYPE)
        End Function

        ''' <summary>Set the doc type for the xml</summary>
        Friend Sub SetDocType(ByVal docType As DocTypes)
            Root.SetAttribute(_DOCTYPE, docType.ToString)
        End Sub

        ''' <summary>Get the xml version from the xml</summary>
        Friend Function GetXmlVersion() As String
            Return Root.GetAttribute(_XMLVersion)
        End Function

        ''' <summary>Return the XML text of the XMLDefinition</summary>
        Friend Function GetXml() As String
            ' Guards the case where the file constructor found no file and Document was never
            ' created.
            If IsNothing(Document) Then Return ""
            Return Document.InnerXml
        End Function

        ''' <summary>Update the xml with the given form variable</summary>
        Friend Function SaveXml(ByVal filename As String) As Boolean
            ' Returns False without touching the file when the write check refuses; file and XML
            ' errors after this point are not caught and reach the caller.
            If Not PageUtils.IsWriteAllowed(filename, False, True, "saved", False) Then
                Return False
            End If
            'Standardize encoding on ImplementationMatrixWriter.xml as UTF-8
            WriteXmlFile(filename, Document, Encoding.UTF8)
            ' The file is written, read back, given an XML declaration if it lacks one, and
            ' written a second time without an explicit encoding.
            Dim xmlTop As XmlNode

            'remove BOM
            Dim xmlDoc As New XmlDocument
            Dim streamReader As StreamReader = Nothing
            Try
                UpdateDateIfInFuture(filename)
                streamReader = New StreamReader(filename, Encoding.UTF8)
                xmlDoc.Load(streamReader)
            Finally
                If Not IsNothing(streamReader) Then
                    Try
                        streamReader.Close()
                    Catch
                    End Try
                End If
            End Try

            ' Only top-level nodes are scanned, since an XML declaration can only appear there.
            Dim hasDeclaration As Boolean = False
            For Each xmlTop In xmlDoc.ChildNodes
                If xmlTop.NodeType = XmlNodeType.XmlDeclaration Then
                    hasDeclaration = True
                    Exit For
                End If
            Next

            ' The declaration states version 1.0, encoding UTF-8 and standalone "no", and is
            ' placed ahead of the root element as XML requires.
            If Not hasDeclaration Then
                'necessary to create the declaration using XmlDocument.CreateXmlDeclaration
                'if you try to just substitute in a document string via setting outerXml,
                'you get a DOM level exception
                xmlDoc.InsertBefore(xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "no"), xmlDoc.DocumentElement)
            End If

            'write the xml file without the BOM
            WriteXmlFile(filename, xmlDoc)

            ' True means both writes completed, not that the content changed.
            Return True
        End Function

        ''' <summary>
        ''' Column keys are checked first; since the two prefixes differ at their first character, a
        ''' key is handled by at most one branch.
        ''' </summary>
        Friend Overridable Sub UpdateXml(ByVal form As NameValueCollection)
            Dim key As String
            Dim parentTag As String
            Dim tag As String
            Dim internalName As String
            For Each key In form.Keys
                parentTag = ""
                tag = ""
                internalName = ""
                ' A column key yields a data element under ColumnDefinition, created with the next
                ' free priority when its internal name is new.
                If ExtractColumnName(key, parentTag, tag, internalName) Then
                    CreateOrUpdateData(ColumnDefinition, parentTag, tag, internalName, form.Item(key))
                ElseIf ExtractMiscName(key, tag) Then
                    CreateOrUpdateMisc(Root, tag, form.Item(key))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Produces keys that ExtractColumnName and ExtractDataName read back: for prefix
        ''' COLUMNXML, parent Column, tag Label and name c1 the tokens after splitting are
        ''' COLUMNXML, Column, Label and c1.
        ''' </summary>
        Protected Shared Function CreateDataId(ByVal prefix As String, _
                                                    ByVal parentTag As String, _
                                                    ByVal tag As String, _
                                                    ByVal internalName As String) As String
            Return prefix & _FORM_DELIMITER & parentTag & _FORM_DELIMITER & tag & _FORM_DELIMITER & internalName
        End Function

        ''' <summary>
        ''' Inserts an owner token after the prefix, so splitting the key gives the owner at index 1
        ''' and every later token one place further than in the four-part form.
        ''' </summary>
        Protected Shared Function CreateDataId(ByVal prefix As String, _
                                               ByVal owner As String, _
                                                    ByVal parentTag As String, _
                                                    ByVal tag As String, _
                                                    ByVal internalName As String) As String
            Return prefix & _FORM_DELIMITER & owner & _FORM_DELIMITER & parentTag & _FORM_DELIMITER & tag & _FORM_DELIMITER & internalName
        End Function

        ''' <summary>
        ''' Only the token after the prefix is read back by ExtractMiscName; innerTag sits at index
        ''' 2 and is not used there.
        ''' </summary>
        Protected Shared Function CreateMiscId(ByVal prefix As String, ByVal tag As String, ByVal innerTag As String) As String
            Return prefix & _FORM_DELIMITER & tag & _FORM_DELIMITER & innerTag
        End Function

        Protected Shared Function CreateMiscId(ByVal prefix As String, ByVal owner As String, ByVal tag As String, ByVal innerTag As String) As String
            Return prefix & _FORM_DELIMITER & owner & _FORM_DELIMITER & tag & _FORM_DELIMITER & innerTag
        End Function

        ''' <summary>
        ''' Resets tag to Nothing first so a caller never sees a stale value when the key is
        ''' rejected.
        ''' </summary>
        Protected Function ExtractMiscName(ByVal key As String, ByRef tag As String) As Boolean
            tag = Nothing
            ' A key made only of the prefix splits into one token and is rejected by the length
            ' check below.
            If Not IsNothing(key) AndAlso key.Trim().Length > 0 AndAlso key.StartsWith(_FORM_MISC_PREFIX) Then
                Dim tokens() As String = key.Split(_FORM_DELIMITER)
                If tokens.Length >= 2 Then
                    tag = tokens(1)
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Unlike tag and internalName, parentTag is not reset, so on a rejected key it keeps
        ''' whatever the caller passed in; UpdateXml clears it before each call.
        ''' </summary>
        Protected Function ExtractColumnName(ByVal key As String, ByRef parentTag As String, ByRef tag As String, ByRef internalName As String) As Boolean
            tag = Nothing
            internalName = Nothing
            If Not IsNothing(key) AndAlso key.Trim().Length > 0 AndAlso key.StartsWith(_FORM_COLUMN_PREFIX) Then
                Dim tokens() As String = key.Split(_FORM_DELIMITER)
                ' Four or more tokens are accepted, so extra trailing tokens are ignored rather
                ' than rejected.
                If tokens.Length >= 4 Then
                    parentTag = tokens(1)
                    tag = tokens(2)
                    internalName = tokens(3)
                    Return True
                End If
            End If
            Return False
        End Function

        '''<exclude/>
        Friend Function ExtractDataName(ByVal prefix As String, ByVal key As String, ByRef parentTag As String, ByRef tag As String, ByRef internalName As String) As Boolean
            ' Same parsing as ExtractColumnName but with a caller-supplied prefix, letting other
            ' prefixes reuse the four-token key layout.
            tag = Nothing
            internalName = Nothing
            If Not IsNothing(key) AndAlso key.Trim().Length > 0 AndAlso key.StartsWith(prefix) Then
                Dim tokens() As String = key.Split(_FORM_DELIMITER)
                If tokens.Length >= 4 Then
                    parentTag = tokens(1)
                    tag = tokens(2)
                    internalName = tokens(3)
                    Return True
                End If
            End If
            Return False
        End Function

        '''<exclude/>
        Friend Function CreateOrUpdateMisc(ByRef rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlElement
            ' Finds or creates the element named tag directly under Root, then replaces its text
            ' only when a value is given, so passing Nothing just ensures the element exists.
            Dim node As XmlElement
            'Save these max query value, total, etc
            ' utilize root node as the owner of these misc info, otherwise, when the DataReader call Root(Tag), it will return blank value
            node = Root.Item(tag)
            If IsNothing(node) Then
                node = Document.CreateElement(tag)
                Root.AppendChild(node)
            End If
            If Not IsNothing(value) Then
                node.InnerText = value
            End If
            Return node
        End Function

        ' Added For the Grand Totals values Enhancement
        ' This Method is used to update the value of the attributes in existing tags

        Friend Sub UpdateMiscAttribute(ByRef rootNode As XmlElement, ByVal tag As String, ByVal attribute As String, ByVal value As String)
            Dim node As XmlElement
            ' Changes an attribute only on an existing misc element under Root; a missing element
            ' or a Nothing value leaves the document unchanged.
            node = Root.Item(tag)
            If IsNothing(node) Then
                Exit Sub
            Else
                If Not IsNothing(value) Then
                    Dim att As XmlAttribute = node.Attributes.ItemOf(attribute)
                    If att Is Nothing Then
                        node.SetAttribute(attribute, value)
                    Else
                        att.InnerText = value
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Finds the data element for internalName under rootNode, creating it when absent, then
        ''' writes one tag: Priority goes to an attribute with scaled arithmetic, any other tag
        ''' becomes a child element's text.
        ''' </summary>
        Friend Function CreateOrUpdateData(ByVal rootNode As XmlElement, ByVal parentTag As String, ByVal tag As String, ByVal internalName As String, ByVal value As String) As XmlElement
            Dim value2 As Integer
            Dim parentNode As XmlElement
            ' A cache hit skips the XPath search, so the cached element is used even if it was
            ' moved in the document since it was cached.
            If Me._internalNameNodeCache.Contains(rootNode.Name & "<>" & internalName) Then
                parentNode = _internalNameNodeCache.Item(rootNode.Name & "<>" & internalName)
            Else
                ' The search is limited to elements named parentTag, while GetDataValue's fallback
                ' search accepts any element name.
                parentNode = rootNode.SelectSingleNode("./" & parentTag & "[@InternalName='" & internalName & "']")
                If IsNothing(parentNode) Then
                    ' A new element goes after all existing ones: with no priorities yet
                    ' GetMaxPriority gives 0, so the first column gets "1".
                    Dim priority As String = (GetMaxPriority(rootNode) + 1).ToString
                    parentNode = Document.CreateElement(parentTag)
                    parentNode.SetAttribute(_DATA_INTERNAL_NAME, internalName)
                    parentNode.SetAttribute(_DATA_PRIORITY, priority)
                    rootNode.AppendChild(parentNode)
                End If
                ' The element is cached whether it was found or newly made, so later reads and
                ' updates for the same name skip the search.
                _internalNameNodeCache.Add(rootNode.Name & "<>" & internalName, parentNode)
            End If

            If tag = _DATA_PRIORITY Then
                ' A numeric form value is used as given; otherwise the stored priority is reused,
                ' and if that is not numeric either the element is placed after the current
                ' maximum.
                If IsNumeric(value) Then
                    value2 = CInt(value)
                Else
                    If IsNumeric(GetDataValue(rootNode, _DATA_PRIORITY, internalName)) Then
                        value2 = Integer.Parse(GetDataValue(rootNode, _DATA_PRIORITY, internalName))
                    Else
                        value2 = GetMaxPriority(rootNode) + 1
                    End If
                End If

                ' The string comparison is against the stored attribute, so a value of "3" against
                ' a stored "3000" still counts as changed.
                If value <> parentNode.GetAttribute(_DATA_PRIORITY) Then
                    ' Scaling by 1000 leaves room below each whole priority. With adjustment at
                    ' 999, a column moved to 3 gets 3000 - 999 = 2001 and the next moved one gets
                    ' 3000 - 998 = 2002, so moved columns come after priority 2 but before a
                    ' column that kept 3 (3000), in the order the form keys were processed.
                    parentNode.SetAttribute(_DATA_PRIORITY, (value2 * 1000 - adjustment).ToString)
                    adjustment = adjustment - 1
                Else
                    ' An unchanged priority is only scaled, for example "3" becomes "3000",
                    ' keeping it in step with the adjusted values of moved columns.
                    parentNode.SetAttribute(_DATA_PRIORITY, (value2 * 1000).ToString)
                End If
            Else
                ' Each tag appears at most once under a data element; an existing child is reused
                ' and its text replaced.
                Dim node As XmlElement = parentNode.Item(tag)
                If IsNothing(node) Then
                    node = Document.CreateElement(tag)
                    parentNode.AppendChild(node)
                End If
                Select Case tag
                    Case Definition.GetTag(Definition.columnTags.FUNCTION_)
                        parentNode.Item(tag).InnerText = value
                    Case Else
                        parentNode.Item(tag).InnerText = value
                End Select
            End If

            ' The data element is returned, not the tag child, so callers can keep working on the
            ' column as a whole.
            Return parentNode
        End Function

        ''' <summary>
        ''' Records whether a column tag's value came from the database or the user; UnSpecified is
        ''' what a read returns when no Source attribute is stored, and it is never written.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DataSources
            UnSpecified     'This enumeration value is for both, specificially there is no 
            'database or user source for this attribute
            [Database]
            [User]
        End Enum

        ''' <summary>
        ''' The member name becomes the DocType attribute text through SetDocType.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DocTypes
            [UI]
            [Table]
            [Dashboard]
            [Application]
            [Menu]
        End Enum

        '' Added GetColumnTagDataSource and UpdateColumnTagDataSource methods in order to store the information whether the attribute was specified 
        ' is it user defined or it is defined in the database.

        Friend Function GetColumnTagDataSource(ByVal tag As Definition.columnTags, ByVal internalName As String) As DataSources
            Dim parentNode As XmlElement

            ' Shares cache entries with CreateOrUpdateData called on ColumnDefinition, since both
            ' build the key from the column definition's element name.
            If Me._internalNameNodeCache.Contains(ColumnDefinition.Name & "<>" & internalName) Then
                parentNode = _internalNameNodeCache.Item(ColumnDefinition.Name & "<>" & internalName)
            Else

                parentNode = ColumnDefinition.SelectSingleNode("./" & _DEFAULT_COLUMN_TAG_NAME & "[@InternalName='" & internalName & "']")
            End If
            If Not IsNothing(parentNode) Then
                Dim node As XmlElement = parentNode.Item(Definition.GetTag(tag))
                If Not IsNothing(node) Then
                    Dim source As String = node.GetAttribute(_DATA_SOURCE)
                    If Not IsNothing(source) AndAlso source <> "" Then
                        ' The stored text must match a member name exactly; any other text makes
                        ' Enum.Parse throw rather than fall back to UnSpecified.
                        Return DirectCast([Enum].Parse(GetType(DataSources), source), DataSources)
                    End If
                End If
            End If
            Return DataSources.UnSpecified
        End Function

        Friend Function UpdateColumnTagDataSource(ByVal tag As Definition.columnTags, _
                                                  ByVal internalName As String, _
                                                        ByVal source As DataSources) As XmlElement
            ' UnSpecified is the default reading, so it is not written and the call returns
            ' Nothing.
            If source = DataSources.UnSpecified Then Return Nothing
            Dim parentNode As XmlElement
            If Me._internalNameNodeCache.Contains(ColumnDefinition.Name & "<>" & internalName) Then
                parentNode = _internalNameNodeCache.Item(ColumnDefinition.Name & "<>" & internalName)
            Else

                parentNode = ColumnDefinition.SelectSingleNode("./" & _DEFAULT_COLUMN_TAG_NAME & "[@InternalName='" & internalName & "']")
            End If
            If Not IsNothing(parentNode) Then
                Dim node As XmlElement = parentNode.Item(Definition.GetTag(tag))
                ' Does not create the tag child; the source is only recorded on a tag that already
                ' has a value element, and Nothing is returned otherwise.
                If Not IsNothing(node) Then
                    node.SetAttribute(_DATA_SOURCE, source.ToString)
                    Return parentNode
                End If
            End If
            Return Nothing
        End Function

        '''<exclude/>
        Friend Function GetMiscValue(ByRef rootNode As XmlElement, ByVal tag As String) As String
            ' A missing element yields an empty string, and the stored text is HTML-decoded before
            ' it is returned.
            Dim value As String = ""
            If Not IsNothing(rootNode.Item(tag)) Then
                value = rootNode.Item(tag).InnerText
            End If
            Return System.Web.HttpUtility.HtmlDecode(value)
        End Function

        ''' <summary>
        ''' Unlike GetMiscValue, the attribute text is returned as stored, without HTML decoding.
        ''' </summary>
        Friend Function GetMiscValueAttribute(ByRef rootNode As XmlElement, ByVal tag As String, ByVal attribute As String) As String
            Dim value As String = ""
            Dim node As XmlElement
            node = rootNode.Item(tag)
            If node IsNot Nothing Then
                Dim att As XmlAttribute = node.Attributes(attribute)
                If att IsNot Nothing Then
                    value = att.InnerText
                End If
            End If
            Return value
        End Function

        ''' <summary>
        ''' Returns an empty string when the element or tag is missing, and HTML-decodes whatever
        ''' text it finds.
        ''' </summary>
        Friend Function GetDataValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal internalName As String) As String
            Dim parentNode As XmlElement
            If Me._internalNameNodeCache.Contains(rootNode.Name & "<>" & internalName) Then
                parentNode = _internalNameNodeCache.Item(rootNode.Name & "<>" & internalName)
            Else

                ' The fallback search matches any child element name, so the first element with
                ' this internal name wins whatever its tag.
                parentNode = rootNode.SelectSingleNode("./*[@InternalName='" & internalName & "']")
            End If
            Dim value As String = ""
            If Not IsNothing(parentNode) Then
                ' Priority lives in an attribute, so it is read from there; every other tag is
                ' read from a child element's text.
                If tag = _DATA_PRIORITY Then
                    value = parentNode.GetAttribute(tag)
                ElseIf Not IsNothing(parentNode.Item(tag)) Then
                    value = parentNode.Item(tag).InnerText
                End If
            End If
            Return System.Web.HttpUtility.HtmlDecode(value)
        End Function

        ''' <summary>
        ''' Returns only the first child whose attribute equals value, so the move and renumber
        ''' routines rely on internal names being unique.
        ''' </summary>
        Friend Function FindColumnByAttribute(ByVal rootNode As XmlElement, ByVal attribute As String, ByVal value As String) As XmlElement
            If Not IsNothing(rootNode) Then
                'CodeCleanup: This seems wrong or at least inconsistent.  attributes do not of course have any children so
                'adding a star here searchs for any tag with the given atribute value
                Return rootNode.SelectSingleNode("./*[@" & attribute + "='" & value & "']")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same match as FindColumnByAttribute but returns every matching child.
        ''' </summary>
        Friend Function FindColumnsByAttribute(ByVal rootNode As XmlElement, ByVal attribute As String, ByVal value As String) As XmlNodeList
            If Not IsNothing(rootNode) Then
                Return rootNode.SelectNodes("./*[@" & attribute + "='" & value & "']")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The value is quoted through XPathLiteral so apostrophes and double quotes inside it
        ''' still form a valid XPath string.
        ''' </summary>
        Friend Function FindColumnByValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlElement
            If Not IsNothing(rootNode) Then
                If value IsNot Nothing Then
                    Return rootNode.SelectSingleNode("./*[" & tag & "=" & XPathLiteral(value) & "]")
                Else
                    Return rootNode.SelectSingleNode("./*[" & tag & "='" & value & "']")
                End If
            End If
            Return Nothing
        End Function

        Friend Function FindColumnsByValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlNodeList
            If Not IsNothing(rootNode) Then
                If value IsNot Nothing Then
                    Return rootNode.SelectNodes("./*[" & tag & "=" & XPathLiteral(value) & "]")
                Else
                    Return rootNode.SelectNodes("./*[" & tag & "='" & value & "']")
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Picks a quoting that XPath 1.0 can express: O'Brien becomes "O'Brien", and a text
        ''' holding both quote kinds such as a'b"c becomes concat('a', "'", 'b"c').
        ''' </summary>
        Friend Shared Function XPathLiteral(ByVal text As String) As String
            If Not text.Contains("'") Then Return "'" & text & "'"
            If Not text.Contains("""") Then Return """" & text & """"
            Return "concat('" & text.Replace("'", "', ""'"", '") & "')"
        End Function

        ''' <summary>
        ''' Matches by element name, not by attribute or text, returning the first child named tag.
        ''' </summary>
        Friend Function FindColumnByName(ByVal rootNode As XmlElement, ByVal tag As String) As XmlElement
            If Not IsNothing(rootNode) Then
                Return rootNode.SelectSingleNode("./" & tag)
            End If
            Return Nothing
        End Function

        'CodeCleanup: FindColumnsByValueContainsCaseInsensitive is sensitive to the properties that make it unique
        'whereas FindColumnsByValueCaseInsensitive is meant to be used when the column property is necessarily unique
        'ideally the difference in the natures of these two methods should be more evident and perhaps combined to a 
        'single method
        Friend Function FindColumnsByValueContainsCaseInsensitive(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlNodeList
            If Not IsNothing(rootNode) Then
                If value IsNot Nothing Then
                    ' Apostrophes are replaced before the value is placed inside single quotes, so
                    ' a value with an apostrophe is compared in that replaced form.
                    value = value.Replace("'", "&Quot;")
                    ' translate folds only the ASCII letters a to z to upper case on the document
                    ' side, while the value is upper-cased with the invariant culture; contains()
                    ' then matches any child whose tag text includes the value, for example "date"
                    ' matches "Order Date".
                    Return rootNode.SelectNodes(String.Format("./*[contains(translate({0},'abcdefghijklmnopqrstuvwxyz', 'ABCDEFGHIJKLMNOPQRSTUVWXYZ'),'{1}')]", tag, _
                        value.ToUpper(System.Globalization.CultureInfo.InvariantCulture)))
                Else
                    Return rootNode.SelectNodes(String.Format("./*[{0}='{1}']", tag, value))
                End If
            End If
            Return Nothing
        End Function

        Friend Function FindColumnsByValueCaseInsensitive(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlNodeList
            If Not IsNothing(rootNode) Then
                If value IsNot Nothing Then
                    value = value.Replace("'", "&Quot;")
                    ' Same case folding as the contains search, but the whole tag text must equal
                    ' the value.
                    Return rootNode.SelectNodes(String.Format("./*[translate({0},'abcdefghijklmnopqrstuvwxyz', 'ABCDEFGHIJKLMNOPQRSTUVWXYZ') = '{1}']", tag, _
                        value.ToUpper(System.Globalization.CultureInfo.InvariantCulture)))
                Else
                    Return rootNode.SelectNodes(String.Format("./*[{0}='{1}']", tag, value))
                End If
            End If
            Return Nothing
        End Function

        Friend Function FindColumnsThatHaveNonEmptyValue(ByVal rootNode As XmlElement, ByVal tag As String) As XmlNodeList
            If Not IsNothing(rootNode) Then
                Dim parentNode As XmlElement
                Dim node As XmlElement
                ' The detached temp element holds deep copies, so the returned nodes can be read
                ' or changed without affecting the definition.
                Dim tempRoot As XmlElement = Document.CreateElement("temp")
                Dim nonEmptyNodesIndex As New ArrayList
                ' Internal names are gathered first and the clones made in a second pass, so the
                ' document is not read through a live child list while copies are built.
                For Each parentNode In rootNode.ChildNodes
                    If Not IsNothing(parentNode) Then
                        node = parentNode.Item(tag)
                        ' A tag holding only whitespace counts as empty.
                        If Not IsNothing(node) AndAlso node.InnerXml.Trim().Length > 0 Then
                            'now need to go back to root to find the original one
                            nonEmptyNodesIndex.Add(parentNode.GetAttribute(_DATA_INTERNAL_NAME))
                        End If
                    End If
                Next
                ' Each name is looked up again by InternalName, which returns the first element
                ' with that name.
                For Each internalName As String In nonEmptyNodesIndex
                    node = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
                    tempRoot.AppendChild(node.CloneNode(True))
                Next
                ' The result is the child list of the temp element, in the document order of the
                ' originals.
                Return tempRoot.ChildNodes
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Rewrites priorities as 1 to n in their current order, so scaled or gapped values such as
        ''' 2001, 2002 and 3000 become 1, 2 and 3.
        ''' </summary>
        Protected Sub ReNumberPriorities(ByVal rootNode As XmlElement)
            If IsNothing(rootNode) Then Exit Sub
            Dim node As XmlElement

            Dim priorities As ArrayList = GetInternalNameByPriority(rootNode)
            ' Later routines look up elements by priority text such as "2", which only works once
            ' the values have been made consecutive here.
            For ii As Integer = 0 To priorities.Count - 1
                node = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, priorities(ii))
                If Not IsNothing(node) Then
                    node.SetAttribute(_DATA_PRIORITY, (ii + 1).ToString)
                End If
            Next

        End Sub

        Friend Sub MoveFirst(ByVal rootNode As XmlElement, ByVal internalName As String)
            Dim node As XmlElement
            ' The minimum is read before the change, so the node is set below every current
            ' priority and renumbering makes it 1.
            Dim currentMinPriority As Integer = GetMinPriority(rootNode)
            node = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
            If Not IsNothing(node) Then
                node.SetAttribute(_DATA_PRIORITY, (currentMinPriority - 1).ToString)
            End If
            ReNumberPriorities(rootNode)
        End Sub

        Friend Sub MoveLast(ByVal rootNode As XmlElement, ByVal internalName As String)
            Dim node As XmlElement
            ' Setting one above the current maximum sends the node to the end, and renumbering
            ' then makes it n.
            Dim currentMaxPriority As Integer = GetMaxPriority(rootNode)
            node = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
            If Not IsNothing(node) Then
                node.SetAttribute(_DATA_PRIORITY, (currentMaxPriority + 1).ToString)
            End If
            ReNumberPriorities(rootNode)
        End Sub

        Friend Sub MoveUp(ByVal rootNode As XmlElement, ByVal internalName As String)
            ' The node must exist and have a numeric priority; a missing node or non-numeric value
            ' makes these first steps throw.
            Dim node As XmlElement = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
            Dim nodePriority As Integer = CInt(node.GetAttribute(_DATA_PRIORITY))
            Dim nodeIndex As Integer
            Dim allPriorities As ArrayList = GetAllPriorities(rootNode)
            ' Priorities are sorted, so the index is the node's position; with priorities 1, 2, 3
            ' and the node at 3 the index is 2 and it swaps with the node at 2.
            nodeIndex = allPriorities.IndexOf(nodePriority)
            ' The first node has nothing above it, so no swap happens, but renumbering below still
            ' runs.
            If nodeIndex > 0 Then
                Dim otherNode As XmlElement = FindColumnByAttribute(rootNode, _DATA_PRIORITY, allPriorities(nodeIndex - 1))
                If Not IsNothing(otherNode) Then
                    node.SetAttribute(_DATA_PRIORITY, allPriorities(nodeIndex - 1))
                    otherNode.SetAttribute(_DATA_PRIORITY, allPriorities(nodeIndex))
                End If
            End If
            ' Renumbering after the swap keeps priorities consecutive for the next move.
            ReNumberPriorities(rootNode)
        End Sub

        Friend Sub MoveDown(ByVal rootNode As XmlElement, ByVal internalName As String)
            Dim node As XmlElement = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
            Dim nodePriority As Integer = CInt(node.GetAttribute(_DATA_PRIORITY))
            Dim nodeIndex As Integer
            Dim allPriorities As ArrayList = GetAllPriorities(rootNode)
            nodeIndex = allPriorities.IndexOf(nodePriority)
            ' The upper bound stops the last node from being swapped past the end of the list.
            If nodeIndex >= 0 AndAlso nodeIndex < allPriorities.Count - 1 Then
                Dim otherNode As XmlElement = FindColumnByAttribute(rootNode, _DATA_PRIORITY, allPriorities(nodeIndex + 1))
                If Not IsNothing(otherNode) Then
                    node.SetAttribute(_DATA_PRIORITY, allPriorities(nodeIndex + 1))
                    otherNode.SetAttribute(_DATA_PRIORITY, allPriorities(nodeIndex))
                End If
            End If
            ReNumberPriorities(rootNode)
        End Sub

        Friend Sub [Sort](ByVal rootNode As XmlElement, ByVal sortByAttribute As String, ByVal isAsc As Boolean)
            ' Sorting compares elements by priority text, so it starts from consecutive priorities
            ' 1 to n.
            ReNumberPriorities(rootNode)
            Dim allNames As ArrayList = GetInternalNameByPriority(rootNode)
            Dim columnNode As XmlElement
            Dim value As String
            Dim ii As Integer
            Dim internalName As String
            ' Each column in its original order is brought to the front and then sunk past its
            ' neighbours while they are out of order, stopping at the first neighbour in the right
            ' order.
            For Each internalName In allNames
                columnNode = FindColumnByAttribute(rootNode, _DATA_INTERNAL_NAME, internalName)
                ' Priority 0 followed by renumbering puts this column at 1 and shifts the columns
                ' ahead of it down by one, keeping their relative order.
                columnNode.SetAttribute(_DATA_PRIORITY, 0.ToString)
                ReNumberPriorities(rootNode)
                value = GetDataValue(rootNode, sortByAttribute, internalName).ToLower(System.Globalization.CultureInfo.InvariantCulture)
                For ii = 1 To allNames.Count
                    ' On each pass the column sits at priority ii, so the neighbour after it is
                    ' the one at ii + 1.
                    Dim nextNode As XmlElement = FindColumnByAttribute(rootNode, _DATA_PRIORITY, (ii + 1).ToString)
                    If Not IsNothing(nextNode) Then
                        Dim nextInternalName As String = nextNode.GetAttribute(_DATA_INTERNAL_NAME)
                        If nextInternalName.Trim().Length > 0 Then
                            Dim nextValue As String = GetDataValue(rootNode, sortByAttribute, nextInternalName).ToLower(System.Globalization.CultureInfo.InvariantCulture)
                            ' Values are lower-cased with the invariant culture and compared as
                            ' strings, so "Beta" and "beta" count as equal and do not swap.
                            If isAsc Then
                                If value > nextValue Then
                                    columnNode.SetAttribute(_DATA_PRIORITY, (ii + 1).ToString)
                                    nextNode.SetAttribute(_DATA_PRIORITY, ii.ToString)
                                Else
                                    ' Setting ii past the loop bound ends the inner loop once the
                                    ' column is in place.
                                    ii = allNames.Count * 2
                                End If
                            Else
                                If nextValue > value Then
                                    columnNode.SetAttribute(_DATA_PRIORITY, (ii + 1).ToString)
                                    nextNode.SetAttribute(_DATA_PRIORITY, ii.ToString)
                                Else
                                    ii = allNames.Count * 2
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End Sub

        'a no exist set of priorities for a given parent
        'you have to convert data element first
        Protected Function GetAllPriorities(ByVal rootNode As XmlElement) As ArrayList
            Dim parentNode As XmlElement
            ' Only children that have a Priority attribute are counted, and every value must
            ' convert to an integer.
            Dim parentNodeList As XmlNodeList = rootNode.SelectNodes("./*[@Priority]")
            Dim returnArray As New ArrayList(parentNodeList.Count)
            For Each parentNode In parentNodeList
                returnArray.Add(CInt(parentNode.GetAttribute(_DATA_PRIORITY)))
            Next
            ' The sorted list keeps duplicates, one entry per element, and callers use positions
            ' in it as element positions.
            returnArray.Sort()
            Return returnArray
        End Function
        'a no exist set of priorities for a given parent
        'you have to convert data element first
        Protected Function GetMinPriority(ByVal rootNode As XmlElement) As Integer
            Dim parentNode As XmlElement
            ' With no prioritised children the result is 0, and an empty attribute value is
            ' skipped rather than converted.
            Dim priority As Integer = 0
            Dim firstTime As Boolean = True
            Dim priorityStr As String
            For Each parentNode In rootNode.SelectNodes("./*[@Priority]")
                priorityStr = parentNode.GetAttribute(_DATA_PRIORITY)
                If priorityStr.Length > 0 Then
                    If firstTime Then
                        priority = CInt(priorityStr)
                        firstTime = False
                    End If
                    If priority > CInt(priorityStr) Then
                        priority = CInt(priorityStr)
                    End If
                End If
            Next
            Return priority
        End Function
        'a no exist set of priorities for a given parent
        'you have to convert data element first
        Protected Function GetMaxPriority(ByVal rootNode As XmlElement) As Integer
            ' Returns 0 when no child has a priority, which is why new elements start at 1 in
            ' CreateOrUpdateData.
            Dim parentNode As XmlElement
            Dim priority As Integer = 0
            Dim firstTime As Boolean = True
            Dim priorityStr As String
            For Each parentNode In rootNode.SelectNodes("./*[@Priority]")
                priorityStr = parentNode.GetAttribute(_DATA_PRIORITY)
                If priorityStr.Length > 0 Then
                    If firstTime Then
                        priority = CInt(priorityStr)
                        firstTime = False
                    End If
                    If priority < CInt(priorityStr) Then
                        priority = CInt(priorityStr)
                    End If
                End If
            Next
            Return priority
        End Function

        'priority sorted by internal name under a particular root element
        'for a element container with a ceratin set of tag element 
        'seriesTag, columnTag
        'you will get all the ColumnTag elements
        Friend Function GetInternalNameByPriority(ByVal rootNode As XmlElement) As ArrayList
            Dim parentNode As XmlElement
            ' Walks priorities in ascending order and collects the internal names of the elements
            ' holding each one, giving names in display order.
            Dim internalNames As ArrayList = GetAllPriorities(rootNode)
            Dim priorities As Integer
            Dim returnArray As New ArrayList(internalNames.Count)
            For Each priorities In internalNames
                For Each parentNode In rootNode.SelectNodes("./*[@Priority='" & priorities & "']")
                    returnArray.Add(parentNode.GetAttribute(_DATA_INTERNAL_NAME))
                Next
            Next
            Return returnArray
        End Function

        '''<exclude/>
        Friend Function GetElementByPriority(ByVal rootNode As XmlElement) As ArrayList
            ' Same ordering as GetInternalNameByPriority, but returns the elements themselves.
            Dim element As XmlElement
            Dim internalNames As ArrayList = GetAllPriorities(rootNode)
            Dim priorities As Integer
            Dim returnArray As New ArrayList(internalNames.Count)
            For Each priorities In internalNames
                For Each element In rootNode.SelectNodes("./*[@Priority='" & priorities & "']")
                    returnArray.Add(element)
                Next
            Next
            Return returnArray
        End Function

        '''<exclude/>
        Friend Sub RemoveElement(ByVal rootNode As XmlElement, ByVal internalName As String)
            ' The cache entry is dropped first so later calls to CreateOrUpdateData or
            ' GetDataValue cannot return the removed element.
            If Me._internalNameNodeCache.Contains(rootNode.Name & "<>" & internalName) Then
                Me._internalNameNodeCache.Remove(rootNode.Name & "<>" & internalName)
            End If

            ' Removes only the first child with this internal name, whatever its element name; a
            ' missing name leaves the document unchanged.
            Dim node As XmlNode = rootNode.SelectSingleNode("./*[@InternalName='" & internalName & "']")
            If Not IsNothing(node) Then
                rootNode.RemoveChild(node)
            End If
        End Sub

        'each column has a priority associated with it
        'used for priority and pages version prior to 1.3
        Protected Sub PatchPriorities(ByRef rootNode As XmlElement)
            If Not IsNothing(rootNode) Then
                ' Elements lacking a numeric priority are numbered after the current maximum in
                ' document order: with no priorities and three such columns they get 1, 2 and 3.
                Dim maxPriority As Integer = GetMaxPriority(rootNode)
                Dim node As XmlElement
                Dim newPriority As Integer
                Dim priorityStr As String
                For Each node In rootNode.SelectNodes("./*[@InternalName]")
                    priorityStr = node.GetAttribute(_DATA_PRIORITY)
                    If IsNothing(priorityStr) OrElse priorityStr.Length < 1 OrElse Not IsNumeric(priorityStr) Then
                        maxPriority = maxPriority + 1
                        newPriority = maxPriority
                        node.SetAttribute(_DATA_PRIORITY, newPriority)
                    Else
                        newPriority = CInt(priorityStr)
                    End If
                Next
            End If
        End Sub

        Protected Sub PatchInternalNames(ByRef rootNode As XmlElement)
            If Not IsNothing(rootNode) Then
                Dim node As XmlElement
                ' Copies the columnInternalName attribute into InternalName and leaves the old
                ' attribute in place.
                For Each node In rootNode.SelectNodes("./*[@columnInternalName]")
                    node.SetAttribute(_DATA_INTERNAL_NAME, node.GetAttribute("columnInternalName"))
                Next
            End If
        End Sub
    End Class

End Namespace
