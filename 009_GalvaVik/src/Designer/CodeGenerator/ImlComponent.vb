' Generates the files for a panel or user control from its component definition: the merged
' code-behind files, a controls interface file and the markup file. When the component is also
' used inside another page, it renders the Register directive and the tag that places it there.
' InitializeState runs first and decides whether the instance definition is itself the panel, or
' whether the panel definition is loaded from a binding file beside the layout its attributes
' name. CreatePanelFiles then calls CreateCodeBehind, which runs the generators in a fixed order,
' checks StopBuild between steps and finally drops cached entries for the files it touched.
' ShouldRegenerate is computed once per instance and gates every generator. The merge routines
' keep hand-edited code by rewriting only the "Section 2" regions and by inserting or commenting
' out generated members in "Section 1".
Imports System.Management
Imports System.Text
Imports GalvaVik.CodeGenerator
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.BuildMenuHandler
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Web

Namespace Designer.CodeGenerator

    ''' <summary>
    ''' Most of the path and name helpers below read PanelDefinition, so InitializeState must have
    ''' set it before they are called; the other paths fall back on the layout path taken from the
    ''' attributes.
    ''' </summary>
    Friend Class ImlComponent
        Inherits ImlBaseComponent

#Region " Constants "

        ''' <summary>
        ''' The merge routines treat a region whose name starts with this text as generated code:
        ''' new methods or classes are inserted at the end of the first such region, and members
        ''' that are no longer generated are commented out there.
        ''' </summary>
        Friend Const SECTION1_PREFIX As String = "Section 1"
        ''' <summary>
        ''' A region whose name starts with this text is replaced as a whole by the region with the
        ''' same name and occurrence number from the newly generated code, so it always tracks the
        ''' generator.
        ''' </summary>
        Friend Const SECTION2_PREFIX As String = "Section 2"

#End Region

#Region " Fields "

        ''' <summary>
        ''' Cutoff for the current build, stored by CreatePanelFiles and
        ''' NumberOfPanelFilesToGenerate before ShouldRegenerate reads it; at Date.MinValue it can
        ''' never be later than a file's write time, so the time test alone never forces
        ''' regeneration.
        ''' </summary>
        Protected _RegenerateFilesOlderThan As Date = Date.MinValue

        ''' <summary>
        ''' Cached result of ShouldRegenerate, meaningful only once _ShouldCheckForGenerate has been
        ''' cleared.
        ''' </summary>
        Private _ShouldGenerate As Boolean = False
        ''' <summary>
        ''' True until ShouldRegenerate finishes its file checks once; after that the cached answer
        ''' is returned even if the cutoff date is changed by a later call.
        ''' </summary>
        Private _ShouldCheckForGenerate As Boolean = True
        Protected _PanelDefinition As Cdf.ComponentDefinition
        Protected _PanelLayout As System.Xml.XmlElement
        ''' <summary>
        ''' Filled on first use by GetTableLoader and reused afterwards.
        ''' </summary>
        Private _TableLoader As TableDefinitionLoader = Nothing

        ''' <summary>
        ''' Shared by all instances, so a control name keeps the repeater name it got first for as
        ''' long as this class is loaded; the 10 is only the starting capacity.
        ''' </summary>
        Private Shared UsedRepeaterNames As New Hashtable(10)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Set by InitializeState: either the instance definition itself (no attributes) or the
        ''' definition parsed from the binding file that matches the layout; it stays unset when the
        ''' layout is a .ascx file.
        ''' </summary>
        Protected Overridable Property PanelDefinition() As Cdf.ComponentDefinition
            Get
                Return _PanelDefinition
            End Get
            Set(ByVal value As Cdf.ComponentDefinition)
                _PanelDefinition = value
            End Set
        End Property

        Protected Overridable Property PanelLayout() As System.Xml.XmlElement
            Get
                Return _PanelLayout
            End Get
            Set(ByVal value As System.Xml.XmlElement)
                _PanelLayout = value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Having attributes is what marks a panel as used by a compositor in another page;
        ''' GetPanelLayoutPathFromCompositor relies on this to decide whether a Layout attribute can
        ''' be read at all.
        ''' </summary>
        Protected Overridable Function IsBeingUsed() As Boolean
            If IsNothing(Me.cdfAttributes) Then
                Return False ' panel not used 
            Else
                Return True ' panel is used by compositor
            End If
        End Function

        ''' <summary>
        ''' Loads the "primary" loader from CacheUtils on the first call and returns the same object
        ''' on every later call of this instance.
        ''' </summary>
        Friend Overrides Function GetTableLoader() As TableDefinitionLoader
            If IsNothing(_TableLoader) Then
                _TableLoader = CacheUtils.GetTableDefinitionLoader("primary")
            End If
            Return _TableLoader
        End Function

        ''' <summary>
        ''' Key is the upper-cased name, so names that differ only in case share one entry; "orders"
        ''' first gives "ordersRepeater", and a later "Orders" gets that same "ordersRepeater" back
        ''' rather than "OrdersRepeater".
        ''' </summary>
        Friend Shared Function GetRepeaterName(ByVal controlName As String) As String
            Dim repeaterNameKey As String = BaseClasses.Utils.StringUtils.InvariantUCase(controlName)
            If UsedRepeaterNames.Contains(repeaterNameKey) Then
                Return CType(UsedRepeaterNames.Item(repeaterNameKey), String)
            End If
            ' The Contains check above guarantees the key is new here, so Hashtable.Add cannot
            ' fail on a duplicate key.
            Dim repeaterName As String = controlName & "Repeater"
            UsedRepeaterNames.Add(repeaterNameKey, repeaterName)

            Return repeaterName
        End Function

        ''' <summary>
        ''' Read from the application settings on each access; the file extensions and the Language
        ''' attribute of the control directive follow it.
        ''' </summary>
        Friend Overloads Overridable ReadOnly Property AppCodeLanguage() As CodeLanguage
            Get
                Return ApplicationFunctions.GetApplicationCodeLanguage()
            End Get
        End Property

        ''' <summary>
        ''' The base initialization must run first because the branches below read cdfAttributes and
        ''' InstanceDefinition, which it sets up.
        ''' </summary>
        Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, _
            ByVal compDefinition As Cdf.ComponentDefinition)

            MyBase.InitializeState(GenTag, compDefinition)

            ' With no attributes the component is a panel being generated on its own: its
            ' definition becomes PanelDefinition, and the instance definition and tag are cleared
            ' so nothing treats it as an embedded use.
            If IsNothing(Me.cdfAttributes) Then
                Me.PanelDefinition = Me.InstanceDefinition
                Me.InstanceDefinition = Nothing
                Me.CurrentTag = Nothing
            Else
                ' Used only to name the page in messages; "C:\App\Orders.xml" becomes
                ' "C:\App\Orders.html".
                Dim page As String = Me.InstanceDefinition.GetCdfPath.Replace(".xml", ".html")
                Dim panelDefinitionFilePath As String
                Dim panelLayoutFilePath As String

                ' Any exception from either path lookup is replaced by an ArgumentException
                ' carrying a skip warning, so callers see one kind of error for a component that
                ' cannot be resolved.
                Try
                    panelLayoutFilePath = Me.GetPanelLayoutPathFromCompositor()
                    panelDefinitionFilePath = Me.GetPanelDefinitionPathFromCompositor()
                Catch e As Exception
                    Dim msg As String = "Warning:  skipping " & Me.ImlTagPrefix & _
                        ":" & Me.ImlTagType & " NAME = " & Me.ComponentName & _
                        " in file " & page & _
                        ". Insufficient information to generate panel or control."
                    Throw New ArgumentException(msg)
                End Try

                ' The .ascx test is on the upper-cased path and matches anywhere in it; for such
                ' layouts no binding file is loaded and PanelDefinition is left as it was, so the
                ' name helpers take the name from the layout file instead.
                If (BaseClasses.Utils.StringUtils.InvariantUCase(panelLayoutFilePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx")) < 0) Then
                    ' The binding file is the layout path with .html or .htm swapped for .xml, and
                    ' it must exist before it is parsed.
                    If Not (System.IO.File.Exists(panelDefinitionFilePath)) Then
                        Dim msg As String = "Warning:  skipping " & Me.ImlTagPrefix & _
                            ":" & Me.ImlTagType & " NAME = " & Me.ComponentName & _
                            " in file " & page & _
                            ". Could not find the component binding file "
                        msg &= panelDefinitionFilePath
                        Throw New ArgumentException(msg)
                    End If

                    Try
                        ' A parse failure is reported as a compatibility problem naming both the
                        ' binding file and the page, again as an ArgumentException.
                        Me.PanelDefinition = ComponentDefinitionCache.GetComponentDefinition(panelDefinitionFilePath, False)
                    Catch e As Exception
                        Dim msg As String = "Error processing " & Me.ImlTagPrefix & ":" & Me.ImlTagType & " NAME = " & _
                        Me.ComponentName & ". " & _
                        "Could not parse component binding file " & panelDefinitionFilePath & _
                         "in file " & page & ". Please check version compatibility."
                        Throw New ArgumentException(msg)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the messages gathered by the generators: plain strings for errors and
        ''' two-element Object arrays holding a message level and text for information.
        ''' </summary>
        Friend Overridable Function CreatePanelFiles( _
            ByVal regenerateFilesOlderThan As Date, _
            ByVal codeBehindGenerator As XSLTGenerator, _
            ByVal messageDelegate As StatusMessageEventHandler, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) _
            As System.Collections.IList

            Dim messages As IList = New ArrayList()

            ' Must be stored before CreateCodeBehind, because every generator asks
            ' ShouldRegenerate, which compares file times with this date.
            _RegenerateFilesOlderThan = regenerateFilesOlderThan

            Dim panelDefinitionFilePath As String = Me.PanelDefinition.GetCdfPath
            ' The definition file is recorded as built, with its path used as both key and value.
            DeploymentTools.MyFilesBuilt.Add(panelDefinitionFilePath, panelDefinitionFilePath)

            Me.CreateCodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

            Return messages
        End Function

        ''' <summary>
        ''' Builds the final markup: the directives, followed by the content of the Layout tag whose
        ''' Type matches initialPageLayout, after every GEN tag in the parsed output has been
        ''' replaced by its matching Layout content or removed.
        ''' </summary>
        Friend Shared Function CreateLayoutFile(ByVal unparsedOutput As String, ByVal directives As String, ByVal initialPageLayout As String) As String
            Dim finalOutput As String = ""
            Dim getDirectives As String = directives

            ' With no layout name, Nothing, empty or only blanks, the result is the directives
            ' alone and the output is not parsed.
            If initialPageLayout Is Nothing OrElse initialPageLayout.Trim = "" Then
                Return getDirectives
            End If

            'STEP 1 parse the raw code
            Dim ASPXParser As New Parser.ASPXParser
            ASPXParser.IgnoreGenTagInTagAttribute = True
            ASPXParser.Parse(unparsedOutput)

            'STEP 2 update the parse tree
            Dim GenandAspTagsArrayList As ArrayList = ASPXParser.GenAndAspInAllDomLevel
            Dim LayoutLTagsArrayList As ArrayList = ASPXParser.GetTagByName("Layout")

            'STEP 2 begin the recursive cleanup
            For Each genTag As Parser.Tag In GenandAspTagsArrayList
                ' Only GEN-prefixed tags are rewritten; the matching tags are looked up again by
                ' name and identifier so the current nodes in the tree are used.
                If genTag.Prefix IsNot Nothing AndAlso genTag.Prefix.Equals("GEN", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim tmpGenTag As Parser.Tag = ASPXParser.GetTagByNameAndID(genTag.Name, genTag.Identifier)
                    Dim tmpLayoutTag As Parser.Tag = ASPXParser.GetTagByNameAndID("Layout", genTag.Identifier)
                    ' When a Layout tag shares the GEN tag's identifier, the Layout tag is
                    ' removed, its inner content is inserted above the GEN tag and the GEN tag is
                    ' then removed, so the layout content takes the GEN tag's place.
                    If Not tmpGenTag Is Nothing AndAlso Not tmpLayoutTag Is Nothing Then
                        'add the layout to the gen tag, then remove the gen tag
                        ASPXParser.Remove(tmpLayoutTag, True)
                        ASPXParser.InsertAbove(tmpGenTag.Identifier, tmpLayoutTag.GetFullChildTagsValue)
                        ASPXParser.Remove(tmpGenTag, True)
                    ElseIf Not tmpGenTag Is Nothing AndAlso tmpLayoutTag Is Nothing Then
                        ASPXParser.Remove(tmpGenTag, True)
                    End If
                End If
            Next

            'STEP 3 get the layout
            LayoutLTagsArrayList = ASPXParser.GetTagByName("Layout")
            If Not LayoutLTagsArrayList Is Nothing AndAlso LayoutLTagsArrayList.Count > 0 Then
                For Each layouttag As Parser.Tag In LayoutLTagsArrayList
                    ' Type is compared case-insensitively, so "html" matches "HTML".
                    If layouttag.GetAttribute("Type").Equals(initialPageLayout, StringComparison.InvariantCultureIgnoreCase) Then
                        ' Only the Layout tag's children are written, so the Layout element itself
                        ' does not reach the output.
                        Dim htmlWriter As New AspxTextWriter(New System.IO.StringWriter)
                        ' The layout's content, without the Layout element that marks it.
                        For Each child As Parser.Tag In layouttag.ChildTags.ToArrayList()
                            Parser.Tag.WriteTraverse(child, htmlWriter)
                        Next
                        ' The writer is flushed before its inner StringWriter is read, so all
                        ' written text is in the string.
                        htmlWriter.Flush()
                        Dim layoutcode As String
                        layoutcode = htmlWriter.InnerWriter.ToString
                        htmlWriter.Close()
                        getDirectives &= layoutcode
                        ' Only the first matching Layout tag is used; its text is appended
                        ' straight after the directives with no separator added.
                        Exit For
                    End If
                Next
            End If
            Return getDirectives
        End Function

        ''' <summary>
        ''' Create the code behind file if it required.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CreateCodeBehind(ByVal messages As IList, _
            ByVal codeBehindGenerator As XSLTGenerator, _
            ByVal messageDelegate As StatusMessageEventHandler, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            ' A cancelled build cleans up and stops before any file is touched; the same check
            ' follows each step below so a cancel takes effect between steps.
            If StopBuild Then
                ProcessCancelCleanup()
                Return
            End If
            ' The markup path is set first because the folder check below and the cache cleanup at
            ' the end both derive paths from it.
            codeBehindGenerator.UIFile = Me.GetCodeInFrontFilePath()
            Try
                Dim projectFile As String = ""
                If Not (Me.PanelDefinition Is Nothing) Then
                    projectFile = Me.PanelDefinition.GetCdfPath
                    ' When the definition file and the markup file are in different folders, for
                    ' example "C:\App\Panels\Sub\Orders.xml" against "C:\App\Panels\Orders.ascx",
                    ' an error naming both folders is added and nothing is generated for this
                    ' component.
                    If Not (projectFile Is Nothing) AndAlso Not (codeBehindGenerator.UIFile Is Nothing) AndAlso
                        Not System.IO.Path.GetDirectoryName(projectFile).Equals(System.IO.Path.GetDirectoryName(codeBehindGenerator.UIFile), StringComparison.InvariantCultureIgnoreCase) Then
                        Dim codeInFrontFileName As String = System.IO.Path.GetFileName(codeBehindGenerator.UIFile)
                        Dim parentRelativePath As String = _
                            FileUtils.GetRelativePathFromFullPath( _
                            SharedUtils.GetApplicationDirectory, projectFile)
                        Dim parentGenerateFolder As String = Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing)
                        Dim errorMsg As String = codeInFrontFileName & " references " & _
                            parentRelativePath & " which is located inside of the " & _
                            parentGenerateFolder & " folder. GalvaVik Designer cannot " & _
                            "accommodate a multi-level (nested) folder structure. Please move " & _
                            parentRelativePath & " inside the " & parentGenerateFolder & _
                            " folder and rebuild the page."
                        messages.Add(errorMsg)
                        ' Leaving here skips every generator and the cache cleanup below.
                        Return
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Order of the steps: safe code-behind, controls code-behind, controls interface, then
            ' markup.
            CreateOrUpdate20CodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

            If StopBuild Then
                ProcessCancelCleanup()
                Return
            End If

            Create20ControlsCodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

            If StopBuild Then
                ProcessCancelCleanup()
                Return
            End If

            Create20ControlsInterfaces(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

            If StopBuild Then
                ProcessCancelCleanup()
                Return
            End If

            Me.CreateCodeInFront(messages, messageDelegate, incrementDelegate)

            If StopBuild Then
                ProcessCancelCleanup()
                Return
            End If

            'Remove the components cache as and when the components are being generated
            'This will ensure that the updated component info is available for further usage
            Dim secondaryCodeBehind As String = CommonUtils.GetCodeBehindControlPath(codeBehindGenerator.UIFile)
            Dim codeInFrontFile As String

            ' The extension comes from AppInfoSettings and not from AppCodeLanguage; "Orders.ascx"
            ' gives "Orders.ascx.cs" for C# and "Orders.ascx.vb" for every other language.
            If AppInfoSettings.Current.GetCodeLanguageFromString = CodeLanguage.CSharp Then
                codeInFrontFile = codeBehindGenerator.UIFile + ".cs"
            Else
                codeInFrontFile = codeBehindGenerator.UIFile + ".vb"
            End If

            ' Cuts at the last "." in the full path, the extension dot.
            ' "C:\App\Panels\Orders.ascx" gives "C:\App\Panels\Orders.xml".
            Dim xmlFile As String = codeBehindGenerator.UIFile.Substring(0, codeBehindGenerator.UIFile.LastIndexOf(".")) + ".xml"
            ' Same cut as the line above, giving "C:\App\Panels\Orders.html" for the layout cache.
            Dim htmlFile As String = codeBehindGenerator.UIFile.Substring(0, codeBehindGenerator.UIFile.LastIndexOf(".")) + ".html"

            ' The component definition and the file cache entries for the definition, markup code
            ' file and controls code-behind are dropped, and the layout definition for the .html
            ' path is dropped too.
            CacheUtils.RemoveComponentDefinition(xmlFile)
            CacheUtils.RemoveFile(xmlFile)
            CacheUtils.RemoveFile(codeInFrontFile)
            CacheUtils.RemoveFile(secondaryCodeBehind)
            CacheUtils.RemoveLayoutDefinition(htmlFile)
        End Sub

        ''' <summary>
        ''' Generates the safe code-behind and merges it into the existing file; does nothing when
        ''' ShouldRegenerate is false.
        ''' </summary>
        Protected Overridable Sub CreateOrUpdate20CodeBehind( _
            ByVal messages As IList, _
            ByVal codeBehindGenerator As XSLTGenerator, _
            ByVal messageDelegate As StatusMessageEventHandler, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            Dim bShouldRegenerate As Boolean = Me.ShouldRegenerate
            If bShouldRegenerate Then
                Dim strPageCodeBehindFilePath As String = Me.GetSafeCodeBehindFilePath
                Try
                    Dim newFileContent As String = codeBehindGenerator.GenerateUserControlCodeBehind(Me.PanelDefinition, strPageCodeBehindFilePath)
                    ' bMerge is True, so an existing non-empty file is merged region by region
                    ' rather than overwritten.
                    Me.UpdatePageCodeBehindFile(strPageCodeBehindFilePath, newFileContent, True, incrementDelegate)
                Catch e As Exception
                    ' The error text starts with the outer message; the loop adds each inner
                    ' exception's message on its own line, so a two-level failure gives two lines.
                    Dim codeBehindError As String = "Failed to generate the page code behind file " & strPageCodeBehindFilePath & ". " & e.Message
                    While Not IsNothing(e.InnerException)
                        e = e.InnerException
                        codeBehindError &= vbNewLine & e.Message
                    End While
                    ' Errors are reported through the messages list and never rethrown, so the
                    ' later steps still run.
                    messages.Add(codeBehindError)
                End Try
            End If
        End Sub

        Protected Overridable Sub Create20ControlsInterfaces( _
          ByVal messages As IList, _
          ByVal codeBehindGenerator As XSLTGenerator, _
          ByVal messageDelegate As StatusMessageEventHandler, _
          ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            ' Cancel is honoured here without calling ProcessCancelCleanup, unlike the other
            ' steps.
            If StopBuild Then
                Exit Sub
            End If

            Dim strControlsPageInterfaceFile As String = Me.GetControlsInterfaceFile()
            Dim bShouldRegenerate As Boolean = ShouldRegenerate()

            If bShouldRegenerate Then
                Dim bFileExists As Boolean
                Try
                    ' The content is generated before the existing file is read, so an unchanged
                    ' file can be recognised by an ordinal comparison.
                    Dim content As String = codeBehindGenerator.GenerateUserControlInterface(Me.PanelDefinition, strControlsPageInterfaceFile)
                    bFileExists = System.IO.File.Exists(strControlsPageInterfaceFile)
                    If bFileExists Then
                        Dim OldContent As String = CommonUtils.ReadTextFile(strControlsPageInterfaceFile)
                        ' Identical content is not written; an information message is added and
                        ' control jumps past the write, so the file is still added to the project.
                        If String.CompareOrdinal(OldContent, content) = 0 Then
                            Dim informationMsg() As Object = {StatusMessage.MessageLevel.Information, _
                                "Processed files in " & System.IO.Directory.GetParent(strControlsPageInterfaceFile).FullName}
                            messages.Add(informationMsg)
                            GoTo SkipLogic
                        Else
                            Dim file As String = strControlsPageInterfaceFile
                            ' A changed file that may not be written is recorded as read-only and
                            ' the step ends without adding it to the project.
                            If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(file, False) Then
                                DeploymentTools.ReadOnlyFiles.Add(file)
                                Exit Sub
                            End If
                        End If
                    End If

                    ' Only write this file if it needs to change.
                    SharedUtils.WriteTextFile(strControlsPageInterfaceFile, content)
                    ' The code-file counter moves only after an actual write.
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
SkipLogic:
                    DeploymentTools.AddFileToProject(strControlsPageInterfaceFile)
                Catch e As Exception
                    Dim codeBehindError As String = "Failed to generate the control interface file " & strControlsPageInterfaceFile & "." & e.Message
                    While Not IsNothing(e.InnerException)
                        e = e.InnerException
                        codeBehindError &= vbNewLine & e.Message
                    End While
                    messages.Add(codeBehindError)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' With no panel definition this is the layout path from the attributes, or Nothing when
        ''' unused; otherwise it is the file named by GetCodeInFrontFileName inside the definition's
        ''' GenerateDirectory.
        ''' </summary>
        Friend Overridable Function GetCodeInFrontFilePath() As String
            If Me.PanelDefinition Is Nothing Then
                Return GetPanelLayoutPathFromCompositor()
            End If

            Dim relPath As String = SharedUtils.GetApplicationPath( _
                Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), _
                Me.GetCodeInFrontFileName, "")
            Return relPath
        End Function

        Friend Overridable Function GetCodeInFrontFileName() As String
            ' Panel name, a dot and the naming policy's extension for a component file in the
            ' current language.
            Return Me.GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, AppCodeLanguage)
        End Function

        ''' <summary>
        ''' A definition-less component whose layout path contains ".ascx" (in any case) is named
        ''' after the layout file: "..\Shared\Pager.ascx" gives "Pager"; otherwise the definition's
        ''' Name attribute is used.
        ''' </summary>
        Friend Overridable Function GetPanelName() As String
            ' name of a panel is derived from the path to the layout file (in Pages folder)
            Dim layoutPath As String = GetPanelLayoutPathFromCompositor()
            If Me.PanelDefinition Is Nothing AndAlso (BaseClasses.Utils.StringUtils.InvariantUCase(layoutPath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx")) >= 0) Then
                Return System.IO.Path.GetFileNameWithoutExtension(layoutPath)
            Else
                Dim panelName As String = Me.PanelDefinition.GetSelfAttribute("Name", Nothing)
                Return panelName
            End If
        End Function

        ''' <summary>
        ''' Same choice of source as GetPanelName, but hyphens become underscores, which class names
        ''' cannot contain: "Order-Lines" gives "Order_Lines".
        ''' </summary>
        Friend Overridable Function GetPageClassName() As String
            ' name of a panel is derived from the path to the layout file (in Pages folder)
            Dim layoutPath As String = GetPanelLayoutPathFromCompositor()
            If Me.PanelDefinition Is Nothing AndAlso (BaseClasses.Utils.StringUtils.InvariantUCase(layoutPath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx")) >= 0) Then
                Return System.IO.Path.GetFileNameWithoutExtension(layoutPath).Replace("-", "_")
            Else
                Return Me.PanelDefinition.GetSelfAttribute("Name", Nothing).Replace("-", "_")
            End If
        End Function

        ''' <summary>
        ''' Unlike GetCodeInFrontFilePath this needs a panel definition, since it reads
        ''' GenerateDirectory from it directly.
        ''' </summary>
        Friend Overridable Function GetSafeCodeBehindFilePath() As String
            Dim relPath As String = SharedUtils.GetApplicationPath( _
                Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), _
                Me.GetSafeCodeBehindFileName, "")
            Return relPath
        End Function

        ''' <summary>
        ''' Return the full path in the Pages folder to the .html file. 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' If the panel is not being used, return Nothing.
        ''' </remarks>
        Protected Overridable Function GetPanelLayoutPathFromCompositor() As String
            'if the panel is being used, layout attribute should be there.
            If Me.IsBeingUsed() Then
                ' Only reached for used panels, so the attributes are there to read.
                Dim layout As String = Me.cdfAttributes.GetAttribute("Layout", Nothing)

                ' A Layout value beginning with ".." or not beginning with "\" is resolved against
                ' the instance definition's file; "..\Shared\Pager.ascx" on a definition in
                ' "C:\App\Pages" gives "C:\App\Shared\Pager.ascx".
                If layout.StartsWith("..") OrElse Not (layout.StartsWith("\")) Then
                    'layout has a relative path - idenitfy the full path from IMLDesigner folder.
                    'Note that relative path starting with "..\" is valid for bth control and panels.
                    'Note that relative path not starting with "\"  is valid for bth control and panels.
                    ' it is useful in copying the contents from say a .ascx to a .html file.
                    layout = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(Me.InstanceDefinition.GetCdfPath(), layout)
                Else
                    'layout has an absolute path - always starts with a single "\"
                    '   Make it an absolute path from the application root.
                    layout = SharedUtils.GetApplicationPath( _
                        "", _
                        layout, "")

                End If
                Return layout
            End If

            ' Unused panels have no layout to resolve, so callers get Nothing.
            Return Nothing
        End Function

        ''' <summary>
        ''' Derives the binding file path from the layout path: "C:\App\Orders.html" and
        ''' "C:\App\Orders.htm" both give "C:\App\Orders.xml", and any other extension is returned
        ''' unchanged.
        ''' </summary>
        Protected Overridable Function GetPanelDefinitionPathFromCompositor() As String
            Dim panelDefinitionFilePath As String = GetPanelLayoutPathFromCompositor()

            Dim builder As New System.Text.StringBuilder(panelDefinitionFilePath)
            If panelDefinitionFilePath.EndsWith(".html") Then
                ' StringBuilder.Replace changes every occurrence of ".html" in the path, not only
                ' the one at the end.
                builder.Replace(".html", ".xml")
            ElseIf panelDefinitionFilePath.EndsWith(".htm") Then
                builder.Replace(".htm", ".xml")
            End If
            Return builder.ToString

        End Function

        Friend Overridable Function GetSafeCodeBehindFileName() As String
            ' Panel name "Orders" gives "Orders." followed by the naming policy's extension for
            ' the safe class.
            Dim fileExtension As String = NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentSafeClass, AppCodeLanguage)
            Dim safeCodeBehindFileName As String = GetPanelName() & "." & fileExtension
            Return safeCodeBehindFileName
        End Function

        Friend Overridable Function GetCodeBehindControlsFileName() As String
            ' Panel name "Orders" gives "Orders.Controls." plus the language's code file
            ' extension.
            Dim codeBehindControlsFileName = GetPanelName() & ".Controls." & CommonUtils.GetCodeFileExtension(AppCodeLanguage)
            Return codeBehindControlsFileName
        End Function


        ''' <summary>
        ''' Reports the naming policy file type used for the markup file name.
        ''' </summary>
        Friend Overridable Function GetCodeInFrontFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.Component
        End Function

        ''' <summary>
        ''' Builds the interface file path; for the application type whose value is 0 the
        ''' GenerateDirectory is placed under "App_Code\", so "Panels" with panel "Orders" gives
        ''' "App_Code\Panels\IOrders" plus the code extension.
        ''' </summary>
        Friend Overridable Function GetControlsInterfaceFile() As String
            Dim appProjectType As SharedUtils.ApplicationProjectType
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing)
            appProjectType = SharedUtils.GetAppTypeNum(appType)

            Dim strRoot As String = ""


            If appProjectType = 0 Then
                strRoot = "App_Code\"
            End If
            Dim relPath As String = SharedUtils.GetApplicationPath( _
                strRoot & Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), _
                Me.GetControlsInterfaceFileName, "")
            Return relPath

        End Function

        ''' <summary>
        ''' Reports the naming policy file type of the generated code-behind class.
        ''' </summary>
        Friend Overridable Function GetGenCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.ComponentGeneratedClass
        End Function

        ''' <summary>
        ''' Reports the naming policy file type of the safe code-behind class.
        ''' </summary>
        Friend Overridable Function GetSafeCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.ComponentSafeClass
        End Function

        Friend Overridable Function GetGenCodeBehindFileName() As String
            ' The class name comes from NamingPolicy applied to the panel name, followed by the
            ' generated-class extension.
            Dim codeBehindFileName As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName()) & "." & NamingPolicy.GetFileExtension( _
             NamingPolicy.GeneratedFileType.ComponentGeneratedClass, AppCodeLanguage)
            Return codeBehindFileName
        End Function

        Friend Overridable Function GetControlsInterfaceFileName() As String
            ' The file name keeps the panel name as it is, while GetInterfaceName uses the class
            ' name: "Order-Lines" gives the file "IOrder-Lines" plus extension but the interface
            ' "IOrder_Lines".
            Dim codeBehindFileName As String = "I" & GetPanelName() & "." & CommonUtils.GetCodeFileExtension(AppCodeLanguage)
            Return codeBehindFileName
        End Function

        Friend Overridable Function GetInterfaceName() As String
            ' "I" plus the safe class name, so hyphens are already underscores.
            Dim InterfaceName As String = "I" & GetSafeClassName()
            Return InterfaceName
        End Function


        ''' <summary>
        ''' The safe class is the class named by GetPageClassName, and the Inherits attribute and
        ''' the controls namespace both use it.
        ''' </summary>
        Friend Overridable Function GetSafeClassName() As String
            Dim className As String = GetPageClassName()
            Return className
        End Function

        ''' <summary>
        ''' Each ${...} placeholder is filled by RenderControlDirective from the language, project
        ''' type, file name, namespace and class name.
        ''' </summary>
        Friend Overridable Function GetControlDirectiveTemplate() As String
            Const strControlDirectiveTemplate As String = _
                "<%@ Control Language=""${CodeLanguage}"" AutoEventWireup=""false"" ${CodeBehindName}=""${CodeBehindFile}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"
            Return strControlDirectiveTemplate
        End Function

        ''' <summary>
        ''' Carries the page-only placeholders for culture, master page and title next to those of
        ''' the control template.
        ''' </summary>
        Friend Overridable Function GetPageDirectiveTemplate() As String
            Const strPageDirectiveTemplate As String = _
                "<%@ Page Language=""${CodeLanguage}"" EnableEventValidation=""false"" AutoEventWireup=""false"" ${CodeBehindName}=""${CodeBehindFile}"" Culture=""${CultureName}"" MasterPageFile=""${MasterPageFile}"" Title=""${PageTitleTemplate}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"
            Return strPageDirectiveTemplate
        End Function

        Friend Overridable Function GetMasterDirectiveTemplate(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
            ' Only SharePoint web applications can get a master directive that points to another
            ' master page; all other types get the plain directive at the end.
            Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                'Get the name of page
                Dim pageCodeInFrontFullFilePath As String = GetCodeInFrontFilePath()

                ' The definition file is the markup path with everything after its last dot
                ' replaced by ".xml"; a path with no dot, or whose only dot is at the start,
                ' becomes "" and so fails the File.Exists test below.
                If Not pageCodeInFrontFullFilePath Is Nothing AndAlso pageCodeInFrontFullFilePath.IndexOf(".") > 0 Then
                    pageCodeInFrontFullFilePath = pageCodeInFrontFullFilePath.Substring(0, pageCodeInFrontFullFilePath.LastIndexOf(".")) + ".xml"
                Else
                    pageCodeInFrontFullFilePath = ""
                End If

                If IO.File.Exists(pageCodeInFrontFullFilePath) Then
                    ' Get the definition file
                    Dim pageDefinition As Cdf.ComponentDefinition = CacheUtils.CreateComponentDefinition(pageCodeInFrontFullFilePath)
                    ' Check for nested app flag 
                    If Not pageDefinition Is Nothing Then
                        ' Only a definition whose SubType is exactly "SharePointNested" picks a
                        ' parent master: the small device size gets the mobile master, every other
                        ' size the standard one.
                        If pageDefinition.IsSelfAttributeExisting("SubType") AndAlso pageDefinition.GetSelfAttribute("SubType", Nothing) = "SharePointNested" Then
                            If (deviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
                                Return "<%@ Master Language=""${CodeLanguage}"" MasterPageFile=""../Master Pages/SharePointMobile.master"" %>"
                            Else
                                Return "<%@ Master Language=""${CodeLanguage}"" MasterPageFile=""../Master Pages/SharePointMaster.master"" %>"
                            End If
                        End If
                    End If

                End If
            End If
            Return "<%@ Master Language=""${CodeLanguage}"" %>"
        End Function

        Friend Overridable Function GetAspRegisterDirective() As String
            Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()

            ' Web application projects for .NET and SharePoint also name the Assembly in the
            ' Register directive; other project types register the namespace only.
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                Return "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" Assembly=""${Assembly}"" %>" & vbNewLine
            Else
                Return "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" %>" & vbNewLine
            End If
        End Function

        ''' <summary>
        ''' On .NET 2.0 the asp ScriptManager comes from the ASP.NET AJAX 1.0 extensions, which a
        ''' page registers under the asp prefix.
        ''' </summary>
        Friend Overridable Function GetScriptManagerTemplate() As String
            ' Returns a fixed directive; nothing in it is filled in later.
            Return "<%@ Register Assembly=""System.Web.Extensions, Version=1.0.61025.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35"" Namespace=""System.Web.UI"" TagPrefix=""asp"" %>"
        End Function

        Friend Overridable Function GetAjaxControlToolKitRegisterDirective() As String

            Dim fx As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            ' Returns a fixed Register directive that maps the toolkit's namespace to the asp tag
            ' prefix.
            Return "<%@ Register Assembly=""AjaxControlToolkit"" Namespace=""AjaxControlToolkit"" TagPrefix=""asp"" %>"
        End Function

        Friend Overridable Function NumberOfPanelFilesToGenerate( _
            ByVal regenerateFilesOlderThan As Date) As Integer
            ' Stores the cutoff before asking, because the first ShouldRegenerate call fixes the
            ' cached answer for this instance.
            _RegenerateFilesOlderThan = regenerateFilesOlderThan
            ' Returns 3 when regeneration is due and 0 otherwise.
            If Me.ShouldRegenerate Then
                Return 3
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns "" with no panel definition; otherwise the controls code-behind path, placed
        ''' under "App_Code\" for the application type whose value is 0, like
        ''' GetControlsInterfaceFile.
        ''' </summary>
        Friend Overridable Function GetCodeBehindControlsFile() As String
            If Me.PanelDefinition Is Nothing Then
                Return ""
            End If
            Dim strCodeBehindControlsFile As String = ""

            Dim fx As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing)
            Dim appProjectType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)

            Dim strRoot As String = ""

            If appProjectType = 0 Then
                strRoot = "App_Code\"
            End If

            strCodeBehindControlsFile = SharedUtils.GetApplicationPath( _
                strRoot & Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), _
                Me.GetCodeBehindControlsFileName, "")

            Return strCodeBehindControlsFile
        End Function

        Protected Function ShouldRegenerate() As Boolean
            ' component regeneratation check logic is solely relying on these two conditions
            ' component  is dependent on layout file and component definition file. So if either of them is there then its generated
            If Me.PanelDefinition Is Nothing OrElse Me.PanelDefinition.GetLayoutDefinition Is Nothing Then
                Return False
            End If

            ' The file checks below run once per instance; afterwards the stored result is
            ' returned.
            If Me._ShouldCheckForGenerate Then
                Dim bShouldRegeMasterPageCS As Boolean = False
                Dim bShouldRegeInFrontPageCS As Boolean
                Dim bShouldRegeCodeBehindControlsCS As Boolean = False
                Dim bShouldRegeCodeInterfaceCS As Boolean = False
                Dim bShouldRegeSafeCodeBehindFile As Boolean = False
                ' Application-wide cutoff from the settings, or Date.MinValue when none is set.
                Dim regenerateFilesOlderThan As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)

                Dim controlsCodeBehindPageRelPath As String = Me.GetCodeBehindControlsFile

                ' check if code behind exists; if not, we will always generate it (if code behind exists)
                bShouldRegeCodeBehindControlsCS = Not System.IO.File.Exists(controlsCodeBehindPageRelPath) OrElse _
                    (Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(controlsCodeBehindPageRelPath, Date.MinValue), regenerateFilesOlderThan))

                ' A file that passes the time test is then checked against the definition and
                ' layout files with CommonRoutines.IsAnyPathOlder.
                If Not bShouldRegeCodeBehindControlsCS Then
                    Dim compileDateDependencyList As IList = New ArrayList()
                    compileDateDependencyList.Add(Me.PanelDefinition.GetCdfPath)
                    compileDateDependencyList.Add(Me.PanelDefinition.GetLayoutPath)
                    bShouldRegeCodeBehindControlsCS = CommonRoutines.IsAnyPathOlder(controlsCodeBehindPageRelPath, compileDateDependencyList)
                Else
                    ' A missing or stale controls file is not a reason to regenerate when the
                    ' cached definition has neither a record control nor a table control.
                    Dim panelDef As Cdf.ComponentDefinition = CacheUtils.GetComponentDefinition(Me.PanelDefinition.GetCdfPath)
                    If Not panelDef.HasRecordControl AndAlso Not panelDef.HasTableControl Then
                        bShouldRegeCodeBehindControlsCS = False
                    End If
                End If

                ' code interface check 
                Dim controlsInterfaceFile As String = GetControlsInterfaceFile()

                ' An empty interface path skips this check and leaves its flag False.
                If controlsInterfaceFile <> "" Then
                    bShouldRegeCodeInterfaceCS = Not System.IO.File.Exists(controlsInterfaceFile) OrElse _
                    (Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(controlsInterfaceFile, Date.MinValue), regenerateFilesOlderThan))

                    If Not bShouldRegeCodeInterfaceCS Then
                        Dim compileDateDependencyList As IList = New ArrayList()
                        compileDateDependencyList.Add(Me.PanelDefinition.GetCdfPath)
                        compileDateDependencyList.Add(Me.PanelDefinition.GetLayoutPath)
                        bShouldRegeCodeInterfaceCS = CommonRoutines.IsAnyPathOlder(controlsInterfaceFile, compileDateDependencyList)
                    End If
                End If

                ' safe code behind
                Dim safeCodeBehindPagePath As String = Me.GetSafeCodeBehindFilePath
                ' The safe code-behind goes through the same two tests, with layout and definition
                ' as dependencies.
                bShouldRegeSafeCodeBehindFile = Not System.IO.File.Exists(safeCodeBehindPagePath) OrElse _
                (Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(safeCodeBehindPagePath, Date.MinValue), regenerateFilesOlderThan))

                If Not bShouldRegeSafeCodeBehindFile Then
                    Dim compileDateDependencyList As IList = New ArrayList()
                    compileDateDependencyList.Add(Me.PanelDefinition.GetLayoutPath)
                    compileDateDependencyList.Add(Me.PanelDefinition.GetCdfPath)
                    bShouldRegeSafeCodeBehindFile = CommonRoutines.IsAnyPathOlder(safeCodeBehindPagePath, compileDateDependencyList)
                End If

                ' incode front page
                Dim incodeFrontPageCS As String = Me.GetCodeInFrontFilePath
                ' The markup file goes through the same two tests.
                bShouldRegeInFrontPageCS = Not System.IO.File.Exists(incodeFrontPageCS) OrElse _
                (Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(incodeFrontPageCS, Date.MinValue), regenerateFilesOlderThan))

                If Not bShouldRegeInFrontPageCS Then
                    Dim compileDateDependencyList As IList = New ArrayList()
                    compileDateDependencyList.Add(Me.PanelDefinition.GetLayoutPath)
                    compileDateDependencyList.Add(Me.PanelDefinition.GetCdfPath)
                    bShouldRegeInFrontPageCS = CommonRoutines.IsAnyPathOlder(incodeFrontPageCS, compileDateDependencyList)
                End If

                ' One stale file is enough for every generator of this component to run, because
                ' they all read this one answer.
                Me._ShouldGenerate = bShouldRegeMasterPageCS OrElse bShouldRegeSafeCodeBehindFile OrElse _
                    bShouldRegeInFrontPageCS OrElse bShouldRegeCodeInterfaceCS OrElse bShouldRegeCodeBehindControlsCS

                ' Cleared only after a full check, so every later call reuses the result.
                Me._ShouldCheckForGenerate = False
            End If

            Return Me._ShouldGenerate
        End Function

        ''' <summary>
        ''' Writes or merges the safe code-behind: empty content removes the file, a missing or
        ''' empty existing file is replaced whole, and otherwise the new code is merged so that
        ''' edits outside the generated members survive.
        ''' </summary>
        Protected Sub UpdatePageCodeBehindFile(ByVal filename As String, _
            ByVal newFileContent As String, ByVal bMerge As Boolean, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            Try
                If StopBuild Then
                    ProcessCancelCleanup()
                    Exit Sub
                End If
                Dim bNeedToWrite As Boolean = False

                ' Content that is empty or only blanks is never written; an existing file is
                ' deleted when allowed, or recorded as read-only when not.
                If newFileContent.Trim.Length <= 0 Then
                    If IO.File.Exists(filename) Then
                        Dim file As String = filename
                        If Not DesignerUI.PageBuilder.PageUtils.DeleteFileConditionally(file) Then
                            DeploymentTools.ReadOnlyFiles.Add(file)
                        End If
                    End If

                    Exit Sub
                End If
                ' An existing file that is empty or only blanks has nothing to keep, so it is
                ' overwritten instead of merged.
                If System.IO.File.Exists(filename) Then
                    Dim con As String = CommonUtils.ReadTextFile(filename)
                    If con.Trim = "" Then
                        bMerge = False
                    End If
                End If

                ' A new file is written whole, added to the project and counted.
                If Not System.IO.File.Exists(filename) Then
                    SharedUtils.WriteTextFile(filename, newFileContent)
                    DeploymentTools.AddFileToProject(filename)

                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                    Exit Sub
                End If

                If Not bMerge Then
                    Dim file As String = filename
                    ' Without merging, the file is overwritten only when writing is allowed;
                    ' otherwise it is recorded as read-only.
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(file) Then
                        DeploymentTools.ReadOnlyFiles.Add(file)
                        Exit Sub
                    End If
                    SharedUtils.WriteTextFile(filename, newFileContent)
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                    DeploymentTools.AddFileToProject(filename)

                    Return
                End If

                If System.IO.File.Exists(filename) Then
                    Dim oldFileContent As String = CommonUtils.ReadTextFile(filename)
                    ' Identical content needs no write, but the file is still added to the
                    ' project.
                    If String.CompareOrdinal(oldFileContent, newFileContent) = 0 Then
                        DeploymentTools.AddFileToProject(filename)
                        Return
                    End If
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(filename) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                        Exit Sub
                    End If
                End If

                DeploymentTools.AddFileToProject(filename)
                ' The read-only flag is cleared before the file is parsed and saved back.
                FileUtils.SetFileReadOnly(filename, False)

                Dim newCodeParser As CodeParser = CodeManager.GetParsedString(newFileContent)
                Dim existingCodeParser As CodeParser = CodeManager.GetParsedFile(filename, True)

                ' Public methods come from the Section 2 regions and generated methods from the
                ' Section 1 regions of the existing file; the new code's Section 1 methods are
                ' what is generated now.
                Dim existingPublicMethods As SortedList = existingCodeParser.GetSectionMethods(SECTION2_PREFIX, True, False)
                Dim existingGeneratedMethods As SortedList = existingCodeParser.GetSectionMethods(SECTION1_PREFIX, False, False)

                Dim newGeneratedMethods As SortedList = newCodeParser.GetSectionMethods(SECTION1_PREFIX, False, False)

                ' Determine the position at which we will insert new code
                Dim insertPosition As Integer = 0

                ' New code goes at the end of the inner block of the first Section 1 region; with
                ' no such region the position stays 0.
                For Each region As CodeParser.RegionInfo In existingCodeParser.Regions
                    If insertPosition <= 0 Then
                        If region.Name.StartsWith(SECTION1_PREFIX) Then insertPosition = region.innerBlock.EndPosition
                    End If
                Next

                ' Copy the public sections in section 2 over to maintain the existing functionality
                Dim i As Integer = 1
                ' Section 2 regions are matched by name and by their number among Section 2
                ' regions; once one differs, each later Section 2 region is replaced too, even if
                ' unchanged.
                For Each region As CodeParser.RegionInfo In existingCodeParser.Regions
                    If region.Name.StartsWith(SECTION2_PREFIX) Then
                        Dim regionCodeNew As String = newCodeParser.GetRegionCode(region.Name, , i)
                        Dim regionCodeExisting As String = existingCodeParser.GetRegionCode(region.Name, , i)
                        If bNeedToWrite OrElse (String.CompareOrdinal(regionCodeNew, regionCodeExisting) <> 0) Then
                            existingCodeParser.ReplaceRegion(region.Name, "", regionCodeNew, False, True)
                            bNeedToWrite = True
                        End If
                        i = i + 1
                    End If
                Next

                ' The code-file counter moves at most once for all region replacements.
                If bNeedToWrite Then
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                End If

                ' Add the new functions
                For Each typeInfo As CodeParser.ClassInfo In newCodeParser.Classes("")
                    For Each methodInfo As CodeParser.MethodInfo In typeInfo.Methods
                        If newCodeParser.IsMethodInSection(SECTION1_PREFIX, methodInfo) Then
                            ' Generated methods that already exist are left as they are, so edits
                            ' made to them survive. Only methods new to the generated code are
                            ' inserted, each on lines of its own (the method's code ends at its last
                            ' character, and the region's end follows at insertPosition).
                            If Not existingGeneratedMethods.Contains(methodInfo.Name) Then
                                existingCodeParser.InsertCodeAtCursor(insertPosition, newCodeParser.GetMethodCode(typeInfo.Name, methodInfo.Name) & vbNewLine)
                                bNeedToWrite = True
                            End If
                        End If
                    Next
                Next

                ' Comment out the functions that are no longer there; keep this part of the code at the end for the following reason:
                ' when we comment out, then code parser treats the lines prior to forward slash as region code.  Because of
                ' this, the line number calculations and insert placement becomes off (-/+ 1 line) coming after the removing the commenting.

                existingCodeParser.SortClasses()
                Dim types As ArrayList = existingCodeParser.Classes("")
                types.Reverse()

                For Each type As CodeParser.ClassInfo In types
                    Dim methods As ArrayList = type.Methods
                    methods.Reverse()
                    For Each method As CodeParser.MethodInfo In methods
                        If existingCodeParser.IsMethodInSection(SECTION1_PREFIX, method) Then
                            ' A Section 1 method is commented out only when its name is among the
                            ' existing Section 2 methods and missing from the new generated
                            ' methods.
                            If existingPublicMethods.Contains(method.Name) AndAlso Not newGeneratedMethods.Contains(method.Name) Then
                                ' Comment out the methods that no longer appear in generated code:
                                existingCodeParser.CommentOutMethod(type.Name, method.Name)
                                bNeedToWrite = True
                            End If
                        End If
                    Next
                Next

                ' Nothing is saved unless a region was replaced, a method inserted or a method
                ' commented out.
                If bNeedToWrite Then
                    ' Write out the file to disk 
                    existingCodeParser.SaveToDisk(incrementDelegate, Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Merges the controls code-behind like UpdatePageCodeBehindFile, but on whole classes, and
        ''' also comments out generated overrides whose base method is no longer generated; a
        ''' deleted empty file is also removed from the solution.
        ''' </summary>
        Protected Sub UpdateControlsCodeBehindFile(ByVal filename As String, _
            ByVal newFileContent As String, ByVal bMerge As Boolean, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            Try
                ' Bail out if we are stopping the build.
                If StopBuild Then
                    ProcessCancelCleanup()
                    Exit Sub
                End If

                Dim bNeedToWrite As Boolean = False

                ' Content that is empty or only blanks deletes an existing file when allowed and
                ' removes it from the solution; when deletion is refused the file is recorded as
                ' read-only.
                If newFileContent.Trim.Length <= 0 Then
                    ' The new file has culled the class out to the point where we shouldn't make this empty file.
                    If IO.File.Exists(filename) Then
                        ' If the new file is empty, but we already had a file we created, then delete the old file.
                        If Not DesignerUI.PageBuilder.PageUtils.DeleteFileConditionally(filename) Then
                            DeploymentTools.ReadOnlyFiles.Add(filename)
                        Else
                            VS2005SolutionFile.RemoveFileFromSolution(filename)
                        End If
                    End If
                    ' The file didn't previously exist, so if we're not creating it, then just return;
                    Exit Sub
                End If

                ' An empty existing file is replaced whole rather than merged.
                If System.IO.File.Exists(filename) Then
                    Dim con As String = CommonUtils.ReadTextFile(filename)
                    If con.Trim = "" Then
                        bMerge = False
                    End If
                End If

                ' A new file is written whole, added to the project and counted.
                If Not System.IO.File.Exists(filename) Then
                    SharedUtils.WriteTextFile(filename, newFileContent)
                    DeploymentTools.AddFileToProject(filename)
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                    Exit Sub
                End If

                If Not bMerge Then

                    Dim file As String = filename
                    ' Without merging, the file is overwritten only when writing is allowed;
                    ' otherwise it is recorded as read-only.
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(file) Then
                        DeploymentTools.ReadOnlyFiles.Add(file)
                        Exit Sub
                    End If

                    SharedUtils.WriteTextFile(filename, newFileContent)
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                    DeploymentTools.AddFileToProject(filename)
                    Return
                End If

                If System.IO.File.Exists(filename) Then
                    ' The file is added to the project before the comparison, so it is listed even
                    ' when writing is then refused.
                    DeploymentTools.AddFileToProject(filename)
                    Dim oldFileContent As String = CommonUtils.ReadTextFile(filename)

                    If String.CompareOrdinal(oldFileContent, newFileContent) = 0 Then
                        DeploymentTools.AddFileToProject(filename)
                        Return
                    End If
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(filename) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                        Exit Sub
                    End If
                End If

                Dim newCodeParser As CodeParser = CodeManager.GetParsedString(newFileContent)
                Dim existingCodeParser As CodeParser = CodeManager.GetParsedFile(filename, True)


                ' Classes in Section 2 of the existing file are the public ones; classes in
                ' Section 1 of the existing and new code are the generated ones, keyed by class
                ' name.
                Dim existingPublicClasses As SortedList = existingCodeParser.GetSectionClasses(SECTION2_PREFIX, True, False)
                Dim existingGeneratedClasses As SortedList = existingCodeParser.GetSectionClasses(SECTION1_PREFIX, False, False)

                Dim newGeneratedClasses As SortedList = newCodeParser.GetSectionClasses(SECTION1_PREFIX, False, False)

                ' Determine the position at which we will insert new code
                Dim insertPosition As Integer = 0

                ' Same insert point rule as in UpdatePageCodeBehindFile: end of the first Section
                ' 1 region's inner block, or 0.
                For Each region As CodeParser.RegionInfo In existingCodeParser.Regions
                    If insertPosition <= 0 Then
                        If region.Name.StartsWith(SECTION1_PREFIX) Then insertPosition = region.innerBlock.EndPosition
                    End If
                Next

                ' Both tables serve as sets of "Class.Method" keys with empty values; the Contains
                ' checks keep repeated names from failing Add.
                Dim existingGeneratedMethods As New Hashtable      ' contains a list of class.method names that are "being used"
                Dim existingPublicMethods As New Hashtable         ' contains a list of class.method names that are in the base classes

                ' Collects every method of each class in a Section 1 region, for example
                ' "OrdersTableControl.LoadData".
                For Each type As CodeParser.ClassInfo In existingCodeParser.Classes("")
                    If existingCodeParser.IsClassInSection(SECTION1_PREFIX, type) Then
                        For Each methodInfo As CodeParser.MethodInfo In type.Methods
                            Dim methodName As String = type.Name & "." & methodInfo.Name
                            If Not existingGeneratedMethods.Contains(methodName) Then
                                existingGeneratedMethods.Add(methodName, "")
                            End If
                        Next
                    End If
                Next

                ' Collects every method of each class in a Section 2 region, for example
                ' "BaseOrdersTableControl.LoadData".
                For Each type As CodeParser.ClassInfo In existingCodeParser.Classes("")
                    If existingCodeParser.IsClassInSection(SECTION2_PREFIX, type) Then
                        For Each methodInfo As CodeParser.MethodInfo In type.Methods
                            Dim methodName As String = type.Name & "." & methodInfo.Name
                            If Not existingPublicMethods.Contains(methodName) Then
                                existingPublicMethods.Add(methodName, "")
                            End If
                        Next
                    End If
                Next

                ' Copy the public sections in section 2 over to maintain the existing functionality
                Dim i As Integer = 1
                ' Section 2 regions are replaced as in the page merge, but the counter moves for
                ' each replacement that ReplaceRegion reports as done.
                For Each region As CodeParser.RegionInfo In existingCodeParser.Regions
                    If region.Name.StartsWith(SECTION2_PREFIX) Then
                        Dim regionCodeNew As String = newCodeParser.GetRegionCode(region.Name, , i)
                        Dim regionCodeExisting As String = existingCodeParser.GetRegionCode(region.Name, , i)
                        If bNeedToWrite OrElse (String.CompareOrdinal(regionCodeNew, regionCodeExisting) <> 0) Then
                            If existingCodeParser.ReplaceRegion(region.Name, "", regionCodeNew, False, True) Then
                                If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                            End If
                            bNeedToWrite = True
                        End If
                        i = i + 1
                    End If
                Next

                ' Add the new classes
                For Each typeInfo As CodeParser.ClassInfo In newCodeParser.Classes("")
                    If newCodeParser.IsClassInSection(SECTION1_PREFIX, typeInfo) Then
                        If Not existingGeneratedClasses.Contains(typeInfo.Name) Then
                            bNeedToWrite = True
                            existingCodeParser.InsertCodeAtCursor(insertPosition, newCodeParser.GetClassCode(typeInfo.Name) & vbNewLine)
                        End If
                    End If
                Next

                ' Comment out the classes that are no longer there
                For Each typeInfo As CodeParser.ClassInfo In existingCodeParser.Classes("")
                    If existingCodeParser.IsClassInSection(SECTION1_PREFIX, typeInfo) Then
                        If existingPublicClasses.Contains(typeInfo.Name) AndAlso Not newGeneratedClasses.Contains(typeInfo.Name) Then
                            bNeedToWrite = True
                            existingCodeParser.CommentOutClass(typeInfo.Name)
                        End If
                    End If
                Next

                ' Comment out the generated methods whose base methods have been deleted from compositors:
                ' method in the existing code behind, but not in the new code behind
                For Each key As String In existingGeneratedMethods.Keys
                    ' Note: the 2nd part of the statement below is to make sure we check for a method that doesn't exist in newCodeParser. 
                    Dim typeName As String = key.Split("."c)(0)
                    Dim methodName As String = key.Split("."c)(1)
                    ' The generated override is commented out when
                    ' "BaseOrdersTableControl.LoadData" was a public method, is still defined in
                    ' the existing file, and is not defined in the new code.
                    If existingPublicMethods.Contains("Base" & key) AndAlso existingCodeParser.IsMethodDefined("Base" & typeName, methodName) AndAlso Not newCodeParser.IsMethodDefined("Base" & typeName, methodName) Then
                        bNeedToWrite = True
                        ' Comment out the methods that no longer appear in generated code:
                        existingCodeParser.CommentOutMethod(typeName, methodName)
                    End If
                Next

                ' Write out the file to disk 
                If bNeedToWrite Then
                    ' The read-only flag is cleared just before saving, and the file is added to
                    ' the project only when it was saved.
                    FileUtils.SetFileReadOnly(filename, False)
                    existingCodeParser.SaveToDisk(incrementDelegate, Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
                    DeploymentTools.AddFileToProject(filename)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Generates the controls code-behind and merges it through UpdateControlsCodeBehindFile;
        ''' errors, with their inner messages, go to the messages list.
        ''' </summary>
        Protected Overridable Sub Create20ControlsCodeBehind(ByVal messages As IList, _
            ByVal codeBehindGenerator As XSLTGenerator, _
            ByVal messageDelegate As StatusMessageEventHandler, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            ' controls code behind file
            Dim controllsCodeBehindPageRelPath As String = Me.GetCodeBehindControlsFile
            Dim bShouldRegenerate As Boolean = Me.ShouldRegenerate

            If bShouldRegenerate Then
                Try
                    Dim controlsFileContents As String = codeBehindGenerator.GenerateUserControlAllControls(Me.PanelDefinition, controllsCodeBehindPageRelPath)
                    ' bMerge is True, so an existing non-empty file is merged class by class.
                    Me.UpdateControlsCodeBehindFile(controllsCodeBehindPageRelPath, controlsFileContents, True, incrementDelegate)
                Catch e As Exception
                    Dim codeBehindError As String = "Failed to generate the control code behind file " & controllsCodeBehindPageRelPath & ". " & e.Message
                    While Not IsNothing(e.InnerException)
                        e = e.InnerException
                        codeBehindError &= vbNewLine & e.Message
                    End While
                    messages.Add(codeBehindError)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Builds the markup file: directives from the prologue, body from ASPGenerator, then
        ''' layout assembly and a few text rewrites, written only when its content changed.
        ''' </summary>
        Protected Overridable Sub CreateCodeInFront(ByVal messages As IList, _
            ByVal messageDelegate As StatusMessageEventHandler, _
            ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            If StopBuild Then
                ProcessCancelCleanup()
                Exit Sub
            End If

            Dim incodeFrontPageRelPath As String = Me.GetCodeInFrontFilePath

            Dim bShouldRegenerate As Boolean = Me.ShouldRegenerate

            If bShouldRegenerate Then
                ' A fresh writer collects this file's directives; attributes whose value is
                ' Nothing or empty are left out.
                Me.uiPageWriter = New AspxTextWriter(New System.IO.StringWriter)
                Me.uiPageWriter.IgnoreAttributeValueNothing = True
                Me.uiPageWriter.IgnoreAttributeValueEmpty = True

                Dim tempStartTime As DateTime = DateTime.Now
                ' The prologue must run before BuildASP and the epilogue after it, so all
                ' directives are in the writer when they are read below.
                Me.RenderCodeInFrontPrologue()

                Dim contents As String = ASPGenerator.BuildASP(Me, Me.PanelDefinition, incodeFrontPageRelPath)

                Me.RenderCodeInFrontEpilogue()

                Dim srcMinimumDirectives() As String = Me.uiPageWriter.GetDirectives
                ' The collected directives are joined with line breaks and become the start of the
                ' file.
                Dim getDirectives As String = String.Join(vbNewLine, srcMinimumDirectives)

                Dim layoutfile As String = SharedUtils.GetApplicationPath("Shared", _
                    "PaginationMedium.ascx", "")

                ' Only the shared "PaginationMedium.ascx" file gets increment and decrement
                ' buttons, bound to its PageSize compositor.
                If BaseClasses.Utils.StringUtils.InvariantUCase(layoutfile).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(incodeFrontPageRelPath)) Then
                    ' Note that the original contents are being sent and not the altered one coz the parser is tripping (with the final call to parse method of ASPGenerator -> Call "ParseControls(objTextWriter.GetControlInfo, objPanelWriter)")
                    contents = PanelBuilder.addIncrementDecrementButtons(contents, _
                        "PageSizeButton", _
                        PanelDefinition.GetCompositor("PageSize", False), _
                        True)
                End If

                contents = PanelBuilder.addPrintButton(contents)

                'for create external html file 
                Dim tmpLayout As String = LayoutType.HTML.ToString()
                ' The final content is the directives followed by the HTML layout's content, with
                ' GEN tags resolved by CreateLayoutFile.
                contents = CreateLayoutFile(contents, getDirectives, tmpLayout)

                Dim tempEndTime As DateTime = DateTime.Now
                Dim tempTimeSpan As TimeSpan = tempEndTime.Subtract(tempStartTime)
                ' The time taken is written to the console only.
                System.Console.WriteLine("Generated File " & incodeFrontPageRelPath & " in" & tempTimeSpan.TotalSeconds.ToString() + "SECONDS")
                ' For .ascx output, calls such as FindControlRecursively("Save") become
                ' FindControl("_Save").
                If incodeFrontPageRelPath.IndexOf(".ascx") > 0 Then
                    contents = contents.Replace("FindControlRecursively(""", "FindControl(""_")
                End If

                Dim bFileExists As Boolean = System.IO.File.Exists(incodeFrontPageRelPath)

                If bFileExists Then
                    Dim OldContent As String = CommonUtils.ReadTextFile(incodeFrontPageRelPath)
                    ' Unchanged content is not written and only an information message is added;
                    ' changed content is written when allowed, otherwise the file is recorded as
                    ' read-only and the step ends.
                    If String.CompareOrdinal(OldContent, contents) <> 0 Then
                        Dim file As String = incodeFrontPageRelPath
                        If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(file) Then
                            DeploymentTools.ReadOnlyFiles.Add(file)
                            Exit Sub
                        End If

                        SharedUtils.WriteTextFile(incodeFrontPageRelPath, contents)
                        If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.ASPX)
                        ' bFileExists is True in this branch, so the message reads "Updated files
                        ' in" and the folder.
                        Dim informationMsg() As Object = {StatusMessage.MessageLevel.Information, _
                            MiscUtils.IIff(bFileExists, "Updated ", "Created ") & "files in " & System.IO.Directory.GetParent(incodeFrontPageRelPath).FullName}
                        messages.Add(informationMsg)
                    Else
                        Dim informationMsg() As Object = {StatusMessage.MessageLevel.Information, _
                            "Processed files in " & System.IO.Directory.GetParent(incodeFrontPageRelPath).FullName}
                        messages.Add(informationMsg)
                    End If
                Else
                    SharedUtils.WriteTextFile(incodeFrontPageRelPath, contents)
                    If Not IsNothing(incrementDelegate) Then incrementDelegate(BuildStatusDialog.Increment.ASPX)
                    Dim informationMsg() As Object = {StatusMessage.MessageLevel.Information, _
                       MiscUtils.IIff(bFileExists, "Updated ", "Created ") & "files in " & System.IO.Directory.GetParent(incodeFrontPageRelPath).FullName}
                    messages.Add(informationMsg)
                End If
                ' Reached on every path except the read-only exit.
                DeploymentTools.AddFileToProject(incodeFrontPageRelPath)
            End If
        End Sub

        Protected Overridable Sub RenderCodeInFrontPrologue()
            ' The control directive always comes first; the standard and toolkit Register
            ' directives are added only when RenderDirectivesForSP reports that it rendered
            ' nothing.
            Me.RenderControlDirective()
            If Not RenderDirectivesForSP() Then
                ' Additional directives for SharePoint compositors are rendered from RenderDirectivesForSP 
                ' Template for rendering in page prolog for components e.g. components which are part of panels should use this function
                Me.RenderStandardRegisterDirectives()
                Me.RenderAjaxControlToolKitRegisterDirectives()
            End If
        End Sub

        Protected Overridable Sub RenderCodeInFrontEpilogue()
            'nothing to render for regular ImlComponent
        End Sub

        ''' <summary>
        ''' Fills the control template, for example Language="vb", CodeFile="&lt;safe file name&gt;"
        ''' and Inherits="MyApp.UI.Orders" for application namespace "MyApp" and class "Orders".
        ''' </summary>
        Protected Overridable Sub RenderControlDirective()
            Dim controlTemplate As String = GetControlDirectiveTemplate()
            Dim templateBuilder As New StringBuilder(controlTemplate)
            ' For any other language the ${CodeLanguage} placeholder stays in the directive.
            Select Case AppCodeLanguage
                Case CodeLanguage.VB
                    templateBuilder.Replace("${CodeLanguage}", "vb")
                Case CodeLanguage.CSharp
                    templateBuilder.Replace("${CodeLanguage}", "C#")
            End Select

            ' set the Code Behind name 
            Dim appProjectType As SharedUtils.ApplicationProjectType
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing)
            appProjectType = SharedUtils.GetAppTypeNum(appType)
            Dim codeBehindName As String = "CodeFile"

            ' Web application projects for .NET and SharePoint use the Codebehind attribute; all
            ' other project types keep CodeFile.
            If appProjectType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appProjectType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                codeBehindName = "Codebehind"
            End If
            templateBuilder.Replace("${CodeBehindName}", codeBehindName)

            templateBuilder.Replace("${GenFileName}", Me.GetGenCodeBehindFileName())
            templateBuilder.Replace("${CodeBehindFile}", Me.GetSafeCodeBehindFileName())

            templateBuilder.Replace("${SafeClassName}", Me.GetSafeClassName)
            templateBuilder.Replace("${AppNameSpace}", Me.ApplicationNameSpace & ".UI")

            ' The finished directive goes to the page writer, so it comes before the register
            ' directives the prologue adds next.
            Me.uiPageWriter.AddDirective(templateBuilder.ToString)
        End Sub

        ''' <summary>
        ''' Returning False makes RenderCodeInFrontPrologue add the standard register directives.
        ''' </summary>
        Protected Overridable Function RenderDirectivesForSP() As Boolean
            ' In this class we do not render SharePoint specific entries. We render these from subclasses.
            Return False
        End Function

        Protected Overridable Sub RenderPassthroughText(ByVal passthroughText As System.Xml.XmlText, Optional ByRef isScriptManagerAdded As Boolean = False)
            ' Writes the text node's value unchanged; the ByRef flag is not changed here.
            Me.uiWriter.Write(passthroughText.Value)
        End Sub

        Protected Overrides Sub RenderPrimaryTag()
            ' Used when the component stands alone in the page: the tag is written with its end
            ' tag.
            RenderOpenTag(True)
        End Sub

        Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, _
            Optional ByVal generateRecordControl As Boolean = True)
            ' Only the begin tag is written; RenderSuccessor writes the matching end tag after the
            ' content.
            RenderOpenTag(False)
        End Sub

        ''' <summary>
        ''' Renders the tag that places this component in another page, registering its markup file
        ''' first unless the page prolog already holds that directive.
        ''' </summary>
        Private Sub RenderOpenTag(ByVal withClosedTag As Boolean)
            Dim tmpApplicationName As String = ApplicationFunctions.GetApplicationName()

            Dim tmpClassName As String = GetPageClassName()

            Dim pageCodeInFrontFullFilePath As String = Me.GetCodeInFrontFilePath

            ' The register directive should always have forward slashes (the same would work on both Win and Linux)
            pageCodeInFrontFullFilePath = pageCodeInFrontFullFilePath.Replace(SharedUtils.GetApplicationDirectory(), "..")
            pageCodeInFrontFullFilePath = pageCodeInFrontFullFilePath.Replace("\", "/")
            tmpClassName = tmpClassName.Replace("-"c, "_"c)

            ' Note: Both ascx and html have this tag for register (ascx does not have a base class to put the register directive)
            Dim RegisterDirective As New StringBuilder("<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbNewLine)
            ' The tag prefix is the application name and the tag name the class name, so the tag
            ' reads application name, a colon, then class name.
            RegisterDirective.Replace("${TagPrefix}", tmpApplicationName)
            RegisterDirective.Replace("${TagName}", tmpClassName)
            RegisterDirective.Replace("${Src}", pageCodeInFrontFullFilePath)
            Dim ParsedContent As String = "" ' the register tag is only appended to ASP source code if the same tag doesn't already exist in the compositor's content

            ' The check lowercases both texts and looks for the whole directive, including its
            ' trailing line break, in the trimmed prolog.
            If Not Me.PageProlog.ToLower.Trim.Contains(RegisterDirective.ToString.ToLower) Then
                Me.uiPageWriter.AddDirective(RegisterDirective.ToString)
            End If

            ' Sets the id and runat attributes first, then copies the remaining attributes except
            ' the exclusions, before the tag is written.
            Me.AddIdAndRunat(Me.controlId)
            Me.ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)

            If withClosedTag Then
                Me.uiWriter.RenderBeginAndEndTags(tmpApplicationName & ":" & tmpClassName, False)
            Else
                Me.uiWriter.RenderBeginTag(tmpApplicationName & ":" & tmpClassName)
            End If

        End Sub

        Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
            ' Closes the tag opened by RenderPredecessor, using the same application and class
            ' names.
            Dim tmpApplicationName As String = ApplicationFunctions.GetApplicationName()
            Dim tmpClassName As String = GetPageClassName()
            Me.uiWriter.WriteEndTag(tmpApplicationName & ":" & tmpClassName)
        End Sub

        Protected Overridable Sub RenderStandardRegisterDirectives()
            ' Add the register tag for the base class control 
            Dim tmpNameSpace As String = ApplicationNameSpace
            Dim tmpAssemblyName As String = ApplicationFunctions.GetApplicationName()

            Const BASE_CLASS_TAG_PREFIX As String = "BaseClasses"
            Const BASE_CLASS_TAG_NAMESPACE As String = "BaseClasses.Web.UI.WebControls"
            Const BASE_CLASS_TAG_ASSEMBLY As String = "BaseClasses"

            ' Registers the shared base-class controls under the "BaseClasses" tag prefix.
            Me.uiPageWriter.AddDirective("<%@ Register Tagprefix=""" & BASE_CLASS_TAG_PREFIX & """ Namespace=""" & BASE_CLASS_TAG_NAMESPACE & """ Assembly=""" & BASE_CLASS_TAG_ASSEMBLY & """ %>")

            ' The template's Assembly attribute is filled only for project types whose template
            ' has it; elsewhere that Replace finds nothing.
            Dim templateTagDirective As New StringBuilder(Me.GetAspRegisterDirective())
            templateTagDirective.Replace("${TagPrefix}", "Selectors")
            templateTagDirective.Replace("${NameSpace}", tmpNameSpace)
            templateTagDirective.Replace("${Assembly}", tmpAssemblyName)
            Me.uiPageWriter.AddDirective(templateTagDirective.ToString)

            ' Add register tag for this Assembly 
            If HasTableOrRecordControls() Then
                templateTagDirective = New StringBuilder(Me.GetAspRegisterDirective())
                templateTagDirective.Replace("${TagPrefix}", ApplicationFunctions.GetApplicationName())
                templateTagDirective.Replace("${NameSpace}", tmpNameSpace & ".UI.Controls." & Me.GetSafeClassName)
                templateTagDirective.Replace("${Assembly}", tmpAssemblyName)
                Me.uiPageWriter.AddDirective(templateTagDirective.ToString)
            End If
        End Sub

        ''' <summary>
        ''' True as soon as one compositor with a Type attribute has TABLE or RECORD in any case;
        ''' False with no definition or no compositors.
        ''' </summary>
        Protected Overridable Function HasTableOrRecordControls() As Boolean
            Dim HasTableControl As Boolean = False
            If Me.PanelDefinition Is Nothing Then
                Return False
            End If
            ' Let us find that the Cdf has RecordControl or Not 

            Dim compositors() As ComponentAttributeGroup = Me.PanelDefinition.GetCompositors("")
            If (compositors Is Nothing OrElse compositors.Length <= 0) Then
                Return False
            End If

            Dim cmptor As Cdf.ComponentAttributeGroup

            For Each cmptor In compositors
                If cmptor.IsAttributePresent("Type") Then
                    Dim compositorType As String = cmptor.GetAttribute("Type", Nothing)

                    If compositorType.Equals("TABLE", StringComparison.InvariantCultureIgnoreCase) OrElse compositorType.Equals("RECORD", StringComparison.InvariantCultureIgnoreCase) Then
                        ' We have a table and record control
                        HasTableControl = True
                        Exit For
                    End If
                End If
            Next

            Return HasTableControl
        End Function

        Protected Overridable Sub RenderAjaxControlToolKitRegisterDirectives()
            ' Adds the toolkit Register directive to the page writer.
            Dim templateTagDirective As New StringBuilder(Me.GetAjaxControlToolKitRegisterDirective)
            If Not templateTagDirective Is Nothing Then
                Me.uiPageWriter.AddDirective(templateTagDirective.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Turns raw content with GEN tags into ASPX: empty input gives "", content without GEN or
        ''' ASP tags comes back unchanged, and otherwise each top-level tag is converted and wrapped
        ''' in Enter-key capture tags.
        ''' </summary>
        Friend Overridable Function GENToASPConverter(ByVal rawCode As String) As String
            If rawCode Is Nothing OrElse rawCode.Trim.Equals("") Then
                Return ""
            End If
            'STEP 1 parse the raw code
            Dim ASPXParser As New Parser.ASPXParser
            ASPXParser.Parse(rawCode)
            Dim getGenStatements As ArrayList
            'STEP 2 get the list of all gen tags
            getGenStatements = ASPXParser.GenAndAspInAllDomLevel

            If getGenStatements Is Nothing OrElse getGenStatements.Count <= 0 Then
                'there are no gen tags in this file (nested compositor), so dont convert and
                'return the file as is
                Return rawCode ' Don't convert the end of lines since, we have already added "vbCrLf" to every compositor while assigning to rawCode
            End If

            Try
                Dim curUIWriter As New AspxTextWriter(New System.IO.StringWriter)
                Dim rootTag As Parser.Tag = ASPXParser.GetRoot
                Dim parentCDF As Cdf.ComponentDefinition = Me.PanelDefinition
                ' Let's find comma separated values for EnterKey attributes in compositors
                Dim captureEnterKeyIds As New ArrayList
                Dim allGenOrASPXTags As ArrayList = ASPXParser.GetAllGenOrASPXTagsFromRoot
                ' Enter-key targets are gathered from the compositors whose names match the
                ' identifiers of GEN or ASPX tags in the content.
                For Each tag As Parser.Tag In allGenOrASPXTags
                    If PanelDefinition.IsCompositorExisting(tag.Identifier) Then
                        Dim comp As Cdf.ComponentAttributeGroup = PanelDefinition.GetCompositor(tag.Identifier)
                        ' The list is split on commas, trimmed, and empty or repeated ids are
                        ' skipped: " A, ,B,A" gives A and B.
                        Dim enterKeyIds As String() = comp.GetPropertyString("EnterKeyCaptureToButton", True, "").Split(","c)
                        For Each s As String In enterKeyIds
                            If Not s.Trim = "" Then
                                If Not captureEnterKeyIds.Contains(s.Trim) Then
                                    captureEnterKeyIds.Add(s.Trim)
                                End If
                            End If
                        Next
                    End If
                Next

                ' Begin tags are written in reverse and end tags in order, so for A and B the
                ' output is begin B, begin A, content, end A, end B, and each pair nests.
                For i As Integer = captureEnterKeyIds.Count - 1 To 0 Step -1
                    curUIWriter.InnerWriter.WriteLine("<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControlRecursively(""" + captureEnterKeyIds(i).ToString + """))%>")
                Next

                For Each itagElement As Parser.Tag In rootTag.ChildTags
                    ConvertTagsToASPX(itagElement, curUIWriter)
                Next

                For i As Integer = 0 To captureEnterKeyIds.Count - 1
                    curUIWriter.InnerWriter.WriteLine("<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControlRecursively(""" + captureEnterKeyIds(i).ToString + """))%>")
                Next
                ' The converted text is returned only when every step succeeded; any exception
                ' makes the method return the raw code instead.
                Return curUIWriter.InnerWriter.ToString
            Catch ex As Exception
                'hide any conversion error that might occur.
            Finally
                ' The parser is disposed on every path, including the early return of the
                ' converted text.
                ASPXParser.Dispose()
            End Try
            Return rawCode
        End Function

        ''' <summary>
        ''' Recursive step of GENToASPConverter; closing tags are skipped because each branch writes
        ''' its own end text, and any exception stops the conversion silently with whatever was
        ''' already written.
        ''' </summary>
        Friend Sub ConvertTagsToASPX(ByVal rootTag As Parser.Tag, ByVal curUIWriter As AspxTextWriter)
            Try
                If Not rootTag.HasChildTags Then
                    ' A GEN tag without children is rendered whole by its component, built by the
                    ' factory from the tag and the panel definition.
                    If rootTag.Prefix IsNot Nothing AndAlso rootTag.Prefix.Equals("GEN", StringComparison.InvariantCultureIgnoreCase) AndAlso
                        rootTag.TagType <> Parser.TagType.ClosedTags Then
                        'get the corresponding Gen object
                        Dim ImlTagComponent As ImlBaseComponent = ImlComponentFactory.GetImlComponent(rootTag, Me.PanelDefinition)
                        Dim tmpText As String = ImlTagComponent.RenderTags(Me.uiPageWriter)
                        curUIWriter.Write(tmpText)
                    ElseIf rootTag.TagType <> Parser.TagType.ClosedTags Then
                        rootTag.WriteFullTagValueWithChild(curUIWriter)
                    End If
                ElseIf rootTag.Prefix IsNot Nothing AndAlso rootTag.Prefix.Equals("GEN", StringComparison.InvariantCultureIgnoreCase) Then
                    'get the corresponding Gen object
                    Dim ImlTagComponent As ImlBaseComponent = ImlComponentFactory.GetImlComponent(rootTag, Me.PanelDefinition)

                    'retrieve the aspx tag content for the current gen tag
                    curUIWriter.Write(ImlTagComponent.RenderBeginTags(Me.uiPageWriter))

                    For Each itagElement As Parser.Tag In rootTag.ChildTags
                        If Not itagElement.TagType = Parser.TagType.ClosedTags Then
                            ConvertTagsToASPX(itagElement, curUIWriter)
                        End If
                    Next
                    ImlTagComponent.ResetUIWriter()

                    Dim tmpText As String = ImlTagComponent.RenderEndTags(Me.uiPageWriter)
                    curUIWriter.Write(tmpText)
                Else
                    ' A non-GEN tag with children keeps its own open and close text, and its
                    ' children are converted in between.
                    curUIWriter.Write(rootTag.Value)
                    'write all child text -- dont convert gen tags to ASP, but write the raw text
                    For Each itagElement As Parser.Tag In rootTag.ChildTags
                        If Not itagElement.TagType = Parser.TagType.ClosedTags Then
                            ConvertTagsToASPX(itagElement, curUIWriter)
                        End If
                    Next
                    curUIWriter.Write(rootTag.CloseTag.ToString)
                End If
            Catch ex As Exception
                'hide any conversion error that might occur.
            End Try
        End Sub

#End Region

    End Class

End Namespace
