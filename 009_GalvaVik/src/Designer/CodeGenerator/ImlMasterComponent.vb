' Generates the code-front directives for a master page component and supplies the master page
' file names and file types that the shared component code asks for. RenderControlDirective fills
' a master directive template, picking the small or large variant by the panel's DeviceSize, and
' hands the text to uiPageWriter. RenderDirectivesForSP adds the SharePoint register and import
' directives, but only for a SharePoint default master. Of the code-behind steps, only the
' controls file is generated, through the XSLT generator; the other steps are empty, and a
' generation failure goes into the messages list instead of being thrown.
#Region " Imports "

Imports System.IO
Imports System.Text
Imports System.Management
Imports BaseClasses.Utils

#End Region

Namespace Designer.CodeGenerator
    Class ImlMasterComponent
        Inherits ImlComponent

        ''' <summary>
        ''' The empty override means a master component writes no primary tag of its own into the
        ''' code-front output.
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

        ''' <summary>
        ''' Returns True only after adding the SharePoint directives. That happens when the
        ''' application is a SharePoint web application, a sibling .xml design file exists, and that
        ''' definition's Type is Master and its SubType is SharePointDefault. The design file name
        ''' and DisplayName must also not mark it as the mobile master. In every other case nothing
        ''' is added and the result is False.
        ''' </summary>
        Protected Overrides Function RenderDirectivesForSP() As Boolean
            Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                ' The design definition sits next to the code-front file with an .xml extension.
                ' For example, "C:\App\Main.master" becomes "C:\App\Main.xml"; everything after
                ' the last dot is replaced.
                Dim designFile As String = GetCodeInFrontFilePath()
                If Not designFile Is Nothing AndAlso designFile.IndexOf(".") > 0 Then
                    designFile = designFile.Substring(0, designFile.LastIndexOf(".")) & ".xml"
                Else
                    ' With no usable path the name is set to empty, so the File.Exists check below
                    ' is False and the method returns False.
                    designFile = ""
                End If
                If File.Exists(designFile) Then
                    Dim definition As GalvaVik.Designer.Cdf.ComponentDefinition = CacheUtils.CreateComponentDefinition(designFile)
                    ' DisplayName defaults to an empty string, so the Equals call in the condition
                    ' below works even when the attribute is absent.
                    Dim displayName As String = ""
                    If Not IsNothing(definition) AndAlso definition.IsSelfAttributeExisting("DisplayName") Then
                        displayName = definition.GetSelfAttribute("DisplayName")
                    End If
                    If Not definition Is Nothing _
                        AndAlso definition.IsSelfAttributeExisting("Type") AndAlso definition.IsSelfAttributeExisting("SubType") _
                        AndAlso definition.GetSelfAttribute("Type") = GalvaVik.Designer.Cdf.Generated.ComponentType.Master.ToString _
                        AndAlso definition.GetSelfAttribute("SubType") = "SharePointDefault" _
                        AndAlso Not designFile.EndsWith("SharePointMobile.xml") AndAlso Not displayName.Equals("SharePointMobile") Then
                        ' render the master page sp header
                        Dim appNameSpace As String = ApplicationNameSpace
                        Dim appName As String = ApplicationFunctions.GetApplicationName()
                        ' additional register on each code-front page
                        uiPageWriter.AddDirective("<%@ Register Tagprefix=""BaseClasses"" Namespace=""BaseClasses.Web.UI.WebControls"" Assembly=""BaseClasses"" %>")

                        ' Each register directive starts from a fresh copy of the template, and
                        ' its three placeholders are replaced with the tag prefix, namespace and
                        ' full assembly name.
                        Dim sb As New System.Text.StringBuilder(GetAspRegisterDirective())
                        sb.Replace("${TagPrefix}", "SharePoint")
                        sb.Replace("${NameSpace}", "Microsoft.SharePoint.WebControls")
                        sb.Replace("${Assembly}", "Microsoft.SharePoint, Version=12.0.0.0, Culture=neutral, PublicKeyToken=71e9bce111e9429c")
                        uiPageWriter.AddDirective(sb.ToString())

                        sb = New System.Text.StringBuilder(GetAspRegisterDirective())
                        sb.Replace("${TagPrefix}", "Utilities")
                        sb.Replace("${NameSpace}", "Microsoft.SharePoint.Utilities")
                        sb.Replace("${Assembly}", "Microsoft.SharePoint, Version=12.0.0.0, Culture=neutral, PublicKeyToken=71e9bce111e9429c")
                        uiPageWriter.AddDirective(sb.ToString())

                        sb = New System.Text.StringBuilder(GetAspRegisterDirective())
                        sb.Replace("${TagPrefix}", "WebPartPages")
                        sb.Replace("${NameSpace}", "Microsoft.SharePoint.WebPartPages")
                        sb.Replace("${Assembly}", "Microsoft.SharePoint, Version=12.0.0.0, Culture=neutral, PublicKeyToken=71e9bce111e9429c")
                        uiPageWriter.AddDirective(sb.ToString())

                        ' User control registers use Src instead of Namespace and Assembly, so
                        ' they are built from an inline template that has a TagName placeholder.
                        sb = New System.Text.StringBuilder("<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbNewLine)
                        sb.Replace("${TagPrefix}", "wssuc")
                        sb.Replace("${TagName}", "Welcome")
                        sb.Replace("${Src}", "~/_controltemplates/Welcome.ascx")
                        uiPageWriter.AddDirective(sb.ToString())

                        sb = New System.Text.StringBuilder("<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbNewLine)
                        sb.Replace("${TagPrefix}", "wssuc")
                        sb.Replace("${TagName}", "DesignModeConsole")
                        sb.Replace("${Src}", "~/_controltemplates/DesignModeConsole.ascx")
                        uiPageWriter.AddDirective(sb.ToString())

                        ' Import directives make these SharePoint namespaces available in the
                        ' master's markup without qualification.
                        sb = New System.Text.StringBuilder("<%@ Import Namespace=""${NameSpace}"" %>" & vbNewLine)
                        sb.Replace("${NameSpace}", "Microsoft.SharePoint")
                        uiPageWriter.AddDirective(sb.ToString())

                        sb = New System.Text.StringBuilder("<%@ Import Namespace=""${NameSpace}"" %>" & vbNewLine)
                        sb.Replace("${NameSpace}", "Microsoft.SharePoint.ApplicationPages")
                        uiPageWriter.AddDirective(sb.ToString())
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds the master directive and adds it to the page writer. The size defaults to Large
        ''' and becomes Small only when DeviceSize reads "SMALL" in any letter case.
        ''' </summary>
        Protected Overrides Sub RenderControlDirective()
            Dim viewConstant As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large
            If PanelDefinition.IsSelfAttributeExisting("DeviceSize") AndAlso StringUtils.InvariantUCase(PanelDefinition.GetSelfAttribute("DeviceSize")).Equals("SMALL") Then
                viewConstant = Cdf.Constants.DeviceSizeEnum.Small
            End If

            Dim directive As New System.Text.StringBuilder(GetMasterDirectiveTemplate(viewConstant))
            ' Only VB and C# set the language; for any other value the ${CodeLanguage} placeholder
            ' stays in the directive text.
            Select Case AppCodeLanguage
                Case CodeLanguage.VB
                    directive.Replace("${CodeLanguage}", "vb")
                Case CodeLanguage.CSharp
                    directive.Replace("${CodeLanguage}", "C#")
            End Select
            ' The generated class file, the safe class file and the class name come from this
            ' component's own overrides, so any change to the naming methods below changes the
            ' directive too.
            directive.Replace("${GenFileName}", GetGenCodeBehindFileName())
            directive.Replace("${CodeBehindFile}", GetSafeCodeBehindFileName())
            directive.Replace("${SafeClassName}", GetSafeClassName())
            directive.Replace("${AppNameSpace}", ApplicationNameSpace & ".UI")
            ' The culture is read from the designer session on every render, so the directive
            ' reflects the culture that is current at build time.
            directive.Replace("${CultureName}", SessionState.ItemAsString("DesignerCulture"))


            uiPageWriter.AddDirective(directive.ToString)
        End Sub

        ''' <summary>
        ''' The code-front name is the panel name plus the master extension for the application's
        ''' code language.
        ''' </summary>
        Friend Overrides Function GetCodeInFrontFileName() As String
            Dim fileName As String = GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Master, AppCodeLanguage)
            Return fileName
        End Function

        ''' <summary>
        ''' Unlike the code-front and safe class names, the generated class file name passes the
        ''' panel name through NamingPolicy.GetGenCodeBehindClassName first.
        ''' </summary>
        Friend Overrides Function GetGenCodeBehindFileName() As String
            Dim fileName As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.MasterGeneratedClass, AppCodeLanguage)
            Return fileName
        End Function

        ''' <summary>
        ''' The safe code-behind file uses the plain panel name with the master safe class
        ''' extension.
        ''' </summary>
        Friend Overrides Function GetSafeCodeBehindFileName() As String
            Dim fileName As String
            Dim extn As String = NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.MasterSafeClass, AppCodeLanguage)
            fileName = GetPanelName() & "." & extn
            Return fileName
        End Function

        Friend Overrides Function GetCodeInFrontFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.Master
        End Function

        Friend Overrides Function GetGenCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.MasterGeneratedClass
        End Function

        Friend Overrides Function GetSafeCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
            Return NamingPolicy.GeneratedFileType.MasterSafeClass
        End Function

        Friend Overrides Function GetInterfaceName() As String
            ' We don't generate an interface for the panel.
            Return ""
        End Function

        ''' <summary>
        ''' Empty, so the safe code-behind file for a master is neither created nor updated by this
        ''' component.
        ''' </summary>
        Protected Overrides Sub CreateOrUpdate20CodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        End Sub

        ''' <summary>
        ''' Writes the controls code-behind file when ShouldRegenerate allows it. Unlike the page
        ''' component, this version does not check for build cancellation first.
        ''' </summary>
        Protected Overrides Sub Create20ControlsCodeBehind(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            Dim fileName As String = GetCodeBehindControlsFile()

            Dim shouldRegenerateControls As Boolean = ShouldRegenerate()
            If shouldRegenerateControls Then
                Try
                    Dim update20Code As String = codeBehindGenerator.GeneratePageAllControls(PanelDefinition, fileName)
                    UpdateControlsCodeBehindFile(fileName, update20Code, True, incrementDelegate)
                Catch ex As Exception
                    Dim msg As String = "Failed to generate the code behind file " & fileName & "." & ex.Message
                    Do Until IsNothing(ex.InnerException)
                        ex = ex.InnerException
                        msg &= vbCrLf & ex.Message
                    Loop
                    ' The failure is recorded and not rethrown, so the build goes on with the
                    ' other components.
                    messages.Add(msg)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Empty, so no controls interface is generated for a master.
        ''' </summary>
        Protected Overrides Sub Create20ControlsInterfaces(ByVal messages As System.Collections.IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        End Sub

        Friend Overrides Function GetControlsInterfaceFile() As String
            ' We don't generate an interface for the panel.
            Return ""
        End Function
    End Class
End Namespace
