' Turns a component definition into generated C# or VB code-behind text by running one of two
' compiled XSLT stylesheets over it. InitializeCSXSL and InitializeVBXSL load those stylesheets
' once into Shared fields. The constructor, or initalizedInformation for the Shared copies only,
' validates and stores the application settings. Each Generate method picks the stylesheet that
' matches the code language and hands a code-type string to GenerateCodeFile. GenerateCodeFile
' builds a fresh XsltArgumentList from the settings, the component definition, application
' options, feature flags and UIFile, registers an XSLTCodeGenFunctions extension object, and
' returns the transform output as a string. The Base and Safe variants pass a class type to that
' one call through the instance's argument list.
Imports System.IO
Imports System
Imports System.Xml
Imports System.Reflection
Imports System.ComponentModel
Imports GalvaVik.Designer.DesignerUtils
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports GalvaVik.Designer.Vb.VBClass
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder


Namespace Designer.CodeGenerator

''' <summary>
''' Instances carry validated settings for one application. The Shared members hold the compiled
''' stylesheets and copies of the settings that every instance sees.
''' </summary>
Friend Class XSLTGenerator
    ''' <summary>
    ''' Checks run in a fixed order: application folder (non-blank, then existing), name, namespace,
    ''' then the language, and only for C# or VB the framework version and templates folder. The
    ''' first failing check throws a plain Exception. For example, a blank name fails before an
    ''' unsupported language is ever looked at. Nothing is assigned until every check has passed.
    ''' </summary>
    Friend Sub New(ByVal applicationFolder As String, _
                    ByVal applicationName As String, _
                    ByVal applicationNameSpace As String, _
                    ByVal codeLanguage As System.Management.CodeLanguage, _
                    ByVal dotNetFramework As DesignerSettings.WhichFrameworkVersion, _
                    ByVal lanrodexEdition As LANRODEXEditionEnum, _
                    ByVal dataAccessType As DataAccessTypeEnum, ByVal generationTemplatesFolder As String)

        If applicationFolder Is Nothing _
            OrElse applicationFolder.Trim() = "" Then
            Throw New Exception("The application folder " & applicationFolder & _
                                " cannot be empty or nothing.")
        End If

        ' Directory.Exists also returns False for a path that names a file or cannot be accessed,
        ' so those cases fail here too.
        If Not Directory.Exists(applicationFolder) Then
            Throw New Exception("The application folder does not exist.")
        End If

        If applicationName Is Nothing _
            OrElse applicationName.Trim() = "" Then
            Throw New Exception("The application name cannot be empty or nothing.")
        End If

        If applicationNameSpace Is Nothing _
            OrElse applicationNameSpace.Trim() = "" Then
            Throw New Exception("The application namespace cannot be empty or nothing.")
        End If

        Select Case codeLanguage
            Case System.Management.CodeLanguage.CSharp, System.Management.CodeLanguage.VB
                ' Framework versions 1.0 through 4.5 are accepted here. initalizedInformation
                ' accepts only 1.0, 1.1 and 2.0.
                If dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v1_0 AndAlso _
                    dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v1_1 AndAlso _
                    dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso _
                    dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso _
                    dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso _
                    dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v4_5 Then
                    Throw New Exception("The framework version " & dotNetFramework.ToString & _
                                        " is not supported.")
                End If

                ' The templates folder is checked after the framework version, so an unsupported
                ' version is reported even when this folder is also missing.
                If generationTemplatesFolder Is Nothing _
                    OrElse generationTemplatesFolder.Trim() = "" Then
                    Throw New Exception("The templates folder cannot be empty or nothing.")
                End If

                If Not Directory.Exists(generationTemplatesFolder) Then
                    Throw New Exception("The template folder " & generationTemplatesFolder & _
                                        " does not exist.")
                End If

                ' These instance properties are what GenerateCodeFile reads while building the
                ' template parameters for this generator.
                Me.ApplicationFolder = applicationFolder
                Me.ApplicationName = applicationName
                Me.ApplicationNameSpace = applicationNameSpace
                Me.CodeLanguage = codeLanguage
                Me.DotNetFramework = dotNetFramework
                Me.LanrodexEdition = lanrodexEdition
                Me.DataAccessType = dataAccessType
                Me.GenerationTemplatesFolder = generationTemplatesFolder

                'Temp code for old compatibility
                _AppDir = applicationFolder
                ' The Shared copies are overwritten by every constructor call and by
                ' initalizedInformation, so they hold whichever of those ran last.
                _AppName = applicationName
                _AppNamespace = applicationNameSpace
                _CodeLang = codeLanguage
                _FrameworkVersion = dotNetFramework
                _LANRODEXEdtion = lanrodexEdition
                _dbAccessType = dataAccessType
                _GenerationTemplateDir = generationTemplatesFolder
                ' The shared prefix is reset here; assigning UIFile later sets it again from the
                ' file extension.
                _sharedASCXPrefix = ""
            Case Else
                Throw New Exception("The language " & codeLanguage.ToString & _
                                    " is not supported.")
        End Select
    End Sub

    ''' <summary>
    ''' Loads the C# stylesheet into the Shared transform once; later calls return at once while the
    ''' flag is set. The flag is set only after Load succeeds, so a failed load leaves it False and
    ''' the next call tries again. Any exception is unwrapped down to its innermost InnerException,
    ''' and that exception is rethrown so the caller sees the root cause rather than the wrapper.
    ''' </summary>
    Friend Shared Sub InitializeCSXSL()
        Try
            If _XSLForCSLoaded Then
                Exit Sub
            End If

            Dim enableDocFuncs As Boolean = False

            ' The Boolean that XslCompiledTransform takes is its debug flag, so False compiles the
            ' stylesheet without debug information.
            _CSCodeXSLCT = New XslCompiledTransform(enableDocFuncs)
            Dim startTime As DateTime = DateTime.Now
            ' The file is found through SharedUtils.GetDesignerPath under CodeGenerator\Templates.
            ' _XSLTSettings enables document() and embedded script, and the XmlUrlResolver
            ' resolves xsl:include, xsl:import and document() URIs relative to the stylesheet.
            _CSCodeXSLCT.Load(SharedUtils.GetDesignerPath("\CodeGenerator\Templates", "MainCodeXSL.cs.xsl"), _XSLTSettings, New XmlUrlResolver)
            Dim timeTaken As TimeSpan = DateTime.Now.Subtract(startTime)
            ' The load time only goes to the console and affects nothing else.
            Console.WriteLine("'''''''''''LOADED Code - CS in" + timeTaken.TotalSeconds.ToString + "SECONDS")
            _XSLForCSLoaded = True

        Catch ex As Exception
            Dim inner As Exception = ex
            Do Until IsNothing(inner.InnerException)
                inner = inner.InnerException
            Loop
            Throw inner
        End Try
    End Sub

    ''' <summary>
    ''' Works like InitializeCSXSL but for the VB stylesheet with its own flag, so the two languages
    ''' load independently. The Generate methods pass the Shared transform straight to Transform, so
    ''' the method for the active language has to run before any of them.
    ''' </summary>
    Friend Shared Sub InitializeVBXSL()
        Try
            If _XSLForVBLoaded Then
                Exit Sub
            End If

            Dim enableDocFuncs As Boolean = False
            _VBCodeXSLCT = New XslCompiledTransform(enableDocFuncs)
            Dim startTime As DateTime = DateTime.Now
            _VBCodeXSLCT.Load(SharedUtils.GetDesignerPath("\CodeGenerator\Templates", "MainCodeXSL.vb.xsl"), _XSLTSettings, New XmlUrlResolver)
            Dim timeTaken As TimeSpan = DateTime.Now.Subtract(startTime)
            Console.WriteLine("'''''''''''LOADED Code - VB in" + timeTaken.TotalSeconds.ToString + "SECONDS")
            _XSLForVBLoaded = True
        Catch ex As Exception
            Dim inner As Exception = ex
            Do Until IsNothing(inner.InnerException)
                inner = inner.InnerException
            Loop
            Throw inner
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same checks in the same order as the constructor but writes only the Shared fields.
    ''' It neither sets instance properties nor resets _sharedASCXPrefix, so existing generator
    ''' instances keep their own settings.
    ''' </summary>
    Public Shared Sub initalizedInformation(ByVal applicationFolder As String, _
                ByVal applicationName As String, _
                ByVal applicationNameSpace As String, _
                ByVal codeLanguage As System.Management.CodeLanguage, _
                ByVal dotNetFramework As DesignerSettings.WhichFrameworkVersion, _
                ByVal lanrodexEdition As LANRODEXEditionEnum, _
                ByVal dataAccessType As DataAccessTypeEnum, ByVal generationTemplatesFolder As String)

        If applicationFolder Is Nothing _
            OrElse applicationFolder.Trim() = "" Then
            Throw New Exception("The application folder " & applicationFolder & _
                                " cannot be empty or nothing.")
        End If

        If Not Directory.Exists(applicationFolder) Then
            Throw New Exception("The application folder does not exist.")
        End If

        If applicationName Is Nothing _
            OrElse applicationName.Trim() = "" Then
            Throw New Exception("The application name cannot be empty or nothing.")
        End If

        If applicationNameSpace Is Nothing _
            OrElse applicationNameSpace.Trim() = "" Then
            Throw New Exception("The application namespace cannot be empty or nothing.")
        End If

        Select Case codeLanguage
            Case System.Management.CodeLanguage.CSharp, System.Management.CodeLanguage.VB
                ' The framework is checked before the templates folder, so a rejected version is
                ' reported even if the templates folder is missing.
                If dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v1_0 AndAlso _
                        dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v1_1 AndAlso _
                        dotNetFramework <> DesignerSettings.WhichFrameworkVersion.v2_0 Then
                    Throw New Exception("The framework version " & dotNetFramework.ToString & _
                                        " is not supported.")
                End If

                If generationTemplatesFolder Is Nothing _
                    OrElse generationTemplatesFolder.Trim() = "" Then
                    Throw New Exception("The templates folder cannot be empty or nothing.")
                End If

                If Not Directory.Exists(generationTemplatesFolder) Then
                    Throw New Exception("The template folder " & generationTemplatesFolder & _
                                        " does not exist.")
                End If

                _AppDir = applicationFolder
                _AppName = applicationName
                _AppNamespace = applicationNameSpace
                _CodeLang = codeLanguage
                _FrameworkVersion = dotNetFramework
                _LANRODEXEdtion = lanrodexEdition
                _dbAccessType = dataAccessType
                _GenerationTemplateDir = generationTemplatesFolder
            Case Else
                Throw New Exception("The language " & codeLanguage.ToString & _
                                    " is not supported.")
        End Select
    End Sub

    ''' <summary>
    ''' GenerateCodeFile passes the lower-cased member name, "enterprise" or "trial", to the
    ''' stylesheet as gEdition.
    ''' </summary>
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum LANRODEXEditionEnum
        Enterprise = 0
        Trial = 1
    End Enum

    ''' <summary>
    ''' GenerateCodeFile passes the lower-cased member name, "inline" or "storedprocedure", to the
    ''' stylesheet as gDataAccess.
    ''' </summary>
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum DataAccessTypeEnum
        Inline = 0
        StoredProcedure = 1
    End Enum

    ''' <summary>
    ''' The constructor and initalizedInformation fill these Shared settings. Each GenerateCodeFile
    ''' call replaces _CodeGenFuncs, and the UIFile setter writes _SharedUIFile and
    ''' _sharedASCXPrefix. Because they are Shared, the last writer from any instance wins.
    ''' </summary>
    Friend Shared _AppName As String
    Friend Shared _AppNamespace As String
    Friend Shared _AppDir As String
    Friend Shared _CodeLang As System.Management.CodeLanguage
    Friend Shared _FrameworkVersion As DesignerSettings.WhichFrameworkVersion
    Friend Shared _LANRODEXEdtion As LANRODEXEditionEnum
    Friend Shared _dbAccessType As DataAccessTypeEnum
    Friend Shared _GenerationTemplateDir As String
    Friend Shared _CodeGenFuncs As XSLTCodeGenFunctions
    Friend Shared _SharedUIFile As String
    Friend Shared _sharedASCXPrefix As String = ""
    'Temp code for old compatibility

    Private Shared _XSLForCSLoaded As Boolean
    ''' <summary>
    ''' There is one load flag per language, so loading the C# stylesheet does not count as loading
    ''' the VB one.
    ''' </summary>
    Private Shared _XSLForVBLoaded As Boolean = False

    ''' <summary>
    ''' Both arguments are True, which turns on the document() function and embedded script blocks
    ''' for both stylesheets loaded with these settings.
    ''' </summary>
    Private Shared _XSLTSettings As XsltSettings = New XsltSettings(True, True)
    ''' <summary>
    ''' These stay Nothing until the matching Initialize method loads them, and after that they are
    ''' reused for every generation.
    ''' </summary>
    Private Shared _CSCodeXSLCT As XslCompiledTransform
    Private Shared _VBCodeXSLCT As XslCompiledTransform

    ''' <summary>
    ''' Each GenerateCodeFile call replaces this list. Between calls it keeps the previous call's
    ''' parameters without gClassType, until a Base or Safe method adds one.
    ''' </summary>
    Private _XslArguments As XsltArgumentList = New XsltArgumentList


    ''' <summary>
    ''' These auto-properties are set only by the constructor. The Generate dispatch methods read
    ''' the CodeLanguage backing field _CodeLanguage directly instead of the property.
    ''' </summary>
    Private Property CodeLanguage() As System.Management.CodeLanguage
    Private Property ApplicationFolder() As String
    Private Property DotNetFramework() As DesignerSettings.WhichFrameworkVersion
    Private Property LanrodexEdition() As LANRODEXEditionEnum
    Private Property DataAccessType() As DataAccessTypeEnum
    Private Property ApplicationNameSpace() As String
    Private Property ApplicationName() As String
    Private Property GenerationTemplatesFolder() As String

    ''' <summary>
    ''' The setter does nothing when the value is unchanged, and VB's = treats Nothing and "" as
    ''' equal, so assigning "" on a fresh instance changes nothing. Any other change chooses the
    ''' .ascx prefix and then updates both the instance and the Shared copy of the file.
    ''' </summary>
    Friend Property UIFile() As String
        Get
            Return _UIFile
        End Get
        Set(ByVal value As String)
            If value = _UIFile Then
            Else
                ' The match ignores case and must start after position 0. "Orders.ascx" and
                ' "Orders.ASCX" get the prefix, but a bare ".ascx" takes the .aspx branch.
                If value.IndexOf(".ascx", StringComparison.OrdinalIgnoreCase) > 0 Then
                    _AscxPrefix = NamingPolicy.GetAscxControlNamePrefix()
                    'Changing _sharedASCXPrefix to public member
                    _sharedASCXPrefix = NamingPolicy.GetAscxControlNamePrefix()
                    'last line is just for Determining the OWnerType in replacing the Guids..
                Else
                    _AscxPrefix = ""
                    'Changing _sharedASCXPrefix to public member
                    _sharedASCXPrefix = ""
                    'last line is just for Determining the OWnerType in replacing the Guids..
                End If
                ' The Shared copy follows the latest value assigned on any instance.
                _SharedUIFile = value
                _UIFile = value
            End If
        End Set
    End Property
    Private _UIFile As String

    ''' <summary>
    ''' This is the prefix chosen by the UIFile setter; GenerateCodeFile passes it to the stylesheet
    ''' as gAscxNamePrefix.
    ''' </summary>
    Friend ReadOnly Property AscxPrefix() As String
        Get
            Return _AscxPrefix
        End Get
    End Property
    Private _AscxPrefix As String = "" 'Default for .aspx

    Private Property CodeGenFunctions() As XSLTCodeGenFunctions

#Region " Code Types "

    ''' <summary>
    ''' These strings reach the stylesheet as gCodeType. Each Generate method passes exactly one of
    ''' them.
    ''' </summary>
    Private Const PAGE As String = "Page"
    Private Const PAGECONTROLS As String = "PageControls"
    Private Const USERCONTROL As String = "UserControl"
    Private Const USERCTRLCONTROLS As String = "UserControlControls"
    Private Const IUSERCCONTROL As String = "IUserControl"

#End Region




    ''' <summary>
    ''' The template has to be loaded already and UIFile has to be set, because the file name is
    ''' read during the call. The component definition supplies the Layout, MasterLayout and
    ''' device-size values used for the parameters. The return value is the whole transform output
    ''' as text. Exceptions propagate to the caller. The Finally block always removes gClassType and
    ''' closes the writer, whether the call succeeds or fails.
    ''' </summary>
    Friend Function GenerateCodeFile(ByVal template As XslCompiledTransform, _
                                    ByVal CodeType As String, _
                                    ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        Dim ret As String = ""

        Dim retWriter As StringWriter = New StringWriter
        Try

            ' Each call builds a new argument list. Only the gClassType value set on the previous
            ' list by the Base and Safe methods is carried over; every other parameter the
            ' template needs must be added below.
            Dim classType As Object = _XslArguments.GetParam("gClassType", "")
            ' GetParam returns Nothing when no Base or Safe method set a class type, so "both"
            ' becomes the default.
            If classType Is Nothing Then
                classType = "both"
            End If
            ' A fresh list discards the previous call's parameters and extension object. Otherwise
            ' AddParam would throw ArgumentException for names that already exist.
            _XslArguments = New XsltArgumentList

            'Add params
            Dim appType As SharedUtils.ApplicationProjectType

            Dim appTypeStr As String

            ' For example, folder "C:\App" and Layout "Pages\Orders.html" give layoutPath
            ' "C:\App\Pages\Orders.html", so gCbfFolder becomes "C:\App\Pages".
            Dim layoutPath As String = Me.ApplicationFolder & "\" & cbf.GetSelfAttribute("Layout", Nothing)
            Dim folderPath As String = Path.GetDirectoryName(layoutPath)

            ' The constructor accepts only C# and VB, so on a constructed instance the prefix is
            ' "//" or "'".
            Select Case Me.CodeLanguage
                Case System.Management.CodeLanguage.CSharp
                    _XslArguments.AddParam("gCommentPrefix", "", "//")
                Case System.Management.CodeLanguage.VB
                    _XslArguments.AddParam("gCommentPrefix", "", "'")
                Case Else
                    _XslArguments.AddParam("gCommentPrefix", "", "")
            End Select
            ' On the new list these removals find nothing to remove; the add that follows supplies
            ' the value.
            _XslArguments.RemoveParam("gCbfFolder", "")
            _XslArguments.AddParam("gCbfFolder", "", folderPath)
            _XslArguments.RemoveParam("gAscxNamePrefix", "")

            Dim deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large
            Dim masterPage As String = ""
            Dim masterLayout As String = ""
            masterLayout = cbf.GetMasterLayout()
            deviceSize = Cdf.Constants.DeviceSizeEnum.Large
            ' When a MasterLayout attribute exists, the master page decides the device size. For
            ' example, "../Master Pages/Mobile.master" is reduced to "Mobile.master" before being
            ' passed to PageUtils.GetMasterPageDeviceSize.
            If cbf.IsSelfAttributeExisting("MasterLayout") Then
                masterPage = cbf.GetSelfAttribute("MasterLayout", Nothing)
                masterPage.Replace("/", "\")
                Dim masterPageName As String = masterPage.Replace("../Master Pages/", "")
                deviceSize = PageUtils.GetMasterPageDeviceSize(masterPageName, False)

                ' Only Small selects the mobile option path; every other size uses the web page
                ' options.
                Select Case deviceSize
                    Case Cdf.Constants.DeviceSizeEnum.Large
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                    Case Cdf.Constants.DeviceSizeEnum.Small
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/MobilePageOptions")
                    Case Cdf.Constants.DeviceSizeEnum.Small
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                    Case Else
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                End Select
            Else
                ' The comparison is exact and case-sensitive. "Large" keeps the web options, while
                ' "large" or any other non-null text is treated as Small with mobile options. A
                ' missing size keeps Large and web options.
                Dim pageDeviceSize As String = cbf.GetDeviceSize()
                If Not pageDeviceSize Is Nothing Then
                    If "Large".Equals(pageDeviceSize) Then
                        deviceSize = Cdf.Constants.DeviceSizeEnum.Large
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                    Else
                        deviceSize = Cdf.Constants.DeviceSizeEnum.Small
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/MobilePageOptions")
                    End If
                Else
                    _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                End If
            End If

            ' The enum name is lower-cased, so v4_5 is passed as "v4_5" and Trial as "trial".
            _XslArguments.AddParam("gNETFramework", "", _
                Me.DotNetFramework.ToString.ToLower)
            ' These option lookups always pass the Large device size, whatever size the page
            ' resolved to above.
            _XslArguments.AddParam("gEntityFramework", "", AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
            _XslArguments.AddParam("gEdition", "", Me.LanrodexEdition.ToString.ToLower)
            _XslArguments.AddParam("gDataAccess", "", _
                Me.DataAccessType.ToString.ToLower)
            _XslArguments.AddParam("gAppName", "", Me.ApplicationName)
            _XslArguments.AddParam("gAppFolder", "", Me.ApplicationFolder)
            _XslArguments.AddParam("gNamespace", "", Me.ApplicationNameSpace)
            ' These are the defaults for a full class. gClassType is "both" unless a Base or Safe
            ' method requested another value for this call.
            _XslArguments.AddParam("gClassOnly", "", False)
            _XslArguments.AddParam("gClassType", "", classType)
            _XslArguments.AddParam("gImportDataAccess", "", XSLTCodeGenFunctions.ShouldImportDataAccess())
            _XslArguments.AddParam("gAscxNamePrefix", "", Me.AscxPrefix)
            ' Each feature flag is looked up again on every call, so a change between generations
            ' shows up in the next one.
            _XslArguments.AddParam("gIsQuickButtonsEnabled", "", CommonUtils.IsFeatureEnabled("QuickButtons"))
            _XslArguments.AddParam("gIsAjaxEnabled", "", CommonUtils.IsFeatureEnabled("Ajax"))
            _XslArguments.AddParam("gIsAutoTypeAheadEnabled", "", CommonUtils.IsFeatureEnabled("AutoTypeAhead"))
            _XslArguments.AddParam("gIsRefreshButtonEnabled", "", CommonUtils.IsFeatureEnabled("RefreshButton"))
            _XslArguments.AddParam("gIsSmoothPanelUpdateEnabled", "", AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", Cdf.Constants.DeviceSizeEnum.Large))
            _XslArguments.AddParam("gIsPopupForImageFieldsEnabled", "", AppInfoSettings.Current.GetOptionValue("ImageFieldPopup", "GeneralAppOptions/WebPageOptions/PopupImageControls", Cdf.Constants.DeviceSizeEnum.Large))
            ' gDeviceSize comes from the layout path with ".html" replaced by ".xml". For example,
            ' "C:\App\Pages\Orders.html" is looked up as "C:\App\Pages\Orders.xml". This is
            ' separate from the deviceSize variable chosen above.
            _XslArguments.AddParam("gDeviceSize", "", CommonUtils.GetDeviceSizeFromFilePath(layoutPath.Replace(".html", ".xml")).ToString())
            ' The deviceSize chosen above picks the option section: MobileTextControls for Small
            ' and TextControls otherwise.
            If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                _XslArguments.AddParam("gFieldMaxLength", "", AppInfoSettings.Current.GetOptionValue("LimitTextOnPage", "GeneralAppOptions/MobileTextControls", Cdf.Constants.DeviceSizeEnum.Large))
            Else
                _XslArguments.AddParam("gFieldMaxLength", "", AppInfoSettings.Current.GetOptionValue("LimitTextOnPage", "GeneralAppOptions/TextControls", Cdf.Constants.DeviceSizeEnum.Large))
            End If
            _XslArguments.AddParam("gIsPopupForStringFieldsEnabled", "", AppInfoSettings.Current.GetOptionValue("DisplayPopupForStringField", "GeneralAppOptions/WebPageOptions/PopupTextControls", Cdf.Constants.DeviceSizeEnum.Large))
            ' VB's And evaluates both operands, so the EncryptURL option is read even when the
            ' license feature is off. Encryption is passed as on only when both are true.
            _XslArguments.AddParam("gIsEncrypt", "", LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.EncryptURL) And AppInfoSettings.Current.GetOptionValue("EncryptURL", "GeneralAppOptions/Security", Cdf.Constants.DeviceSizeEnum.Large))
            _XslArguments.AddParam("gCodeType", "", CodeType)

            ' Only the two web-application project types set gIsWebAppProject; every other
            ' application type, including an unrecognised string, passes False.
            appTypeStr = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            appType = SharedUtils.GetAppTypeNum(appTypeStr)
            Dim isWebApp As Boolean = False
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse
                appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                isWebApp = True
            End If
            _XslArguments.AddParam("gIsWebAppProject", "", isWebApp)

            ' Only the lower-cased file name is passed. For example, UIFile
            ' "C:\App\Pages\Orders.ASPX" becomes "orders.aspx".
            Dim pageNameWithoutPath As String = IO.Path.GetFileName(Me.UIFile).ToLowerInvariant()
            _XslArguments.AddParam("gUIFile", "", pageNameWithoutPath)

            ' A new instance is made for every generation and kept in a Shared field, so that
            ' field reflects the most recent call; the template calls it as its extension object.
            _CodeGenFuncs = New XSLTCodeGenFunctions()
            ' The stylesheet calls this object through the namespace URI, so the URI here has to
            ' match the one the stylesheet binds.
            _XslArguments.AddExtensionObject("urn:XSLTCodeGenFunctions", _CodeGenFuncs)

            Dim sTime As DateTime = Now

            ' The input is a navigator over the definition returned by SortCompByFormula. All
            ' output goes to the StringWriter, whose ToString returns the generated text.
            template.Transform(cbf.SortCompByFormula().CreateNavigator, _XslArguments, retWriter)
            ret = retWriter.ToString

            Return ret
        Catch ex As Exception
            Throw ex
        Finally
            ' The class type applies to this call only; the next call defaults to "both".
            _XslArguments.RemoveParam("gClassType", "")
            retWriter.Close()
        End Try
    End Function

    ''' <summary>
    ''' This produces the page code-behind with gClassType "both" unless a class type is still
    ''' pending. Since the constructor allows only C# and VB, one branch always runs; the function
    ''' would return Nothing for any other language.
    ''' </summary>
    Friend Function GeneratePageCodeBehind(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, PAGE, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, PAGE, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This produces the full page controls code (PageControls) with the default class type.
    ''' </summary>
    Friend Function GeneratePageAllControls(ByVal cbf As Cdf.ComponentDefinition, _
                                     ByVal fileName As String) As String
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, PAGECONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, PAGECONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This makes the same PageControls call as GeneratePageAllControls but with gClassType "base".
    ''' The value is added to the current list, read by GenerateCodeFile, and removed again in its
    ''' Finally block.
    ''' </summary>
    Friend Function GeneratePageBaseControls(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        ' The class type set here is read by GenerateCodeFile for this call only.
        _XslArguments.RemoveParam("gClassType", "")
        _XslArguments.AddParam("gClassType", "", "base")
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, PAGECONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, PAGECONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This is the same as GeneratePageBaseControls, but it passes "safe" as the class type for
    ''' this one call.
    ''' </summary>
    Friend Function GeneratePageSafeControls(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        _XslArguments.RemoveParam("gClassType", "")
        _XslArguments.AddParam("gClassType", "", "safe")
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, PAGECONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, PAGECONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This produces the user control code-behind with the UserControl code type and the default
    ''' class type.
    ''' </summary>
    Friend Function GenerateUserControlCodeBehind(ByVal cbf As Cdf.ComponentDefinition, _
                                       ByVal fileName As String) As String
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, USERCONTROL, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, USERCONTROL, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This produces the user control's controls code (UserControlControls) with gClassType "both".
    ''' </summary>
    Friend Function GenerateUserControlAllControls(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This makes a UserControlControls call with gClassType "base", which applies only to this
    ''' call.
    ''' </summary>
    Friend Function GenerateUserControlBaseControls(ByVal cbf As Cdf.ComponentDefinition, _
                                       ByVal fileName As String) As String
        _XslArguments.RemoveParam("gClassType", "")
        _XslArguments.AddParam("gClassType", "", "base")
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This makes a UserControlControls call with gClassType "safe", which is removed again when
    ''' the call finishes.
    ''' </summary>
    Friend Function GenerateUserControlSafeControls(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        _XslArguments.RemoveParam("gClassType", "")
        _XslArguments.AddParam("gClassType", "", "safe")
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, USERCTRLCONTROLS, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

    ''' <summary>
    ''' This produces the user control interface with the IUserControl code type, in the stylesheet
    ''' of the active language.
    ''' </summary>
    Friend Function GenerateUserControlInterface(ByVal cbf As Cdf.ComponentDefinition, _
                                    ByVal fileName As String) As String
        If _CodeLanguage = System.Management.CodeLanguage.CSharp Then
            Return GenerateCodeFile(_CSCodeXSLCT, IUSERCCONTROL, cbf, fileName)
        ElseIf _CodeLanguage = System.Management.CodeLanguage.VB Then
            Return GenerateCodeFile(_VBCodeXSLCT, IUSERCCONTROL, cbf, fileName)
        Else
            'Nothing to do.
        End If
    End Function

End Class

End Namespace
