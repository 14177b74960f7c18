' Loads one code-customization XML file from disk into an object whose properties hold its header
' text, code and HTML fragments, substitution variables, bindings, controls, resources, styles and
' applies-to names. A constructor records the path and calls ParseXML. ParseXML reads the file
' into an XmlDocument and fills each property through shared helpers that select children of the
' CodeCustomization root. The second constructor then rewrites fragment contents through a
' supplied ID map. Code and HTML fragments are kept only when their language and framework are
' blank or match the current application settings, and parsing substitutions also seeds
' UserBindings with their defaults. Other members copy a file into the application's bin folder,
' register it in a project or response file, and look up substitutions by name.
#Region "Imports statements"

Imports System.Xml
Imports System.IO
Imports System.Management
Imports GalvaVik.Designer.CacheUtils
Imports System.Collections.Generic

#End Region

Namespace Designer
Class CodeCustomization
#Region "XML Structure (in Attribute format)"

    '''<?xml version="1.0" encoding="utf-8" ?>
    '''<CodeCustomization> (ROOTELEMENT)
    ''' <ControlName>ExampleControl</ControlName> (CONTROLNAME_ELEMENT_NAME)
    '''<Provider>Code Customization Generator</Provider> (PROVIDER_ELEMENT_NAME)
    '''<Version>2.0</Version> (VERSION_ELEMENT_NAME)
    '''<ToolDescription>Example</ToolDescription> (TOOLDESCRIPTION_ELEMENT_NAME)
    '''<Description>Code to illustrate the process.</Description> (DESCRIPTION_ELEMENT_NAME)
    '''<FinishDescription>Step 1: ...</FinishDescription> (FINISH_DESCRIPTION_ELEMENT_NAME)
    '''<Type>Property</Type> (TYPE_ELEMENT_NAME)
    '''<Class>Page < /Class> (CLASS_ELEMENT_NAME)
    '''<Customizations> (CUSTOMIZATIONS_ELEMENT_NAME)
    ''' <Code ID="1234" Replaces="true" Language="CSharp" Framework="10">
    '''  <CodeFragment type="Global">
    '''   <Location language="CSharp" type="ClassDeclaration"/> 
    '''   <Content>
    '''  /// FILE: Default.aspx.vb
    '''  Partial Class _UI_Default_Aspx
    '''   Protected Class LoadButtonImageClass
    '''    Inherits System.Web.UI.Page
    '''    Protected Sub Page_Load()
    '''    End Sub
    '''   End Class
    '''  End Class
    '''  </Content>
    '''  </CodeFragment>
    ''' </Code>
    ''' </Customizations> (CUSTOMIZATIONS_ELEMENT_NAME)
    ''' <Substitutions>
    '''     <Substitution>
    '''         <Name>Button</Name>
    '''         <Type>ItemName</Type>
    '''         <Description>Name of button</Description>
    '''     </Substitution>
    '''     <Substitution>
    '''         <Name>Background-Color</Name>
    '''         <Type>ItemName</Type>
    '''         <Description>Name of button</Description>
    '''     </Substitution>
    ''' <Substitutions> (SUBSTITUTIONS_ELEMENT_NAME)
    '''<Bindings> (BINDINGS_ELEMENT_NAME)
    ''' <CodeFragment type="Global">
    '''  <Location language="CSharp" type="ClassDeclaration"/> 
    '''  <Content>Binding content</Content>
    ''' </CodeFragment>
    ''' <CodeFragment type="Global">
    '''  <Location language="CSharp" type="ClassDeclaration"/> 
    '''  <Content>Binding content</Content>
    ''' </CodeFragment>
    '''</Bindings>
    '''<AppliesTo> (APPLIES_TO_ELEMENT_NAME)
    ''' <AppliesTo location="GridBody" type="GridColumn" name="transcodel">
    ''' <AppliesTo location="header" type="GridColumn" name="transcodel"/> 
    '''</AppliesTo>
    '''<CustomControl> (CUSTOM_CONTROL_ELEMENT_NAME)
    ''' <CachingStrategy>NormalPriority</CachingStrategy>
    ''' <FileTypes>ASPX</FileTypes>
    '''</CustomControl>
    '''</CodeCustomization>
    ''' 
    '''<CodeCustomizationModeTest />
    '''</CodeCustomization>

#End Region

#Region "DB AppSetting Names and Values CONST definitions"

#Region "XML Element CONST definitions"
    ''' <summary>
    ''' Names of children of the root element. The helpers build absolute XPath strings from them,
    ''' such as "/CodeCustomization/ControlName", by joining the root name, a slash and one of these
    ''' constants.
    ''' </summary>
    Friend Const ROOT_ELEMENT_NAME As String = "CodeCustomization"
    Friend Const CONTROLNAME_ELEMENT_NAME As String = "ControlName"
    Friend Const PROVIDER_ELEMENT_NAME As String = "Provider"
    Friend Const TOOLDESCRIPTION_ELEMENT_NAME As String = "ToolDescription"
    Friend Const VERSION_ELEMENT_NAME As String = "Version"
    Friend Const TYPE_ELEMENT_NAME As String = "Type"
    Friend Const CLASS_ELEMENT_NAME As String = "Class"
    Friend Const DESCRIPTION_ELEMENT_NAME As String = "Description"
    Friend Const FINISH_DESCRIPTION_ELEMENT_NAME As String = "FinishDescription"
    Friend Const CUSTOMIZATIONS_ELEMENT_NAME As String = "Customizations"
    Friend Const CODE_ELEMENT_NAME As String = "Code"
    Friend Const SUBSTITUTIONS_ELEMENT_NAME As String = "Substitutions"
    Friend Const HTML_ELEMENT_NAME As String = "HTML"
    Friend Const BINDINGS_ELEMENT_NAME As String = "Bindings"
    Friend Const APPLIES_TO_ELEMENT_NAME As String = "AppliesTo"
    Friend Const EXTENSION_FOR_DLL_FILES As String = "DLL"
    Friend Const RESOURCES_ELEMENT_NAME As String = "Resources"
    Friend Const STYLES_ELEMENT_NAME As String = "Styles"

#End Region

#End Region

#Region "Class-level Storage"
    ''' <summary>
    ''' Holds the document built by the last ParseXML call. A new document replaces it on each
    ''' parse, and it stays Nothing when the constructor found no file.
    ''' </summary>
    Private _xmlDocument As XmlDocument
    ''' <summary>
    ''' Placeholder delimiters. GetCodeElementList joins them around "Application Name" to form
    ''' "${Application Name}", which it replaces in fragment content.
    ''' </summary>
    Friend Const CUSTOM_VAR_OPEN As String = "${"
    Friend Const CUSTOM_VAR_CLOSE As String = "}"

#End Region

    ''' <summary>
    ''' Builds the string "type.name" and returns its string hash. For type "ItemName" and name
    ''' "Button" the result is the hash of "ItemName.Button". Type "a.b" with name "c" and type "a"
    ''' with name "b.c" give the same string and so the same key. String hash codes are not
    ''' guaranteed to stay the same across runtimes or processes, so the number suits in-memory
    ''' lookups only.
    ''' </summary>
    Friend Shared Function GetKey2(ByVal name As String, ByVal type As String) As Integer
        Dim key As String = type + "." + name
        Return key.GetHashCode()
    End Function

#Region "Properties"

    ''' <summary>
    ''' Full path of the source file. Only a constructor sets it, and only when the file exists;
    ''' otherwise it stays Nothing. ParseXML opens the file from this path.
    ''' </summary>
    Private _filePath As String
    Friend ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property

    ''' <summary>
    ''' Maps keys built with Cdf.TypeNameHashkey from a substitution's type and name to a value.
    ''' CreateCodeSubstitution seeds it with the default of each substitution that is not a ListItem
    ''' and has a non-empty default.
    ''' </summary>
    Private _userBindings As New System.Collections.Hashtable
    Friend Property UserBindings() As System.Collections.Hashtable
        Get
            Return _userBindings
        End Get
        Set(ByVal Value As System.Collections.Hashtable)
            _userBindings = Value
        End Set
    End Property

    'Contains list of selected substitution variables. Now we moved to collection substitution and type property. 
    Private _selectedFiles2 As System.Collections.Hashtable
    ''' <summary>
    ''' Both constructors assign a new empty table after parsing, so this is never Nothing once an
    ''' instance has been constructed.
    ''' </summary>
    Friend Property SelectedFiles2() As System.Collections.Hashtable
        Get
            Return _selectedFiles2
        End Get
        Set(ByVal Value As System.Collections.Hashtable)
            _selectedFiles2 = Value
        End Set
    End Property

    'Contains the list of parameterized values
    Private _selectedFiles As ArrayList
    ''' <summary>
    ''' Not initialised here; it stays Nothing until a caller assigns a list.
    ''' </summary>
    Friend Property SelectedFiles() As ArrayList
        Get
            Return _selectedFiles
        End Get
        Set(ByVal Value As ArrayList)
            _selectedFiles = Value
        End Set
    End Property

    Private _selectedFileTypes As Hashtable
    ''' <summary>
    ''' Not initialised here; it stays Nothing until a caller assigns a table.
    ''' </summary>
    Friend Property SelectedFileTypes() As System.Collections.Hashtable
        Get
            Return _selectedFileTypes
        End Get
        Set(ByVal Value As System.Collections.Hashtable)
            _selectedFileTypes = Value
        End Set
    End Property

    Private _controlName As String
    ''' <summary>
    ''' ParseXML sets this from the text of the root's ControlName child, or to an empty string when
    ''' that element is absent.
    ''' </summary>
    Friend Property ControlName() As String
        Get
            Return _controlName
        End Get
        Set(ByVal Value As String)
            _controlName = Value
        End Set
    End Property

    Private _controls As List(Of CustomControl)
    ''' <summary>
    ''' The getter creates an empty list on first access, so callers can add to it without a null
    ''' check. Assigning Nothing only means the next read creates a fresh empty list.
    ''' </summary>
    Friend Property Controls() As List(Of CustomControl)
        Get
            If _controls Is Nothing Then
                _controls = New System.Collections.Generic.List(Of CustomControl)
            End If
            Return _controls
        End Get
        Set(ByVal Value As List(Of CustomControl))
            _controls = Value
        End Set
    End Property

    ''' <summary>
    ''' The second constructor sets these two before ParseXML, which passes them to
    ''' CustomControl.GetControlsListFromXMLDocument. With the first constructor the defaults, ""
    ''' and False, are used.
    ''' </summary>
    Public Property InsideControl As String = ""
    Public Property InsideItemTemplate As Boolean = False

    Private _provider As String
    ''' <summary>
    ''' This property and the other text properties through ClassProperty each receive the InnerText
    ''' of the matching direct child of the root. A missing element gives an empty string, never
    ''' Nothing, after a successful parse.
    ''' </summary>
    Friend Property Provider() As String
        Get
            Return _provider
        End Get
        Set(ByVal Value As String)
            _provider = Value
        End Set
    End Property

    Private _tooldescription As String
    Friend Property ToolDescription() As String
        Get
            Return _tooldescription
        End Get
        Set(ByVal Value As String)
            _tooldescription = Value
        End Set
    End Property

    Private _description As String
    Friend Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Private _version As String
    Friend Property Version() As String
        Get
            Return _version
        End Get
        Set(ByVal Value As String)
            _version = Value
        End Set
    End Property

    Private _finishDescription As String
    Friend Property FinishDescription() As String
        Get
            Return _finishDescription
        End Get
        Set(ByVal Value As String)
            _finishDescription = Value
        End Set
    End Property

    Private _typeProperty As String
    Friend Property TypeProperty() As String
        Get
            Return _typeProperty
        End Get
        Set(ByVal Value As String)
            _typeProperty = Value
        End Set
    End Property

    Private _classProperty As String
    Friend Property ClassProperty() As String
        Get
            Return _classProperty
        End Get
        Set(ByVal Value As String)
            _classProperty = Value
        End Set
    End Property

    Private _HTML As System.Collections.ArrayList
    ''' <summary>
    ''' CodeFragment objects built from HTML children of the Customizations element that pass the
    ''' language and framework filter, kept in file order.
    ''' </summary>
    Friend Property HTML() As System.Collections.ArrayList
        Get
            Return _HTML
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _HTML = Value
        End Set
    End Property

    Private _resources As System.Collections.ArrayList
    ''' <summary>
    ''' Resource objects from children of the Resources element that have both a Name and a Value
    ''' child and a non-empty name.
    ''' </summary>
    Friend Property Resources() As System.Collections.ArrayList
        Get
            Return _resources
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _resources = Value
        End Set
    End Property

    Private _styles As System.Collections.ArrayList
    ''' <summary>
    ''' Holds one Style for each child of the Styles element whose Name equals the current Theme
    ''' option, ignoring case.
    ''' </summary>
    Friend Property Styles() As System.Collections.ArrayList
        Get
            Return _styles
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _styles = Value
        End Set
    End Property

    Private _substitutions As System.Collections.ArrayList
    ''' <summary>
    ''' CodeSubstitution objects for every child of the Substitutions element, in file order. The
    ''' list is empty when the element is missing, and it stays Nothing when the file was absent or
    ''' failed to parse. GetCodeSubstitution iterates it directly, so it needs a completed parse.
    ''' </summary>
    Friend Property Substitutions() As System.Collections.ArrayList
        Get
            Return _substitutions
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _substitutions = Value
        End Set
    End Property

    Private _numUserSubs As Integer
    Friend Property NumUserSubs() As Integer
        Get
            Return _numUserSubs
        End Get
        Set(ByVal Value As Integer)
            _numUserSubs = Value
        End Set
    End Property

    Private _customizations As System.Collections.ArrayList
    ''' <summary>
    ''' CodeFragment objects from Code children of Customizations that pass the language and
    ''' framework filter. File order is kept, and CustomizationType depends on which fragment comes
    ''' first.
    ''' </summary>
    Friend Property Customizations() As System.Collections.ArrayList
        Get
            Return _customizations
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _customizations = Value
        End Set
    End Property

    Private _bindings As System.Collections.ArrayList
    ''' <summary>
    ''' Built by GetBindingsElementList from elements named Bindings that sit inside the
    ''' Customizations element, because the parse passes the Customizations name as the parent. Only
    ''' the framework filter applies to them.
    ''' </summary>
    Friend Property Bindings() As System.Collections.ArrayList
        Get
            Return _bindings
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _bindings = Value
        End Set
    End Property

    Private _appliesTo As System.Collections.Hashtable
    ''' <summary>
    ''' Keys and values are both the upper-cased ObjectName of each AppliesTo child, so lookups must
    ''' upper-case the name first.
    ''' </summary>
    Friend Property AppliesTo() As System.Collections.Hashtable
        Get
            Return _appliesTo
        End Get
        Set(ByVal Value As System.Collections.Hashtable)
            _appliesTo = Value
        End Set
    End Property

    'Get customization type is from first code fragment
    Friend ReadOnly Property CustomizationType() As String
        Get
            ' With no code fragments this returns "InstructionsOnly"; otherwise it returns the
            ' ClassParam of the first fragment. It reads Customizations.Count, so it needs a
            ' completed parse that set that list.
            If (Customizations.Count = 0) Then
                Return "InstructionsOnly"
            End If
            Return CType(Customizations.Item(0), CodeFragment).ClassParam
        End Get
    End Property

    Private _groupName As String
    ''' <summary>
    ''' Set only by the second constructor, from its group-name argument.
    ''' </summary>
    Friend Property GroupName() As String
        Get
            Return _groupName
        End Get
        Set(ByVal value As String)
            _groupName = value
        End Set
    End Property

    Private _idMap As System.Collections.Hashtable
    ''' <summary>
    ''' The old-to-new ID map. The second constructor uses it to rewrite fragment contents, and
    ''' ParseXML passes it to control parsing. It is Nothing when the first constructor is used.
    ''' </summary>
    Friend Property IDmap() As System.Collections.Hashtable
        Get
            Return _idMap
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _idMap = value
        End Set
    End Property

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Parses only when the file exists. When it does not, every list property stays Nothing apart
    ''' from Controls, which is created on demand, and SelectedFiles2.
    ''' </summary>
    Friend Sub New(ByVal fInfo As System.IO.FileInfo)
        If (fInfo.Exists) Then
            Me._filePath = fInfo.FullName
            Me.ParseXML()
        End If
        Me.SelectedFiles2 = New System.Collections.Hashtable()
    End Sub

    ''' <summary>
    ''' Fields are assigned before ParseXML because ParseXML reads InsideControl, InsideItemTemplate
    ''' and IDmap when it builds the controls list. The ID rewrite below then runs on the parsed
    ''' fragments.
    ''' </summary>
    Friend Sub New(ByVal fInfo As System.IO.FileInfo, ByVal idmap As System.Collections.Hashtable, ByVal grpname As String, Optional ByVal insideControl As String = "", Optional ByVal insideItemTemplate As Boolean = False)
        If (fInfo.Exists) Then
            Me._filePath = fInfo.FullName
            Me.GroupName = grpname
            Me.IDmap = idmap
            Me.InsideControl = insideControl
            Me.InsideItemTemplate = insideItemTemplate
            Me.ParseXML()

            'Replace the old IDs with the new ones. Do this for customizations and bindings.
            For Each cf As CodeFragment In If(Customizations, New System.Collections.ArrayList())
                cf.ContentParam = CommonUtils.ReplaceStringsFromHashtable(cf.ContentParam, idmap, True)
            Next
            For Each cf As CodeFragment In If(Bindings, New System.Collections.ArrayList())
                cf.ContentParam = CommonUtils.ReplaceStringsFromHashtable(cf.ContentParam, idmap, True)
            Next
        End If
        ' Runs whether or not the file existed, which guarantees the table is non-null after
        ' construction.
        Me.SelectedFiles2 = New System.Collections.Hashtable()
    End Sub
#End Region

#Region "XML file validation"

    'Do the bare-bones check. Does a codecustomization file exist and have contents?
    Friend Shared Function IsFileOK(ByVal fInfo As System.IO.FileInfo) As Boolean
        ' Returns True only when the file exists, loads as XML, and
        ' /CodeCustomization/Customizations has a Code or HTML child whose Language child element
        ' is absent or equals the application's language name. Framework is not checked here.
        If fInfo.Exists = False Then
            Return False
        End If
        Dim xmlContent As String
        Dim xmlDoc As Xml.XmlDocument
        Try
            ' CacheUtils.GetFile supplies the text. Any failure while reading or parsing returns
            ' False instead of throwing. Setting XmlResolver to Nothing stops the document from
            ' resolving external resources.
            xmlContent = CacheUtils.GetFile(fInfo.FullName)
            xmlDoc = New Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(xmlContent)
        Catch ex As Exception
            Return False
        Finally

        End Try

        ' An absolute path, so a file whose root element is not CodeCustomization fails the check
        ' below.
        Dim nodePath As String = "/CodeCustomization/Customizations"

        Dim targetNode As XmlNode = xmlDoc.SelectSingleNode(nodePath)
        'The first node test is to include only files that look like they might be OK
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            ' The enum member name of the configured code language is the string compared with the
            ' Language text. The comparison is ordinal and case-sensitive.
            Dim appLanguage As String = [Enum].GetName(GetType(CodeLanguage), AppInfoSettings.Current.GetCodeLanguageFromString())

            Dim childNode As XmlNode
            For Each childNode In targetNode.ChildNodes
                If (childNode.LocalName = CodeCustomization.CODE_ELEMENT_NAME _
                       Or childNode.LocalName = CodeCustomization.HTML_ELEMENT_NAME) Then
                    Dim languageNode As XmlNode = childNode.SelectSingleNode("./Language")
                    'make code customizations available if they have no Language tag or if it matches our language
                    'Give user the ability to select "any" code customizations regardless of the metadata Framework setting
                    If (languageNode Is Nothing OrElse languageNode.InnerText = appLanguage) Then
                        ' The first matching child ends the search with True. If no child
                        ' qualifies, the loop falls through to False, and the Else branch gives
                        ' False for a missing or empty Customizations element.
                        Return True
                    End If
                End If
            Next
        Else
            Return False
        End If
        Return False
    End Function


#End Region

#Region "XML Parsing routines"
    ''' <summary>
    ''' Wraps the reader in a schema-validating reader that uses Customization.xsd from the
    ''' designer's XML folder. It returns False when that schema file is missing. Otherwise it reads
    ''' the whole stream so that validation errors surface, and rethrows any error as an
    ''' InvalidOperationException carrying only the original message. The validating reader is
    ''' closed on every path.
    ''' </summary>
    Private Function validateCC(ByVal xmlReader As XmlTextReader) As Boolean

        Dim xtrSet As New XmlValidatingReader(xmlReader)
        xtrSet.ValidationType = ValidationType.Schema
        Dim ccXSD As String = SharedUtils.GetDesignerPath("XML", "Customization.xsd")
        If Not System.IO.File.Exists(ccXSD) Then
            Return False
        End If
        xtrSet.Schemas.Add("http://tempuri.org/XMLFile1.xsd", ccXSD)

        Try

            ' Reading every node is what drives schema validation; the node name itself is not
            ' used.
            While xtrSet.Read
                Dim nodeName As String = xtrSet.Name
            End While


        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            Throw New InvalidOperationException(errorMessage)

        Finally
            xtrSet.Close()

        End Try

        Return True
    End Function

    ''' <summary>
    ''' The validate flag defaults to False, and both constructors call this method without
    ''' arguments. Messages go to the user through MsgBox instead of being thrown.
    ''' </summary>
    Private Sub ParseXML(Optional ByVal validate As Boolean = False)

        Dim xmlContent As String
        Dim xReader As XmlTextReader


        'Hook for validation script
        'read file into string
        Dim sr As New System.IO.StreamReader(Me.FilePath)
        ' The validating pass consumes the stream, so the Finally block closes it and opens a new
        ' StreamReader at the start of the file for the normal read below.
        If validate = True Then

            Try

                xReader = New XmlTextReader(sr)
                Dim validFlag As Boolean = Me.validateCC(xReader)
                If validFlag Then
                    MsgBox("Code Customization file " + Me.FilePath + " is OK!")
                    ' Jumping to the label out of the Try still runs the Finally block first, so
                    ' the reader is reopened before the content is read.
                    GoTo noval
                Else
                    MsgBox("Unable to validate Code Customization file " + Me.FilePath)
                End If
            Finally
                xReader.Close()
                sr.Close()
                sr = New System.IO.StreamReader(Me.FilePath)
            End Try
        End If
noval:
        ' A read error is swallowed here. xmlContent then stays Nothing, LoadXml fails below, and
        ' that failure is reported through the message box.
        If Not sr Is Nothing Then
            Try
                xmlContent = sr.ReadToEnd
            Catch ex As Exception
                Dim errVar As Integer = 1
            Finally
                sr.Close()
            End Try
        End If

        _xmlDocument = New XmlDocument
        ' Disables resolution of external resources while the customization file is loaded.
        _xmlDocument.XmlResolver = Nothing
        Try
            ' On malformed XML a message box shows the error and the method returns early. Every
            ' property assigned below is then left Nothing, which is why the second constructor
            ' guards its loops.
            _xmlDocument.LoadXml(xmlContent)
        Catch e As Exception
            MsgBox("Error parsing " + Me.FilePath + ": " + e.Message)
            Return
        End Try

        ' Each scalar is the text of a direct child of the root, via GetXMLElement.
        ControlName = CodeCustomization.GetXMLElement(CodeCustomization.CONTROLNAME_ELEMENT_NAME, _xmlDocument)
        Provider = CodeCustomization.GetXMLElement(CodeCustomization.PROVIDER_ELEMENT_NAME, _xmlDocument)
        ToolDescription = CodeCustomization.GetXMLElement(CodeCustomization.TOOLDESCRIPTION_ELEMENT_NAME, _xmlDocument)
        Description = CodeCustomization.GetXMLElement(CodeCustomization.DESCRIPTION_ELEMENT_NAME, _xmlDocument)
        FinishDescription = CodeCustomization.GetXMLElement(CodeCustomization.FINISH_DESCRIPTION_ELEMENT_NAME, _xmlDocument)
        TypeProperty = CodeCustomization.GetXMLElement(CodeCustomization.TYPE_ELEMENT_NAME, _xmlDocument)
        ClassProperty = CodeCustomization.GetXMLElement(CodeCustomization.CLASS_ELEMENT_NAME, _xmlDocument)
        ' HTML and Customizations both scan the children of the Customizations element; the first
        ' keeps HTML elements and the second keeps Code elements.
        HTML = CodeCustomization.GetHTMLElementList(CodeCustomization.CUSTOMIZATIONS_ELEMENT_NAME, _xmlDocument)
        Customizations = CodeCustomization.GetCodeElementList(CodeCustomization.CUSTOMIZATIONS_ELEMENT_NAME, _xmlDocument)
        ' Besides building the list, this writes substitution defaults into UserBindings.
        Substitutions = GetSubstitutionElementList(_xmlDocument)
        ' Receives the inside-control settings and ID map set by the second constructor. With the
        ' first constructor these are "", False and Nothing.
        Controls = CustomControl.GetControlsListFromXMLDocument(_xmlDocument, Me.InsideControl, Me.InsideItemTemplate, Me.IDmap)
        Bindings = CodeCustomization.GetBindingsElementList(CodeCustomization.CUSTOMIZATIONS_ELEMENT_NAME, _xmlDocument)
        AppliesTo = CodeCustomization.GetAppliesToElementList(CodeCustomization.APPLIES_TO_ELEMENT_NAME, _xmlDocument)

        Resources = CodeCustomization.GetResourcesElementList(CodeCustomization.RESOURCES_ELEMENT_NAME, _xmlDocument)

        ' Styles are chosen by the current Theme option. The already-loaded document is passed so
        ' that GetStylesElementList does not read the file again.
        Dim appTheme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme"))
        Styles = CodeCustomization.GetStylesElementList(Me.FilePath, CodeCustomization.STYLES_ELEMENT_NAME, appTheme, _xmlDocument)

    End Sub

    ''' <summary>
    ''' Returns the InnerText of the first node at "/CodeCustomization/&lt;elementName&gt;", or ""
    ''' when there is none. Nested markup inside that element is flattened to its concatenated text.
    ''' </summary>
    Private Shared Function GetXMLElement(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As String
        Dim nodePath As String = "/" + ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        If Not (targetNode Is Nothing) Then
            Return targetNode.InnerText
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Passes each child of the Substitutions element to CreateCodeSubstitution in document order,
    ''' with no default type or description, and collects the results.
    ''' </summary>
    Private Function GetSubstitutionElementList(ByVal xmlDoc As Xml.XmlDocument) As ArrayList
        Dim tmpSub As CodeSubstitution
        Dim tmpSubName As Xml.XmlNode

        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + CodeCustomization.SUBSTITUTIONS_ELEMENT_NAME

        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim subsList As ArrayList = New ArrayList()

        If Not targetNode Is Nothing AndAlso targetNode.HasChildNodes Then
            For Each tmpSubName In targetNode.ChildNodes
                tmpSub = CreateCodeSubstitution(tmpSubName)
                If Not IsNothing(tmpSub) Then
                    subsList.Add(tmpSub)
                End If

            Next
        End If
        Return subsList
    End Function

    ''' <summary>
    ''' Name is read from the Name child. Type falls back to defType and the description to
    ''' defDescription. The default value comes from a Value child when one exists, and otherwise
    ''' from the culture-matched Defaults entries. FileExtension, AdditionalDescription and
    ''' Framework become Nothing when the element is absent but "" when it is present and empty, and
    ''' that distinction is passed to CodeSubstitution.
    ''' </summary>
    Private Function CreateCodeSubstitution(ByVal itemNode As Xml.XmlNode, Optional ByVal defType As String = "", Optional ByVal defDescription As String = "") As CodeSubstitution

        Dim nameNode As Xml.XmlNode = itemNode.SelectSingleNode("./Name")
        Dim type As String
        Dim typeNode As Xml.XmlNode = itemNode.SelectSingleNode("./Type")
        Dim descriptionNode As Xml.XmlNode = itemNode.SelectSingleNode("./Description")
        Dim defaultvalue As String = GetCultureDefaultvalue(itemNode.SelectSingleNode("./Defaults"))
        Dim valueNode As Xml.XmlNode = itemNode.SelectSingleNode("./Value")
        Dim fileExtensionNode As Xml.XmlNode = itemNode.SelectSingleNode("./FileExtension")
        Dim additionaldescriptionNode As Xml.XmlNode = itemNode.SelectSingleNode("./AdditionalDescription")
        Dim frameworkNode As Xml.XmlNode = itemNode.SelectSingleNode("./Framework")

        type = defType
        If Not IsNothing(typeNode) Then
            type = typeNode.InnerText
        End If

        Dim descText As String = defDescription
        Dim spvadditionaldescription As String
        If Not IsNothing(descriptionNode) Then
            descText = descriptionNode.InnerText
        End If
        ' The generic prompt applies only when the description is still empty and the caller
        ' passed "ResourceValue" as the default type.
        If descText = "" Then
            Select Case defType
                Case "ResourceValue"
                    descText = "Select/Enter a message to use"
            End Select
        End If

        ' A Value child overrides the culture default even when it is empty. If Defaults yields
        ' "Blue" but an empty Value child exists, the default becomes "" and nothing is added to
        ' UserBindings.
        If Not IsNothing(valueNode) Then
            defaultvalue = valueNode.InnerText
        End If

        Dim filetype As String = ""
        If IsNothing(fileExtensionNode) Then
            filetype = Nothing
        Else
            filetype = fileExtensionNode.InnerText
        End If

        spvadditionaldescription = ""
        If IsNothing(additionaldescriptionNode) Then
            spvadditionaldescription = Nothing
        Else
            spvadditionaldescription = additionaldescriptionNode.InnerText
        End If

        Dim appliedFrameworkValue As String = ""
        If IsNothing(frameworkNode) Then
            appliedFrameworkValue = Nothing
        Else
            appliedFrameworkValue = frameworkNode.InnerText
        End If

        Dim tmpSub As CodeSubstitution
        ' The type is compared case-insensitively, so "listitem" and "LISTITEM" both select this
        ' branch. A ListItem needs a SpecifiedItems child, whose lines become its choices. Its
        ' default is not copied into UserBindings.
        If BaseClasses.Utils.StringUtils.InvariantLCase(type) = BaseClasses.Utils.StringUtils.InvariantLCase("ListItem") Then
            Dim itemListsNode As Xml.XmlNode = itemNode.SelectSingleNode("./SpecifiedItems")
            Dim itemList As String() = BuildItemList(itemListsNode.InnerText)
            tmpSub = New CodeSubstitution(nameNode.InnerText, type, descText, itemList, defaultvalue, filetype, spvadditionaldescription, appliedFrameworkValue)
        Else
            tmpSub = New CodeSubstitution(nameNode.InnerText, type, descText, Nothing, defaultvalue, filetype, spvadditionaldescription, appliedFrameworkValue)
            If defaultvalue <> "" Then
                ' The key is built from type and name. A later substitution with the same type and
                ' name overwrites the earlier entry.
                UserBindings(New Cdf.TypeNameHashkey(type, nameNode.InnerText)) = defaultvalue
            End If
        End If

        Return tmpSub
    End Function

    ''' <summary>
    ''' Returns the Value of the first child whose Culture equals the current culture name.
    ''' Otherwise it returns the Value of the last child with Culture "Default", or failing that the
    ''' first child with no Culture, or "". Example with current culture fr-FR and entries (en-US,
    ''' A), (no culture, B), (Default, C), (fr-FR, D): the result is D. Without the fr-FR entry, B
    ''' is taken first and then replaced by C.
    ''' </summary>
    Private Shared Function GetCultureDefaultvalue(ByVal node As Xml.XmlNode) As String
        If IsNothing(node) Then
            Return ""
        End If

        Dim defValue As String = ""
        Dim foundValue As String
        Dim curCultureName As String = System.Globalization.CultureInfo.CurrentCulture.Name
        For Each child As XmlNode In node.ChildNodes
            Dim cultureNode As Xml.XmlNode = child.Item("Culture")
            If Not IsNothing(cultureNode) Then
                If cultureNode.InnerText = curCultureName Then
                    foundValue = child.Item("Value").InnerText
                    Return foundValue
                ElseIf cultureNode.InnerText = "Default" Then
                    defValue = child.Item("Value").InnerText
                End If
            ElseIf defValue = "" Then
                defValue = child.Item("Value").InnerText
            End If
        Next

        Return defValue
    End Function

    ''' <summary>
    ''' Builds a CodeAppliesTo from each child's InnerText and stores its upper-cased ObjectName as
    ''' both key and value. Hashtable.Add throws on a duplicate key, so two children whose names
    ''' differ only by case make parsing throw.
    ''' </summary>
    Private Shared Function GetAppliesToElementList(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As Hashtable

        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim appliesToList As New Hashtable
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            For Each childNode As XmlNode In targetNode.ChildNodes
                Dim appliesToItem As New CodeAppliesTo(childNode.InnerText)
                appliesToList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(appliesToItem.ObjectName), BaseClasses.Utils.StringUtils.InvariantUCase(appliesToItem.ObjectName))
            Next
        End If
        Return appliesToList
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash. "C:\lib\Foo.dll" gives "Foo.dll". A path with no
    ''' backslash, a path ending in one, or an empty or null path gives "". Forward slashes are not
    ''' treated as separators.
    ''' </summary>
    Friend Function GetFileName(ByVal filePath As String) As String
        Dim fileName As String = ""
        If Not IsNothing(filePath) AndAlso filePath <> "" Then
            Dim index As Integer = -1
            Dim backslashSymbol As String = "\"
            index = BaseClasses.Utils.StringUtils.InvariantUCase(filePath).LastIndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(backslashSymbol))
            If index >= 0 AndAlso (index + 1) < filePath.Length Then
                fileName = filePath.Substring(index + 1)
            End If
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' Matches names exactly and case-sensitively, and returns the type of the first match. It
    ''' returns "" when there is no match or the list is Nothing; GetCodeSubstitution, by contrast,
    ''' ignores case.
    ''' </summary>
    Friend Function GetSubstitutionType(ByVal varName As String) As String
        If Not IsNothing(Substitutions) Then
            For Each sub1 As CodeSubstitution In Substitutions
                If sub1.NameParam = varName Then
                    Return sub1.TypeParam
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Appends "\bin\" to the application directory, so "C:\App" becomes "C:\App\bin\".
    ''' CopySelectedFileToBin relies on the trailing backslash when it appends a file name.
    ''' </summary>
    Friend Function GetBinDirectory() As String
        Dim appDir As String = ""
        appDir = SharedUtils.GetApplicationDirectory()
        Dim backslash As String = "\"
        Dim binDir As String = ""
        binDir = appDir & backslash & "bin" & backslash
        Return binDir
    End Function

    ''' <summary>
    ''' Acts only when the application type is WebSite. It finds the project containing the file,
    ''' removes any existing build reference so that re-adding does not leave a duplicate, adds the
    ''' reference and saves. For other application types, or when no project contains the file, it
    ''' returns False.
    ''' </summary>
    Friend Function AddToProjectFileAndSave(ByVal fileName As String, ByVal filePath As String, ByVal isPrivate As Boolean) As Boolean
        Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType")
        Dim appTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
        Dim appCodeDir As String = ""
        If appTypeNum = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
            appCodeDir = "App_Code\"
        End If
        Dim success As Boolean = False
        If appTypeNum = SharedUtils.ApplicationProjectType.WebSite _
        OrElse appTypeNum = SharedUtils.ApplicationProjectType.WebSite Then

            Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance
            Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(fileName)

            If Not IsNothing(project) Then
                If project.BuildReferenceExists(fileName) Then
                    project.RemoveBuildReference(fileName)
                End If
                success = project.AddBuildReference(fileName, fileName, filePath, True)

                ' And, not AndAlso, means Save runs even when the add failed. The result is True
                ' only when both the add and the save succeeded.
                success = success And project.Save()
            End If

        End If

        Return success
    End Function

    ''' <summary>
    ''' Updates the response file only when PageUtils allows writing to the target. A refusal, or
    ''' any exception from the check or the update, returns False.
    ''' </summary>
    Friend Function AddToRspFile(ByVal fileName As String) As Boolean
        Try
            'make sure parent is writable, then open stream for writing
            If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(fileName, False, True, "saved", False) = True Then
                Return ProjectUtils.UpdateRspFile(fileName)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "File manipulation - copying and adding to project"

    ''' <summary>
    ''' Copies the file into the application's bin folder under its own name. If a file with that
    ''' name is already there, it reports success without copying. A failed copy returns False, and
    ''' so does a path with no file name after its last backslash, because nothing is attempted.
    ''' </summary>
    Friend Function CopySelectedFileToBin(ByVal fullPathOfFile As String) As Boolean
        Dim success As Boolean = False
        Dim fileName As String = GetFileName(fullPathOfFile)


        If Not IsNothing(fileName) AndAlso fileName <> "" Then
            Dim destination As String = GetBinDirectory()
            Dim destinationFile As String = destination + fileName
            If Not File.Exists(destinationFile) Then
                Try
                    File.Copy(fullPathOfFile, destinationFile, True)
                    success = True
                Catch ex As Exception
                    success = False
                End Try
            Else
                success = True
            End If
        End If

        Return success
    End Function

#End Region

#Region "Binding list stuff"

    ''' <summary>
    ''' Splits on CR and LF as separate characters, so "a" CR LF "b" yields "a", "" and "b". The
    ''' pieces are trimmed and empty ones dropped, giving {"a", "b"}. Blank and whitespace-only
    ''' lines disappear, and order is kept.
    ''' </summary>
    Private Shared Function BuildItemList(ByVal itemsString As String) As String()

        Dim itemsToken As String() = itemsString.Split(vbCrLf.ToCharArray)
        Dim item As String
        Dim itemlist As New ArrayList
        For Each item In itemsToken
            item = Trim(item)
            If item <> "" Then
                itemlist.Add(item)
            End If
        Next
        Return CType(itemlist.ToArray(GetType(String)), String())
    End Function


#End Region

#Region "Shared Helper routines"

    ''' <summary>
    ''' Keeps only Code children of the given element. A fragment is dropped when its language is
    ''' non-empty and differs from the application's language name, or when its framework is
    ''' non-empty and differs from the framework value's ToString. Blank or missing values mean the
    ''' fragment applies everywhere.
    ''' </summary>
    Private Shared Function GetCodeElementList(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As ArrayList
        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim codeList As New ArrayList()
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            'Filter out the elements based on Language and Framework
            Dim appLanguage As String = [Enum].GetName(GetType(CodeLanguage), AppInfoSettings.Current.GetCodeLanguageFromString())
            Dim appFramework As String = AppInfoSettings.Current.GetFrameworkFromString().ToString()

            Dim childNode As XmlNode
            For Each childNode In targetNode.ChildNodes
                If childNode.LocalName = CodeCustomization.CODE_ELEMENT_NAME Then
                    Dim codeFrag As New CodeFragment(childNode)
                    'If language or framework not specified, assume applies to all
                    If Not IsNothing(codeFrag.CodeLanguage) AndAlso codeFrag.CodeLanguage <> "" AndAlso codeFrag.CodeLanguage <> appLanguage Then
                        Continue For
                    End If

                    If Not IsNothing(codeFrag.CodeFramework) AndAlso codeFrag.CodeFramework <> "" AndAlso codeFrag.CodeFramework <> appFramework Then
                        Continue For
                    End If

                    'When reading Code Customization file, also replace the string "${Application Name}" with the real application name
                    Dim replaceStr As String = CodeCustomization.CUSTOM_VAR_OPEN + "Application Name" + CodeCustomization.CUSTOM_VAR_CLOSE
                    ' Resolved once at parse time, so every kept fragment carries the real
                    ' application name. The match is case-sensitive, so "${application name}" is
                    ' left unchanged.
                    codeFrag.ContentParam = codeFrag.ContentParam.Replace(replaceStr, ApplicationFunctions.GetApplicationName)

                    codeList.Add(codeFrag)
                End If
            Next
        End If
        Return codeList
    End Function

    ''' <summary>
    ''' Applies the same language and framework filter as GetCodeElementList, but to HTML children,
    ''' and does not replace the application-name placeholder.
    ''' </summary>
    Private Shared Function GetHTMLElementList(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As ArrayList
        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim codeList As New ArrayList()
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            'Filter out the elements based on Language and Framework
            Dim appLanguage As String = [Enum].GetName(GetType(CodeLanguage), AppInfoSettings.Current.GetCodeLanguageFromString())
            Dim appFramework As String = AppInfoSettings.Current.GetFrameworkFromString().ToString()

            Dim childNode As XmlNode
            For Each childNode In targetNode.ChildNodes
                If childNode.LocalName = CodeCustomization.HTML_ELEMENT_NAME Then
                    Dim codeFrag As New CodeFragment(childNode)
                    'If language or framework not specified, assume applies to all
                    If Not IsNothing(codeFrag.CodeLanguage) AndAlso codeFrag.CodeLanguage <> "" AndAlso codeFrag.CodeLanguage <> appLanguage Then
                        Continue For
                    End If

                    If Not IsNothing(codeFrag.CodeFramework) AndAlso codeFrag.CodeFramework <> "" AndAlso codeFrag.CodeFramework <> appFramework Then
                        Continue For
                    End If

                    codeList.Add(codeFrag)
                End If
            Next
        End If
        Return codeList
    End Function

    ''' <summary>
    ''' Keeps child elements named Bindings of the given element, filtered by framework only, so
    ''' bindings written for another language are still kept.
    ''' </summary>
    Private Shared Function GetBindingsElementList(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As ArrayList
        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim bindList As New ArrayList()
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            'Filter based on framework
            Dim appLanguage As String = [Enum].GetName(GetType(CodeLanguage), AppInfoSettings.Current.GetCodeLanguageFromString())
            Dim appFramework As String = AppInfoSettings.Current.GetFrameworkFromString().ToString()
            Dim childNode As XmlNode
            For Each childNode In targetNode.ChildNodes
                If childNode.LocalName = CodeCustomization.BINDINGS_ELEMENT_NAME Then
                    Dim codeFrag As New CodeFragment(childNode)
                    If Not IsNothing(codeFrag.CodeFramework) AndAlso codeFrag.CodeFramework <> "" AndAlso codeFrag.CodeFramework <> appFramework Then
                        Continue For
                    End If

                    bindList.Add(codeFrag)
                End If
            Next

        End If
        Return bindList
    End Function

    ''' <summary>
    ''' A child is kept only when it has both Name and Value children and a non-empty name. Any
    ''' exception while building one entry is swallowed, so a bad entry skips only itself.
    ''' </summary>
    Private Shared Function GetResourcesElementList(ByVal elementName As String, ByVal xmlDoc As Xml.XmlDocument) As ArrayList
        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName
        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)
        Dim resList As New ArrayList()
        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            Dim childNode As XmlNode
            For Each childNode In targetNode.ChildNodes
                Dim nameNode As Xml.XmlNode = childNode.SelectSingleNode("./Name")
                Dim valueNode As Xml.XmlNode = childNode.SelectSingleNode("./Value")

                Try
                    If Not IsNothing(nameNode) AndAlso Not IsNothing(valueNode) Then
                        Dim newres As New Resource(nameNode.InnerText, valueNode.InnerText)
                        If nameNode.InnerText <> "" Then
                            resList.Add(newres)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
        Return resList
    End Function

    ''' <summary>
    ''' Being shared, this can run without an instance. When no document is passed it reads and
    ''' parses the file itself; a missing file gives an empty list, and a parse error from LoadXml
    ''' propagates to the caller. Each matching child yields exactly one Style, even when it has no
    ''' style subnodes.
    ''' </summary>
    Friend Shared Function GetStylesElementList(ByVal filePath As String, ByVal elementName As String, ByVal appTheme As String, Optional ByVal xmlDoc As XmlDocument = Nothing) As ArrayList
        Dim xmlContent As String
        Dim resList As New ArrayList()
        Dim nodePath As String = "/" + CodeCustomization.ROOT_ELEMENT_NAME + "/" + elementName

        If IsNothing(xmlDoc) Then
            If System.IO.File.Exists(filePath) = True Then
                Dim sr As New System.IO.StreamReader(filePath)
                If Not sr Is Nothing Then
                    Try
                        xmlContent = sr.ReadToEnd
                    Catch ex As Exception
                        Dim errVar As Integer = 1
                    Finally
                        sr.Close()
                    End Try
                End If
                xmlDoc = New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.LoadXml(xmlContent)
            End If
        End If

        If IsNothing(xmlDoc) Then
            Return resList
        End If

        Dim targetNode As Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath)

        If Not (targetNode Is Nothing) AndAlso (targetNode.HasChildNodes) Then
            For Each childNode As XmlNode In targetNode.ChildNodes

                '/CodeCustomization/Styles/Style/Name
                Dim nameNode As Xml.XmlNode = childNode.SelectSingleNode("./Name")

                Try
                    If Not IsNothing(nameNode) Then
                        Dim name As String = nameNode.InnerText
                        ' The theme match ignores case, so a theme of "Blue" selects a child named
                        ' "BLUE".
                        If BaseClasses.Utils.StringUtils.InvariantUCase(name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(appTheme)) Then
                            Dim leftToRight As String = ""
                            Dim rightToLeft As String = ""
                            ' Among style subnodes, the Type text selects the left-to-right or
                            ' right-to-left slot, ignoring case. A later subnode of the same type
                            ' overwrites an earlier one, and a missing direction stays "".
                            For Each styleNode As Xml.XmlNode In childNode.ChildNodes
                                If BaseClasses.Utils.StringUtils.InvariantUCase(styleNode.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("style")) Then
                                    Dim langType As Xml.XmlNode = styleNode.SelectSingleNode("./Type")
                                    Dim langCont As Xml.XmlNode = styleNode.SelectSingleNode("./Content")
                                    If Not IsNothing(langType) AndAlso Not IsNothing(langCont) Then
                                        If BaseClasses.Utils.StringUtils.InvariantUCase(langType.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("leftToRight")) Then
                                            leftToRight = langCont.InnerText
                                        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(langType.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("rightToLeft")) Then
                                            rightToLeft = langCont.InnerText
                                        End If
                                    End If
                                End If
                            Next

                            Dim newStyle As New Style(leftToRight, rightToLeft)
                            resList.Add(newStyle)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End If

        Return resList
    End Function

    ''' <summary>
    ''' Returns the first substitution whose name matches varName, ignoring case, or Nothing when
    ''' none matches. It needs Substitutions set by a completed parse.
    ''' </summary>
    Friend Function GetCodeSubstitution(ByVal varName As String) As CodeSubstitution
        Dim tmpSub As CodeSubstitution

        For Each tmpSub In Substitutions
            If BaseClasses.Utils.StringUtils.InvariantLCase(tmpSub.NameParam) = BaseClasses.Utils.StringUtils.InvariantLCase(varName) Then
                Return tmpSub
            End If
        Next
        Return Nothing
    End Function


#End Region

End Class
End Namespace
