' Loads the application's XML Visual Studio project file (.vbproj or .csproj, chosen by the
' application's code language) and lets callers query, add and remove assembly references and
' included files, read or rewrite the product and schema version pair, and write the result back.
' The constructor caches three nodes: the language element, its Build/References element and its
' Files/Include element. The other methods work through these nodes or through the whole document.
' Each change sets DataChanged, and Save writes the file only while that flag is set, then clears
' it. Raw ampersands and apostrophes are escaped before parsing and restored after writing.
Option Strict On
Option Explicit On 

Imports GalvaVik.CodeGen
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Utils
Imports System
Imports System.IO
Imports System.Collections
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.XPath
Imports System.Management

Namespace Designer
    ''' <summary>
    ''' Each instance parses its own copy of the project file in New, so edits exist only in that
    ''' instance's XmlDocument until Save writes the whole document back over the file.
    ''' </summary>
    Friend Class VSProjectFile

      ''' <summary>
      ''' The action and subtype values carry their own double quotes, so AddFileReference appends
      ''' them directly after these prefixes to form attributes such as BuildAction = "Compile".
      ''' </summary>
      Friend Const PROJ_ACTION As String = "BuildAction = "
      Friend Const PROJ_ACTION_CONTENT As String = """Content"""
      Friend Const PROJ_ACTION_COMPILE As String = """Compile"""
      Friend Const PROJ_ACTION_EMBED_RES As String = """EmbeddedResource"""
      Friend Const PROJ_ACTION_NONE As String = """None"""
      Friend Const PROJ_SUBTYPE As String = "SubType = "
      Friend Const PROJ_SUBTYPE_CODE_BEHIND As String = """ASPXCodeBehind"""
      Friend Const PROJ_SUBTYPE_CODE As String = """Code"""
      Friend Const PROJ_REL_PATH As String = "RelPath"
      Friend Const PROJ_REL_PATH_EQUALS As String = "RelPath = "
      Friend Const PROJ_DEPENDENT_UPON_EQUALS As String = "DependentUpon = "
      ''' <summary>
      ''' ProductVersion and SchemaVersion on the language element identify the format.
      ''' InitProjectFileFormat matches the product version only by its major.minor prefix plus an
      ''' exact schema version, while SetProjectFileFormat writes the full product version.
      ''' </summary>
      Friend Const PRODUCT_VERSION_NAME As String = "ProductVersion"
      Friend Const SCHEMA_VERSION_NAME As String = "SchemaVersion"
      Friend Const VS2002_PRODUCT_VERSION As String = "7.0.9466"
      Friend Const VS2002_PRODUCT_VERSION_MAJ_MIN As String = "7.0" ' just using the major and minor numbers
      Friend Const VS2002_SCHEMA_VERSION As String = "1.0"
      Friend Const VS2003_PRODUCT_VERSION As String = "7.10.3077"
      Friend Const VS2003_PRODUCT_VERSION_MAJ_MIN As String = "7.10" ' just using the major and minor numbers
      Friend Const VS2003_SCHEMA_VERSION As String = "2.0"

      ''' <summary>
      ''' The application's root folder, used to turn RelPath values into full paths and full paths
      ''' back into RelPath values.
      ''' </summary>
      Private _AppPath As String = SharedUtils.GetApplicationPath("", "", "")

      Private _CodeLangNode As XmlNode
      Private _BuildReferencesNode As XmlNode
      Private _FilesIncludeNode As XmlNode
      Private _ProductVersionNode As XmlNode
      Private _XMLDef As XmlDocument
      Private _ProjectFileName As String
      Private _DataChanged As Boolean
      Private _ProjectFileFormat As String
      ''' <summary>
      ''' Field initializers run before the constructor body, so the language is already known when
      ''' New chooses the project file extension and the element names.
      ''' </summary>
      Private _CodeLang As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()

      'Constructor
      Friend Sub New()
        Dim xmlString, lang As String
        ' Only VB and CSharp are handled. The language decides the file name, <application
        ' name>.vbproj or .csproj in the application folder, and the element name used in each
        ' XPath below.
        If _CodeLang = CodeLanguage.VB Then
          ProjectFileName = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".vbproj", "")
          lang = "VisualBasic"
        ElseIf _CodeLang = CodeLanguage.CSharp Then
          ProjectFileName = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".csproj", "")
          lang = "CSHARP"
        End If

        XMLDef = New XmlDocument
        xmlString = CacheUtils.GetFile(ProjectFileName) ' throws an exception if the file isn't available
        ' Escapes every & and ' in the raw file so LoadXml accepts it; Save reverses this after
        ' writing. If the text already holds "&amp;" or "&apos;" anywhere, nothing is escaped at
        ' all.
        xmlString = XmlEncodeValue(xmlString)
        XMLDef.LoadXml(xmlString)
        ' With lang = "VisualBasic" these resolve to /VisualStudioProject/VisualBasic,
        ' .../Build/References and .../Files/Include. SelectSingleNode yields Nothing for an
        ' absent element, which AddBuildReference and AddFileReference turn into an exception.
        _CodeLangNode = XMLDef.SelectSingleNode("/VisualStudioProject/" & lang)
        _BuildReferencesNode = XMLDef.SelectSingleNode("/VisualStudioProject/" & lang & "/Build/References")
        _FilesIncludeNode = XMLDef.SelectSingleNode("/VisualStudioProject/" & lang & "/Files/Include")
        ' This must run after loading because it reads the version attributes of the language
        ' node. It throws on an unknown version pair, so New fails for such a file.
        InitProjectFileFormat()
        ' Loading is not a change, so a file that has only been opened is not rewritten by Save.
        DataChanged = False
      End Sub

#Region "Accessor Methods"

      Friend Property XMLDef() As XmlDocument
        Get
          Return _XMLDef
        End Get
        Set(ByVal Value As XmlDocument)
          _XMLDef = Value
        End Set
      End Property

      Friend Property ProjectFileName() As String
        Get
          Return _ProjectFileName
        End Get
        Set(ByVal Value As String)
          _ProjectFileName = Value
        End Set
      End Property

      Friend Property DataChanged() As Boolean
        Get
          Return _DataChanged
        End Get
        Set(ByVal Value As Boolean)
          _DataChanged = Value
        End Set
      End Property

      ''' <summary>
      ''' Setting this rewrites the version attributes through SetProjectFileFormat instead of
      ''' storing the string. Only "VS2002" and "VS2003" are accepted.
      ''' </summary>
      Friend Property ProjectFileFormat() As String
        Get
          Return _ProjectFileFormat
        End Get
        Set(ByVal Value As String)
          SetProjectFileFormat(Value)
        End Set
      End Property

      Friend ReadOnly Property CodeLang() As CodeLanguage
        Get
          Return _CodeLang
        End Get
      End Property

#End Region

#Region "Build Reference Functions"

      ''' <summary>
      ''' The query starts with //, so it is evaluated from the document root, not inside
      ''' References: any element in the file whose Name attribute matches counts.
      ''' </summary>
      Friend Function BuildReferenceExists(ByVal refName As String) As Boolean
        Dim node As XmlNode
        node = _BuildReferencesNode.SelectSingleNode("//*[@Name='" & XmlEncodeValue(refName) & "']")
        If node Is Nothing Then
          Return False
        Else
          Return True
        End If
      End Function

      ''' <summary>
      ''' Returns the matching element's markup, e.g. &lt;Reference Name="System.Data" ... /&gt;, or
      ''' Nothing when no element has that Name. It uses the same document-wide search as
      ''' BuildReferenceExists.
      ''' </summary>
      Friend Function GetBuildReference(ByVal refName As String) As String
        Dim node As XmlNode
        node = _BuildReferencesNode.SelectSingleNode("//*[@Name='" & XmlEncodeValue(refName) & "']")
        If Not IsNothing(node) Then
          Return node.OuterXml
        Else
          Return Nothing
        End If
      End Function

      ''' <summary>
      ''' Builds the element as text, parses it in a scratch document and imports it, because a node
      ''' from one XmlDocument cannot be appended to another. Attribute values are inserted as
      ''' given, so a value holding a double quote or &lt; makes LoadXml throw.
      ''' </summary>
      Friend Function AddBuildReference(ByVal refName As String, ByVal assemblyName As String, ByVal hintPath As String, ByVal isPrivate As Boolean) As Boolean
        Dim ret As Boolean
        Dim newRefNodeXml As String = ""
        Dim newRefNode As XmlNode
        newRefNodeXml = "<" & "Reference Name = " & """" & refName & """"
        If Not IsNothing(assemblyName) AndAlso assemblyName <> "" Then
          newRefNodeXml = newRefNodeXml & " " & "AssemblyName = " & """" & assemblyName & """"
        End If
        If Not IsNothing(hintPath) AndAlso hintPath <> "" Then
          newRefNodeXml = newRefNodeXml & " " & "HintPath = " & """" & hintPath & """"
        End If
        ' isPrivate is a value type, so this test always passes and Private is always written as
        ' "True" or "False".
        If Not IsNothing(isPrivate) Then
          newRefNodeXml = newRefNodeXml & " " & "Private = " & """" & isPrivate.ToString() & """"
        End If

        newRefNodeXml = newRefNodeXml & " /" & ">"
        Dim newDocument As XmlDocument = New XmlDocument
        newDocument.LoadXml(newRefNodeXml)
        newRefNode = newDocument.FirstChild

        If Not _BuildReferencesNode Is Nothing Then
          Dim importedRefNode As XmlNode
          ' A shallow import still copies an element's attributes, and the new element has no
          ' children to lose.
          importedRefNode = XMLDef.ImportNode(newRefNode, False)
          _BuildReferencesNode.AppendChild(importedRefNode)
          DataChanged = True
          ret = True
        Else
          ' Reached after parsing but before any change, so the document is left as it was.
          Throw New Exception("No <References> element found in the project file.")
        End If

        Return ret

      End Function

      ''' <summary>
      ''' Removes only the first element, searched document-wide, whose Name matches. An absent name
      ''' changes nothing and leaves DataChanged as it was.
      ''' </summary>
      Friend Function RemoveBuildReference(ByVal refName As String) As String
        Dim node As XmlNode
        node = _BuildReferencesNode.SelectSingleNode("//*[@Name='" & XmlEncodeValue(refName) & "']")
        Dim returnval As String
        If Not IsNothing(node) Then
          Dim parentNode As XmlNode = node.ParentNode
          parentNode.RemoveChild(node)
          DataChanged = True
        End If
        Return returnval
      End Function

#End Region

#Region "File Inclusion Fucntions"

      ''' <summary>
      ''' Derives the project entry for a file under the application folder: its RelPath, a
      ''' BuildAction and, for some file types, a SubType and a DependentUpon sibling file.
      ''' </summary>
      Friend Sub AddFileReference(ByVal fullFileName As String)
        Dim subType As String = ""
        Dim buildAction As String
        Dim dependentOn As String
        Dim relPath As String
        Dim appPath As String
        Dim dirName, baseFileName, allExt, baseFileExt, fileName As String
        Dim fileInfo As FileInfo
        fileInfo = New FileInfo(fullFileName)
        appPath = SharedUtils.GetApplicationPath("", "", "")
        ' Assumes fullFileName starts with the application path plus one separator. With appPath
        ' C:\Site, the path C:\Site\Pages\Home.aspx gives Pages\Home.aspx.
        relPath = fullFileName.Substring(appPath.Length + 1)
        baseFileName = fileInfo.Name
        dirName = fileInfo.DirectoryName
        dependentOn = ""
        allExt = GetFileExtension(relPath)
        allExt = StringUtils.InvariantLCase(allExt)
        baseFileExt = fileInfo.Extension
        ' Every branch sets buildAction, so the element below always gets a BuildAction. If two
        ' policy extensions were equal, the first matching case would win.
        Select Case allExt
          Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, CodeLang)), StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, CodeLang))
            buildAction = PROJ_ACTION_CONTENT
          Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageSafeClass, CodeLang))
            subType = PROJ_SUBTYPE_CODE_BEHIND
            buildAction = PROJ_ACTION_COMPILE
            ' Check if there is a generated version of the template file first and if so associate the file with that.
            Dim generatedFilename As String = "Base" + GetFileNameWithoutExtension(baseFileName) + "." + NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentGeneratedClass, CodeLang)
            ' For Home.<ext>, the code looks in the same folder for BaseHome.<generated-class
            ' extension>, then for Home.<page extension>. If neither exists, no DependentUpon is
            ' written.
            If File.Exists(Path.Combine(dirName, generatedFilename)) Then
              dependentOn = generatedFilename
            Else ' else just associate it with the page file instead.
              generatedFilename = GetFileNameWithoutExtension(baseFileName) + "." + NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, CodeLang)
              If File.Exists(Path.Combine(dirName, generatedFilename)) Then
                dependentOn = generatedFilename
              End If
            End If
          Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentSafeClass, CodeLang))
            subType = PROJ_SUBTYPE_CODE_BEHIND
            buildAction = PROJ_ACTION_COMPILE
            ' Check if there is a generated version of the template file first and if so associate the file with that.
            Dim generatedFilename As String = "Base" + GetFileNameWithoutExtension(baseFileName) + "." + NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentGeneratedClass, CodeLang)
            If File.Exists(Path.Combine(dirName, generatedFilename)) Then
              dependentOn = generatedFilename
            Else  ' else just associate it with the component/pag file instead.
              generatedFilename = GetFileNameWithoutExtension(baseFileName) + "." + NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, CodeLang)
              If File.Exists(Path.Combine(dirName, generatedFilename)) Then
                dependentOn = generatedFilename
              End If
            End If
          Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ControlsClass, CodeLang))
            subType = PROJ_SUBTYPE_CODE
            buildAction = PROJ_ACTION_COMPILE
          Case StringUtils.InvariantLCase(CommonUtils.GetCodeFileExtension(CodeLang))
            subType = PROJ_SUBTYPE_CODE
            buildAction = PROJ_ACTION_COMPILE
            ' For a code file named like BaseHome.<ext>, the prefix is dropped (compared
            ' case-insensitively) to get Home. The file is then attached to Home.aspx, or failing
            ' that Home.ascx, in the same folder.
            If StringUtils.InvariantUCase(baseFileName).StartsWith(StringUtils.InvariantUCase("base")) Then
              Dim baseFileNameWithoutPrefix As String = GetFileNameWithoutExtension(baseFileName).Substring("base".Length)
              If File.Exists(Path.Combine(dirName, baseFileNameWithoutPrefix & ".aspx")) Then
                dependentOn = baseFileNameWithoutPrefix & ".aspx"
              ElseIf File.Exists(Path.Combine(dirName, baseFileNameWithoutPrefix & ".ascx")) Then
                dependentOn = baseFileNameWithoutPrefix & ".ascx"
              End If
            End If
          Case "aspx.resx", "ascx.resx", "asax.resx"
            ' Every "resx" in the relative path is replaced, then only the part after the last
            ' backslash is kept. Pages\Home.aspx.resx therefore depends on Home.aspx followed by
            ' the code file extension.
            Dim codeFileName As String = relPath.Replace("resx", CommonUtils.GetCodeFileExtension(CodeLang))
            dependentOn = codeFileName.Substring(codeFileName.LastIndexOf("\") + 1)
            buildAction = PROJ_ACTION_EMBED_RES
          Case "zip", "cer", "pdf"
            buildAction = PROJ_ACTION_NONE
          Case "xml"
            buildAction = PROJ_ACTION_NONE
          Case Else
            ' A .resx file not covered above becomes an embedded resource, unless its lower-cased
            ' name starts with the base-classes name, in which case it is content. The prefix is
            ' compared as returned, not lower-cased.
            If StringUtils.InvariantUCase(baseFileExt) = StringUtils.InvariantUCase(".resx") Then
              If StringUtils.InvariantLCase(baseFileName).StartsWith(CommonUtils.GetbaseClassesName("")) Then
                buildAction = PROJ_ACTION_CONTENT
              Else
                buildAction = PROJ_ACTION_EMBED_RES
              End If
            Else
              ' A name without any dot makes allExt the whole relative path, which ends up here as
              ' content.
              buildAction = PROJ_ACTION_CONTENT
            End If
        End Select

        Dim newFileNodeXml As String = ""
        Dim newFileNode As XmlNode
        newFileNodeXml = "<" & "File "
        ' RelPath goes through the all-or-nothing XmlEncodeValue, while DependentUpon is inserted
        ' as is. A typical result is <File RelPath = "Pages\Home.aspx" BuildAction = "Content" />.
        newFileNodeXml = newFileNodeXml & PROJ_REL_PATH_EQUALS & """" & XmlEncodeValue(relPath) & """"
        If dependentOn <> "" Then
          newFileNodeXml = newFileNodeXml & " " & PROJ_DEPENDENT_UPON_EQUALS & """" & dependentOn & """"
        End If
        If subType <> "" Then
          newFileNodeXml = newFileNodeXml & " " & PROJ_SUBTYPE & subType
        End If
        newFileNodeXml = newFileNodeXml & " " & PROJ_ACTION & buildAction & " /" & ">"

        Dim newDocument As XmlDocument = New XmlDocument
        newDocument.LoadXml(newFileNodeXml)
        newFileNode = newDocument.FirstChild

        ' As with references, a missing Include element is detected only after parsing, so nothing
        ' has been changed when the exception is thrown.
        If Not _FilesIncludeNode Is Nothing Then
          Dim importedFileNode As XmlNode
          importedFileNode = XMLDef.ImportNode(newFileNode, False)
          _FilesIncludeNode.AppendChild(importedFileNode)
          DataChanged = True
        Else
          Throw New Exception("No <Include> element found in the project file.")
        End If
      End Sub

      ''' <summary>
      ''' Returns the text after the first dot. With no dot, IndexOf returns -1, so the whole string
      ''' comes back.
      ''' </summary>
      Private Function GetFileExtension(ByVal fileName As String) As String
        Return fileName.Substring(fileName.IndexOf(".") + 1)
      End Function

      ''' <summary>
      ''' Returns the text before the first dot, so Home.aspx.vb gives Home. With no dot, Substring
      ''' gets length -1 and throws ArgumentOutOfRangeException.
      ''' </summary>
      Private Function GetFileNameWithoutExtension(ByVal fileName As String) As String
        Return fileName.Substring(0, fileName.IndexOf("."))
      End Function

      ''' <summary>
      ''' Picks a quoting that XPath 1.0 can express. It uses single quotes when there is no
      ''' apostrophe, double quotes when there is no double quote, and otherwise splits at
      ''' apostrophes: a'b"c becomes concat('a',"'",'b"c').
      ''' </summary>
      Private Function XPathLiteral(ByVal value As String) As String
        If value.IndexOf("'") < 0 Then Return "'" & value & "'"
        If value.IndexOf("""") < 0 Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
      End Function

      Friend Function FileReferenceExists(ByVal fileName As String) As Boolean
        Dim node As XmlNode
        ' Removes every occurrence of the application path plus backslash, then searches the whole
        ' document (the // root) for that RelPath. A path outside the application folder is
        ' searched as given.
        Dim relPath As String = fileName.Replace(_AppPath & "\", "")
        node = _FilesIncludeNode.SelectSingleNode("//*[@RelPath=" & XPathLiteral(relPath) & "]")
        If node Is Nothing Then
          Return False
        Else
          Return True
        End If
      End Function

      ''' <summary>
      ''' Removes only the first match. DataChanged is set even when no entry matched, so a
      ''' following Save rewrites the file anyway.
      ''' </summary>
      Friend Sub RemoveFileReference(ByVal fullFileName As String, ByVal removeDependentFiles As Boolean)
        If XMLDef Is Nothing Then
          Throw New Exception("VSProjectFile: object not initialized (no XMLDefinition)")
        End If
        If ProjectFileName Is Nothing OrElse ProjectFileName = "" Then
          Throw New Exception("VSProjectFile: object not initialized (no ProjectFilename)")
        End If

        Dim node As XmlNode
        ' Strips the application path wherever it occurs, then one leading backslash, to match the
        ' form AddFileReference stores.
        Dim relPath As String = fullFileName.Replace(SharedUtils.GetApplicationPath("", "", ""), "")
        If relPath.StartsWith("\") Then
          relPath = relPath.Substring(1)
        End If
        node = XMLDef.SelectSingleNode("//*[@RelPath=" & XPathLiteral(relPath) & "]")
        If Not node Is Nothing Then
          Dim parentNode As XmlNode = node.ParentNode
          parentNode.RemoveChild(node)
        End If
        DataChanged = True
      End Sub

      Private Sub RemoveDependentNodes(ByVal fileName As String)
        Dim node As XmlNode
        Dim embNodes As XmlNodeList
        embNodes = XMLDef.SelectNodes("//*[@DependentUpon='" & fileName & "']")
        For Each node In embNodes
          RemoveDependentNodes("???")
          Dim parentNode As XmlNode = node.ParentNode
          parentNode.RemoveChild(node)
          DataChanged = True
        Next
      End Sub

      ''' <summary>
      ''' Every child of the Include element must be an element with a RelPath attribute. A child
      ''' without one, or a comment node, throws NullReferenceException here.
      ''' </summary>
      Friend Function GetAllFileReferences() As ArrayList
        Dim node As XmlNode
        Dim returnArray As New ArrayList
        Dim refPath As String
        For Each node In _FilesIncludeNode.ChildNodes
          refPath = node.Attributes(PROJ_REL_PATH).InnerText
          returnArray.Add(refPath)
        Next
        Return returnArray
      End Function

      Friend Sub RemoveInvalidFileReferences()
        ' The loop runs over this separate list, so removing XML nodes does not alter the
        ' collection being enumerated.
        Dim files As ArrayList = GetAllFileReferences()
        Dim fileRef As String
        Dim fullpathFileName As String
        For Each fileRef In files
          ' Entries under Web References are kept even if they are missing on disk.
          If Not fileRef.StartsWith("Web References") Then
            ' Building the full path here and stripping it again in RemoveFileReference yields the
            ' same RelPath, e.g. Pages\Old.aspx.
            fullpathFileName = Path.Combine(_AppPath, fileRef)
            If Not File.Exists(fullpathFileName) Then
              RemoveFileReference(fullpathFileName, False)
            End If
          End If
        Next

      End Sub

      Private Sub InitProjectFileFormat()
        ' ProductVersion "7.10.3077" with SchemaVersion "2.0" gives VS2003. "7.10" does not start
        ' with "7.0", so the first test cannot claim it. A missing attribute throws
        ' NullReferenceException.
        If _CodeLangNode.Attributes(PRODUCT_VERSION_NAME).Value.StartsWith(VS2002_PRODUCT_VERSION_MAJ_MIN) AndAlso _CodeLangNode.Attributes(SCHEMA_VERSION_NAME).Value = VS2002_SCHEMA_VERSION Then
          _ProjectFileFormat = "VS2002"
        ElseIf _CodeLangNode.Attributes(PRODUCT_VERSION_NAME).Value.StartsWith(VS2003_PRODUCT_VERSION_MAJ_MIN) AndAlso _CodeLangNode.Attributes(SCHEMA_VERSION_NAME).Value = VS2003_SCHEMA_VERSION Then
          _ProjectFileFormat = "VS2003"
        Else
          Throw New Exception("VSProjectFile.InitProjectFileFormat: Invalid parameter combination:" & _
                              "ProductVersion=" & _CodeLangNode.Attributes(PRODUCT_VERSION_NAME).Value & _
                              " and SchemaVersion=" & _CodeLangNode.Attributes(SCHEMA_VERSION_NAME).Value)
        End If
      End Sub

      Private Sub SetProjectFileFormat(ByVal newFormat As String)
        ' Nothing is written when the requested format equals the current one. Otherwise both
        ' attributes are overwritten with the full constants and the document is marked changed.
        If ProjectFileFormat <> newFormat Then
          Select Case newFormat
            Case "VS2002"
              _CodeLangNode.Attributes(PRODUCT_VERSION_NAME).Value = VS2002_PRODUCT_VERSION
              _CodeLangNode.Attributes(SCHEMA_VERSION_NAME).Value = VS2002_SCHEMA_VERSION
            Case "VS2003"
              _CodeLangNode.Attributes(PRODUCT_VERSION_NAME).Value = VS2003_PRODUCT_VERSION
              _CodeLangNode.Attributes(SCHEMA_VERSION_NAME).Value = VS2003_SCHEMA_VERSION
            Case Else
              Throw New Exception("VSProjectFile.SetProjectFileFormat: Invalid format:" & newFormat)
          End Select
          DataChanged = True
        End If
      End Sub

#End Region

      ''' <summary>
      ''' Returns False when nothing changed or the read-only check refuses the write, and True
      ''' after writing. force and prompt are passed on to PageUtils.IsWriteAllowed.
      ''' </summary>
      Friend Function [Save](Optional ByVal force As Boolean = True, Optional ByVal prompt As Boolean = False) As Boolean
        If DataChanged Then

          If (File.GetAttributes(ProjectFileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            If Not PageUtils.IsWriteAllowed(ProjectFileName, force, prompt, "saved", False) Then
              Return False
            Else
              Dim msg As String = "GalvaVik Designer has unset the read-only flag of project file " & ProjectFileName & " ."
              StatusMessage.Show(StatusMessage.MessageLevel.Warning, msg, StatusMessage.MessagePriority.Normal, False)
            End If
          End If

          ' Save the XML definition to the site file.
          SharedUtils.WriteXmlFile(ProjectFileName, XMLDef)

          ' The file is written twice: first by the XML writer, then re-read and rewritten as UTF8
          ' text with &apos; and &amp; turned back into raw characters.
          Dim fileContent As String = SharedUtils.GetFileContent(ProjectFileName)
          SharedUtils.WriteTextFile(ProjectFileName, _
                                    XmlDecodeValue(fileContent), _
                                    False, _
                                    True, _
                                    "UTF8")

          DataChanged = False
          Return True
        End If
        Return False
      End Function

      ''' <summary>
      ''' Works on the whole file text, so every &amp;amp; becomes &amp;, including any that the XML
      ''' writer produced itself.
      ''' </summary>
      Private Function XmlDecodeValue(ByVal originalVal As String) As String
        Dim decodedVal As New StringBuilder(originalVal)
        decodedVal.Replace("&apos;", "'")
        ' Must run after the &apos; replacement. "&amp;apos;" becomes "&apos;", not "'", so only
        ' one level is decoded.
        decodedVal.Replace("&amp;", "&")
        Return decodedVal.ToString
      End Function
      Friend Function XmlEncodeValue(ByVal originalVal As String) As String
        Dim encodedVal As StringBuilder
        ' This is all-or-nothing. "A & B's" becomes "A &amp; B&apos;s", but a string that already
        ' holds one entity is returned unchanged.
        If originalVal.IndexOf("&apos;") >= 0 OrElse originalVal.IndexOf("&amp;") >= 0 Then ' Don't super encode the encoded char
          Return originalVal
        Else
          encodedVal = New StringBuilder(originalVal)
          encodedVal.Replace("&", "&amp;")
          encodedVal.Replace("'", "&apos;")
          Return encodedVal.ToString
        End If
      End Function

    End Class
End Namespace
