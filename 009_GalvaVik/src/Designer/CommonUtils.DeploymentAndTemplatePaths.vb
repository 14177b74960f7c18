' Locates installed build and deployment tooling and builds the project-template, deployment and
' resource paths a generated application uses, plus a few WinForms and naming helpers for the
' designer. The locator methods read the Windows registry and then confirm candidate folders with
' Directory.Exists, returning Nothing, False or -1 rather than throwing when nothing is found. The
' path builders read the framework, Visual Studio version, application type and SharePoint type
' from AppInfoSettings.Current on every call, so a settings change shows up in the next result and
' there is no cached state to reset. Several methods build on one another: the
' GetProjectTemplatePath overloads fill in missing arguments from settings, and the solution file,
' release folder and MSI paths are built from the fixed "deploy" and "setup" folder names and the
' debug folder logic.
#Region "Imports statements"

Imports System
Imports System.Data
Imports System.Web.UI.Design
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports System.Text.RegularExpressions                          ' for validating URL text box
Imports GalvaVik.Designer.DBUtilities
Imports GalvaVik.Designer.DBUtilities.MyMetaCollections
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.Util
Imports BaseClasses
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports BaseClasses.Utils
Imports System.Text
Imports System.Web
Imports System.Web.Mail
Imports System.IO
Imports System.Management
Imports System.Security.Principal
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports GalvaVik.Designer
Imports GalvaVik.Logging
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Internal.Design
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer.TokenSubs

#End Region ' Imports statements

Namespace Designer

    Partial Friend Class CommonUtils

#Region "Constants"
        ' Deployment folder constants

#End Region ' Constants

#Region " Design-time Utilities "
        ''' <summary>
        ''' Returns the "SP" value of the first subkey under the edition's servicing key that has
        ''' one. Subkeys are read in registry enumeration order. The version names the servicing key
        ''' (11.0 for VS2012, 12.0 for VS2013). The result is -1 when VS2010 is asked for and not
        ''' installed, or no such value exists.
        ''' </summary>
        Friend Shared Function GetSPOfVS2010(ByVal edition As String, Optional ByVal version As String = "10.0") As Integer
            Dim vs2010ComponentsRegKey, vs2010RegKey As RegistryKey
            Dim JustTheKey As String
            Dim subKeyName, VSKey As String
            Dim SPInt As Integer
            Dim VSKeyList As List(Of String)

            JustTheKey = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\" & version
            vs2010ComponentsRegKey = Registry.LocalMachine.OpenSubKey(JustTheKey)
            VSKeyList = New List(Of String)()

            ' The servicing key is opened before this check, but when VS2010 is asked for and not
            ' installed the method returns -1 whatever the registry holds.
            If version = "10.0" AndAlso Not SharedUtils.IsVS2010Installed(0) Then
                Return -1
            End If

            ' Both the version key and the edition key must exist and report subkey names before
            ' any subkey is searched; a missing edition key falls straight through to -1.
            If Not vs2010ComponentsRegKey Is Nothing AndAlso Not vs2010ComponentsRegKey.GetSubKeyNames() Is Nothing Then
                ' If the key for the edition exists, get the service pack from the various subkeys under that
                vs2010RegKey = Registry.LocalMachine.OpenSubKey(JustTheKey & "\" & edition)
                If Not vs2010RegKey Is Nothing AndAlso Not vs2010RegKey.GetSubKeyNames() Is Nothing Then
                    Dim subKeyNames() As String = vs2010RegKey.GetSubKeyNames()
                    For Each subKeyName In subKeyNames
                        VSKey = JustTheKey & "\" & edition & "\" & subKeyName
                        vs2010RegKey = Registry.LocalMachine.OpenSubKey(VSKey)
                        ' A subkey that can't be opened or has no "SP" value is skipped, so the
                        ' first subkey in enumeration order that has the value wins, even if a
                        ' later one holds a higher number.
                        If Not IsNothing(vs2010RegKey) AndAlso Not IsNothing(vs2010RegKey.GetValue("SP")) Then
                            ' CInt converts the stored value, so a value of 1 gives 1; a value
                            ' that isn't numeric makes CInt throw InvalidCastException out of this
                            ' method instead of giving -1.
                            SPInt = CInt(vs2010RegKey.GetValue("SP"))
                            Return SPInt
                        End If
                    Next
                End If
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Answers whether the .NET 2.0 mscorlib.dll on disk is at least build 50727 revision 42,
        ''' read from its file ProductVersion; a missing framework directory or missing file gives
        ''' False.
        ''' </summary>
        Friend Shared Function IsFramework20MinimumBuildVersion() As Boolean
            Dim frameworkVersion As Version
            Dim frameworkDirectory As String

            frameworkDirectory = GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, False)
            If Not frameworkDirectory Is Nothing AndAlso frameworkDirectory.Trim <> "" Then
                Dim frameworkLibPath As String

                frameworkLibPath = frameworkDirectory + "\mscorlib.dll"
                If IO.File.Exists(frameworkLibPath) Then
                    Dim frameworkLibInfo As FileVersionInfo
                    frameworkLibInfo = FileVersionInfo.GetVersionInfo(frameworkLibPath)
                    ' New Version must be able to parse the ProductVersion string in dotted
                    ' numeric form, or the constructor throws; only the Build and Revision parts
                    ' are compared below, never Major or Minor.
                    frameworkVersion = New Version(frameworkLibInfo.ProductVersion)

                    ' Build should be >= 50727.42
                    If frameworkVersion.Build = 50727 Then
                        ' Worked cases: 2.0.50727.42 and 2.0.50727.1433 pass here, 2.0.50727.41
                        ' fails, 2.0.50728.0 passes through the ElseIf, and any build below 50727
                        ' falls through to False.
                        If frameworkVersion.Revision >= 42 Then
                            Return True
                        End If
                    ElseIf frameworkVersion.Build > 50727 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the WebDeployment MSBuild folder for the version in use, or Nothing when
        ''' ProgramFilesDir can't be read from the registry or the built folder doesn't exist on
        ''' disk.
        ''' </summary>
        Friend Shared Function GetWebDeploymentProjectsDirectory() As String
            Dim installationRegkey As Microsoft.Win32.RegistryKey
            Dim registryKeyString As String

            registryKeyString = "Software\Microsoft\Windows\CurrentVersion"
            installationRegkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(registryKeyString, False)

            If Not IsNothing(installationRegkey) AndAlso Not IsNothing(installationRegkey.GetValue("ProgramFilesDir")) Then
                Dim programFilesDir As String
                Dim WebDeploymentProjectsDir As String
                Dim whichFramework As DesignerSettings.WhichFrameworkVersion
                Dim VSVersion As String

                programFilesDir = installationRegkey.GetValue("ProgramFilesDir").ToString
                ' The trailing separator is needed because the version folder is appended by plain
                ' concatenation.
                WebDeploymentProjectsDir = IO.Path.Combine(programFilesDir, "MSBuild", "Microsoft", "WebDeployment") & IO.Path.DirectorySeparatorChar

                ' The VS version read from the solution wins when it is one of the five known
                ' names; the framework setting only decides the folder when that version is empty
                ' or unrecognised.
                whichFramework = AppInfoSettings.Current.GetFrameworkFromString()
                VSVersion = VS2005SolutionFile.GetVSVersion()

                If Not String.IsNullOrEmpty(VSVersion) Then

                    Select Case VSVersion
                        Case "VS2013"
                            ' For example, with ProgramFilesDir "C:\Program Files" and VS2013 the
                            ' result is "C:\Program Files\MSBuild\Microsoft\WebDeployment\v12.0".
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v12.0")
                        Case "VS2012"
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v11.0")
                        Case "VS2010"
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v10.0")
                        Case "VS2008"
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v9.0")
                        Case "VS2005"
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v8.0")
                        Case Else
                            ' For an unrecognised VS version the framework picks the folder: 2.0
                            ' gives v8.0, 4.0 gives v10.0, 4.5 gives v11.0, and 3.5 takes v9.0
                            ' only when that folder exists on disk, otherwise v10.0.
                            If whichFramework = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                                WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v8.0")
                            ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                                If IO.Directory.Exists(WebDeploymentProjectsDir + "v9.0") Then
                                    WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v9.0")
                                Else
                                    WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v10.0")
                                End If
                            ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                                WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v10.0")
                            ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                                WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v11.0")
                            End If
                    End Select
                Else
                    ' The same framework mapping as the unrecognised-version branch above; a
                    ' change to one branch needs the same change in the other to keep both cases
                    ' consistent.
                    If whichFramework = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                        WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v8.0")
                    ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                        If IO.Directory.Exists(WebDeploymentProjectsDir + "v9.0") Then
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v9.0")
                        Else
                            WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v10.0")
                        End If
                    ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                        WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v10.0")
                    ElseIf whichFramework = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        WebDeploymentProjectsDir = [String].Concat(WebDeploymentProjectsDir, "v11.0")
                    End If
                End If
                ' If neither the version nor the framework matched, nothing was appended, so the
                ' base WebDeployment folder with its trailing separator is what gets tested and
                ' returned.
                If IO.Directory.Exists(WebDeploymentProjectsDir) Then
                    Return WebDeploymentProjectsDir
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Reports whether the web deployment tooling and a matching Visual Studio are present for
        ''' the current framework; frameworks other than 2.0, 3.5, 4.0 and 4.5 always give False.
        ''' </summary>
        Friend Shared Function IsWebDeploymentProjectsInstalled() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion

            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()
            ' MiscUtils.IsNull decides whether a framework is set at all; if it isn't, nothing
            ' else is checked.
            If MiscUtils.IsNull(whichFramework) Then
                Return False
            End If

            Dim VSVersion As String

            VSVersion = VS2005SolutionFile.GetVSVersion()

            Select Case whichFramework
                Case DesignerSettings.WhichFrameworkVersion.v2_0, DesignerSettings.WhichFrameworkVersion.v3_5, DesignerSettings.WhichFrameworkVersion.v4_0
                    If whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                        ' Forcing "VS2010" for framework 4.0 only affects the IsVSforFwInstalled
                        ' check below; GetWebDeploymentProjectsDirectory reads the VS version from
                        ' the solution again on its own.
                        VSVersion = "VS2010"
                    End If


                    ' For 2.0, 3.5 and 4.0 both the deployment folder and the Visual Studio check
                    ' must pass; a missing folder returns False without asking about Visual
                    ' Studio.
                    If IsNothing(GetWebDeploymentProjectsDirectory()) Then
                        Return False
                    Else
                        If Not SharedUtils.IsVSforFwInstalled(whichFramework, VSVersion) Then
                            Return False
                        End If
                    End If
                    Return True

                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    ' For 4.5 no folder is checked: only an installed VS2013 or VS2012 matching
                    ' the solution's version counts, and any other version string gives False.
                    Select Case VSVersion
                        Case "VS2013"
                            Return SharedUtils.IsVS2013Installed
                        Case "VS2012"
                            Return SharedUtils.IsVS2012Installed
                    End Select
                    Return False
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Finds a WSPBuilder folder by searching, in order, the machine-wide installer assembly
        ''' list, the current user's list, each user hive under HKEY_USERS, and finally Program
        ''' Files; the first candidate folder that exists is returned, else Nothing.
        ''' </summary>
        Friend Shared Function GetWSPBuilderDirectory() As String

            Dim registryKeyString As String
            Dim FoundKey As Boolean = False
            Dim MainInstallerRegKey As Microsoft.Win32.RegistryKey
            Dim tempKeyString As String
            Dim templateKeyString As String

            'Search HKEY_CLASSES_ROOT for a WSPBuilder entry in Installer\Assemblies
            MainInstallerRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Installer\Assemblies", False)
            If Not IsNothing(MainInstallerRegKey) Then
                For Each tempKeyString In MainInstallerRegKey.GetSubKeyNames()
                    ' Installer assembly subkey names hold a file path with '|' in place of '\'; a
                    ' name ending in "WSPbuilder.exe", in any case, marks a candidate.
                    If (tempKeyString.EndsWith("WSPbuilder.exe", StringComparison.InvariantCultureIgnoreCase)) Then
                        FoundKey = True
                        ' The 14 characters cut from the end are exactly "WSPbuilder.exe", so
                        ' "C:|Tools|WSPbuilder.exe" becomes "C:\Tools\", the folder that holds the
                        ' executable.
                        templateKeyString = tempKeyString.Substring(0, tempKeyString.Length - 14).Replace("|", "\")
                        If IO.Directory.Exists(templateKeyString) Then
                            Return templateKeyString
                        Else
                            ' A match whose folder doesn't exist resets FoundKey and the loop goes
                            ' on; every match with an existing folder returns at once, so FoundKey
                            ' is always False when control reaches the next search.
                            FoundKey = False
                        End If
                    End If
                Next
            End If

            'If not found there, Search HKEY_CURRENT_USER for a WSPBuilder entry in Installer\Assemblies 
            If (Not FoundKey) Then
                MainInstallerRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Installer\Assemblies")
                If Not IsNothing(MainInstallerRegKey) Then
                    For Each tempKeyString In MainInstallerRegKey.GetSubKeyNames()
                        If (tempKeyString.EndsWith("WSPbuilder.exe", StringComparison.InvariantCultureIgnoreCase)) Then
                            templateKeyString = tempKeyString.Substring(0, tempKeyString.Length - 14).Replace("|", "\")
                            If IO.Directory.Exists(templateKeyString) Then
                                Return templateKeyString
                            Else
                                FoundKey = False
                            End If
                        End If
                    Next
                End If
            End If

            ' If not found, Search HKEY_Users for WSPBuilder Entry in software\Microsoft\Installer\Assemblies
            If (Not FoundKey) Then
                ' Each subkey of HKEY_USERS is one loaded user hive; hives that can't be opened or
                ' have no installer assembly list are skipped.
                Dim RegKey As RegistryKey = Registry.Users
                Dim SubKeyName As String
                Dim Userkey As RegistryKey
                If Not IsNothing(RegKey) Then
                    For Each SubKeyName In RegKey.GetSubKeyNames()
                        If FoundKey Then
                            Exit For
                        End If
                        Userkey = RegKey.OpenSubKey(SubKeyName)
                        If Not IsNothing(Userkey) Then
                            MainInstallerRegKey = Userkey.OpenSubKey("Software\Microsoft\Installer\Assemblies")
                            If Not IsNothing(MainInstallerRegKey) Then
                                For Each tempKeyString In MainInstallerRegKey.GetSubKeyNames()
                                    If (tempKeyString.EndsWith("WSPbuilder.exe", StringComparison.InvariantCultureIgnoreCase)) Then
                                        templateKeyString = tempKeyString.Substring(0, tempKeyString.Length - 14).Replace("|", "\")
                                        If IO.Directory.Exists(templateKeyString) Then
                                            Return templateKeyString
                                        Else
                                            FoundKey = False
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If

            'If not found, then look under the Program Files folder named in the Registry under Microsoft\Windows\Currentversion

            registryKeyString = "Software\Microsoft\Windows\CurrentVersion"
            Dim installationRegkey As Microsoft.Win32.RegistryKey
            installationRegkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(registryKeyString, False)

            Dim WSPBuilderString = "WSPTools\WSPBuilderExtensions"
            ' The fixed fallback list is tried only when ProgramFilesDir can't be read; when it
            ' can be read but WSPTools\WSPBuilderExtensions is missing under it, the method
            ' returns Nothing without trying the list.
            If Not IsNothing(installationRegkey) AndAlso Not IsNothing(installationRegkey.GetValue("ProgramFilesDir")) Then
                Dim programFilesDir As String
                Dim WSPBuilderDir As String

                programFilesDir = installationRegkey.GetValue("ProgramFilesDir").ToString
                WSPBuilderDir = Path.Combine(programFilesDir, WSPBuilderString)
                If IO.Directory.Exists(WSPBuilderDir) Then
                    Return WSPBuilderDir
                End If
            Else
                Dim programFilesDirs As String() = New String() {
                    Environment.GetEnvironmentVariable("CommonProgramFiles"),
                    Environment.GetEnvironmentVariable("ProgramFiles"),
                    "C:\Program Files\Common Files",
                    "C:\Program Files",
                    "C:\Program Files (x86)\Common Files",
                    "C:\Program Files (x86)"
                }

                ' Candidates are tried in list order, the two environment variables first, then
                ' the usual install roots including the Program Files (x86) folders; the first one
                ' holding WSPTools\WSPBuilderExtensions wins.
                For Each programFilesDir As String In programFilesDirs
                    Dim WSPBuilderDir As String

                    WSPBuilderDir = Path.Combine(programFilesDir, WSPBuilderString)
                    If IO.Directory.Exists(WSPBuilderDir) Then
                        Return WSPBuilderDir
                    End If
                Next
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Maps the feature code to its LicenseFeatures number, then returns whether the license
        ''' enables that number; both lookups belong to LicenseFeatures.
        ''' </summary>
        Friend Shared Function IsFeatureEnabled(ByVal featureCode As String) As Boolean
            Dim featureNum As LicenseFeatures.Features = LicenseFeatures.GetFeatureNum(featureCode)
            Return LicenseFeatures.IsFeatureEnabled(featureNum)
        End Function

#End Region

        Friend Shared Function GetWindowsLoginName() As String
            Dim identity As IIdentity

            Try
                identity = WindowsIdentity.GetCurrent()
            Catch ex As Exception
                Return ""
            End Try
            Return identity.Name
        End Function

        ''' <summary>
        ''' gets the designer DB path
        ''' </summary>
        Friend Shared Function GetDesignerDBName() As String
            ' Resolves the "Designer.mdb" file under the "DesignerDB" location through
            ' SharedUtils.GetDesignerPath.
            Return SharedUtils.GetDesignerPath("DesignerDB", "Designer.mdb")
        End Function

        ''' <summary>
        ''' Deletes the folder and everything under it; a path that doesn't exist is a no-op, not an
        ''' error.
        ''' </summary>
        Friend Shared Sub RemoveAppDirectory(ByVal fullDirName As String)
            If Directory.Exists(fullDirName) Then
                ' The recursive flag removes the folder with the files and subfolders it holds.
                Directory.Delete(fullDirName, True)
            End If
            Return
        End Sub

        ''' <summary>
        ''' Returns the bare extension with no dot; any language other than C#, VB and JScript gives
        ''' an empty string.
        ''' </summary>
        Friend Shared Function GetCodeFileExtension(ByVal codeLang As CodeLanguage) As String
            Dim extension As String = ""

            Select Case codeLang
                Case CodeLanguage.CSharp : extension = "cs"
                Case CodeLanguage.VB : extension = "vb"
                Case CodeLanguage.JScript : extension = "js"
            End Select
            Return extension
        End Function

        ''' <summary>
        ''' JScript has no project file type here and throws ArgumentException; a language not
        ''' listed gives an empty string.
        ''' </summary>
        Friend Shared Function GetProjectFileExtension(ByVal codeLang As CodeLanguage) As String
            Dim extension As String = ""

            Select Case codeLang
                Case CodeLanguage.CSharp : extension = "csproj"
                Case CodeLanguage.VB : extension = "vbproj"
                Case CodeLanguage.JScript
                    Throw New ArgumentException()
            End Select
            Return extension
        End Function

        ''' <summary>
        ''' Gets the ProjectTemplates path (specifically for app)
        ''' </summary>
        Friend Shared Function GetProjectTemplatePath() As String
            ' Fills in the code language and Visual Studio version from the current settings and
            ' passes them on to the two-argument overload, which in turn adds the app and
            ' SharePoint types.
            Dim codeLang As CodeLanguage
            Dim vsVersion As String

            codeLang = AppInfoSettings.Current.GetCodeLanguageFromString()
            vsVersion = ProjectUtils.GetVisualStudioVersion()
            Return GetProjectTemplatePath(codeLang, vsVersion)
        End Function

        Friend Shared Function GetProjectTemplatePath(ByVal codeLang As CodeLanguage, ByVal vsVersion As String) As String
            Dim appType As SharedUtils.ApplicationProjectType
            Dim spType As SharedUtils.SharePointType

            appType = AppInfoSettings.Current.GetAppType()
            spType = AppInfoSettings.Current.GetSPType()
            Return GetProjectTemplatePath(codeLang, appType, spType, vsVersion)
        End Function

        ''' <summary>
        ''' The path is the code root, then ProjectTemplates, the VS version, the template kind and
        ''' the code-file extension: code path "C:\Code", "VS2010", a web site and VB give
        ''' "C:\Code\ProjectTemplates\VS2010\WS\vb".
        ''' </summary>
        Friend Shared Function GetProjectTemplatePath(ByVal codeLang As CodeLanguage, ByVal appType As SharedUtils.ApplicationProjectType, ByVal spType As SharedUtils.SharePointType, ByVal vsVersion As String) As String
            Dim template As String

            ' WAP and WS name the two .NET web project kinds; SharePoint projects take their
            ' folder from the SharePoint version, SP2007 or SP2010.
            Select Case appType
                Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                    template = "WAP"
                Case SharedUtils.ApplicationProjectType.WebSite
                    template = "WS"
                Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                    Select Case spType
                        Case SharedUtils.SharePointType.SP2007
                            template = "SP2007"
                        Case SharedUtils.SharePointType.SP2010
                            template = "SP2010"
                    End Select
            End Select

            Dim extension As String = GetCodeFileExtension(codeLang)
            Dim projectTemplatePath As String = String.Format("{0}\ProjectTemplates\{1}\{2}\{3}", SharedUtils.GetCodePath(), vsVersion, template, extension)
            Return projectTemplatePath
        End Function


        ' <summary>
        ' Gets the location for the NativeMobile App ProjectTemplate path for Android apps
        ' </summary>
        Friend Shared Function GetAndroidAppTemplatesPath() As String
            ' Both mobile template roots sit under ProjectTemplatesMobile in the code path and
            ' don't depend on language, framework or Visual Studio version.
            Dim projectTemplatePath As String = String.Format("{0}\ProjectTemplatesMobile\AndroidNativeAppTemplates", SharedUtils.GetCodePath())
            Return projectTemplatePath
        End Function
        '' <summary>
        '' Gets the location of the NativeMobile App ProjectTemplate path for iOS apps
        '' </summary>
        Friend Shared Function GetiOSAppTemplatesPath() As String
            Dim projectTemplatePath As String = String.Format("{0}\ProjectTemplatesMobile\iOSNativeAppTemplates", SharedUtils.GetCodePath())
            Return projectTemplatePath
        End Function
        ''' <summary>
        ''' Gets the application's main resx file
        ''' </summary>
        Friend Shared Function GetApplicationResxPath() As String
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()

            ' Frameworks 2.0 through 4.5 keep the resx in App_GlobalResources and any other
            ' framework setting puts it in BIN_DIR; in both cases the file is the application Name
            ' plus ".resx", so "Orders" gives "Orders.resx".
            If whichFramework.Equals(DesignerSettings.WhichFrameworkVersion.v4_5) OrElse whichFramework.Equals(DesignerSettings.WhichFrameworkVersion.v4_0) OrElse whichFramework.Equals(DesignerSettings.WhichFrameworkVersion.v3_5) OrElse whichFramework.Equals(DesignerSettings.WhichFrameworkVersion.v2_0) Then
                Dim appTypeString As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, [String].Empty, DeviceSizeEnum.Large)
                Dim appType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appTypeString)
                Dim pathString As String = "App_GlobalResources"
                Return SharedUtils.GetApplicationPath(pathString, AppInfoSettings.Current.GetOptionString("Name", Nothing, [String].Empty, DeviceSizeEnum.Large) + ".resx", "")
            Else
                Return SharedUtils.GetApplicationPath(BIN_DIR, AppInfoSettings.Current.GetOptionString("Name", Nothing, [String].Empty, DeviceSizeEnum.Large) + (".resx"), "")
            End If
        End Function

        ''' <summary>
        ''' Only values whose Type equals the name of the resource enum member, or the
        ''' ResourceReference the block editor saves, go through localization, and resolveResource
        ''' chooses the translation lookup. Every other type returns Value unchanged.
        ''' </summary>
        Friend Shared Function GetResolvedValue(ByVal ptv As PassthroughValue, ByVal resolveResource As Boolean) As String
            ' For any type other than the two resource types this value is returned unchanged.
            Dim val As String = ptv.Value

            ' Enum.GetName yields the member name "resource", so the Type string is compared
            ' against that spelling.
            If ptv.Type = System.Enum.GetName(GetType(GalvaVik.Designer.Cdf.Generated.PassThroughValueType), GalvaVik.Designer.Cdf.Generated.PassThroughValueType.resource) OrElse ptv.Type = "ResourceReference" Then
                Dim result As String

                If resolveResource Then
                    result = G10NRoutines.GetLocalizedStringTranslation(val)
                Else
                    ' Without resolveResource the value goes to GetLocalizedString with a new,
                    ' empty Hashtable and True, rather than to the translation lookup.
                    result = G10NRoutines.GetLocalizedString(val, New Hashtable(), True)
                End If
                Return result
            End If

            Return val
        End Function

        ''' <summary>
        ''' From a parent control, return the one descendant control that has the focus
        ''' Returns nothing if no descendant has the focus
        ''' </summary>
        Friend Shared Function GetFocusedControl(ByVal parentCtrl As Control) As Control

            ' Searches depth-first, pre-order: each child is tested before its own children, so
            ' the first focused control in control-collection order is returned, and the parent
            ' itself is never tested.
            If parentCtrl Is Nothing Then
                Return Nothing
            End If

            For Each ctrl As Control In parentCtrl.Controls()
                If ctrl.Focused Then
                    Return ctrl
                Else
                    Dim focusedCtrl As Control
                    focusedCtrl = GetFocusedControl(ctrl)
                    If Not IsNothing(focusedCtrl) Then
                        Return focusedCtrl
                    End If
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' from a parent control if none more than the immediate children have the focus then set 
        ''' one enabled/visible one to focus.
        ''' </summary>
        Friend Shared Function SetOneChildToFocused(ByVal parentCtrl As Control) As Control
            If parentCtrl Is Nothing Then
                Return Nothing
            End If
            For Each ctrl As Control In parentCtrl.Controls()
                ' The first control in depth-first order that can take focus gets it; a child that
                ' can't is searched into, so a focusable grandchild wins over a later focusable
                ' sibling, and the control is returned whatever Focus reports.
                If ctrl.CanFocus Then
                    ctrl.Focus()
                    Return ctrl
                Else
                    Dim setctrl As Control
                    setctrl = SetOneChildToFocused(ctrl)
                    If Not IsNothing(setctrl) Then
                        Return setctrl
                    End If
                End If
            Next

            Return Nothing
        End Function

        Friend Shared Function GetWebDeploymentPath(ByVal vsVersion As String) As String
            Dim deploymentFolder As String = "deployment"
            ' VS2012 templates keep deployment files under App_Data; every other version string
            ' uses "deployment".
            Select Case vsVersion
                Case "VS2012" : deploymentFolder = "App_Data"

            End Select
            ' SharePoint applications override the version choice: VS2012 with SP2010 gives "<code
            ' path>\ProjectTemplates\VS2012\SP2010\deployment", and any other SharePoint type gets
            ' the SP2007 folder.
            If AppInfoSettings.Current.GetAppType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                deploymentFolder = "SP2007\deployment"
                If AppInfoSettings.Current.GetSPType = SharedUtils.SharePointType.SP2010 Then
                    deploymentFolder = "SP2010\deployment"
                End If
            End If
            Dim webDeploymentPath As String = String.Format("{0}\ProjectTemplates\{1}\{2}", SharedUtils.GetCodePath(), vsVersion, deploymentFolder)
            Return webDeploymentPath
        End Function

        Friend Shared Function GetMSIFileName() As String
            Dim msiFilePath As String = Nothing
            ' the msi file is now in the bin/deploy/setup folder for all framework except framework 1.0
            If IsFramework20OrAbove() Then
                Dim defaultDeploymentFolder As String
                Dim deploymentFolder As String


                defaultDeploymentFolder = AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, DeviceSizeEnum.Large)
                deploymentFolder = defaultDeploymentFolder + "\" + GetFramework20DeploymentFolderName() + "\" + "Release"
                msiFilePath = defaultDeploymentFolder + "\" + GetFramework20SetupFolderName() + "\" + ApplicationFunctions.GetApplicationName() + ".msi"
            Else
                ' For older frameworks the MSI is looked up in the application folder as the
                ' application name followed by " Deployment.msi".
                msiFilePath = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() + " Deployment.msi", "")
            End If
            Return msiFilePath
        End Function

        Friend Shared Function IsFramework20OrAbove() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion

            ' Assigning to the function name sets the return value; it stays False unless the
            ' framework is one of the four listed.
            IsFramework20OrAbove = False
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()
            If (whichFramework = DesignerSettings.WhichFrameworkVersion.v4_5) OrElse (whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0) OrElse (whichFramework = DesignerSettings.WhichFrameworkVersion.v3_5) OrElse (whichFramework = DesignerSettings.WhichFrameworkVersion.v2_0) Then
                IsFramework20OrAbove = True
            End If
        End Function

        Friend Shared Function GetDeploymentProjectFolder() As String
            ' The trailing separator lets callers append a file name directly;
            ' GetSharePointSolutionFileName depends on it, so "D:\Out" and "Orders" give
            ' "D:\Out\deploy\Orders.wsp".
            Return Path.Combine(CType(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, DeviceSizeEnum.Large), String), GetFramework20DeploymentFolderName) & Path.DirectorySeparatorChar
        End Function

        Friend Shared Function GetDeploymentDebugFolder() As String
            Dim AppName As String
            Dim apptype As SharedUtils.ApplicationProjectType
            Dim debugfolder As String

            AppName = ApplicationFunctions.GetApplicationName()
            apptype = AppInfoSettings.Current.GetAppType
            debugfolder = "Debug"
            ' SharePoint output goes to a Layouts folder: SP2007 uses "12" and SP2010 "14", so an
            ' app named "Orders" on SP2010 gives "14\Template\Layouts\Orders"; other app types use
            ' "Debug".
            If (apptype = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                Dim version As String = "12"

                If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
                    version = "14"
                End If

                debugfolder = version + "\Template\Layouts\" + AppName
            End If

            Return debugfolder
        End Function

        Friend Shared Function GetDeploymentReleaseFolder() As String
            Dim apptype As SharedUtils.ApplicationProjectType
            Dim releasefolder As String

            apptype = AppInfoSettings.Current.GetAppType
            releasefolder = "Release"
            ' SharePoint has no separate release output here, so its release folder is the same
            ' Layouts path as the debug folder.
            If (apptype = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                releasefolder = GetDeploymentDebugFolder()
            End If
            Return releasefolder
        End Function

        Friend Shared Function GetSharePointSolutionFileName() As String
            Dim SPSolutionFileName As String
            SPSolutionFileName = GetDeploymentProjectFolder() + ApplicationFunctions.GetApplicationName + ".wsp"
            Return SPSolutionFileName
        End Function

        ''' <summary>
        ''' The "deploy" name feeds GetDeploymentProjectFolder and through it the .wsp path, while
        ''' the "setup" name feeds the MSI path, so renaming either moves those outputs.
        ''' </summary>
        Friend Shared Function GetFramework20DeploymentFolderName() As String
            Return "deploy"
        End Function

        Friend Shared Function GetFramework20SetupFolderName() As String
            Return "setup"
        End Function

        ''' <summary>
        ''' Make title case from each word
        ''' </summary>
        Private Shared Function TitleCase(ByVal str As String) As String

            ' Lowercases every occurrence of each word in _listOfLowercaseWords, then trims and
            ' capitalizes only the first letter of the string and the first letter of the last
            ' word; words in between keep their case.
            Dim result As String = str

            'Update word to lower case
            For Each word As String In _listOfLowercaseWords
                While (result.IndexOf(word, StringComparison.InvariantCulture) >= 0)
                    result = result.Replace(word, word.ToLower(CultureInfo.InvariantCulture))
                End While
            Next

            'Remove extra space in the begining and end
            result = result.Trim()

            'Make title case - first word and last word
            If result.Length >= 1 Then

                'First make upper case the first letter of the name
                Dim firstLetter As Char = result.Chars(0)
                If Char.IsLower(firstLetter) Then
                    result = Char.ToUpper(firstLetter) & result.Substring(1)
                End If

                'Now search and make UC char for last word.
                Dim lastSpace As Integer = result.LastIndexOf(" ", StringComparison.InvariantCulture)
                ' The last word needs at least two characters: "gone with the wind" becomes "Gone
                ' with the Wind" if none of its words are listed, while in "plan b" lastSpace is 4
                ' and 4 + 2 isn't below 6, so the result is "Plan b".
                If lastSpace >= 0 AndAlso lastSpace + 2 < result.Length Then
                    Dim lastSpace2ndLetter As Char = result.Chars(lastSpace + 1)
                    If Char.IsLower(lastSpace2ndLetter) Then
                        result = result.Substring(0, lastSpace + 1) & Char.ToUpper(lastSpace2ndLetter) & result.Substring(lastSpace + 2)
                    End If
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' returns :. older naming convenstion used for control names. If the framework is changed from
        ''' V1.1 to V2.0, control names wiht : break. So, we ensured, when the framework is V2.0, the 
        ''' control name's separate is now $. The logic to ensure this is as follows
        ''' 1. If the exteranl control is placedin the Layout, while saving the layout it's id is changed to
        ''' externalid:contained control name
        ''' 2. If the external control is placed in the HTML file, while saving the layout the HTML file
        ''' is parsed and it's id as contained in the layout file, it is used to replace the orginal control'd id.
        ''' 
        ''' For simplicity, in addition to above two methods we will also parse the event functions and rename them appropriately  
        ''' </summary>
        Friend Shared Function GetControlNameSeparator() As String
            ' Framework 1.1 applications keep the ":" separator in control names; every other
            ' framework value gives "$".
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion

            whichFramework = AppInfoSettings.Current.GetFrameworkFromString
            Select Case whichFramework
                Case DesignerSettings.WhichFrameworkVersion.v1_1
                    Return ":"
                Case Else
                    Return "$"
            End Select
        End Function

        ''' <summary>
        ''' Gets the field name from a table (if any) and turns it
        ''' into what LANRODEX would normally display in that situation
        ''' </summary>
        Friend Shared Function GetDisplayNameFromRawDisplayName(ByVal rawName As String) As String
            Dim fieldNameArray As String()
            Dim aColumn As ColumnDefinition
            Dim displayName, fieldName As String
            Dim tableDef As XmlTableDefinition

            ' A raw name is recognised only when splitting on '%' gives exactly four parts, table
            ' name third and field name fourth: "%F%Orders%CustomerID" looks up CustomerID in
            ' Orders; any other shape, an unlinked table or an unknown column returns rawName
            ' unchanged.
            fieldNameArray = rawName.Split(New Char() {"%"c})
            If fieldNameArray.Length <> 4 Then
                Return rawName
            End If

            fieldName = fieldNameArray(3)
            tableDef = SchemaMgr.GetCurrentlyLinkedTableDefinition(fieldNameArray(2))

            If Not tableDef Is Nothing Then
                aColumn = tableDef.GetColumnByAnyName(fieldName)
                If (Not aColumn Is Nothing) Then
                    ' "%LANRODEX_DEFAULT%" means no custom UI name is set, so one is derived from the
                    ' column's display name.
                    If aColumn.DefaultUiName <> "%LANRODEX_DEFAULT%" Then
                        displayName = (aColumn.DefaultUiName)
                    Else
                        displayName = CommonUtils.ConvertDBNameToUIName(aColumn.DisplayName, True)
                    End If
                    Return displayName
                End If
            End If

            Return rawName
        End Function

        Friend Shared Function GetButtonActionType(ByVal name As String) As String
            ' Matching is by substring on the upper-cased name, and the first test that passes
            ' wins, so the order of these tests decides names that contain more than one action
            ' type.
            name = StringUtils.InvariantUCase(name)
            If name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.AddButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.AddButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.CancelButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.CancelButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.DeleteButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.DeleteButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.EditButton.ToString()), StringComparison.InvariantCulture) >= 0 And name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowEditButton.ToString()), StringComparison.InvariantCulture) < 0 Then
                Return PanelTemplate.ButtonActionTypes.EditButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.ExportButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.ExportButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.ExportCSVButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.ExportCSVButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.NewButton.ToString()), StringComparison.InvariantCulture) >= 0 And name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.SaveAndNewButton.ToString()), StringComparison.InvariantCulture) < 0 Then
                Return PanelTemplate.ButtonActionTypes.NewButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.OKButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.OKButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.SaveButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.SaveButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.SaveAndNewButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.SaveAndNewButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.ViewButton.ToString()), StringComparison.InvariantCulture) >= 0 And name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowViewButton.ToString()), StringComparison.InvariantCulture) < 0 Then
                Return PanelTemplate.ButtonActionTypes.ViewButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowEditButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.RowEditButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowViewButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.RowViewButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton.ToString
            ElseIf name.IndexOf(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton.ToString()), StringComparison.InvariantCulture) >= 0 Then
                Return PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton.ToString
            End If
            ' A name matching none of the action types returns the string "false", not an empty
            ' string or Nothing.
            Return "false"
        End Function

        ''' <summary>
        ''' Get a specified type of child control of the given parent. Return the control
        ''' </summary>
        Friend Shared Function GetFirstChildFromParent(ByVal parent As Control, ByVal childType As String) As Control
            ' childType is compared to each control's Name, not its type; the parent itself is
            ' tested first, then its children depth-first, and the first match is returned.
            If IsNothing(parent) Then
                Return Nothing
            End If

            If parent.Name = childType Then
                Return parent
            End If

            If parent.Controls.Count = 0 Then
                Return Nothing
            End If
            For Each ctrl As Control In parent.Controls
                Dim newctrl As Control
                newctrl = GetFirstChildFromParent(ctrl, childType)
                If Not IsNothing(newctrl) Then
                    Return newctrl
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
