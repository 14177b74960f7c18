' Generates C# or VB source text for a component definition by running its XML through one of two
' compiled XSLT stylesheets, with parameters that describe the target application. InitializeCSXSL
' and InitializeVBXSL load each stylesheet once into shared fields, and the matching one must be
' loaded before any Generate method runs for that language, because the wrappers pass those shared
' transforms on without checking them. The constructor validates the settings and copies them into
' both instance fields and shared fields, so the most recent constructor or initalizedInformation
' call sets the shared values for everyone. Each Generate wrapper picks the transform by the
' instance's language, passes a code-type string, and may set a one-shot class type.
' GenerateCodeFile then builds the argument list, runs the transform and returns the written text.
Imports GalvaVik.Designer
Imports System.Drawing
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports GalvaVik.Common
Imports System.Reflection

Namespace Designer.MigrationCodeGenerator
Friend Class XSLTGenerator

#Region " Variables "

    ''' <summary>
    ''' The shared settings are overwritten by every constructor call and every
    ''' initalizedInformation call, so the last caller decides them for all instances.
    ''' </summary>
    Friend Shared _AppName As String
    Friend Shared _AppNamespace As String
    Friend Shared _AppDir As String
    Friend Shared _CodeLang As System.Management.CodeLanguage
    Friend Shared _FrameworkVersion As DesignerSettings.WhichFrameworkVersion
    Friend Shared _LANRODEXEdtion As LANRODEXEditionEnum
    Friend Shared _dbAccessType As DataAccessTypeEnum
    Friend Shared _GenerationTemplateDir As String
    ''' <summary>
    ''' The two True arguments enable the XSLT document() function and embedded script blocks, and
    ''' both compiled transforms load with this single settings object.
    ''' </summary>
    Private Shared _XSLTSettings As System.Xml.Xsl.XsltSettings = New System.Xml.Xsl.XsltSettings(True, True)
    ''' <summary>
    ''' GenerateCodeFile replaces this with a new instance just before each transform.
    ''' </summary>
    Friend Shared _CodeGenFuncs As XSLTCodeGenFunctions
    ''' <summary>
    ''' Holds whichever value was last set through the UIFile setter of any instance.
    ''' </summary>
    Friend Shared _SharedUIFile As String

    ''' <summary>
    ''' The instance copies are set once by the constructor, and GenerateCodeFile reads them to fill
    ''' the stylesheet parameters.
    ''' </summary>
    Private _CodeLanguage As System.Management.CodeLanguage
    Private _ApplicationFolder As String
    Private _DotNetFramework As DesignerSettings.WhichFrameworkVersion
    Private _LanrodexEdition As LANRODEXEditionEnum
    Private _DataAccessType As DataAccessTypeEnum
    Private _ApplicationNameSpace As String
    Private _ApplicationName As String
    Private _GenerationTemplatesFolder As String
    Private _UIFile As String
    ''' <summary>
    ''' Stays empty until UIFile is given a path containing ".ascx", and is then passed as
    ''' gAscxNamePrefix.
    ''' </summary>
    Private _AscxPrefix As String = ""
    ''' <summary>
    ''' Reset to empty by the constructor and updated by every UIFile change, whichever instance
    ''' makes it.
    ''' </summary>
    Friend Shared _sharedASCXPrefix As String = ""
    Private _CodeGenFunctions As XSLTCodeGenFunctions

    ''' <summary>
    ''' These strings reach the stylesheet as gCodeType. PAGECONTROLS and USERCTRLCONTROLS are each
    ''' shared by the all, base and safe variants, which differ only in gClassType.
    ''' </summary>
    Private Const PAGE As String = "Page"
    Private Const PAGECONTROLS As String = "PageControls"
    Private Const USERCONTROL As String = "UserControl"
    Private Const USERCTRLCONTROLS As String = "UserControlControls"
    Private Const IUSERCCONTROL As String = "IUserControl"

    ''' <summary>
    ''' The transforms stay Nothing until the matching Initialize method succeeds, and the flags
    ''' then prevent a second load.
    ''' </summary>
    Private Shared _CSCodeXSLCT As System.Xml.Xsl.XslCompiledTransform
    Private Shared _XSLForCSLoaded As Boolean
    Private Shared _VBCodeXSLCT As System.Xml.Xsl.XslCompiledTransform
    Private Shared _XSLForVBLoaded As Boolean = False

    ''' <summary>
    ''' A new argument list is built on every GenerateCodeFile call, so no parameter carries over
    ''' from an earlier file.
    ''' </summary>
    Private _XslArguments As XsltArgumentList
    ''' <summary>
    ''' Normally "both". A Base or Safe wrapper sets it just before calling GenerateCodeFile, which
    ''' reads it and resets it straight away, so the value applies to exactly one generated file.
    ''' </summary>
    Private _ClassType As String = "both"

#End Region

#Region " Properties "

    ''' <summary>
    ''' Private pass-through accessors over the instance fields; they add no checks of their own.
    ''' </summary>
    Private Property CodeLanguage() As System.Management.CodeLanguage
        Get
            Return Me._CodeLanguage
        End Get
        Set(ByVal Value As System.Management.CodeLanguage)
            Me._CodeLanguage = Value
        End Set
    End Property

    Private Property ApplicationFolder() As String
        Get
            Return Me._ApplicationFolder
        End Get
        Set(ByVal Value As String)
            Me._ApplicationFolder = Value
        End Set
    End Property

    Private Property DotNetFramework() As DesignerSettings.WhichFrameworkVersion
        Get
            Return Me._DotNetFramework
        End Get
        Set(ByVal Value As DesignerSettings.WhichFrameworkVersion)
            Me._DotNetFramework = Value
        End Set
    End Property

    Private Property LanrodexEdition() As LANRODEXEditionEnum
        Get
            Return Me._LanrodexEdition
        End Get
        Set(ByVal Value As LANRODEXEditionEnum)
            Me._LanrodexEdition = Value
        End Set
    End Property

    Private Property DataAccessType() As DataAccessTypeEnum
        Get
            Return Me._DataAccessType
        End Get
        Set(ByVal Value As DataAccessTypeEnum)
            Me._DataAccessType = Value
        End Set
    End Property

    Private Property ApplicationNameSpace() As String
        Get
            Return Me._ApplicationNameSpace
        End Get
        Set(ByVal Value As String)
            Me._ApplicationNameSpace = Value
        End Set
    End Property

    Private Property ApplicationName() As String
        Get
            Return Me._ApplicationName
        End Get
        Set(ByVal Value As String)
            Me._ApplicationName = Value
        End Set
    End Property

    Private Property GenerationTemplatesFolder() As String
        Get
            Return Me._GenerationTemplatesFolder
        End Get
        Set(ByVal Value As String)
            Me._GenerationTemplatesFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new value keeps the instance prefix, the shared prefix and the shared file name in
    ''' step, and setting the current value again changes nothing.
    ''' </summary>
    Friend Property UIFile() As String
        Get
            Return Me._UIFile
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal here, so switching between them
            ' is ignored.
            If (Value <> Me._UIFile) Then
                ' IndexOf > 0 needs ".ascx" after the first character, and the match ignores
                ' case. A value starting with ".ascx" gets no prefix.
                If (Value.IndexOf(".ascx", StringComparison.OrdinalIgnoreCase) > 0) Then
                    ' The instance and shared fields take the same prefix from NamingPolicy, and
                    ' GenerateCodeFile later passes the instance one as gAscxNamePrefix.
                    Me._AscxPrefix = NamingPolicy.GetAscxControlNamePrefix()
                    _sharedASCXPrefix = NamingPolicy.GetAscxControlNamePrefix()
                Else
                    Me._AscxPrefix = ""
                    _sharedASCXPrefix = ""
                End If
                ' The shared file and prefix follow the last instance to change UIFile, not
                ' necessarily this one.
                _SharedUIFile = Value
                Me._UIFile = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-only; its value changes only through the UIFile setter.
    ''' </summary>
    Friend ReadOnly Property AscxPrefix() As String
        Get
            Return Me._AscxPrefix
        End Get
    End Property

    Private Property CodeGenFunctions() As XSLTCodeGenFunctions
        Get
            Return Me._CodeGenFunctions
        End Get
        Set(ByVal Value As XSLTCodeGenFunctions)
            Me._CodeGenFunctions = Value
        End Set
    End Property


#End Region

#Region " Constructors/Destructors "

    ''' <summary>
    ''' Empty or missing folders, empty names, languages other than VB and C#, and framework
    ''' versions outside the listed ones are rejected before any field is set. lanrodexEdition and
    ''' dataAccessType are not checked.
    ''' </summary>
    Friend Sub New(ByVal applicationFolder As String, ByVal applicationName As String, ByVal applicationNameSpace As String, ByVal codeLanguage As System.Management.CodeLanguage, ByVal dotNetFramework As DesignerSettings.WhichFrameworkVersion, ByVal lanrodexEdition As LANRODEXEditionEnum, ByVal dataAccessType As DataAccessTypeEnum, ByVal generationTemplatesFolder As String)
        ' The null-or-blank test runs first, so Directory.Exists is never reached with Nothing.
        If ((applicationFolder Is Nothing) OrElse (applicationFolder.Trim() = "")) Then
            Throw New Exception("The application folder " & applicationFolder & " cannot be empty or nothing.")
        ElseIf Not (System.IO.Directory.Exists(applicationFolder)) Then
            Throw New Exception("The application folder does not exist.")
        End If

        If ((applicationName Is Nothing) OrElse (applicationName.Trim() = "")) Then
            Throw New Exception("The application name cannot be empty or nothing.")
        End If

        If ((applicationNameSpace Is Nothing) OrElse (applicationNameSpace.Trim() = "")) Then
            Throw New Exception("The application namespace cannot be empty or nothing.")
        End If

        ' The empty Case accepts VB and CSharp; any other language throws.
        Select Case codeLanguage
            Case System.Management.CodeLanguage.VB, System.Management.CodeLanguage.CSharp
            Case Else
                Throw New Exception("The language " & codeLanguage.ToString() & " is not supported.")
        End Select

        Select Case dotNetFramework
            Case DesignerSettings.WhichFrameworkVersion.v1_0, DesignerSettings.WhichFrameworkVersion.v1_1, _
                 DesignerSettings.WhichFrameworkVersion.v2_0, DesignerSettings.WhichFrameworkVersion.v3_5, DesignerSettings.WhichFrameworkVersion.v3_5
                'ok

            Case Else
                Throw New Exception("The framework version " & dotNetFramework.ToString() & " is not supported.")
        End Select

        If ((generationTemplatesFolder Is Nothing) OrElse (generationTemplatesFolder.Trim() = "")) Then
            Throw New Exception("The templates folder cannot be empty or nothing.")
        ElseIf Not (System.IO.Directory.Exists(generationTemplatesFolder)) Then
            Throw New Exception("The template folder " & generationTemplatesFolder & " does not exist.")
        End If

        ' Fields are assigned only after every check has passed, so a rejected call leaves both
        ' instance and shared state as they were.
        Me.ApplicationFolder = applicationFolder
        Me.ApplicationName = applicationName
        Me.ApplicationNameSpace = applicationNameSpace
        Me.CodeLanguage = codeLanguage
        Me.DotNetFramework = dotNetFramework
        Me.LanrodexEdition = lanrodexEdition
        Me.DataAccessType = dataAccessType
        Me.GenerationTemplatesFolder = generationTemplatesFolder

        ' These shared assignments also change the values seen by initalizedInformation callers
        ' and by other instances.
        _AppDir = applicationFolder
        _AppName = applicationName
        _AppNamespace = applicationNameSpace
        _CodeLang = codeLanguage
        _FrameworkVersion = dotNetFramework
        _LANRODEXEdtion = lanrodexEdition
        _dbAccessType = dataAccessType
        _GenerationTemplateDir = generationTemplatesFolder

        ' Clears any prefix that an earlier instance's UIFile setter left in the shared field.
        _sharedASCXPrefix = ""
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Loads the C# stylesheet once. The flag is set only after Load succeeds, so a failed load is
    ''' tried again on the next call.
    ''' </summary>
    Friend Shared Sub InitializeCSXSL()
        Dim outer As Exception
        Try
            If (_XSLForCSLoaded) Then
                Return
            End If
            Dim enableDebug As Boolean = False

            ' False compiles the stylesheet without debugging support.
            _CSCodeXSLCT = New XslCompiledTransform(enableDebug)

            Dim lTestTime As DateTime = DateTime.Now
            ' The XmlUrlResolver resolves includes, imports and document() references relative to
            ' the stylesheet's own path.
            _CSCodeXSLCT.Load(SharedUtils.GetDesignerPath("\MigrationCodeGenerator\Templates", "MainCodeXSL.cs.xsl"), _XSLTSettings, New XmlUrlResolver())
            Dim finalTestTime As TimeSpan = DateTime.Now.Subtract(lTestTime)
            ' The load time is only written to the console and has no other effect.
            Console.WriteLine("'''''''''''LOADED Code - CS in" + finalTestTime.TotalSeconds.ToString + "SECONDS")
            _XSLForCSLoaded = True
        Catch Ex As Exception
            ' The handler walks down to the innermost exception and throws that one, so callers
            ' see only the deepest error, such as a missing template file wrapped by the XSLT
            ' loader.
            outer = Ex
            Do While Not IsNothing(outer.InnerException)
                outer = outer.InnerException
            Loop
            Throw outer
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors InitializeCSXSL for the VB stylesheet. It has its own flag, so each language loads
    ''' on its own and only when asked for.
    ''' </summary>
    Friend Shared Sub InitializeVBXSL()
        Dim outer As Exception
        Try
            If (_XSLForVBLoaded) Then
                Return
            End If
            Dim enableDebug As Boolean = False

            _VBCodeXSLCT = New XslCompiledTransform(enableDebug)

            Dim lTestTime As DateTime = DateTime.Now
            _VBCodeXSLCT.Load(SharedUtils.GetDesignerPath("\MigrationCodeGenerator\Templates", "MainCodeXSL.vb.xsl"), _XSLTSettings, New XmlUrlResolver())
            Dim finalTestTime As TimeSpan = DateTime.Now.Subtract(lTestTime)
            Console.WriteLine("'''''''''''LOADED Code - VB in" + finalTestTime.TotalSeconds.ToString + "SECONDS")
            _XSLForVBLoaded = True
        Catch Ex As Exception
            outer = Ex
            Do While Not IsNothing(outer.InnerException)
                outer = outer.InnerException
            Loop
            Throw outer
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same checks as the constructor but sets only the shared fields. It leaves the
    ''' instance fields and the shared ASCX prefix untouched, so the shared settings can be filled
    ''' without creating an instance.
    ''' </summary>
    Public Shared Sub initalizedInformation(ByVal applicationFolder As String, ByVal applicationName As String, ByVal applicationNameSpace As String, ByVal codeLanguage As System.Management.CodeLanguage, ByVal dotNetFramework As DesignerSettings.WhichFrameworkVersion, ByVal lanrodexEdition As XSLTGenerator.LANRODEXEditionEnum, ByVal dataAccessType As XSLTGenerator.DataAccessTypeEnum, ByVal generationTemplatesFolder As String)
        If ((applicationFolder Is Nothing) OrElse (applicationFolder.Trim() = "")) Then
            Throw New Exception("The application folder " & applicationFolder & " cannot be empty or nothing.")
        ElseIf Not (System.IO.Directory.Exists(applicationFolder)) Then
            Throw New Exception("The application folder does not exist.")
        End If

        If ((applicationName Is Nothing) OrElse (applicationName.Trim() = "")) Then
            Throw New Exception("The application name cannot be empty or nothing.")
        End If

        If ((applicationNameSpace Is Nothing) OrElse (applicationNameSpace.Trim() = "")) Then
            Throw New Exception("The application namespace cannot be empty or nothing.")
        End If

        Select Case codeLanguage
            Case System.Management.CodeLanguage.VB, System.Management.CodeLanguage.CSharp
            Case Else
                Throw New Exception("The language " & codeLanguage.ToString() & " is not supported.")
        End Select

        Select Case dotNetFramework
            Case DesignerSettings.WhichFrameworkVersion.v1_0, DesignerSettings.WhichFrameworkVersion.v1_1, _
                 DesignerSettings.WhichFrameworkVersion.v2_0, DesignerSettings.WhichFrameworkVersion.v3_5, DesignerSettings.WhichFrameworkVersion.v3_5
                'ok

            Case Else
                Throw New Exception("The framework version " & dotNetFramework.ToString() & " is not supported.")
        End Select

        If ((generationTemplatesFolder Is Nothing) OrElse (generationTemplatesFolder.Trim() = "")) Then
            Throw New Exception("The templates folder cannot be empty or nothing.")
        ElseIf Not (System.IO.Directory.Exists(generationTemplatesFolder)) Then
            Throw New Exception("The template folder " & generationTemplatesFolder & " does not exist.")
        End If

        _AppDir = applicationFolder
        _AppName = applicationName
        _AppNamespace = applicationNameSpace
        _CodeLang = codeLanguage
        _FrameworkVersion = dotNetFramework
        _LANRODEXEdtion = lanrodexEdition
        _dbAccessType = dataAccessType
        _GenerationTemplateDir = generationTemplatesFolder

    End Sub

    ''' <summary>
    ''' Fills stylesheet parameters from this instance's settings, the component definition and the
    ''' application options, then transforms the definition's XPath document into a string. The
    ''' template argument decides the output language, and CodeType selects what the stylesheet
    ''' produces.
    ''' </summary>
    Friend Function GenerateCodeFile(ByVal template As System.Xml.Xsl.XslCompiledTransform, ByVal CodeType As String, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition) As String
        Dim lReturnCode As String = ""
        Dim lSwResult As StringWriter = New StringWriter
        ' The class type is read and reset before the Try block, so even a failed transform does
        ' not leak "base" or "safe" into the next call.
        Dim lClassType As String = Me._ClassType
        Me._ClassType = "both"
        Try
            _XslArguments = New XsltArgumentList
            ' This uses this instance's ApplicationFolder, the same folder passed as gAppFolder.
            ' Example:
            ' ApplicationFolder "C:\App" and Layout "Pages\Orders\Edit.aspx" give gCbfFolder
            ' "C:\App\Pages\Orders".
            Dim lUIFilePath As String = ApplicationFolder + "\" + cbf.GetSelfAttribute("Layout", Nothing)
            Dim lcbfFolder As String = Path.GetDirectoryName(lUIFilePath)
            ' gCommentPrefix gives the line-comment marker of the target language. The Case Else
            ' branch gives an empty string, though the constructor only admits VB and C#.
            Select Case CodeLanguage
                Case System.Management.CodeLanguage.CSharp
                    _XslArguments.AddParam("gCommentPrefix", "", "//")
                Case System.Management.CodeLanguage.VB
                    _XslArguments.AddParam("gCommentPrefix", "", "'")
                Case Else
                    _XslArguments.AddParam("gCommentPrefix", "", "")
            End Select
            _XslArguments.RemoveParam("gCbfFolder", "")
            _XslArguments.AddParam("gCbfFolder", "", lcbfFolder)
            _XslArguments.RemoveParam("gAscxNamePrefix", "")

            Dim iDeviceSize As Cdf.Constants.DeviceSizeEnum
            Dim sMasterLayoutPath As String = ""
            Dim sMasterLayout As String = cbf.GetMasterLayout()
            ' Large is the default for the rest of the method when neither a master layout nor a
            ' device size says otherwise.
            iDeviceSize = Cdf.Constants.DeviceSizeEnum.Large

            ' A MasterLayout attribute takes priority over GetDeviceSize.
            If cbf.IsSelfAttributeExisting("MasterLayout") Then
                sMasterLayoutPath = cbf.GetSelfAttribute("MasterLayout", Nothing)
                sMasterLayoutPath.Replace("/", "\")
                ' For example, "../Master Pages/Phone.master" becomes "Phone.master" before the
                ' device size is looked up.
                Dim masterPageName As String = sMasterLayoutPath.Replace("../Master Pages/", "")
                iDeviceSize = GalvaVik.DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(masterPageName, False)
                ' Only Small selects the mobile option path; Large and any other size use the web
                ' page options.
                Select Case iDeviceSize
                    Case Cdf.Constants.DeviceSizeEnum.Large
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                    Case Cdf.Constants.DeviceSizeEnum.Small
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/MobilePageOptions")
                    Case Else
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                End Select
            Else
                ' With no master layout, only the exact, case-sensitive "Large" selects web
                ' options. Any other string, "large" included, counts as Small, and Nothing leaves
                ' the Large default.
                Dim deviceSize As String = cbf.GetDeviceSize()
                If Not deviceSize Is Nothing Then
                    If "Large".Equals(deviceSize) Then
                        iDeviceSize = Cdf.Constants.DeviceSizeEnum.Large
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                    Else
                        iDeviceSize = Cdf.Constants.DeviceSizeEnum.Small
                        _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/MobilePageOptions")
                    End If
                Else
                    _XslArguments.AddParam("gGenAppOptionPath", "", "GeneralAppOptions/WebPageOptions")
                End If
            End If

            ' Enum names are lowercased, so v3_5, Enterprise and StoredProcedure reach the
            ' stylesheet as "v3_5", "enterprise" and "storedprocedure".
            _XslArguments.AddParam("gNETFramework", "", DotNetFramework.ToString().ToLower())
            _XslArguments.AddParam("gEdition", "", LanrodexEdition.ToString().ToLower())
            _XslArguments.AddParam("gDataAccess", "", DataAccessType.ToString().ToLower())
            _XslArguments.AddParam("gAppName", "", ApplicationName)
            _XslArguments.AddParam("gAppFolder", "", ApplicationFolder)
            _XslArguments.AddParam("gNamespace", "", ApplicationNameSpace)
            ' gClassOnly is always False from this method, while gClassType carries the captured
            ' "both", "base" or "safe".
            _XslArguments.AddParam("gClassOnly", "", False)
            _XslArguments.AddParam("gClassType", "", lClassType)
            _XslArguments.AddParam("gImportDataAccess", "", XSLTCodeGenFunctions.ShouldImportDataAccess())
            _XslArguments.AddParam("gAscxNamePrefix", "", Me.AscxPrefix)
            _XslArguments.AddParam("gIsQuickButtonsEnabled", "", CommonUtils.IsFeatureEnabled("QuickButtons"))
            _XslArguments.AddParam("gIsAjaxEnabled", "", CommonUtils.IsFeatureEnabled("Ajax"))
            _XslArguments.AddParam("gIsAutoTypeAheadEnabled", "", CommonUtils.IsFeatureEnabled("AutoTypeAhead"))
            _XslArguments.AddParam("gIsRefreshButtonEnabled", "", CommonUtils.IsFeatureEnabled("RefreshButton"))
            ' These two lookups use fixed web-page option paths whatever the device size, unlike
            ' gGenAppOptionPath above.
            _XslArguments.AddParam("gIsSmoothPanelUpdateEnabled", "", AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False))
            _XslArguments.AddParam("gIsPopupForImageFieldsEnabled", "", AppInfoSettings.Current.GetOptionValue("ImageFieldPopup", "GeneralAppOptions/WebPageOptions/PopupImageControls", False))
            ' gFieldMaxLength comes from MobileTextControls when the device size resolved above is
            ' Small, and from TextControls otherwise.
            If (iDeviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
                _XslArguments.AddParam("gFieldMaxLength", "", AppInfoSettings.Current.GetOptionValue("LimitTextOnPage", "GeneralAppOptions/MobileTextControls", False))
            Else
                _XslArguments.AddParam("gFieldMaxLength", "", AppInfoSettings.Current.GetOptionValue("LimitTextOnPage", "GeneralAppOptions/TextControls", False))
            End If
            _XslArguments.AddParam("gIsPopupForStringFieldsEnabled", "", AppInfoSettings.Current.GetOptionValue("DisplayPopupForStringField", "GeneralAppOptions/WebPageOptions/PopupTextControls", False))

            ' And does not short-circuit, so both the license check and the option lookup always
            ' run; the parameter is true only when both are.
            _XslArguments.AddParam("gIsEncrypt", "", (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.EncryptURL) And AppInfoSettings.Current.GetOptionValue("EncryptURL", "GeneralAppOptions/Security", False)))
            _XslArguments.AddParam("gCodeType", "", CodeType)
            ' The shared helper is replaced before every transform, so nothing read from it during
            ' this transform comes from an earlier file.
            _CodeGenFuncs = New XSLTCodeGenFunctions
            Dim lt As DateTime = Now()
            ' The transform reads the definition through an XPath navigator and writes all output
            ' into the StringWriter, which is copied to the returned string.
            template.Transform(cbf.ToXPathDocument().CreateNavigator(), _XslArguments, lSwResult)
            lReturnCode = lSwResult.ToString
            Return lReturnCode
        Catch ex As Exception
            Throw ex
        Finally
            ' The writer is closed on success and on failure; on success its text has already been
            ' copied out.
            lSwResult.Close()
        End Try
    End Function

    ''' <summary>
    ''' Generates a page code-behind with the transform for the instance's language. Nothing is
    ''' returned only for a language the constructor would have rejected.
    ''' </summary>
    Friend Function GeneratePageCodeBehind(ByVal cbf As Cdf.ComponentDefinition) As String
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, PAGE, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, PAGE, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Generates page controls with the default "both" class type.
    ''' </summary>
    Friend Function GeneratePageAllControls(ByVal cbf As Cdf.ComponentDefinition) As String
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, PAGECONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, PAGECONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the one-shot "base" class type that GenerateCodeFile consumes and resets, then
    ''' generates page controls.
    ''' </summary>
    Friend Function GeneratePageBaseControls(ByVal cbf As Cdf.ComponentDefinition) As String
        Me._ClassType = "base"
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, PAGECONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, PAGECONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same as GeneratePageBaseControls but with the "safe" class type.
    ''' </summary>
    Friend Function GeneratePageSafeControls(ByVal cbf As Cdf.ComponentDefinition) As String
        Me._ClassType = "safe"
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, PAGECONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, PAGECONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Generates a user control code-behind, choosing the transform the same way as the page
    ''' wrappers.
    ''' </summary>
    Friend Function GenerateUserControlCodeBehind(ByVal cbf As Cdf.ComponentDefinition) As String
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, USERCONTROL, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, USERCONTROL, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Generates user control controls with the default "both" class type.
    ''' </summary>
    Friend Function GenerateUserControlAllControls(ByVal cbf As Cdf.ComponentDefinition) As String
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, USERCTRLCONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, USERCTRLCONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the one-shot "base" class type, then generates user control controls.
    ''' </summary>
    Friend Function GenerateUserControlBaseControls(ByVal cbf As Cdf.ComponentDefinition) As String
        Me._ClassType = "base"
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, USERCTRLCONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, USERCTRLCONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the one-shot "safe" class type, then generates user control controls.
    ''' </summary>
    Friend Function GenerateUserControlSafeControls(ByVal cbf As Cdf.ComponentDefinition) As String
        Me._ClassType = "safe"
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, USERCTRLCONTROLS, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, USERCTRLCONTROLS, cbf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Generates the user control interface through the IUSERCCONTROL code type.
    ''' </summary>
    Friend Function GenerateUserControlInterface(ByVal cbf As Cdf.ComponentDefinition) As String
        If (Me._CodeLanguage = System.Management.CodeLanguage.CSharp) Then
            Return Me.GenerateCodeFile(XSLTGenerator._CSCodeXSLCT, IUSERCCONTROL, cbf)
        ElseIf (Me._CodeLanguage = System.Management.CodeLanguage.VB) Then
            Return Me.GenerateCodeFile(XSLTGenerator._VBCodeXSLCT, IUSERCCONTROL, cbf)
        End If
        Return Nothing
    End Function


#End Region

#Region "Enumerations"

    ''' <summary>
    ''' The member names matter because GenerateCodeFile lowercases them into gEdition as
    ''' "enterprise" or "trial", and the attribute marks the type and its members to be left
    ''' unrenamed by renaming tools.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum LANRODEXEditionEnum
        Enterprise
        Trial
    End Enum

    ''' <summary>
    ''' The names reach the stylesheet lowercased in gDataAccess as "inline" or "storedprocedure".
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum DataAccessTypeEnum
        Inline
        StoredProcedure
    End Enum

#End Region

End Class
End Namespace
