' Generates the page-level ASP.NET output for a panel: the @Page directive, the markup around the
' form tag, and the safe and controls code-behind files. RenderControlDirective fills tokens in a
' directive template using the code language, the NamingPolicy file names and the designer
' culture. RenderPassthroughText first writes the literal text through the base class. When that
' text contains a form tag, it adds an RTL script call and, on framework versions other than 2.0
' and 4.0, a ScriptManager. Both code-behind generators catch any failure and add a message with
' its inner-exception chain to the caller's list instead of throwing.
Imports System.Web.UI
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports BaseClasses.Web
Imports System.Web

Namespace Designer.MigrationCodeGenerator

    Friend Class ImlPageComponent
        Inherits ImlBasePanelComponent

        ''' <summary>
        ''' Case-insensitive test that finds literal text opening a form element. It matches
        ''' anywhere in the text, not only at the start.
        ''' </summary>
        Private Shared RegexForm As Regex = New Regex("<form", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        ''' <summary>
        ''' Finds a ScriptManager already written in the same literal text, so a second one is not
        ''' inserted.
        ''' </summary>
        Private Shared RegexAsp As Regex = New Regex("asp:ScriptManager", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Left empty, so a page writes no primary tag of its own at this level.
        ''' </summary>
        Protected Overrides Sub RenderPrimaryTag()
        End Sub

        Protected Overrides Sub RenderCodeInFrontPrologue()
            MyBase.RenderCodeInFrontPrologue()
        End Sub

        ''' <summary>
        ''' Replaces the base epilogue with a single blank line.
        ''' </summary>
        Protected Overrides Sub RenderCodeInFrontEpilogue()
            uiWriter.WriteLine("")
        End Sub

        Protected Overrides Sub RenderControlDirective()
            Dim pageDirective As New StringBuilder(GetPageDirectiveTemplate())
            ' Only VB and C# replace the language token; any other language leaves ${CodeLanguage}
            ' unchanged in the directive.
            Select Case AppCodeLanguage
                Case System.Management.CodeLanguage.VB
                    pageDirective.Replace("${CodeLanguage}", "vb")
                Case System.Management.CodeLanguage.CSharp
                    pageDirective.Replace("${CodeLanguage}", "C#")
            End Select
            pageDirective.Replace("${GenFileName}", GetGenCodeBehindFileName())
            pageDirective.Replace("${CodeBehindFile}", GetSafeCodeBehindFileName())
            pageDirective.Replace("${SafeClassName}", GetSafeClassName())
            ' For an ApplicationNameSpace of MyApp this gives MyApp.UI.
            pageDirective.Replace("${AppNameSpace}", ApplicationNameSpace & ".UI")

            ' The culture comes from the designer session item DesignerCulture, not from the page
            ' definition.
            Dim cultureName As String = SessionState.ItemAsString("DesignerCulture")
            pageDirective.Replace("${CultureName}", cultureName)

            uiWriter.AddDirective(pageDirective.ToString)
        End Sub

        Protected Overrides Sub RenderPassthroughText(ByVal passthroughText As System.Xml.XmlText, Optional ByRef isScriptManagerAdded As Boolean = False)
            MyBase.RenderPassthroughText(passthroughText)
            ' The base text is written first, so the script call comes right after the form
            ' opening. RTL themes get setRTL() and all other form text gets clearRTL().
            If RegexForm.IsMatch(passthroughText.Value) AndAlso SharedUtils.IsAppThemeRightToLeft(SharedUtils.GetApplicationDirectory(), Nothing) Then
                uiWriter.WriteLine("<script language=""JavaScript"" type=""text/javascript"">setRTL()</script>")
            ElseIf RegexForm.IsMatch(passthroughText.Value) Then
                uiWriter.WriteLine("<script language=""JavaScript"" type=""text/javascript"">clearRTL()</script>")
            End If

            ' Version 2.0 skips this block and 4.0 leaves at once, so the ScriptManager logic runs
            ' only for the remaining framework versions.
            If AppInfoSettings.Current.GetFrameworkFromString() <> DesignerSettings.WhichFrameworkVersion.v2_0 Then
                If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    Exit Sub
                End If

                ' Or (not OrElse) evaluates all three options. The ScriptManager is skipped only
                ' when smooth panel update, image popups and string popups are all off; each one
                ' defaults to on.
                If Not (AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", True) Or _
                    AppInfoSettings.Current.GetOptionBoolean("ImageFieldPopup", "GeneralAppOptions/WebPageOptions/PopupImageControls", True) Or _
                    AppInfoSettings.Current.GetOptionBoolean("DisplayPopupForStringField", "GeneralAppOptions/WebPageOptions/PopupTextControls", True)) Then
                    Exit Sub
                End If
                ' isScriptManagerAdded is ByRef so the caller learns that a manager was inserted,
                ' and later form text adds no other.
                If RegexForm.IsMatch(passthroughText.Value) AndAlso Not RegexAsp.IsMatch(passthroughText.Value) AndAlso Not isScriptManagerAdded Then
                    uiWriter.Indent += 2
                    uiWriter.WriteLine("<asp:ScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" />")
                    isScriptManagerAdded = True
                End If
            End If
        End Sub

        Friend Overrides Function GetCodeInFrontFileName() As String
            ' Example: a panel named Orders becomes Orders, then a dot, then the page extension
            ' that NamingPolicy returns for the app language.
            Dim name As String = GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, AppCodeLanguage)
            Return name
        End Function

        Friend Overrides Function GetGenCodeBehindFileName() As String
            ' The class name comes from the panel name through NamingPolicy, so this name differs
            ' from the safe code-behind name built below.
            Dim name As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName()) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageGeneratedClass, AppCodeLanguage)
            Return name
        End Function

        Friend Overrides Function GetSafeCodeBehindFileName() As String
            Dim compExtension As String = NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageSafeClass, AppCodeLanguage)
            Dim name As String = GetPanelName() & "." & compExtension
            Return name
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
            Return ""
        End Function

        Protected Overrides Sub CreateOrUpdate20CodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            ' Because of AndAlso, the Type attribute is read only when regeneration is due. The
            ' comparison ignores case, so Page and page both qualify.
            Dim isPageComponent As Boolean = (ShouldRegenerate() AndAlso PanelDefinition.GetSelfAttribute("Type", Nothing).Equals("Page", StringComparison.OrdinalIgnoreCase))
            If isPageComponent Then
                Dim safeCodeBehindFileName As String = Me.GetSafeCodeBehindFilePath()
                Try
                    Dim codeBehind As String = codeBehindGenerator.GeneratePageCodeBehind(PanelDefinition)
                    UpdatePageCodeBehindFile(safeCodeBehindFileName, codeBehind, True, incrementDelegate)
                Catch ex As Exception
                    ' Example: an outer message A with an inner message B gives "Failed to
                    ' generate the file X.A", a line break, then B. The error is recorded, not
                    ' rethrown.
                    Dim errMessage As String = "Failed to generate the file " & safeCodeBehindFileName & "." & ex.Message
                    While Not IsNothing(ex.InnerException)
                        ex = ex.InnerException
                        errMessage = errMessage & vbCrLf & ex.Message
                    End While
                    messages.Add(errMessage)
                End Try
            End If
        End Sub

        Protected Overrides Sub Create20ControlsCodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            Dim controlsCodeBehind As String = Me.GetCodeBehindControlsFile()
            ' Unlike the safe code-behind, the controls file is regenerated without checking the
            ' Type attribute.
            Dim generate As Boolean = ShouldRegenerate()
            If generate Then
                Try
                    Dim controlsCode20 As String = codeBehindGenerator.GeneratePageAllControls(PanelDefinition)
                    Me.UpdateControlsCodeBehindFile(controlsCodeBehind, controlsCode20, True, incrementDelegate)
                Catch ex As Exception
                    Dim errMessage As String = "Failed to generate the file " & controlsCodeBehind & "." & ex.Message
                    While Not IsNothing(ex.InnerException)
                        ex = ex.InnerException
                        errMessage = errMessage & vbCrLf & ex.Message
                    End While
                    messages.Add(errMessage)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Does nothing, in line with GetInterfaceName and GetControlsInterfaceFile returning empty
        ''' strings: pages produce no controls interface.
        ''' </summary>
        Protected Overrides Sub Create20ControlsInterfaces(ByVal messages As IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        End Sub

        Friend Overrides Function GetControlsInterfaceFile() As String
            Return ""
        End Function
    End Class

End Namespace
