' Generates the code-front page directive and the code-behind files for a page component.
' RenderControlDirective fills the page directive template with the code language, the code-behind
' attribute name, file names, namespace, culture, master page and an HTML-encoded title, and may
' add a script manager directive first. The two code-behind steps run the XSLT generator only when
' ShouldRegenerate allows it, stop early if the build was cancelled, and turn any exception into a
' message instead of stopping the build. InitializeState resets and rebuilds layoutDef from the
' definition's layout string before rendering.
#Region " Imports "

Imports System.IO
Imports System.Text
Imports System.Management
Imports BaseClasses.Utils

#End Region

Namespace Designer.CodeGenerator
    Class ImlPageComponent
        Inherits ImlComponent

        ''' <summary>
        ''' The empty override means a page writes no primary tag; its output is the directive and
        ''' the markup written by other steps.
        ''' </summary>
        Protected Overrides Sub RenderPrimaryTag()

        End Sub

        Protected Overrides Sub RenderCodeInFrontPrologue()
            MyBase.RenderCodeInFrontPrologue()
        End Sub

        ''' <summary>
        ''' Ends the code-front with a single blank line instead of calling the base epilogue.
        ''' </summary>
        Protected Overrides Sub RenderCodeInFrontEpilogue()
            uiPageWriter.WriteLine("")
        End Sub

        Private Shared RegexForm As New System.Text.RegularExpressions.Regex("<form", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
        Private Shared RegexAsp As New System.Text.RegularExpressions.Regex("asp:ToolkitScriptManager", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)

        ''' <summary>
        ''' Fills every placeholder in the page directive template and adds the result to the page
        ''' writer. Optional placeholders such as the master page and title are either filled or
        ''' removed, so none are left in the output.
        ''' </summary>
        Protected Overrides Sub RenderControlDirective()
            Dim directive As New System.Text.StringBuilder(GetPageDirectiveTemplate())
            Select Case AppCodeLanguage
                Case CodeLanguage.VB
                    directive.Replace("${CodeLanguage}", "vb")
                Case CodeLanguage.CSharp
                    directive.Replace("${CodeLanguage}", "C#")
            End Select

            ' Web application projects for .NET and for SharePoint get a "Codebehind" attribute;
            ' every other project type keeps "CodeFile". The attribute name goes into
            ' ${CodeBehindName}.
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType")
            Dim appTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
            Dim ccbSUffix As String = "CodeFile"
            If (appTypeNum = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appTypeNum = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                ccbSUffix = "Codebehind"
            End If
            directive.Replace("${CodeBehindName}", ccbSUffix)
            directive.Replace("${GenFileName}", GetGenCodeBehindFileName())
            directive.Replace("${CodeBehindFile}", GetSafeCodeBehindFileName())
            directive.Replace("${SafeClassName}", GetSafeClassName())
            directive.Replace("${AppNameSpace}", ApplicationNameSpace & ".UI")

            ' parse each page name find all the generated page title and replace it
            directive.Replace("${CultureName}", SessionState.ItemAsString("DesignerCulture"))

            ' These flags record whether the optional placeholders received a value. Any
            ' placeholder still unfilled is replaced with an empty string (the title with its attribute) after this block.
            Dim foundMasterPage As Boolean = False
            Dim foundPageTitle As Boolean = False
            ' MasterLayout is read with a Nothing default, so a present but empty attribute still
            ' leaves foundMasterPage False and the placeholder is cleared below.
            If Not PanelDefinition Is Nothing Then
                If PanelDefinition.IsSelfAttributeExisting("MasterLayout") Then
                    ' It is possible for Page Multiple to have multiple inpanels.  It uses the first panel to get the login name.
                    ' for Page Multiple, we should get the MasterLayout from the first innerpanel
                    Dim masterPage As String = PanelDefinition.GetSelfAttribute("MasterLayout", Nothing)
                    If Not masterPage Is Nothing Then
                        directive.Replace("${MasterPageFile}", masterPage)
                        foundMasterPage = True
                    End If
                End If

                ' ok to check for page title information
                If PanelDefinition.IsCompositorExisting("PageTitle") Then
                    Dim pageTitleComp As Cdf.ComponentAttributeGroup = PanelDefinition.GetCompositor("PageTitle", False)
                    ' A title is used only when the PageTitle compositor has Type LITERAL (in any
                    ' case) and a Text property; other title types leave the attribute to be
                    ' removed.
                    If pageTitleComp.IsAttributePresent("Type") AndAlso StringUtils.InvariantUCase(pageTitleComp.GetAttribute("Type", Nothing)).Equals("LITERAL") AndAlso pageTitleComp.IsPropertyExists("Text", True) Then
                        ' The resolved value is what gets encoded and written; the raw property
                        ' string read on the next line is not used in the directive.
                        Dim pageTitle As String = CommonUtils.GetResolvedValue(pageTitleComp.GetProperty("Text", True), False)
                        Dim isExpression As String = pageTitleComp.GetPropertyString("Text", True)
                        ' The title is encoded because it ends up inside a directive attribute.
                        ' For example, "Q&A <new>" becomes "Q&amp;A &lt;new&gt;", so quotes and
                        ' angle brackets cannot break the directive.
                        pageTitle = System.Web.HttpUtility.HtmlEncode(pageTitle)
                        directive.Replace("${PageTitleTemplate}", pageTitle)
                        foundPageTitle = True
                    End If
                End If
            End If

            ' for an application that is not using a master page
            If Not foundMasterPage Then
                ' Without a master layout, the ${MasterPageFile} placeholder is replaced with an
                ' empty string.
                directive.Replace("${MasterPageFile}", "")
            End If
            If Not foundPageTitle Then
                ' The whole attribute, including its leading space, is removed. This works only if
                ' the template has exactly ` Title="${PageTitleTemplate}"`; any other spacing
                ' would leave the placeholder in place.
                directive.Replace(" Title=""${PageTitleTemplate}""", "")
            End If

            ' If app type is framework 2 we add the asp script manager to all code-front pages.
            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                Dim scriptManagerDirective As New System.Text.StringBuilder(GetScriptManagerTemplate())
                uiPageWriter.AddDirective(scriptManagerDirective.ToString)
            End If


            uiPageWriter.AddDirective(directive.ToString)
        End Sub

        ''' <summary>
        ''' The code-front name is the panel name plus the page extension for the application's code
        ''' language.
        ''' </summary>
        Friend Overrides Function GetCodeInFrontFileName() As String
            Dim fileName As String = GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, AppCodeLanguage)
            Return fileName
        End Function

        ''' <summary>
        ''' The generated class file name passes the panel name through
        ''' NamingPolicy.GetGenCodeBehindClassName, unlike the other two file names.
        ''' </summary>
        Friend Overrides Function GetGenCodeBehindFileName() As String
            Dim fileName As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageGeneratedClass, AppCodeLanguage)
            Return fileName
        End Function

        Friend Overrides Function GetSafeCodeBehindFileName() As String
            Dim fileName As String
            Dim extn As String = NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageSafeClass, AppCodeLanguage)
            fileName = GetPanelName() & "." & extn
            Return fileName
        End Function

        Friend Overrides Function GetCodeInFrontFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.Page
        End Function

        Friend Overrides Function GetGenCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.PageGeneratedClass
        End Function

        Friend Overrides Function GetSafeCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.PageSafeClass
        End Function

        Friend Overrides Function GetInterfaceName() As String
            ' We don't generate an interface for the page class.
            Return ""
        End Function

        ''' <summary>
        ''' Creates or updates the safe page code-behind file. When a build stop has been requested,
        ''' it runs the cancel cleanup and writes nothing.
        ''' </summary>
        Protected Overrides Sub CreateOrUpdate20CodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            If DesignerUI.BuildMenuHandler.StopBuild Then
                DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                Exit Sub
            End If

            ' Regeneration also requires the definition's Type to be "Page", compared without
            ' case.
            Dim requiresPageFileGeneration As Boolean = ShouldRegenerate() AndAlso PanelDefinition.GetSelfAttribute("Type").Equals("Page", StringComparison.OrdinalIgnoreCase)
            If requiresPageFileGeneration Then
                Dim fileName As String = GetSafeCodeBehindFilePath()
                Try
                    Dim safeCodeBehind As String = codeBehindGenerator.GeneratePageCodeBehind(PanelDefinition, fileName)
                    UpdatePageCodeBehindFile(fileName, safeCodeBehind, True, incrementDelegate)
                    ' The table panel style is stored in shared state only after the file was
                    ' written; if generation throws, the earlier value stays.
                    Cdf.ComponentDefinitionRoutines.CurrentTablePanelStyle = PanelDefinition.GetAttributValueFromAttributeGroup("PanelStyle")
                Catch ex As Exception
                    ' The message joins the outer exception text with each inner exception text on
                    ' its own line, and is added to messages instead of being rethrown, so the
                    ' build continues.
                    Dim msg As String = "Failed to generate the page code behind file " & fileName & "." & ex.Message
                    Do Until IsNothing(ex.InnerException)
                        ex = ex.InnerException
                        msg &= vbCrLf & ex.Message
                    Loop
                    messages.Add(msg)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Writes the controls code-behind file, with the same cancel check, regeneration test and
        ''' error reporting as CreateOrUpdate20CodeBehind but without the Page type test.
        ''' </summary>
        Protected Overrides Sub Create20ControlsCodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            If DesignerUI.BuildMenuHandler.StopBuild Then
                DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                Exit Sub
            End If

            Dim fileName As String = GetCodeBehindControlsFile()

            Dim shouldRegenerateControls As Boolean = ShouldRegenerate()
            If shouldRegenerateControls Then
                Try
                    Dim update20Code As String = codeBehindGenerator.GeneratePageAllControls(PanelDefinition, fileName)
                    UpdateControlsCodeBehindFile(fileName, update20Code, True, incrementDelegate)
                    Cdf.ComponentDefinitionRoutines.CurrentTablePanelStyle = PanelDefinition.GetAttributValueFromAttributeGroup("PanelStyle")
                Catch ex As Exception
                    Dim msg As String = "Failed to generate the controls code behind file " & fileName & "." & ex.Message
                    Do Until IsNothing(ex.InnerException)
                        ex = ex.InnerException
                        msg &= vbCrLf & ex.Message
                    Loop
                    messages.Add(msg)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Empty, so no controls interface is generated for a page.
        ''' </summary>
        Protected Overrides Sub Create20ControlsInterfaces(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        End Sub

        Friend Overrides Function GetControlsInterfaceFile() As String
            ' We don't generate an interface for the page class.
            Return ""
        End Function

        ''' <summary>
        ''' Runs the base initialization, then clears _PageProlog and layoutDef, so state from an
        ''' earlier definition never carries over. A Nothing definition leaves both cleared.
        ''' </summary>
        Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition)
            MyBase.InitializeState(GenTag, compDefinition)
            _PageProlog = ""
            layoutDef = Nothing
            If compDefinition Is Nothing Then Exit Sub
            ' we cannot fail even if we have a bad cdf or layout string
            Dim layoutString As String = compDefinition.GetLayoutDefinition()
            ' The layout is parsed from the definition's layout string; the existing note says bad
            ' input must not make this step fail.
            layoutDef = LayoutDefinition.GetLayoutFromString(layoutString)
        End Sub

    End Class

End Namespace
