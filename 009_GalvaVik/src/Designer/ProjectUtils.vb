#Region " IMPORTS "

Imports GalvaVik.CodeParser
Imports System.Xml
Imports GalvaVik.Designer
Imports System.Management
Imports System.IO
Imports System.Text.RegularExpressions
Imports BaseClasses.Data.BaseTable
Imports GalvaVik.Designer.SchemaManagement
Imports System.Text
Imports BaseClasses.Configuration
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder

#End Region

Namespace Designer

    ''' <summary>
    ''' Every member is Shared or constant, so callers use ProjectUtils.Member directly and no
    ''' instance is kept. The placeholder constants below are the contract with the template files:
    ''' a template must spell a token exactly as it is defined here for the replacement methods to
    ''' find it, and the search is case-sensitive.
    ''' </summary>
    Friend Class ProjectUtils

#Region "Project Variables"

#Region "Variables for Resource files"

        ''' <summary>
        ''' Each placeholder comes as a bare name and a brace-wrapped form. The braced form is
        ''' searched for inside file text. The bare name is matched in file and folder names, so
        ''' ProjectTemplate.vbproj becomes Orders.vbproj for an application named Orders, and
        ''' RenameProjSubdirs moves a folder whose path contains ProjectTemplate in the same way.
        ''' </summary>
        Friend Const TEMPLATE_DEFAULT_PROJECT As String = "ProjectTemplate"
        Friend Const TEMPLATE_DEFAULT_PROJECT_VAR As String = "{ProjectTemplate}"

        ''' <summary>
        ''' In text, the business-layer token becomes the application name plus .Business. In file
        ''' names the same happens, so ProjectBusinessLayer.vbproj turns into Orders.Business.vbproj
        ''' after ModifyProjectFile has saved the file.
        ''' </summary>
        Friend Const TEMPLATE_BUSINESS_LAYER As String = "ProjectBusinessLayer"
        Friend Const TEMPLATE_BUSINESS_LAYER_VAR As String = "{ProjectBusinessLayer}"

        ''' <summary>
        ''' Same rule as the business layer with .Data appended, so ProjectDataLayer.csproj becomes
        ''' Orders.Data.csproj for an application named Orders.
        ''' </summary>
        Friend Const TEMPLATE_DATA_LAYER As String = "ProjectDataLayer"
        Friend Const TEMPLATE_DATA_LAYER_VAR As String = "{ProjectDataLayer}"

        ''' <summary>
        ''' Replaced with the namespace handed to RenameProjData or ModifyProjectFile, which can
        ''' differ from the short application name. CopyFilesForRestful also puts it into the
        ''' generated WebApiConfig file.
        ''' </summary>
        Friend Const TEMPLATE_DEFAULT_NAMESPACE As String = "ProjectNamespace"
        Friend Const TEMPLATE_DEFAULT_NAMESPACE_VAR As String = "{ProjectNamespace}"

        ''' <summary>
        ''' Filled with the Large-device Theme option by ModifyProjectFile, in every file it edits.
        ''' </summary>
        Friend Const TEMPLATE_DEFAULT_THEME_VAR As String = "{ProjectThemesFolder}"

        ''' <summary>
        ''' ModifyProjectFile writes Codebehind here, or Codefile when the application type is
        ''' WEBSITE.
        ''' </summary>
        Friend Const PAGE_CLASS_TYPE_VAR As String = "{PageClassType}"

        ''' <summary>
        ''' Becomes PaginationMedium, or PaginationModern in the modern family. The two image tokens
        ''' below become table cells holding the left and right edge images, or empty cells in the
        ''' modern family.
        ''' </summary>
        Friend Const PAGE_PAGINATION_CONTROL_VAR As String = "{PaginationControl}"

        Friend Const PAGE_PAGINATION_IMAGE_LEFT_VAR As String = "{PaginationImageLeft}"
        Friend Const PAGE_PAGINATION_IMAGE_RIGHT_VAR As String = "{PaginationImageRight}"

        ''' <summary>
        ''' Becomes vb for VB and C# for CSharp. Any other code language replaces it with empty
        ''' text.
        ''' </summary>
        Friend Const LANGUAGE_TYPE_VAR As String = "{Language}"

        ''' <summary>
        ''' ModifyProjectFile replaces the virtual-directory token only in .vdproj and .sln files.
        ''' RenameWebDeploymentProjData replaces the bare name, braced form first, in every file it
        ''' is given.
        ''' </summary>
        Friend Const TEMPLATE_DEFAULT_VIRTUAL_DIR As String = "ProjectVirtualDir"
        Friend Const TEMPLATE_DEFAULT_VIRTUAL_DIR_VAR As String = "{ProjectVirtualDir}"

#End Region

#Region "GUID Variables for Code"

        ''' <summary>
        ''' GetProjectGUID uses this marker: the GUID is read from just after the opening brace up
        ''' to the next closing brace.
        ''' </summary>
        Private Const PROJECT_GUID_STR_START As String = "ProjectGuid=" & Chr(34) & "{"
        Private Const PROJECT_GUID_STR_END As String = "}"
        ''' <summary>
        ''' Written without braces. GetFileContentReplacement first looks for {ProjectGUID} and
        ''' falls back to the bare word only when the braced form is absent, so a template may use
        ''' either spelling.
        ''' </summary>
        Private Const PROJECT_GUID As String = "ProjectGUID"

        ''' <summary>
        ''' These already carry braces, so only the exact braced text is replaced and there is no
        ''' bare-name fallback.
        ''' </summary>
        Private Const PROJECT_BUSINESS_LAYER_GUID As String = "{ProjectBusinessLayerGUID}"
        Private Const PROJECT_DATA_LAYER_GUID As String = "{ProjectDataLayerGUID}"

        ''' <summary>
        ''' Version tokens filled from GetVSsettings. ModifyProjectFile passes the _PROJECT_GUID
        ''' extension list with them, so they change only in csproj, vbproj, vdproj and sln files.
        ''' RenameWebDeploymentProjData replaces them in every file it handles.
        ''' </summary>
        Private Const VS_VERSION_NUMBER As String = "{VSVersionNumber}"
        Private Const VS_VERSION As String = "{VSVersion}"
        Private Const VS_TOOLS_VERSION As String = "{ToolsVersion}"
        Private Const VS_IMPORT_PROJECT As String = "{ImportProject}"
        Private Const VS_IMPORT_PROJECT_PATH As String = "{ImportProjectPath}"
        Private Const VS_IMPORT_PROJECT_DEPLOYMENT As String = "{ImportProjectWebDep}"
        Private Const VS_PRODUCT_VERSION As String = "{ProductVersion}"

        Private Const PROJECT_SOLUTION_GUID As String = "ProjectSolutionGUID"
        ''' <summary>
        ''' ModifyProjectFile tries these installer names braced first, then bare, and only in the
        ''' file types listed for each further down: sln for the installer GUID, vdproj for the
        ''' three codes.
        ''' </summary>
        Private Const PROJECT_INSTALLER_GUID As String = "ProjectInstallerGUID"
        Private Const PROJECT_INSTALLER_PRODUCT_CODE As String = "ProjectInstallerProductCode"
        Private Const PROJECT_INSTALLER_PACKAGE_CODE As String = "ProjectInstallerPackageCode"
        Private Const PROJECT_INSTALLER_UPGRADE_CODE As String = "ProjectInstallerUpgradeCode"
        ''' <summary>
        ''' Serves both as the token in .config and .xml templates and as the value
        ''' ChangeEncryptionKeys treats as an unset key. A web.config that still holds the literal
        ''' word therefore gets a fresh GUID.
        ''' </summary>
        Friend Const PROJECT_ENCRYPTION_KEY As String = "ProjectEncryptionKey"
        ''' <summary>
        ''' Replaced in .vdproj files with the application path, every backslash doubled:
        ''' C:\Apps\Orders is written as C:\\Apps\\Orders.
        ''' </summary>
        Private Const PROJECT_DIRECTORY As String = "ProjectDirectory"


        ''' <summary>
        ''' RenameLANRODEXVersionInFile searches for this bare name. ModifyProjectFile tries the
        ''' braced form first and then the bare one.
        ''' </summary>
        Private Const PROJECT_LANRODEX_VERSION As String = "ProjectLANRODEXVersion"
        Private Const PROJECT_LANRODEX_VERSION_VAR As String = "{ProjectLANRODEXVersion}"


        ''' <summary>
        ''' RenameWebDeploymentProjData replaces these bare names (braced form first) with the
        ''' application folder, the deployment project name and the installer name. A file name
        ''' containing ProjectDeployment or ProjectInstaller is also renamed there to the matching
        ''' name.
        ''' </summary>
        Friend Const TEMPLATE_PROJECT_LOCATION As String = "ProjectLocation"
        Friend Const TEMPLATE_PROJECT_DEPLOYMENT As String = "ProjectDeployment"
        Friend Const TEMPLATE_PROJECT_INSTALLER As String = "ProjectInstaller"

        ''' <summary>
        ''' Become the deployment and installer directories passed to RenameWebDeploymentProjData.
        ''' </summary>
        Friend Const PROJECT_DEPLOYMENT_LOCATION As String = "DeploymentLocation"
        Friend Const PROJECT_INSTALLER_LOCATION As String = "InstallerLocation"

        ''' <summary>
        ''' RenameWebDeploymentProjData generates one GUID per call for each of these. Every file in
        ''' that call gets the same value, so references between the deployment files agree.
        ''' </summary>
        Friend Const DEPLOYMENT_GUID As String = "DeploymentGUID"
        Friend Const INSTALLER_GUID As String = "InstallerGUID"

        ''' <summary>
        ''' Filled from AssemblyInfoEditor. Product and description fall back to the installer name,
        ''' company to Default Company Name, and version to 1.0.0 with any * turned into 0.
        ''' </summary>
        Friend Const ASSEMBLY_PRODUCT As String = "{AsmProduct}"
        Friend Const ASSEMBLY_VERSION As String = "{AsmVersion}"
        Friend Const ASSEMBLY_DESCRIPTION As String = "{AsmDescription}"
        Friend Const ASSEMBLY_COMPANY As String = "{AsmCompany}"
        Friend Const ASSEMBLY_COPYRIGHT As String = "{AsmCopyright}"
        Friend Const ASSEMBLY_TRADEMARK As String = "{AsmTrademark}"

        ''' <summary>
        ''' The project name becomes the application name. The debug and release tokens become the
        ''' folder names from GetDeploymentDebugFolder and GetDeploymentReleaseFolder.
        ''' </summary>
        Friend Const PROJECT_NAME As String = "{MyProjectName}"
        Friend Const PROJECT_DEBUG As String = "{MyDebugPath}"
        Friend Const PROJECT_RELEASE As String = "{MyReleasePath}"

        ''' <summary>
        ''' Framework tokens filled from GetFWSettings in deployment files. ModifyProjectFile fills
        ''' TARGET_FRAMEWORK_VERSION instead from GetFrameworkFromStringForProjectFile.
        ''' </summary>
        Friend Const PROJECT_FRAMEWORK As String = "{ProjectFramework}"
        Friend Const TARGET_FRAMEWORK_VERSION As String = "{TargetFrameWorkVersion}"
        Friend Const ASP_NET_VERSION As String = "{ASP_NET_Version}"
        Friend Const DEPLOY_SOLUTION_TARGET_FRAMEWORK As String = "{DeploymentSolutionTargetFramework}"

        ''' <summary>
        ''' Becomes TRUE for WebApplicationForSharePoint applications and FALSE for every other
        ''' type.
        ''' </summary>
        Friend Const PROJECT_SHAREPOINT As String = "{ProjectSharePoint}"

#End Region

        '=================================================
        'GUID Variables for Code ends here
        '=================================================

        Private Const INSTALLER_PRODUCT_CODE As String = "InstallerProductCode"
        ''' <summary>
        ''' Together with the installer product code name on the line above, these bare names are
        ''' what RenameWebDeploymentProjData fills with its per-call GUIDs. They differ from the
        ''' Project-prefixed names that ModifyProjectFile replaces.
        ''' </summary>
        Private Const INSTALLER_PACKAGE_CODE As String = "InstallerPackageCode"
        Private Const INSTALLER_UPGRADE_CODE As String = "InstallerUpgradeCode"

        Friend Const LEFT_TO_RIGHT_STYLE As String = "BaseStyles.LeftToRight.css"
        Friend Const RIGHT_TO_LEFT_STYLE As String = "BaseStyles.RightToLeft.css"

#Region " Variables for Web Deployment Template "
        ''' <summary>
        ''' Publish-profile tokens used by RenameWebPublishProfileData. The first becomes the build
        ''' configuration, such as Release. The second becomes createDir\AppName.zip.
        ''' </summary>
        Friend Const APPLICATION_BUILD_CONFIGURATION As String = "{ApplicationBuildConfiguration}"
        Friend Const PUBLISH_PACKAGE_LOCATION As String = "{PublishPackageLocation}"
#End Region

#Region " Private Constants "

        ''' <summary>
        ''' Tag pairs that GetProductVersion and GetSchemaVersion look for case-insensitively. The
        ''' text between the first opening tag and the first closing tag is returned.
        ''' </summary>
        Private Const PRODUCT_VERSION_STR_START As String = "<PRODUCTVERSION>"
        Private Const PRODUCT_VERSION_STR_END As String = "</PRODUCTVERSION>"

        Private Const SCHEMA_VERSION_STR_START As String = "<SCHEMAVERSION>"
        Private Const SCHEMA_VERSION_STR_END As String = "</SCHEMAVERSION>"

        Private Const PROJECT_SCC_STR_START As String = "        SccProjectName"
        Private Const PROJECT_SCC_STR_END As String = "MSSCCI:Microsoft Visual SourceSafe" & Chr(34)
        Private Const PROJECT_INCLUDE_STR As String = "</Include>"

#End Region

#Region " Private Variables "

        ''' <summary>
        ''' Quoted attribute fragments. Each value already includes its surrounding double quotes
        ''' through Chr(34), so it can be compared with file text as is.
        ''' </summary>
        Private Const PROJ_ACTION As String = "BuildAction = "
        Private Const PROJ_ACTION_CONTENT As String = Chr(34) & "Content" & Chr(34)
        Private Const PROJ_ACTION_COMPILE As String = Chr(34) & "Compile" & Chr(34)
        Private Const PROJ_ACTION_EMBED_RES As String = Chr(34) & "EmbeddedResource" & Chr(34)
        Private Const PROJ_ACTION_NONE As String = Chr(34) & "None" & Chr(34)


        Private Const PROJ_SUBTYPE As String = "SubType = "
        Private Const PROJ_SUBTYPE_CODE_BEHIND As String = Chr(34) & "ASPXCodeBehind" & Chr(34)
        Private Const PROJ_SUBTYPE_CODE As String = Chr(34) & "Code" & Chr(34)

        Private Const PROJ_REL_PATH As String = "RelPath = "
        Private Const PROJ_DEPENDENT_UPON As String = "DependentUpon = "

#End Region

#Region " Folder and file names "

        ''' <summary>
        ''' Folder names under the application root. ModifyProjectFile only edits files below a
        ''' subset of them (App_Code, Business Layer, Data Access Layer, Header and Footer,
        ''' Language, Menu Panels, My Project, Shared, Troubleshooting, Master Pages, App_Start).
        ''' CommonUtils.GetPathForFolders resolves APP_START and APPLICATION_CONTROLLERS for the Web
        ''' API handling.
        ''' </summary>
        Friend Const THEME_DIR_NAME As String = "ApplicationThemes"
        Friend Const DEFAULTSP As String = "DefaultSP.aspx"
        Friend Const PROFORMA_MASTER As String = "SharePointMaster.master"
        Friend Const PROFORMA_MASTER_MOBILE As String = "SharePointMobile.master"
        Friend Const APPLICATION_BIN As String = "Bin"
        Friend Const APPLICATION_OBJ As String = "Obj"
        Friend Const APPLICATION_DOCUMENTATION As String = "doc"
        Friend Const APPLICATION_IMAGES As String = "Images"
        Friend Const APPLICATION_STORED_PROCEDURES As String = "StoredProcedures"
        Friend Const APPLICATION_WEB_REFERENCES As String = "Web References"
        Friend Const APPLICATION_FRONT_PAGE_EXTENSIONS As String = "_vti_cnf"
        Friend Const APPLICATION_TEST_CONFUGURATION As String = "TestConfiguration"
        Friend Const APPLICATION_TROUBLESHOOTING As String = "Troubleshooting"
        Friend Const APPLICATION_GLOBALRESOURCES As String = "App_GlobalResources"
        Friend Const APPLICATION_TEMP As String = "Temp"
        Friend Const IMPORTHELPER_TEMP_FILE As String = "ImportHelper.aspx"
        Friend Const APPLICATION_APP_CODE As String = "App_Code"
        Friend Const APPLICATION_APP_DATA As String = "App_Data"
        Friend Const APPLICATION_PUBLISH As String = "PublishProfiles"
        Friend Const APPLICATION_REPORT As String = "Reports"
        Friend Const APPLICATION_DATA_ACCESS_LAYER_2003 As String = "DataAccess"
        ''' <summary>
        ''' Only the second data-layer folder name is on ModifyProjectFile's list of editable
        ''' folders; files under the first are skipped there.
        ''' </summary>
        Friend Const APPLICATION_DATA_ACCESS_LAYER_2005 As String = "Data Access Layer"
        Friend Const APPLICATION_BUSINESS_LAYER As String = "Business Layer"
        Friend Const APPLICATION_MY_PROJECT As String = "My Project"
        Friend Const CODE_PARSER As String = "CodeParser"
        Friend Const CODE_PARSER_DATA As String = "LanguageGrammar"
        Friend Const DESIGNER_IMAGES As String = "Images"
        Friend Const DESIGNER_HEADER_FOOTER As String = "Header and Footer"
        Friend Const DESIGNER_SHARED As String = "Shared"
        Friend Const DESINGER_PAGES As String = "Pages"
        Friend Const DESIGNER_MENUS As String = "Menu Panels"
        Friend Const DESIGNER_SECURITY As String = "Security"
        Friend Const DESIGNER_LANGUAGE As String = "Language"
        Friend Const DESIGN_THEMES As String = "Design Themes"
        Friend Const DESIGN_THEMES_COMMON As String = "Common"
        Friend Const DESIGN_THEMES_THUMNAILS As String = "Thumbnails"
        Friend Const CODE_CUSTOMIZATIONS As String = "Code Customizations"
        Friend Const MASTER_PAGES As String = "Master Pages"
        Friend Const MOBILE_MASTER_PAGES As String = "Mobile Master Pages"
        Friend Const TOOLBOX_CONTROLS As String = "Toolbox Controls"
        Friend Const APPLICATION_FCKEDITOR As String = "FCKeditor"
        Friend Const APPLICATION_CKEDITOR As String = "CKEditor"
        Friend Const APPLICATION_CUTEEDITOR As String = "CuteSoft_Client"
        Friend Const APPLICATION_AZMANDEMOSTORE As String = "AzManDemoStore"
        ''' <summary>
        ''' Tokens inside Global.asax. When RestfulEnabled is set they receive the Web API routing
        ''' template and its using or Imports line; otherwise both are replaced with empty text.
        ''' </summary>
        Friend Const APPLICATION_RESTFUL_ROUTING As String = "{RestfulRoutingConfig}"
        Friend Const APPLICATION_RESTFUL_ROUTING_REFERENCE As String = "{RestfulRoutingConfigReference}"
        Friend Const APP_START As String = "App_Start"
        Friend Const APPLICATION_CONTROLLERS As String = "Controllers"

#End Region

#Region " Files which should not be added to WSP or LANRODEX Deployable Project "

        ''' <summary>
        ''' Used as substrings: DeleteMobileImagesfromDeployment searches the application for *@*,
        ''' so every file whose name contains @ is deleted from the release output.
        ''' </summary>
        Friend Shared EXCLUDE_FROM_WSP() As String = {"@"}

#End Region

#Region " File extensions in which the variables are replaced "

        ''' <summary>
        ''' Extension lists passed to GetFileContentReplacement. A file qualifies when its name ends
        ''' with a dot plus one of the entries, so Orders.vbproj matches vbproj but
        ''' Orders.vbproj.user does not. Passing Nothing instead accepts every file.
        ''' </summary>
        Private Shared _TEMPLATE_DEFAULT_VIRTUAL_DIR() As String = {"vdproj", "sln"}
        Private Shared _PROJECT_GUID() As String = {"csproj", "vbproj", "vdproj", "sln"}
        Private Shared _PROJECT_LANRODEX_VERSION() As String = {"js"}
        Private Shared _PROJECT_ENCRYPTION_KEY() As String = {"config", "xml"}
        Private Shared _PROJECT_INSTALLER_GUID() As String = {"sln"}
        Private Shared _PROJECT_INSTALLER_PRODUCT_CODE() As String = {"vdproj"}
        Private Shared _PROJECT_INSTALLER_PACKAGE_CODE() As String = {"vdproj"}
        Private Shared _PROJECT_INSTALLER_UPGRADE_CODE() As String = {"vdproj"}
        Private Shared _PROJECT_DIRECTORY() As String = {"vdproj"}

#End Region

#End Region

#Region " VS Project File Format Constants - used in for determing file format "
        ''' <summary>
        ''' Labels returned by GetVisualStudioVersion and compared with the solution's reported
        ''' version elsewhere. Some are also built into paths, for example bin\VS2008 when
        ''' BaseClasses.dll is located.
        ''' </summary>
        Friend Structure ProjectFileFormatValue
            Public Const VS2002 As String = "VS2002"
            Public Const VS2003 As String = "VS2003"
            Public Const VS2005 As String = "VS2005"
            Public Const VS2008 As String = "VS2008"
            Public Const VS2010 As String = "VS2010"
            Public Const VS2012 As String = "VS2012"
            Public Const VS2013 As String = "VS2013"

            Public Event Bous()

        End Structure
#End Region

#Region " Methods "

#Region " Project Setup "

        ''' <summary>
        ''' Acts only for framework 4.5 applications, and always on the current application's
        ''' folders, never on a folder passed in. With REST services enabled it copies the Web API
        ''' DLLs into bin, creates App_Start\WebApiConfig from the template and names its module in
        ''' web.config. With them disabled it deletes those DLLs, WebApiConfig, its module's entry,
        ''' App_Start and Controllers, and removes the entries from the project.
        ''' </summary>
        Friend Shared Sub CopyFilesForRestful(ByVal appType As SharedUtils.ApplicationProjectType, ByVal appCodeLang As CodeLanguage)
            ' Any framework other than 4.5 returns before files, web.config or the solution are
            ' touched. The appType argument is never read.
            If AppInfoSettings.Current.GetFrameworkFromString <> DesignerSettings.WhichFrameworkVersion.v4_5 Then
                Return
            End If
            ' deploy is the removal flag. It stays True, meaning remove, unless RestfulEnabled is
            ' set, so every later Not deploy branch means install.
            Dim deploy As Boolean = True
            If ApplicationSettings.Current.RestfulEnabled Then
                deploy = False
            End If

            Dim fileName As String
            Dim sourcePath As String
            Dim vsVersion As String = "4.5"
            ' With an empty file name this returns the 4.5 Web API DLL folder. The loop then
            ' resolves each file's own source path and its Bin target in the current application.
            Dim restfulDllFolder As String = CommonUtils.GetRestfulDllPath(vsVersion, "")
            Dim result As String
            'copy dll files to the bin folder, or delete them from it
            For Each f As String In Directory.GetFiles(restfulDllFolder)
                fileName = Path.GetFileName(f)
                sourcePath = CommonUtils.GetRestfulDllPath(vsVersion, fileName)
                result = SharedUtils.GetApplicationPath("Bin", fileName, "")
                ' The target's current read-only state is handed to CopyFileConditionally together
                ' with the overwrite flag. On removal, the delete is tried whether or not the file
                ' exists.
                Dim isReadOnly As Boolean = BaseClasses.Utils.FileUtils.IsFileHasAttributes(result, FileAttributes.ReadOnly)
                If Not deploy Then
                    PageUtils.CopyFileConditionally(sourcePath, result, True, isReadOnly)
                ElseIf deploy Then
                    PageUtils.DeleteFileConditionally(result, True, False)
                End If
            Next

            'create the App_Start folder and its file
            Dim templatePath As String = DataAccessGenerator.GetTempalteDirForRestful(CommonUtils.GetCodeFileExtension(appCodeLang))
            ' An empty last argument resolves App_Start of the current application, whatever
            ' folder the caller is working on.
            result = CommonUtils.GetPathForFolders(APP_START, "", "", "")
            'to avoid potential issue when there is no original app_start folder, add app_start folder first 
            If Not deploy AndAlso Not Directory.Exists(result) Then
                System.IO.Directory.CreateDirectory(result)
            End If

            Dim fileList As ArrayList = New ArrayList
            ' Lists every file in the language's Web API template tree. Only paths containing
            ' App_Start are acted on, and each of them maps to the one WebApiConfig file, so
            ' several template files there would all target the same output.
            GetFilesInProj(templatePath, fileList, False, Nothing)
            For Each targetPath As String In fileList
                If targetPath.Contains(APP_START) Then
                    fileName = result & "\WebApiConfig." & CommonUtils.GetCodeFileExtension(appCodeLang)
                    'add to project
                    If Not deploy Then
                        ' An existing WebApiConfig is kept as it is and only a missing one is
                        ' generated, so running this again does not overwrite changes made to that
                        ' file.
                        If Not File.Exists(fileName) Then
                            Dim fileText As String = CommonUtils.ReadTextFile(targetPath)

                            ' The capacity is double the template length to leave room for the
                            ' namespace. The builder grows by itself if that is not enough.
                            Dim stringBuilder As New StringBuilder(fileText, fileText.Length * 2)
                            stringBuilder = stringBuilder.Replace(TEMPLATE_DEFAULT_NAMESPACE_VAR, ApplicationFunctions.GetApplicationNamespace())
                            SharedUtils.WriteTextFile(fileName, stringBuilder.ToString(), False, True, "UTF8")
                        End If
                    Else
                        'delete 
                        PageUtils.DeleteFileConditionally(fileName, True, False)
                    End If

                End If

            Next

            ' The module that runs WebApiConfig (web.config's httpModules) comes and goes with it.
            Dim webConfig As New WebConfigSettings(False)
            If Not deploy Then
                Dim modules As New XmlDocument()
                ' Builds a one-entry httpModules element whose type is the namespace plus
                ' .WebApiConfig; for namespace Orders.Web it becomes Orders.Web.WebApiConfig.
                modules.LoadXml("<httpModules><add name=""WebApiConfig"" type=""" & ApplicationFunctions.GetApplicationNamespace() & ".WebApiConfig"" /></httpModules>")
                webConfig.SetSystemElement("httpModules", modules.DocumentElement)
            Else
                webConfig.RemoveSystemSetting("httpModules")
            End If
            ' The save runs in both branches, so web.config matches the current flag after every
            ' call.
            webConfig.Save(False)

            'remove the App_Start file from the solution
            If deploy Then
                ' The empty argument asks for the current application's solution. When none loads,
                ' only the disk clean-up below runs.
                Dim vssolutionfile As VS2005SolutionFile = VS2005SolutionFile.Instance("")
                Dim filePath As String = result & "\WebApiConfig." & ApplicationFunctions.GetApplicationCodeExtension()
                If Not IsNothing(vssolutionfile) Then
                    RemoveWebAPIAndControllers(vssolutionfile.MainProject, filePath, "")
                    vssolutionfile.SaveAllProjectsChanged(Nothing)
                End If
                'delete the App_Start folder
                BaseClasses.Utils.FileUtils.DeleteDirectory(result, True, True)

                'delete the controller folder and its files
                Dim controllerPath As String = CommonUtils.GetPathForFolders(APPLICATION_CONTROLLERS, "", "", "")
                BaseClasses.Utils.FileUtils.DeleteDirectory(controllerPath, True, True)
                ' RefreshTree is run on the main form's thread through Invoke, and only when the
                ' language passed in is the current application's.
                If appCodeLang = ApplicationFunctions.GetApplicationCodeLanguage() Then
                    MainForm.Instance.Invoke(MainForm.Instance.RefreshTree)
                End If
            End If
        End Sub

        ''' <summary>
        ''' to create a copy of a project in the projects folder (client) and a copy of the runtime working 
        ''' copy to the working project folder (server)
        ''' </summary>
        ''' <param name="clientAppDir"></param>
        ''' <param name="serverAppDir"></param>
        ''' <remarks></remarks>
        Friend Shared Sub CreateClientAndServerDir(ByRef clientAppDir As String, ByRef serverAppDir As String)
            ' Both targets are deleted before copying, so no file left from an earlier run
            ' survives in either copy. The parameters are declared ByRef, but neither path is
            ' changed here.
            Dim runtimeAppDir As String = SharedUtils.GetApplicationDirectory()
            BaseClasses.Utils.FileUtils.DeleteDirectory(clientAppDir, True, True)
            BaseClasses.Utils.FileUtils.DeleteDirectory(serverAppDir, True, True)
            BaseClasses.Utils.FileUtils.CopyDirectory(runtimeAppDir, clientAppDir, True)
            BaseClasses.Utils.FileUtils.CopyDirectory(runtimeAppDir, serverAppDir, True)
        End Sub

        ''' <summary>
        ''' Turns two copies made by CreateClientAndServerDir into a server side and a client side
        ''' of a REST split. The server copy is marked as not a REST client and gets an empty host.
        ''' The client copy loses its connection string and is marked as a REST client pointing at
        ''' the configured host. Its Web API pieces, Controllers folder and Global.asax code file
        ''' are then removed before missing template files are copied back in.
        ''' </summary>
        Friend Shared Sub UpdateClientAndServerDirForDeployment(ByVal clientAppDir As String, ByVal serverAppDir As String)
            Dim webConfigPath As String = System.IO.Path.Combine(serverAppDir, "Web.Config")
            Dim webConfigFile As New System.IO.FileInfo(webConfigPath)
            Dim webConfig As New WebConfigSettings(webConfigFile, serverAppDir)

            webConfig.SetAppSetting("isRestfulClient", Boolean.FalseString)
            webConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.restfulHost, String.Empty)
            webConfig.Save(False)

            webConfigPath = System.IO.Path.Combine(clientAppDir, "Web.Config")
            webConfigFile = New System.IO.FileInfo(webConfigPath)
            webConfig = New WebConfigSettings(webConfigFile, clientAppDir)
            webConfig.RemoveConnectionString()

            webConfig = New WebConfigSettings(webConfigFile, clientAppDir)
            webConfig.SetAppSetting("isRestfulClient", Boolean.TrueString)
            webConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.restfulHost, ApplicationSettings.Current.RestfulHost)
            webConfig.Save(False)
            webConfig = New WebConfigSettings(True)
            ' The host was already written into the client's web.config above, so the stored
            ' setting can be cleared here.
            ApplicationSettings.Current.RestfulHost = String.Empty
            Dim appCodeLang As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()
            Dim templatePath As String = DataAccessGenerator.GetTempalteDirForRestful(CommonUtils.GetCodeFileExtension(appCodeLang))
            ' Paths in this method are resolved against clientAppDir, unlike CopyFilesForRestful,
            ' which always works on the current application.
            Dim result As String = CommonUtils.GetPathForFolders(APP_START, "", "", clientAppDir)
            Dim fileName As String = result & "\WebApiConfig." & CommonUtils.GetCodeFileExtension(appCodeLang)
            Dim fileList As ArrayList = New ArrayList
            GetFilesInProj(templatePath, fileList, False, Nothing)
            ' The delete is tried once for each template file under App_Start. App_Start itself is
            ' removed only when DeleteFileConditionally reports success.
            For Each targetPath As String In fileList
                If targetPath.Contains(APP_START) Then
                    'delete the WebApiConfig file
                    If PageUtils.DeleteFileConditionally(fileName, True, False) Then
                        'delete the App_Start folder
                        BaseClasses.Utils.FileUtils.DeleteDirectory(result, True, True)
                    End If
                End If
            Next
            ' The shared solution instance is reset before and after loading the client's
            ' solution. This call therefore edits the client project, and later callers of
            ' Instance do not get the client's instance.
            VS2005SolutionFile.ResetInstance()
            Dim vssolutionfile As VS2005SolutionFile = VS2005SolutionFile.Instance(clientAppDir)

            If Not IsNothing(vssolutionfile) Then

                RemoveWebAPIAndControllers(vssolutionfile.MainProject, fileName, clientAppDir)
                vssolutionfile.SaveAllProjectsChanged(Nothing)
            End If
            VS2005SolutionFile.ResetInstance()

            'delete the controller folder and its files
            Dim result2 As String = CommonUtils.GetPathForFolders(APPLICATION_CONTROLLERS, "", "", clientAppDir)
            BaseClasses.Utils.FileUtils.DeleteDirectory(result2, True, True)
            'delete the Global.asax code file so it is recreated from the template
            DeleteFileForLaterUpdate(appCodeLang, clientAppDir)

            ' RestfulEnabled is cleared while template files are copied back because
            ' ModifyProjectFile reads it. With the flag off, Global.asax gets empty routing tokens
            ' and the root CompileApplication.rsp gets no Web API references. The flag is set back
            ' to True afterwards, whatever it was before.
            ApplicationSettings.Current.RestfulEnabled = False
            'copy missing project files from the project template
            Dim projectTemplatePath As String = CommonUtils.GetProjectTemplatePath()
            ' The framework-derived label is used by CopyMissingProjectFiles to swap a VS2012 or
            ' VS2013 label into template paths and to fill the IE compatibility token.
            Dim Vs20Version As String = ProjectUtils.GetVisualStudioVersion()
            CopyMissingProjectFiles(projectTemplatePath, clientAppDir, Vs20Version, Nothing)

            ApplicationSettings.Current.RestfulEnabled = True

        End Sub

        ''' <summary>
        ''' Copies a project template tree into the target. Top-level files go first, then every
        ''' template subfolder, plus the current theme's Master Pages and Header and Footer folders.
        ''' Classic/modern pairs (Images or ImagesModern, SharedClassic or SharedModern) are chosen
        ''' by IsModernFamily and both land in Images or Shared. forceWritable clears read-only on
        ''' each top-level copy.
        ''' </summary>
        Private Shared Sub CopyDirectoryWithModernOverlay(ByVal templateApplicationDir As String, ByVal targetApplicationDir As String, ByVal overwriteExistingFiles As Boolean, ByVal forceWritable As Boolean, Optional ByVal notOverwriteList As List(Of String) = Nothing)
            Const VS2012 As String = "VS2012"
            Const VS2013 As String = "VS2013"
            Dim templateAppDirInfo As New DirectoryInfo(templateApplicationDir)
            Dim baseDir As String = ""
            ' Only a VS2012 or VS2013 solution on framework 4.0 sets baseDir. Every other
            ' combination leaves it empty, and template files are read from their own paths.
            If VS2005SolutionFile.GetVSVersion() = VS2012 Then
                If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    baseDir = VS2012
                End If
            ElseIf VS2005SolutionFile.GetVSVersion() = VS2013 Then
                If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    baseDir = VS2013
                End If
            End If

            'first, copy all files at top level of project template folder
            For Each templateFile As FileInfo In templateAppDirInfo.GetFiles("*", SearchOption.TopDirectoryOnly)
                ' For ProjectTemplate.* files other than the solution, every VS2010 in the full
                ' source path is swapped for baseDir. A VS2012 solution on framework 4.0 therefore
                ' reads the project file from the matching VS2012 path, while the target name
                ' stays the same.
                If templateFile.Name.Contains("ProjectTemplate.") AndAlso Not templateFile.Name.Contains("sln") AndAlso Not String.IsNullOrEmpty(baseDir) Then
                    Dim temp As String = templateFile.FullName.Replace("VS2010", baseDir)
                    templateFile = New FileInfo(temp)
                End If
                Dim targetFilePath As String = targetApplicationDir & "\" & templateFile.Name
                ' A file is written when it is missing, or when overwriting is on and its exact
                ' target path string is not in notOverwriteList. An entry therefore protects a
                ' file only if it is built the same way: target folder, backslash, name.
                If Not File.Exists(targetFilePath) OrElse (overwriteExistingFiles AndAlso (IsNothing(notOverwriteList) OrElse Not notOverwriteList.Contains(targetFilePath))) Then
                    templateFile.CopyTo(targetFilePath, True)
                    If forceWritable = True Then
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(targetFilePath, False)
                    End If
                End If
            Next

            Dim subDirsProjectTemplate As List(Of DirectoryInfo)
            ' Theme name for Large devices. Its Master Pages and Header and Footer folders are
            ' added to the list and end up as folders of the same name under the target.
            Dim currentThemeName As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large)
            Dim imageDirPath As String = SharedUtils.GetDesignThemesPath(currentThemeName & "\Master Pages", "")
            Dim headerDirPath As String = SharedUtils.GetDesignThemesPath(currentThemeName & "\Header and Footer", "")

            subDirsProjectTemplate = New List(Of DirectoryInfo)
            subDirsProjectTemplate.AddRange(templateAppDirInfo.GetDirectories())
            subDirsProjectTemplate.Add(New DirectoryInfo(imageDirPath))
            subDirsProjectTemplate.Add(New DirectoryInfo(headerDirPath))

            For Each subDir As DirectoryInfo In subDirsProjectTemplate
                'copy all other directories
                If subDir.Name = "ImagesModern" Then
                    If SharedUtils.IsModernFamily() Then
                        BaseClasses.Utils.FileUtils.CopyDirectory(subDir.FullName, targetApplicationDir & "\Images", overwriteExistingFiles, forceWritable, notOverwriteList)
                    End If
                ElseIf subDir.Name = "Images" Then
                    If Not SharedUtils.IsModernFamily() Then
                        BaseClasses.Utils.FileUtils.CopyDirectory(subDir.FullName, targetApplicationDir & "\Images", overwriteExistingFiles, forceWritable, notOverwriteList)
                    End If
                ElseIf subDir.Name = "SharedModern" Then
                    If SharedUtils.IsModernFamily() Then
                        BaseClasses.Utils.FileUtils.CopyDirectory(subDir.FullName, targetApplicationDir & "\Shared", overwriteExistingFiles, forceWritable, notOverwriteList)
                    End If
                ElseIf subDir.Name = "SharedClassic" Then
                    If Not SharedUtils.IsModernFamily() Then
                        BaseClasses.Utils.FileUtils.CopyDirectory(subDir.FullName, targetApplicationDir & "\Shared", overwriteExistingFiles, forceWritable, notOverwriteList)
                    End If
                Else
                    ' Any folder other than the four special names keeps its own name, and that
                    ' includes the two theme folders added above.
                    BaseClasses.Utils.FileUtils.CopyDirectory(subDir.FullName, targetApplicationDir & "\" & subDir.Name, overwriteExistingFiles, forceWritable, notOverwriteList)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Creates a new project in the target application directory by copying the template application directory.
        ''' </summary>
        ''' <param name="applicationName"></param>
        ''' <param name="applicationNameSpace"></param>
        ''' <param name="applicationCodeLang"></param>
        ''' <param name="appType"></param>
        ''' <param name="vsVersion"></param>
        ''' <param name="entityFramework"></param>
        ''' <param name="targetApplicationDir"></param>
        ''' <param name="templateApplicationDir"></param>
        ''' <param name="vsForSolutionFile"></param>
        ''' <param name="notOverwriteList"></param>
        ''' <remarks></remarks>
        Friend Shared Sub CreateProject(ByVal applicationName As String, _
                                    ByVal applicationNameSpace As String, _
                                    ByVal applicationCodeLang As CodeLanguage, _
                                    ByVal appType As SharedUtils.ApplicationProjectType, _
                                    ByVal spType As SharedUtils.SharePointType, _
                                    ByVal vsVersion As String, _
                                    ByVal entityFramework As Boolean, _
                                    ByVal targetApplicationDir As String, _
                                    ByVal templateApplicationDir As String, _
                                    ByVal vsForSolutionFile As String, _
                          Optional ByVal notOverwriteList As List(Of String) = Nothing)

            ' The three name and path checks run before any disk change. The template folder check
            ' comes after the target directory may already have been created.
            If applicationName Is Nothing OrElse applicationName.Trim = "" Then
                Throw New Exception("The application short name was not specified.")
            End If
            If applicationNameSpace Is Nothing OrElse applicationNameSpace.Trim = "" Then
                Throw New Exception("The application namespace was not specified.")
            End If
            If targetApplicationDir Is Nothing OrElse targetApplicationDir.Trim = "" Then
                Throw New Exception("The target application directory cannot be nothing.")
            End If
            'create target directory
            If Not Directory.Exists(targetApplicationDir) Then
                Directory.CreateDirectory(targetApplicationDir)
            End If
            If Not Directory.Exists(templateApplicationDir) Then
                Throw New Exception("The template application directory [" & templateApplicationDir & "] does not exist.")
            End If

            Dim newDeploymentSolutionFilePath As String
            Dim newDeploymentVDProjFilePath As String

            Dim editContentsList As List(Of String)

            Dim oldProductVersion As String
            Dim newProductVersion As String
            Dim oldSchemaVersion As String
            Dim newSchemaVersion As String

            Dim newProjectGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectBusinessGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectDataGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectSolutionInstallerGuid As String = ProjectUtils.GetNewGUID
            Dim newEncryptionKeyGuid As String = ProjectUtils.GetNewGUID


            Dim templateProjSolutionFile As String
            Dim templateProjFileContent As String

            ' Only the two web application types need the template project file, which must exist
            ' and is made writable here. Other types skip the check.
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet _
               Or appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then

                templateProjSolutionFile = templateApplicationDir & "\ProjectTemplate." & CommonUtils.GetProjectFileExtension(applicationCodeLang)

                If Not File.Exists(templateProjSolutionFile) Then
                    Throw New Exception("The template project file [" & templateProjSolutionFile & "] does not exist.")
                End If
                Dim targetProjSolutionFile As String = targetApplicationDir & "\" & applicationName & "." & CommonUtils.GetProjectFileExtension(applicationCodeLang)
                BaseClasses.Utils.FileUtils.SetFileReadOnly(templateProjSolutionFile, False)
                templateProjFileContent = CommonUtils.ReadTextFile(templateProjSolutionFile)
            End If

            ' if the target directory isn't empty, verify that we can overwrite the files in it
            editContentsList = PageUtils.IsDirectoryWritable(targetApplicationDir, True, False, True, "save", True)
            If editContentsList Is Nothing OrElse editContentsList.Count = 0 Then
                ' target directory is empty or all of the files can be overwritten
                CopyDirectoryWithModernOverlay(templateApplicationDir, targetApplicationDir, True, True, notOverwriteList)
            Else
                ' too bad, bail
                Throw New Exception("The target application directory is write protected.")
            End If

            ' copy correct dll depending on restfulEnabled
            CopyFilesForRestful(appType, applicationCodeLang)
            ' The template's own deployment solution and vdproj are removed from the target after
            ' copying, so a new project does not carry them.
            newDeploymentSolutionFilePath = targetApplicationDir & "\ProjectTemplate Deployment.sln"
            newDeploymentVDProjFilePath = targetApplicationDir & "\ProjectTemplate Deployment.vdproj"
            If File.Exists(newDeploymentSolutionFilePath) Then
                File.Delete(newDeploymentSolutionFilePath)
            End If
            If File.Exists(newDeploymentVDProjFilePath) Then
                File.Delete(newDeploymentVDProjFilePath)
            End If

            ' Rename project subdirectories to the new project
            RenameProjSubdirs(applicationName, targetApplicationDir)

            ' Nothing as the file list makes RenameProjData walk the whole target tree itself. The
            ' GUIDs created above are shared by every file it edits.
            RenameProjData(applicationName, _
                           appType, _
                           applicationName & ".Business", _
                           applicationNameSpace & ".Data", _
                           applicationNameSpace, _
                           targetApplicationDir, _
                           Nothing, _
                           newProjectGuid, _
                           newProjectBusinessGuid, _
                           newProjectDataGuid, _
                           newProjectSolutionInstallerGuid, _
                           newEncryptionKeyGuid, _
                           oldProductVersion, newProductVersion, _
                           oldSchemaVersion, newSchemaVersion, _
                           entityFramework, Nothing, _
                           vsVersion, applicationCodeLang, vsForSolutionFile)

            Dim assemblyEditor As AssemblyInfoEditor = New AssemblyInfoEditor(Path.Combine(targetApplicationDir, "AssemblyInfo." & CommonUtils.GetCodeFileExtension(applicationCodeLang)))
            assemblyEditor.Product = applicationName
            assemblyEditor.Copyright = "Copyright © " & DateTime.Now.ToString("yyyy") & ". All rights reserved."
            assemblyEditor.Save()
        End Sub

        ''' <summary>
        ''' Copy the ProjectTemplate to the application folder.
        ''' Also modify the external code files: AssemblyInfo.cs or CSDesigner.config and CodeCustomizations.cs
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared Sub ChangeProjectCodeLanguage(ByVal appName As String, _
                                                    ByVal appNameSpace As String, _
                                                    ByVal appDir As String, _
                                                    ByVal oldCodeLang As CodeLanguage, _
                                                    ByVal oldTemplateDir As String, _
                                                    ByVal newCodeLang As CodeLanguage, _
                                                    ByVal newTemplateDir As String, _
                                                    ByVal entityFramework As Boolean, _
                                                    ByVal buildDlg As BuildStatusDialog)

            If oldCodeLang = newCodeLang Then Return 'no change

            If Len(Trim(appName)) < 1 Then
                Throw New System.ArgumentNullException("appName")
            End If
            If Len(Trim(appNameSpace)) < 1 Then
                Throw New System.ArgumentNullException("appNameSpace")
            End If
            If Len(Trim(appDir)) < 1 Then
                Throw New System.ArgumentNullException("appDir")
            End If
            If Not Directory.Exists(appDir) Then
                Throw New System.ArgumentException("Application directory does not exist.", "appDir")
            End If
            ' An empty old template path is allowed; only a non-empty one has to exist.
            If Len(Trim(oldTemplateDir)) >= 1 AndAlso Not Directory.Exists(oldTemplateDir) Then
                Throw New System.ArgumentException("The old ProjectTemplate directory does not exist.", "oldTemplateDir")
            End If
            If Len(Trim(newTemplateDir)) < 1 Then
                Throw New System.ArgumentNullException("newTemplateDir")
            ElseIf Not Directory.Exists(newTemplateDir) Then
                Throw New System.ArgumentException("The new ProjectTemplate directory does not exist.", "newTemplateDir")
            End If

            Dim frameWorkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim vsVersion As String = ProjectUtils.GetVisualStudioVersion()
            ' The label starts from the framework mapping. It is overridden only when the existing
            ' solution reports VS2005 through VS2012; an empty or other result, such as VS2013,
            ' keeps the framework-based value.
            Select Case VS2005SolutionFile.GetVSVersion()
                Case ""
                Case "VS2005"
                    vsVersion = "VS2005"
                Case "VS2008"
                    vsVersion = "VS2008"
                Case "VS2010"
                    vsVersion = "VS2010"
                Case "VS2012"
                    vsVersion = "VS2012"
            End Select
            Try
                Dim projSolutionFilePath As String = Path.Combine(appDir, appName & ".sln")
                Dim projFilePath As String = Path.Combine(appDir, appName & "." _
                                                          & CommonUtils.GetProjectFileExtension(oldCodeLang))

                Dim newProjFilePath As String = Path.Combine(appDir, appName & "." _
                                                             & CommonUtils.GetProjectFileExtension(newCodeLang))

                Dim webConfigFilePath As String = Path.Combine(appDir, "Web.config")
                Dim webConfigContent As String = CommonUtils.ReadTextFile(webConfigFilePath)

                ' build a list of all the project files and the code files
                Dim allFiles As ArrayList = New ArrayList
                ' The files to delete are the solution if present, files whose names start with
                ' AppName plus the old project extension, every file with the old code extension,
                ' and .vdproj files, each found by FindFiles.
                If File.Exists(projSolutionFilePath) Then allFiles.Add(New FileInfo(projSolutionFilePath))
                allFiles.AddRange(BaseClasses.Utils.FileUtils.FindFiles(New DirectoryInfo(appDir), Path.GetFileName(projFilePath) & "*", False))
                allFiles.AddRange(BaseClasses.Utils.FileUtils.FindFiles(New DirectoryInfo(appDir), "*." & CommonUtils.GetCodeFileExtension(oldCodeLang), True))
                allFiles.AddRange(BaseClasses.Utils.FileUtils.FindFiles(New DirectoryInfo(appDir), "*.vdproj", False))   'to delete legacy articles database.vdproj file

                'check that the files can be updated
                Dim readOnlyFiles As New List(Of String)
                ' Every file is checked before any is deleted, so one protected file stops the
                ' change with nothing removed.
                For Each fileItem As FileInfo In allFiles
                    If Not PageUtils.IsWriteAllowed(fileItem.FullName, False, False, "saved", False) Then
                        readOnlyFiles.Add(fileItem.FullName)
                    End If
                Next
                If readOnlyFiles.Count > 0 Then
                    Dim message As String
                    message = "GalvaVik Designer is unable to change your application’s code language:" & Chr(13) & Chr(10)
                    message = message & PageUtils.GetTextForReadOnlyWarningMultipleFiles(readOnlyFiles, "Open the Application Wizard and change your application's code language again", "delete", -1)
                    StatusMessage.Show(StatusMessage.MessageLevel.Information, message, StatusMessage.MessagePriority.Normal, True)

                    ' clear the list of files
                    readOnlyFiles.Clear()

                    ' The Catch below rethrows this exact message unchanged and wraps any other
                    ' failure under the same message, so callers always see this text at the top.
                    Throw New Exception("Unable to change application code language.")
                End If

                ' delete the project, solution, code files
                For Each fileItem As FileInfo In allFiles
                    Dim fileName As String = fileItem.FullName
                    ' Read-only is cleared first because FileInfo.Delete fails on read-only files.
                    ' Each deletion is reported through the build dialog, so buildDlg must not be
                    ' Nothing.
                    If fileItem.Exists AndAlso CInt(fileItem.Attributes And FileAttributes.ReadOnly) > 0 Then
                        ' can only delete the readonly file, so remove the read only attibutes
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(fileItem.FullName, False)
                    End If
                    fileItem.Delete()
                    Dim evt As New StatusMessageEventArgs(String.Format("Deleted {0}", fileName), StatusMessage.MessageLevel.Success, StatusMessage.MessagePriority.Normal)
                    buildDlg.ShowStatusMessage(evt)
                Next

                ' Builds the list CreateProject must not overwrite: each common extractor-template
                ' file that already exists in the application, plus every file under Master Pages.
                ' The user's versions of these files survive the new template copy.
                Dim cmnTemplatesRootDir As String = SharedUtils.GetCodePath & "\ExtractorTemplates\Common"
                Dim cmnTemplatesDirInfo As DirectoryInfo = New DirectoryInfo(cmnTemplatesRootDir)

                Dim filesFromTemplate As List(Of String) = New List(Of String)
                For Each cmnFile As FileInfo In cmnTemplatesDirInfo.GetFiles("*", SearchOption.AllDirectories)
                    ' A template path maps to the application by swapping roots. For example,
                    ' Common\ImagesModern\x.gif under the code path becomes Images\x.gif under the
                    ' application directory.
                    Dim newFile As String = cmnFile.FullName.Replace(cmnTemplatesDirInfo.FullName, SharedUtils.GetApplicationDirectory())
                    If newFile.Contains("\ImagesModern\") Then newFile = newFile.Replace("\ImagesModern", "\Images")
                    If File.Exists(newFile) Then
                        filesFromTemplate.Add(newFile)
                    End If
                Next
                Dim masterPagesRootDir As String = SharedUtils.GetApplicationDirectory & "\Master Pages"
                Dim masterPagesDirInfo As DirectoryInfo = New DirectoryInfo(masterPagesRootDir)
                For Each mfile As FileInfo In masterPagesDirInfo.GetFiles("*", SearchOption.AllDirectories)
                    Dim newFile As String = mfile.FullName
                    filesFromTemplate.Add(newFile)
                Next

                ' Create a new project
                Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
                Dim vsForSolutionFile As String = AppInfoSettings.Current.GetVSForSolutionFileSetting
                ' appDir serves both as the target and as the folder being converted, and
                ' newTemplateDir supplies the new language's files that replace the deleted ones.
                CreateProject(appName, appNameSpace, _
                               newCodeLang, appType, _
                               AppInfoSettings.Current.GetSPType, _
                               vsVersion, _
                               entityFramework, _
                               appDir, newTemplateDir, vsForSolutionFile, filesFromTemplate)

                ' An application type of zero skips the image-reference update and the site-map
                ' step.
                If appType <> 0 Then
                    Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")
                    Dim mainProject As VS2005ProjectFile = solutionFile.MainProject

                    mainProject.UpdateImageReferences()

                    ConvertApplications.AddSiteMapToProject()
                End If

                ' The web.config text read before CreateProject ran is the text rewritten here,
                ' with every ="cs" swapped for ="vb" or the reverse. Any change the template copy
                ' made to Web.config is replaced by it.
                Dim webConfigModifiedContent As String = webConfigContent
                Select Case newCodeLang
                    Case CodeLanguage.VB
                        webConfigModifiedContent = webConfigModifiedContent.Replace("=""cs""", "=""vb""")
                    Case CodeLanguage.CSharp
                        webConfigModifiedContent = webConfigModifiedContent.Replace("=""vb""", "=""cs""")
                End Select

                If PageUtils.IsWriteAllowed(webConfigFilePath, False, True, "saved", False) Then
                    SharedUtils.WriteTextFile(webConfigFilePath, webConfigModifiedContent, False, True, "UTF8")
                Else
                    StatusMessage.Show(StatusMessage.MessageLevel.Information, "GalvaVik Designer is unable to modify Web.Config", StatusMessage.MessagePriority.Normal, True)
                End If
                Dim evt2 As New StatusMessageEventArgs(String.Format("Updated {0}", webConfigFilePath), StatusMessage.MessageLevel.Success, StatusMessage.MessagePriority.Normal)
                buildDlg.ShowStatusMessage(evt2)
            Catch ex As Exception
                If ex.Message = "Unable to change application code language." Then
                    Throw ex
                Else
                    Throw New Exception("Unable to change application code language.", ex)
                End If
            End Try
        End Sub

#End Region

#Region " Project Data "

        ' fabricate a new GUID
        Friend Shared Function GetNewGUID() As String
            ' Upper-case GUID text in braces, {8-4-4-4-12 hex digits}, the same shape the
            ' templates' GUID tokens are replaced with.
            Return "{" & BaseClasses.Utils.StringUtils.InvariantUCase(Guid.NewGuid.ToString()) & "}"
        End Function

        ' return the number that is in the "ProjectGuid" tag in project file
        Friend Shared Function GetProjectGUID(ByVal projData As String) As String
            Dim strIndexBegin As Integer
            Dim strIndexEnd As Integer

            ' For text containing ProjectGuid="{1A2B}" the start lands just after the opening
            ' brace and the end on the next closing brace, so 1A2B is cut out and returned as
            ' {1A2B}. The search is case-sensitive.
            strIndexBegin = projData.IndexOf(PROJECT_GUID_STR_START, StringComparison.InvariantCulture)
            strIndexBegin = strIndexBegin + PROJECT_GUID_STR_START.Length
            strIndexEnd = projData.IndexOf(PROJECT_GUID_STR_END, strIndexBegin, StringComparison.InvariantCulture)

            Return "{" & projData.Substring(strIndexBegin, strIndexEnd - strIndexBegin) & "}"
        End Function

        ' return the number that is the designer project version number
        Friend Shared Function GetProductVersion(ByVal projData As String) As String
            Dim strIndexBegin As Integer
            Dim strIndexEnd As Integer

            ' Case-insensitive: for <ProductVersion>2.1</ProductVersion> this returns 2.1. Only
            ' the first tag pair is read.
            strIndexBegin = projData.IndexOf(PRODUCT_VERSION_STR_START, StringComparison.InvariantCultureIgnoreCase)
            strIndexBegin = strIndexBegin + PRODUCT_VERSION_STR_START.Length
            strIndexEnd = projData.IndexOf(PRODUCT_VERSION_STR_END, StringComparison.InvariantCultureIgnoreCase)

            Return projData.Substring(strIndexBegin, strIndexEnd - strIndexBegin)
        End Function

        ' return the number that is the designer schema version number
        Friend Shared Function GetSchemaVersion(ByVal projData As String) As String
            Dim strIndexBegin As Integer
            Dim strIndexEnd As Integer

            ' Same as GetProductVersion for the schema tags: <SchemaVersion>7</SchemaVersion>
            ' gives 7.
            strIndexBegin = projData.IndexOf(SCHEMA_VERSION_STR_START, StringComparison.InvariantCultureIgnoreCase)
            strIndexBegin = strIndexBegin + SCHEMA_VERSION_STR_START.Length
            strIndexEnd = projData.IndexOf(SCHEMA_VERSION_STR_END, StringComparison.InvariantCultureIgnoreCase)

            Return projData.Substring(strIndexBegin, strIndexEnd - strIndexBegin)
        End Function

        ' rename the subdirectories under /Shared to the correct name corresponding to the application name
        Private Shared Sub RenameProjSubdirs(ByVal applicationName As String, ByVal projectApplicationPath As String)

            Dim projectApplicationSubDirectories() As String
            Dim projectApplicationSubDirectory As String
            Dim renamedProjectApplicationSubDirectory As String

            ' Look for directories under /Shared which have a name that contains "ProjectTemplate" and modify them to
            ' correspond to applicationName
            projectApplicationSubDirectories = Directory.GetDirectories(projectApplicationPath)
            ' Depth-first: a matching folder is moved first, and the recursion then walks it under
            ' its new name, so nested ProjectTemplate folders are renamed too.
            For Each projectApplicationSubDirectory In projectApplicationSubDirectories
                renamedProjectApplicationSubDirectory = projectApplicationSubDirectory
                If renamedProjectApplicationSubDirectory.IndexOf(TEMPLATE_DEFAULT_PROJECT, StringComparison.InvariantCulture) > 0 Then
                    renamedProjectApplicationSubDirectory = renamedProjectApplicationSubDirectory.Replace(TEMPLATE_DEFAULT_PROJECT, applicationName)
                    Directory.Move(projectApplicationSubDirectory, renamedProjectApplicationSubDirectory)
                End If
                RenameProjSubdirs(applicationName, renamedProjectApplicationSubDirectory)
            Next

        End Sub

        ' replace variables in the project, cs, aspx files, and rename them
        Friend Shared Sub RenameProjData(ByVal applicationName As String, ByVal applicationType As SharedUtils.ApplicationProjectType, ByVal applicationBusinessName As String, ByVal applicationDataName As String, ByVal applicationNameSpace As String, ByVal projectApplicationPath As String, ByVal applicationVirtualDir As String, ByVal projectGuid As String, ByVal projectBusinessGuid As String, ByVal projectDataGuid As String, ByVal projectSolutionGuid As String, ByVal encryptionKeyGuid As String, ByVal oldProductVersion As String, ByVal newProductVersion As String, ByVal oldSchemaVersion As String, ByVal newSchemaVersion As String, ByVal entityFramework As Boolean, ByVal fileList As ArrayList, _
        ByVal ffv As String, ByVal applicationCodeLang As CodeLanguage, ByVal vsForSolutionFile As String)

            Dim filePath As String
            Dim editContentsList As List(Of String)

            Dim listOfFiles As ArrayList

            ' A list supplied by the caller is used as it is. Otherwise every non-hidden,
            ' non-system file under the application folder is gathered; empty folders are not
            ' included.
            If Not IsNothing(fileList) Then
                'project list is built previously (when Web Deployment project is generated)
                listOfFiles = fileList
            Else
                'build the project file list
                listOfFiles = New ArrayList(100)
                GetFilesInProj(projectApplicationPath, listOfFiles, False, Nothing)
            End If

            ' GUIDs generated once per call. GUIDdeployment and the three code GUIDs are passed to
            ' every file, so all edited files carry the same values.
            Dim GUIDinstaller As String = GetNewGUID()

            Dim GUIDdeployment As String = GetNewGUID()
            Dim GUIDporductCode As String = GetNewGUID()
            Dim GUIDpackageCode As String = GetNewGUID()
            Dim GUIDupgradeCode As String = GetNewGUID()


            'verify if any of the files that we need to modify are 
            ' * read-only, or 
            ' * can't be modified because they are are under source control
            editContentsList = New List(Of String)

            ' Write access is checked for every file before any change. A No in the dialog returns
            ' with all files untouched; any other answer goes on with the whole list.
            For Each filePath In listOfFiles
                If Not PageUtils.IsWriteAllowed(filePath, False, False, "saved", False) Then
                    editContentsList.Add(filePath)
                End If
            Next

            If Not editContentsList Is Nothing AndAlso editContentsList.Count > 0 Then
                Dim textArray() As String = PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("modify")
                PageUtils.EliminateDuplicatesAndSort(editContentsList)
                Dim buttonTextList() As String = {"Overwrite", "No", ""}
                Dim muiList As New ButtonsForOverwriteMessageBox(buttonTextList)
                Dim readonlyMesgBox As OverwriteMessageBox = New OverwriteMessageBox(textArray(0), textArray(1), editContentsList, "Save Changes?", muiList)
                If readonlyMesgBox.ShowDialog() = DialogResult.No Then
                    Return
                End If
            End If
            For Each filePath In listOfFiles
                ' Files ending in .ef are deleted instead of being edited.
                If filePath.EndsWith(".ef") Then
                    File.Delete(filePath)
                Else
                    ' The theme option is read again for each file. overwrite is True, so a
                    ' renamed file replaces an existing file of the target name.
                    ModifyProjectFile(filePath, applicationName, applicationType, applicationBusinessName, applicationDataName, applicationNameSpace, AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large), projectApplicationPath, applicationVirtualDir, projectGuid, projectBusinessGuid, projectDataGuid, projectSolutionGuid, encryptionKeyGuid, oldProductVersion, newProductVersion, oldSchemaVersion, newSchemaVersion, GUIDdeployment, GUIDporductCode, GUIDpackageCode, GUIDupgradeCode, True, ffv, applicationCodeLang, vsForSolutionFile)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Replaces one token in the builder when the file qualifies, and returns the same builder.
        ''' A name starting with { is searched only as given; otherwise {name} is tried first and
        ''' the bare name only when the braced form is absent. Presence is tested on fileContent,
        ''' the text as first read, so tokens produced by earlier replacements are not picked up.
        ''' wasModified is only ever set to True, so it builds up across a chain of calls.
        ''' </summary>
        Private Shared Function GetFileContentReplacement(ByVal acceptedExtensions() As String, _
                                                          ByVal fileName As String, _
                                                          ByVal fileContent As String, _
                                                          ByVal fileContentBuilder As StringBuilder, _
                                                          ByVal oldValue As String, _
                                                          ByVal newValue As String, _
                                       ByRef wasModified As Boolean) As StringBuilder
            Dim isValidFile As Boolean = False
            Dim fileExtension As String

            If IsNothing(acceptedExtensions) Then
                isValidFile = True
            Else
                For Each fileExtension In acceptedExtensions
                    ' A case-sensitive suffix test, so Web.CONFIG does not match config.
                    If fileName.EndsWith("." & fileExtension) Then
                        isValidFile = True
                        Exit For
                    End If
                Next
            End If

            If isValidFile Then
                Dim oldValueAlt As String
                Dim oldValueWithBracket As String

                oldValueAlt = oldValue
                oldValueWithBracket = "{" & oldValue & "}"

                If oldValueAlt.StartsWith("{") Then
                    oldValueWithBracket = oldValueAlt
                    oldValueAlt = ""
                End If

                If fileContent.IndexOf(oldValueWithBracket, StringComparison.InvariantCulture) > 0 Then
                    wasModified = True
                    Return fileContentBuilder.Replace(oldValueWithBracket, newValue)
                ElseIf oldValueAlt <> "" AndAlso fileContent.IndexOf(oldValueAlt, StringComparison.InvariantCulture) > 0 Then
                    wasModified = True
                    Return fileContentBuilder.Replace(oldValueAlt, newValue)
                End If
            End If

            Return fileContentBuilder
        End Function

        ''' <summary>
        ''' Fills four values from the framework setting. fw gets the raw FrameworkVersion option
        ''' string. For 4.5, 4.0 and 3.5 the other three get the project target label, the ASP.NET
        ''' version string and the short number; for example 4.0 gives v4.0, 4.0.30319.0 and 4.0.
        ''' Any other framework gets the 2.0 values.
        ''' </summary>
        Private Shared Sub GetFWSettings(ByRef fw As String, ByRef tfv As String, ByRef anv As String, ByRef tfw As String)

            fw = AppInfoSettings.Current.GetOptionString("FrameworkVersion", Nothing, "", DeviceSizeEnum.Large)

            Select Case AppInfoSettings.Current.GetFrameworkFromString
                Case DesignerSettings.WhichFrameworkVersion.v4_5

                    tfv = "v4.5"
                    anv = "4.5.50709.0"
                    tfw = "4.5"
                Case DesignerSettings.WhichFrameworkVersion.v4_0

                    tfv = "v4.0"
                    anv = "4.0.30319.0"
                    tfw = "4.0"
                Case DesignerSettings.WhichFrameworkVersion.v3_5

                    tfv = "v3.5"
                    anv = "2.0.50727.0"
                    tfw = "3.5"
                Case Else

                    tfv = "v2.0"
                    anv = "2.0.50727.0"
                    tfw = "2.0"
            End Select

        End Sub

        Private Shared Sub GetVSsettings(ByVal ls As String, ByVal ffv As String, ByRef vsVersion As String, ByRef vsVersionNumber As String, ByRef projectToolsVersion As String, ByRef importProject As String, ByRef importProjectPath As String, ByRef importProjectDeployment As String, ByRef productVersion As String, ByVal vsForSolutionFile As String)

            ' The values depend only on vsForSolutionFile. ls is placed into the language targets
            ' path: VisualBasic gives $(MSBuildToolsPath)\Microsoft.VisualBasic.targets. VS2013
            ' and VS2012 share the version number and tools version and differ in the v12.0 and
            ' v11.0 import folders.
            Select Case vsForSolutionFile
                Case "VS2013"
                    vsVersion = "2013"
                    vsVersionNumber = "12.00"
                    projectToolsVersion = "ToolsVersion=" & Chr(34) & "4.0" & Chr(34)
                    importProject = "$(MSBuildExtensionsPath32)\Microsoft\VisualStudio\v12.0\WebApplications\Microsoft.WebApplication.targets"
                    importProjectPath = "$(MSBuildToolsPath)\Microsoft." & ls & ".targets"
                    importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v12.0\Microsoft.WebDeployment.targets"
                    productVersion = "10.0.50709"
                Case "VS2012"
                    vsVersion = "2012"
                    vsVersionNumber = "12.00"
                    projectToolsVersion = "ToolsVersion=" & Chr(34) & "4.0" & Chr(34)
                    importProject = "$(MSBuildExtensionsPath32)\Microsoft\VisualStudio\v11.0\WebApplications\Microsoft.WebApplication.targets"
                    importProjectPath = "$(MSBuildToolsPath)\Microsoft." & ls & ".targets"
                    importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v11.0\Microsoft.WebDeployment.targets"
                    productVersion = "10.0.50709"
                Case "VS2010"
                    vsVersion = "2010"
                    vsVersionNumber = "11.00"
                    projectToolsVersion = "ToolsVersion=" & Chr(34) & "4.0" & Chr(34)
                    importProject = "$(MSBuildExtensionsPath32)\Microsoft\VisualStudio\v10.0\WebApplications\Microsoft.WebApplication.targets"
                    importProjectPath = "$(MSBuildToolsPath)\Microsoft." & ls & ".targets"
                    importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v10.0\Microsoft.WebDeployment.targets"
                    productVersion = "10.0.20506"
                Case "VS2008"
                    vsVersion = "2008"
                    vsVersionNumber = "10.00"
                    projectToolsVersion = "ToolsVersion=" & Chr(34) & "3.5" & Chr(34)
                    importProject = "$(MSBuildExtensionsPath)\Microsoft\VisualStudio\v9.0\WebApplications\Microsoft.WebApplication.targets"
                    importProjectPath = "$(MSBuildToolsPath)\Microsoft." & ls & ".targets"
                    importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v9.0\Microsoft.WebDeployment.targets"
                    productVersion = "9.0.30729"
                Case Else 'The default version to use is the one corresponding to Framework used
                    ' For an unknown or empty label the 2005 values are used when that version is
                    ' installed, else the 2008 values when that one is, and the 2005 values when
                    ' neither is. The 2005 set leaves the tools version empty, which removes that
                    ' token from the file.
                    If SharedUtils.IsVS2005Installed() Then
                        vsVersion = "2005"
                        vsVersionNumber = "9.00"
                        projectToolsVersion = ""
                        importProject = "$(MSBuildExtensionsPath)\Microsoft\VisualStudio\v8.0\WebApplications\Microsoft.WebApplication.targets"
                        importProjectPath = "$(MSBuildBinPath)\Microsoft." & ls & ".targets"
                        importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v8.0\Microsoft.WebDeployment.targets"
                        productVersion = "8.0.50727"
                    ElseIf SharedUtils.IsVS2008Installed() Then
                        vsVersion = "2008"
                        vsVersionNumber = "10.00"
                        projectToolsVersion = "ToolsVersion=" & Chr(34) & "3.5" & Chr(34)
                        importProject = "$(MSBuildExtensionsPath)\Microsoft\VisualStudio\v9.0\WebApplications\Microsoft.WebApplication.targets"
                        importProjectPath = "$(MSBuildToolsPath)\Microsoft." & ls & ".targets"
                        importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v9.0\Microsoft.WebDeployment.targets"
                        productVersion = "9.0.30729"
                    Else
                        vsVersion = "2005"
                        vsVersionNumber = "9.00"
                        projectToolsVersion = ""
                        importProject = "$(MSBuildExtensionsPath)\Microsoft\VisualStudio\v8.0\WebApplications\Microsoft.WebApplication.targets"
                        importProjectPath = "$(MSBuildBinPath)\Microsoft." & ls & ".targets"
                        importProjectDeployment = "$(MSBuildExtensionsPath)\Microsoft\WebDeployment\v8.0\Microsoft.WebDeployment.targets"
                        productVersion = "8.0.50727"
                    End If
            End Select

        End Sub

        ' modify project and file contents
        Private Shared Sub ModifyProjectFile(ByVal filePath As String, ByVal applicationName As String, ByVal applicationType As SharedUtils.ApplicationProjectType, ByVal applicationBusinessName As String, ByVal applicationDataName As String, ByVal applicationNameSpace As String, ByVal applicationThemename As String, ByVal projectApplicationPath As String, ByVal applicationVirtualDir As String, ByVal projectGuid As String, ByVal projectBusinessGuid As String, ByVal projectDataGuid As String, ByVal projectSolutionGuid As String, ByVal encryptionKeyGuid As String, ByVal oldProductVersion As String, ByVal newProductVersion As String, ByVal oldSchemaVersion As String, ByVal newSchemaVersion As String, ByVal projectInstallerGuid As String, ByVal projectInstallerProductCode As String, ByVal projectInstallerPackageCode As String, ByVal projectInstallerUpgradeCode As String, ByVal overwrite As Boolean, ByVal ffv As String, ByVal applicationCodeLang As CodeLanguage, ByVal vsForSolutionFile As String)

            Dim oldStr As String

            ' Files with the lower-cased last extension .dll, .scc, .gif, .mdb or .pdb are never
            ' read as text.
            Dim extension As String = System.IO.Path.GetExtension(filePath).ToLower
            If extension = ".dll" Then Return
            If extension = ".scc" Then Return
            If extension = ".gif" Then Return
            If extension = ".mdb" Then Return 'overlay file
            If extension = ".pdb" Then Return 'this file contains debug info and should not be put in deployment package.

            ' One more allowed top-level folder: 12, or 14 when GetSPType is SP2010.
            Dim publicPageParentDirectory As String = "12"
            If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
                publicPageParentDirectory = "14"
            End If

            ' Only files in the application root, directly in or below App_Code or App_Start, or
            ' below one of the listed folders are edited and renamed; files elsewhere, such as
            ' Images, return untouched. The App_Code and App_Start tests use the parent folder and
            ' the others the file path, all ignoring case.
            If Not _
            (Directory.GetParent(filePath).FullName.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APPLICATION_APP_CODE, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APPLICATION_BUSINESS_LAYER, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APPLICATION_DATA_ACCESS_LAYER_2005, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, DESIGNER_HEADER_FOOTER, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, DESIGNER_LANGUAGE, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, DESIGNER_MENUS, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APPLICATION_MY_PROJECT, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, DESIGNER_SHARED, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, "Styles", ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APPLICATION_TROUBLESHOOTING, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, MASTER_PAGES, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            filePath.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, publicPageParentDirectory, ""), StringComparison.InvariantCultureIgnoreCase) OrElse _
            Directory.GetParent(filePath).FullName.Equals(projectApplicationPath, StringComparison.InvariantCultureIgnoreCase) OrElse _
            Directory.GetParent(filePath).FullName.StartsWith(SharedUtils.GetCombinedPath(projectApplicationPath, APP_START, ""), StringComparison.InvariantCultureIgnoreCase) _
            ) Then

                Return
            End If

            Dim applicationDirectory As String
            Dim fileName As String

            ' empty the file contents in memory and set the flag
            ' to indicate whether re-save is necessary
            Dim addFileReferenceForFileNeeded As Boolean
            Dim fileContents As String

            ' Read-only is cleared before reading and again before saving, because copied files
            ' keep the attributes of their template.
            BaseClasses.Utils.FileUtils.SetFileReadOnly(filePath, False)

            fileContents = CommonUtils.ReadTextFile(filePath)
            Dim fileContentBuilder As StringBuilder = New StringBuilder(fileContents)

            addFileReferenceForFileNeeded = False

            applicationDirectory = Path.GetDirectoryName(filePath)

            fileName = Path.GetFileName(filePath)
            Dim fileExtension As String = fileName.Substring(fileName.IndexOf(".", StringComparison.InvariantCulture) + 1).ToLower(System.Globalization.CultureInfo.InvariantCulture)

            Dim pageClassType As String = "Codebehind"
            Dim paginationMediumControl As String = "PaginationMedium"
            Dim paginationImageLeft As String = "<td><img src=" & Chr(34) & "../Images/paginationRowEdgeL.gif" & Chr(34) & " alt=" & Chr(34) & Chr(34) & " /></td>"
            Dim paginationImageRight As String = "<td><img src=" & Chr(34) & "../Images/paginationRowEdgeR.gif" & Chr(34) & " alt=" & Chr(34) & Chr(34) & " /></td>"
            If SharedUtils.IsModernFamily() Then
                paginationMediumControl = "PaginationModern"
                paginationImageLeft = "<td></td>"
                paginationImageRight = "<td></td>"
            End If
            If applicationType = SharedUtils.ApplicationProjectType.WEBSITE Then
                pageClassType = "Codefile"
            End If
            Dim languageType As String = ""
            Dim languageTypeSystem As String = ""
            If applicationCodeLang = CodeLanguage.VB Then
                languageType = "vb"
                languageTypeSystem = "VisualBasic"
            ElseIf applicationCodeLang = CodeLanguage.CSharp Then
                languageType = "C#"
                languageTypeSystem = "CSharp"
            End If
            Dim contentPlaceHolderID As String = ""
            Dim contentPlaceHolderTitle As String = ""
            Dim contentPlaceHolderMain As String = ""
            Dim mainPlaceHolderVar As String = ""
            Dim placeHolderOption As String = ""
            Dim idPlaceHolderVar As String = ""
            Dim titlePlaceHolderVar As String = ""
            'Common part
            contentPlaceHolderMain = "PlaceHolderMain"
            ' Each placeholder ID starts from a fixed name and takes the
            ' NewPageOptions/MasterPages option only when that option is not blank. A blank
            ' ContentPlaceHolderID keeps PageContent.
            placeHolderOption = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            If Not IsNothing(placeHolderOption) AndAlso placeHolderOption.Trim <> "" Then
                contentPlaceHolderMain = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            End If
            contentPlaceHolderTitle = "PlaceHolderPageTitle"
            placeHolderOption = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            If Not IsNothing(placeHolderOption) AndAlso placeHolderOption.Trim <> "" Then
                contentPlaceHolderTitle = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            End If

            contentPlaceHolderID = "PageContent"
            placeHolderOption = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            If Not IsNothing(placeHolderOption) AndAlso placeHolderOption.Trim <> "" Then
                contentPlaceHolderID = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", DeviceSizeEnum.Large)
            End If
            mainPlaceHolderVar = "{ContentPlaceHolderId_PlaceHolderMain}"
            titlePlaceHolderVar = "{ContentPlaceHolderId_PlaceHolderPageTitle}"
            idPlaceHolderVar = "{ContentPlaceHolderID}"

            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, mainPlaceHolderVar, contentPlaceHolderMain, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, titlePlaceHolderVar, contentPlaceHolderTitle, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, idPlaceHolderVar, contentPlaceHolderID, addFileReferenceForFileNeeded)

            ' The IE compatibility string depends on ffv, the version label handed down by the
            ' caller.
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, "{IE_Compatibility}", ApplicationFunctions.GetIECompatibilityString(ffv), addFileReferenceForFileNeeded)

            Dim vsVersion, vsVersionNumber, projectToolsVersion, importProject, importProjectPath, importProjectDeployment, productVersion As String
            ' get VS settings
            GetVSsettings(languageTypeSystem, ffv, vsVersion, vsVersionNumber, projectToolsVersion, importProject, importProjectPath, importProjectDeployment, productVersion, vsForSolutionFile)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_VERSION_NUMBER, vsVersionNumber, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_VERSION, vsVersion, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_TOOLS_VERSION, projectToolsVersion, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT, importProject, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT_PATH, importProjectPath, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT_DEPLOYMENT, importProjectDeployment, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, VS_PRODUCT_VERSION, productVersion, addFileReferenceForFileNeeded)

            ' The target framework token uses the project-file form of the setting, not the
            ' GetFWSettings values.
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, TARGET_FRAMEWORK_VERSION, AppInfoSettings.Current.GetFrameworkFromStringForProjectFile(), addFileReferenceForFileNeeded)

            'Filename replacement

            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_PROJECT_VAR, applicationName, addFileReferenceForFileNeeded)
            ' The layer tokens always use the short name plus .Business or .Data, which matches
            ' the file renames at the end of this method.
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_BUSINESS_LAYER_VAR, applicationName & ".Business", addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DATA_LAYER_VAR, applicationName & ".Data", addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_NAMESPACE_VAR, applicationNameSpace, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_THEME_VAR, applicationThemename, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PAGE_CLASS_TYPE_VAR, pageClassType, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PAGE_PAGINATION_CONTROL_VAR, paginationMediumControl, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PAGE_PAGINATION_IMAGE_LEFT_VAR, paginationImageLeft, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PAGE_PAGINATION_IMAGE_RIGHT_VAR, paginationImageRight, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, LANGUAGE_TYPE_VAR, languageType, addFileReferenceForFileNeeded)

            ' Without a virtual directory from the caller, the .vdproj and .sln token is replaced
            ' with no text.
            fileContentBuilder = GetFileContentReplacement(_TEMPLATE_DEFAULT_VIRTUAL_DIR, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_VIRTUAL_DIR_VAR, applicationVirtualDir, addFileReferenceForFileNeeded)

            Dim projectLanrodexVersion As String = SharedUtils.GetVersionMajorMinorBuild
            ' The LANRODEX version token is filled only in .js files.
            fileContentBuilder = GetFileContentReplacement(_PROJECT_LANRODEX_VERSION, filePath, fileContents, fileContentBuilder, PROJECT_LANRODEX_VERSION, projectLanrodexVersion, addFileReferenceForFileNeeded)
            ' Project and layer GUIDs go only into project and solution files. The encryption key
            ' below goes only into .config and .xml files.
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, PROJECT_GUID, projectGuid, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, PROJECT_BUSINESS_LAYER_GUID, projectBusinessGuid, addFileReferenceForFileNeeded)
            fileContentBuilder = GetFileContentReplacement(_PROJECT_GUID, filePath, fileContents, fileContentBuilder, PROJECT_DATA_LAYER_GUID, projectDataGuid, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_ENCRYPTION_KEY, filePath, fileContents, fileContentBuilder, PROJECT_ENCRYPTION_KEY, encryptionKeyGuid, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_INSTALLER_GUID, filePath, fileContents, fileContentBuilder, PROJECT_INSTALLER_GUID, projectInstallerGuid, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_INSTALLER_PRODUCT_CODE, filePath, fileContents, fileContentBuilder, PROJECT_INSTALLER_PRODUCT_CODE, projectInstallerProductCode, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_INSTALLER_PACKAGE_CODE, filePath, fileContents, fileContentBuilder, PROJECT_INSTALLER_PACKAGE_CODE, projectInstallerPackageCode, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_INSTALLER_UPGRADE_CODE, filePath, fileContents, fileContentBuilder, PROJECT_INSTALLER_UPGRADE_CODE, projectInstallerUpgradeCode, addFileReferenceForFileNeeded)

            fileContentBuilder = GetFileContentReplacement(_PROJECT_DIRECTORY, filePath, fileContents, fileContentBuilder, PROJECT_DIRECTORY, projectApplicationPath.Replace("\", "\\"), addFileReferenceForFileNeeded)


            ' Add support for Restful Services
            If filePath.Contains("Global.asax") Then
                Dim restfulServiceDefinition As String = ""
                Dim codeReference As String = ""
                ' With RestfulEnabled off, both routing tokens are replaced by empty text, so
                ' Global.asax carries no Web API code or reference. With it on, they receive the
                ' GetFileContent template and the language's Imports or using line.
                If ApplicationSettings.Current.RestfulEnabled Then
                    restfulServiceDefinition = GetFileContent(applicationCodeLang)
                    If applicationCodeLang = CodeLanguage.CSharp Then
                        codeReference = "using System.Web.Http;"
                    Else
                        codeReference = "Imports System.Web.Http"
                    End If

                End If
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, APPLICATION_RESTFUL_ROUTING, restfulServiceDefinition, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, APPLICATION_RESTFUL_ROUTING_REFERENCE, codeReference, addFileReferenceForFileNeeded)

            ElseIf filePath.Contains("CompileApplication.rsp") Then
                'only want change project root's rsp file.
                If filePath.Equals(SharedUtils.GetCombinedPath(projectApplicationPath, "", "CompileApplication.rsp")) _
                    AndAlso applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet AndAlso _
                    ApplicationSettings.Current.RestfulEnabled Then
                    ' References are added only for the root rsp of a WebApplicationForDotNet
                    ' application with RestfulEnabled set. UpdateRspFile edits the current
                    ' application's rsp, not one found through projectApplicationPath.
                    UpdateRspFile(" /reference:bin\System.Net.Http.dll, /reference:bin\Newtonsoft.Json.dll, /reference:bin\System.Web.Http.dll, /reference:bin\System.Net.Http.Formatting.dll, /reference:bin\System.Web.Http.WebHost.dll")
                End If

            End If

            BaseClasses.Utils.FileUtils.SetFileReadOnly(filePath, False)

            ' Save the modified file contents back to the file.
            If addFileReferenceForFileNeeded AndAlso Not PageUtils.AreFileAndStringIdentical(filePath, fileContentBuilder.ToString) Then
                ' .bat files are written as ASCII and every other file as UTF-8.
                If Path.GetExtension(filePath).ToLowerInvariant = ".bat" Then
                    SharedUtils.WriteTextFile(filePath, fileContentBuilder.ToString, False, True, "ASCII")
                Else
                    SharedUtils.WriteTextFile(filePath, fileContentBuilder.ToString, False, True, "UTF8")
                End If
            Else
                'set the file modified date so it gets uploaded by default
                File.SetLastWriteTime(filePath, DateTime.Now)
            End If

            ' rename the file if necessary
            If fileName.IndexOf(TEMPLATE_DEFAULT_PROJECT, StringComparison.InvariantCulture) >= 0 Then
                ' Renames happen after the save and are based on the name as it was read.
                ' ProjectTemplate.vbproj becomes Orders.vbproj, and ProjectBusinessLayer.vbproj
                ' becomes Orders.Business.vbproj.
                oldStr = applicationName
                RenameProjectFile(filePath, applicationDirectory, fileName, TEMPLATE_DEFAULT_PROJECT, oldStr, overwrite)
            End If
            If fileName.IndexOf(TEMPLATE_BUSINESS_LAYER, StringComparison.InvariantCulture) >= 0 Then
                oldStr = applicationName & ".Business"
                RenameProjectFile(filePath, applicationDirectory, fileName, TEMPLATE_BUSINESS_LAYER, oldStr, overwrite)
            End If
            If fileName.IndexOf(TEMPLATE_DATA_LAYER, StringComparison.InvariantCulture) >= 0 Then
                oldStr = applicationName & ".Data"
                RenameProjectFile(filePath, applicationDirectory, fileName, TEMPLATE_DATA_LAYER, oldStr, overwrite)
            End If
        End Sub

        ' Get the Global.asax page with Restful Service defination for different framework version and languages
        Private Shared Function GetFileContent(ByVal codeLang As CodeLanguage) As String

            ' Returns the language's Global.asax routing snippet, Global.asax.vb.txt for VB, from
            ' the Web API template folder. A missing folder or file returns an empty string. The
            ' file name is appended without a separator, so the folder path must already end with
            ' one.
            Dim templatePath As String = DataAccessGenerator.GetTempalteDirForRestful(CommonUtils.GetCodeFileExtension(codeLang))
            If Not Directory.Exists(templatePath) Then
                Return String.Empty
            End If
            Dim configTemplate As String = templatePath & "Global.asax." & CommonUtils.GetCodeFileExtension(codeLang) & ".txt"

            If Not File.Exists(configTemplate) Then

                Return String.Empty

            End If

            Dim content As String = CommonUtils.ReadTextFile(configTemplate)

            Return content
        End Function

        ''' <summary>
        ''' Renames a file by replacing oldName with newName in its name, keeping the folder. If the
        ''' target exists and overwrite is set, the target is deleted and the file moved only when
        ''' that delete succeeds. Without overwrite, the source is deleted and the existing target
        ''' kept. Names without oldName are left alone.
        ''' </summary>
        Private Shared Sub RenameProjectFile(ByVal filePath As String, ByVal fileDirPath As String, ByVal fileName As String, ByVal oldName As String, ByVal newName As String, ByVal overwrite As Boolean)

            If fileName.IndexOf(oldName, StringComparison.InvariantCulture) >= 0 Then
                Dim newFileName As String = fileName.Replace(oldName, newName)
                Dim newFilePath As String = fileDirPath & "\" & newFileName
                If File.Exists(newFilePath) Then
                    If overwrite Then
                        If PageUtils.DeleteFileConditionally(newFilePath, False, True) Then
                            PageUtils.MoveFileConditionally(filePath, newFilePath, False, True)
                        End If
                    Else
                        PageUtils.DeleteFileConditionally(filePath, False, True)
                    End If
                Else
                    PageUtils.MoveFileConditionally(filePath, newFilePath, False, True)
                End If
            End If
        End Sub

        ' check in the web.config file if there are any default non-unique protection encryption keys - replace
        ' those with new GUIDs which are unique to each project
        Friend Shared Sub ChangeEncryptionKeys()

            Try

                Dim webConfig As WebConfigSettings = New WebConfigSettings(False)
                Dim appSetting As AppSettingsItem = webConfig.GetAppSetting("EncryptionKey")
                Dim newEncryptionKey As String = ""
                ' One GUID is generated up front and shared by EncryptionKey and
                ' transientEncryptionKey when both need it. Each key is replaced only when it is
                ' missing, empty or still the literal ProjectEncryptionKey; an existing real key
                ' is kept.
                newEncryptionKey = ProjectUtils.GetNewGUID()

                If appSetting Is Nothing _
                    OrElse appSetting.Value = "" _
                    OrElse appSetting.Value = ProjectUtils.PROJECT_ENCRYPTION_KEY _
                    Then

                    appSetting = webConfig.GetAppSetting("oldEncryptionObsolete")
                    If Not newEncryptionKey Is Nothing OrElse newEncryptionKey.Trim <> "" Then
                        webConfig.SetAppSetting("EncryptionKey", newEncryptionKey)
                    ElseIf Not appSetting Is Nothing Then
                        webConfig.SetAppSetting("EncryptionKey", appSetting.Value)
                    End If
                End If

                appSetting = webConfig.GetAppSetting("transientEncryptionKey")
                If appSetting Is Nothing _
                    OrElse appSetting.Value = "" _
                    OrElse appSetting.Value = ProjectUtils.PROJECT_ENCRYPTION_KEY _
                    Then
                    If Not newEncryptionKey Is Nothing OrElse newEncryptionKey.Trim <> "" Then
                        webConfig.SetAppSetting("transientEncryptionKey", newEncryptionKey)
                    End If

                End If
                ' The file is saved even when nothing changed. A failure in the save is also
                ' swallowed by the Catch.
                webConfig.Save(False)

            Catch ex As Exception
                ' do not throw exceptions as $PROJECT_ENCRYPTION_KEY$ can be inserted manually by the end user
                ' in app_settings
            End Try
        End Sub

#End Region

#Region " Change to WebDeployment Project "

        ''' <summary>
        ''' Adds deployment scaffolding for the current application under createDir. For a VS2012
        ''' label it creates publish profiles in the application's App_Data or My Project folder and
        ''' fills their tokens. Otherwise, unless the installer project already exists, it copies
        ''' the web deployment project and top-level .bat files. With generateMSI it also copies the
        ''' setup solution, the installer project and the installer DLLs, and then fills every token
        ''' through RenameWebDeploymentProjData.
        ''' </summary>
        Friend Shared Sub AddWebDeploymentProject(ByVal generateMSI As Boolean, ByVal createDir As String, Optional ByVal appExtendedName As String = "")

            Dim appName As String
            appName = ApplicationFunctions.GetApplicationName()

            Dim applicationDir As String = SharedUtils.GetApplicationDirectory()
            ' The extended name replaces the application name and also the directory: the
            ' application name is removed from the current path and the extended name appended, so
            ' C:\Apps\Orders with OrdersMobile gives C:\Apps\OrdersMobile.
            If Not String.IsNullOrEmpty(appExtendedName) Then
                appName = appExtendedName
                Dim tempDir As String
                tempDir = SharedUtils.GetApplicationDirectory().Replace(ApplicationFunctions.GetApplicationName(), "")
                applicationDir = tempDir + appExtendedName
            End If

            Dim appNamespace As String
            appNamespace = ApplicationFunctions.GetApplicationNamespace

            Dim appCodeLang As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage

            Dim vsVersion As String
            vsVersion = ProjectUtils.GetVisualStudioVersion()

            ' A VS2005, VS2008 or VS2010 reported by the solution overrides the framework-derived
            ' label. A VS2012 label here can only come from GetVisualStudioVersion, that is from
            ' framework 4.5.
            Select Case VS2005SolutionFile.GetVSVersion()

                Case "VS2005"
                    vsVersion = "VS2005"
                Case "VS2008"
                    vsVersion = "VS2008"
                Case "VS2010"
                    vsVersion = "VS2010"
            End Select

            Dim templateProjDeployDir As String = CommonUtils.GetWebDeploymentPath(vsVersion)

            Dim newDepSolutionFilePath As String
            Dim newDepInstVDProjFilePath As String
            Dim newDepWebProjFilePath As String
            Dim newDepProjDir As String = ""

            Dim templateProjDeployDirOne As String = CommonUtils.GetWebDeploymentPath(vsVersion)

            Dim virtualDir As String
            virtualDir = ApplicationFunctions.GetApplicationVirtualDirectory
            Dim newDeploymentFolderName As String
            newDeploymentFolderName = CommonUtils.GetFramework20DeploymentFolderName

            Dim newDepSetupProjDir As String
            Dim setupFolderName As String
            setupFolderName = CommonUtils.GetFramework20SetupFolderName
            Dim newDeploymentDir As String = Path.Combine(createDir, newDeploymentFolderName)
            newDepSetupProjDir = Path.Combine(createDir, setupFolderName)

            Dim fileList As ArrayList = New ArrayList

            ' Change project to Web Deployment
            ' There are 2 possible Deployment approaches
            '        *  Web Deployment Projects (.WDPROJ) close to the Windows Installer
            '        *  Web Setup Projects  (.VDPROJ)

            Select Case vsVersion
                ' CheckIfPublishProfileExist fills newDepProjDir through ByRef and throws if
                ' PublishProfiles already exists there. The template's files are then copied below
                ' that folder, and their tokens filled with Release and a package path under
                ' createDir.
                Case "VS2012"

                    'prepare for Web.publish.xml files from template
                    CheckIfPublishProfileExist(newDepProjDir, applicationDir)
                    'copy all the files to PublishProfile folder
                    CopyMissingProjectFiles(templateProjDeployDir, newDepProjDir, vsVersion, Nothing)
                    'Then get the list of file for rename
                    GetFilesInProj(newDepProjDir, fileList, True, Nothing)
                    ' A cancelled write turns into an exception here, so the caller never
                    ' continues as if the profiles had been filled.
                    If Not RenameWebPublishProfileData _
                    (appName, "Release", createDir, fileList) _
                     Then
                        Dim errText As String = "Renaming in web publish templates failed."
                        Dim ex As New Exception(errText)
                        Throw ex
                    End If
                Case Else
                    ' An existing installer project at GetDeploymentInstallerProjectPath stops the
                    ' method before any copying.
                    If IO.File.Exists(GetDeploymentInstallerProjectPath) Then
                        Return
                    End If

                    Dim newDepSolutionFilePathOne As String
                    Dim newDepInstVDProjFilePathOne As String
                    Dim newDepWDProjFilePathOne As String
                    newDepSolutionFilePathOne = templateProjDeployDir & "\ProjectTemplate.sln"
                    newDepInstVDProjFilePathOne = templateProjDeployDir & "\ProjectInstaller.vdproj"
                    newDepWDProjFilePathOne = templateProjDeployDir & "\ProjectDeployment.wdproj"

                    ' Target layout: the solution sits directly in createDir, the wdproj in the
                    ' deployment folder and the vdproj in the setup folder.
                    newDepSolutionFilePath = createDir & "\ProjectTemplate.sln"
                    newDepInstVDProjFilePath = createDir & "\" & setupFolderName & "\ProjectInstaller.vdproj"
                    newDepProjDir = createDir & "\" & newDeploymentFolderName
                    newDepWebProjFilePath = newDepProjDir & "\ProjectDeployment.wdproj"
                    Directory.CreateDirectory(newDepProjDir)
                    ' Each template file is copied only when the target is missing, so an edited
                    ' deployment project is kept; the copy is then made writable.
                    If IO.File.Exists(newDepWDProjFilePathOne) _
                        AndAlso Not IO.File.Exists(newDepWebProjFilePath) Then
                        IO.File.Copy(newDepWDProjFilePathOne, newDepWebProjFilePath)
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(newDepWebProjFilePath, False)
                    End If

                    ' The wdproj goes on the rename list even if it already existed. Tokens
                    ' already replaced in it are simply not found again.
                    fileList.Add(newDepWebProjFilePath)
                    ' Only top-level .bat files come from the template root, while its subfolders
                    ' are copied in full, because GetFilesInProj applies the extension filter to
                    ' the first level only.
                    Dim listOfAllowedExtenstions As List(Of String) = New List(Of String)
                    listOfAllowedExtenstions.Add(".bat")

                    Dim vsForSolutionFile As String
                    vsForSolutionFile = ProjectUtils.GetVisualStudioVersion()
                    ' Unlike the label above, this one also takes VS2012 and VS2013 from the
                    ' solution, and it decides the version tokens written into the deployment
                    ' files.
                    Select Case VS2005SolutionFile.GetVSVersion()

                        Case "VS2005"
                            vsForSolutionFile = "VS2005"
                        Case "VS2008"
                            vsForSolutionFile = "VS2008"
                        Case "VS2010"
                            vsForSolutionFile = "VS2010"
                        Case "VS2012"
                            vsForSolutionFile = "VS2012"
                        Case "VS2013"
                            vsForSolutionFile = "VS2013"
                        Case ""
                    End Select

                    CopyMissingProjectFiles(templateProjDeployDir, newDepProjDir, vsForSolutionFile, listOfAllowedExtenstions)
                    ' Without generateMSI only the web deployment project is produced. The setup
                    ' folder, setup solution and installer project are created only in this
                    ' branch.
                    If generateMSI Then
                        Directory.CreateDirectory(createDir & "\" & setupFolderName)
                        'add ProjectTemplate.sln for msi
                        If IO.File.Exists(newDepSolutionFilePathOne) _
                           AndAlso Not IO.File.Exists(newDepSolutionFilePath) Then
                            IO.File.Copy(newDepSolutionFilePathOne, newDepSolutionFilePath)
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(newDepSolutionFilePath, False)
                        End If
                        fileList.Add(newDepSolutionFilePath)
                        'add ProjectInstaller.vdproj for msi
                        If IO.File.Exists(newDepInstVDProjFilePathOne) _
                           AndAlso Not IO.File.Exists(newDepInstVDProjFilePath) Then
                            IO.File.Copy(newDepInstVDProjFilePathOne, newDepInstVDProjFilePath)
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(newDepInstVDProjFilePath, False)
                        End If

                        fileList.Add(newDepInstVDProjFilePath)
                        'copy deployment files
                        Dim deployApplicationInstallerSource As String
                        Dim deployApplicationInstalltarget As String
                        Dim deploybaseclassinstaller As String
                        Dim deploybaseclasstarget As String
                        Dim deployMySqlSource As String
                        Dim deployMySqlTarget As String
                        Dim deployCommonSupportinstaller As String
                        Dim deployCommonSupporttarget As String

                        ' Each support DLL is copied only when its source exists and the target
                        ' does not; a missing source is skipped without error.
                        deployApplicationInstallerSource = CommonUtils.GetApplicationInstallerPath("bin", "ApplicationInstaller.dll")
                        deployApplicationInstalltarget = newDepSetupProjDir & "\ApplicationInstaller.dll"
                        CopyDeploymentFile(deployApplicationInstallerSource, deployApplicationInstalltarget)

                        deploybaseclassinstaller = CommonUtils.GetBaseClassesPath("bin\vs2008", CommonUtils.GetBaseClassesDllName(""))
                        deploybaseclasstarget = newDepSetupProjDir & "\" & CommonUtils.GetBaseClassesDllName("")
                        CopyDeploymentFile(deploybaseclassinstaller, deploybaseclasstarget)

                        deployMySqlSource = CommonUtils.GetBaseClassesPath("bin\vs2008", "MySql.Data.dll")
                        deployMySqlTarget = newDepSetupProjDir & "\MySql.Data.dll"
                        CopyDeploymentFile(deployMySqlSource, deployMySqlTarget)

                        deployCommonSupportinstaller = CommonUtils.GetApplicationInstallerPath("bin", "CommonSupport.dll")
                        deployCommonSupporttarget = newDepSetupProjDir & "\CommonSupport.dll"
                        CopyDeploymentFile(deployCommonSupportinstaller, deployCommonSupporttarget)

                        deployCommonSupportinstaller = CommonUtils.GetApplicationInstallerPath("bin", "IISUtilities.dll")
                        deployCommonSupporttarget = newDepSetupProjDir & "\IISUtilities.dll"
                        CopyDeploymentFile(deployCommonSupportinstaller, deployCommonSupporttarget)

                        'copy enterprise library dlls to the setup folder
                        deployCommonSupportinstaller = CommonUtils.GetApplicationInstallerPath("bin", "Microsoft.Practices.EnterpriseLibrary.Caching.dll")
                        deployCommonSupporttarget = newDepSetupProjDir & "\Microsoft.Practices.EnterpriseLibrary.Caching.dll"
                        CopyDeploymentFile(deployCommonSupportinstaller, deployCommonSupporttarget)

                        deployCommonSupportinstaller = CommonUtils.GetApplicationInstallerPath("bin", "Microsoft.Practices.EnterpriseLibrary.Common.dll")
                        deployCommonSupporttarget = newDepSetupProjDir & "\Microsoft.Practices.EnterpriseLibrary.Common.dll"
                        CopyDeploymentFile(deployCommonSupportinstaller, deployCommonSupporttarget)

                        deployCommonSupportinstaller = CommonUtils.GetApplicationInstallerPath("bin", "Microsoft.Practices.ObjectBuilder.dll")
                        deployCommonSupporttarget = newDepSetupProjDir & "\Microsoft.Practices.ObjectBuilder.dll"
                        CopyDeploymentFile(deployCommonSupportinstaller, deployCommonSupporttarget)
                    End If
                    ' appName is passed both as the application name and as the installer name. A
                    ' False result, from a cancelled write or move, becomes an exception so the
                    ' caller sees the failure.
                    If Not RenameWebDeploymentProjData _
                           (appName, _
                            newDeploymentFolderName, _
                            appName, _
                            applicationDir, _
                            newDeploymentDir, _
                            newDepSetupProjDir, _
                            virtualDir, _
                            fileList, _
                            appCodeLang, _
                            vsVersion) _
                         Then
                        Dim errText As String = "Renaming in deployment templates failed."
                        Dim ex As New Exception(errText)
                        Throw ex
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Sets deploymentProjectFolder by application type: App_Data for WEBSITE and My Project
        ''' for WebApplicationForDotNet; other types keep the value passed in. An existing
        ''' PublishProfiles folder below it throws, so profiles are never written over existing
        ''' ones.
        ''' </summary>
        Friend Shared Sub CheckIfPublishProfileExist(ByRef deploymentProjectFolder As String, Optional ByVal appDirPath As String = "")
            Dim publishProfileFolder As String
            Dim appType As SharedUtils.ApplicationProjectType = ApplicationFunctions.GetApplicationType
            If String.IsNullOrEmpty(appDirPath) Then
                appDirPath = SharedUtils.GetApplicationDirectory()
            End If
            Select Case appType
                Case SharedUtils.ApplicationProjectType.WEBSITE
                    deploymentProjectFolder = appDirPath & "\App_Data"
                Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                    deploymentProjectFolder = appDirPath & "\My Project"
            End Select
            publishProfileFolder = deploymentProjectFolder & "\PublishProfiles"
            If Directory.Exists(publishProfileFolder) Then
                Dim ex As Exception
                Dim warningMessage As String
                warningMessage = "The folder " & publishProfileFolder & " already exists."
                warningMessage = warningMessage & " You must remove the current folder to create a new one."
                ex = New Exception(warningMessage)
                Throw ex
            End If

        End Sub
        ''' <summary>
        ''' Deletes the deployment release copies of every ASPX/ASCX node's CBF file and of each
        ''' linked table's file. A path is mapped by replacing the application directory with the
        ''' deployment project folder, a backslash and the release folder. Sources that no longer
        ''' exist are skipped, and the result is True whenever no exception occurs.
        ''' </summary>
        Friend Shared Function DeleteCBFandTBFfromDeployment() As Boolean

            Dim filePath As String = ""
            Dim applicationDir As String
            Dim projectDirectory As String
            Dim treeview As DesignerTreeView = MainForm.Instance.objTreeView

            Dim presentationLayerNode As DesignerTreeNode = treeview.PresentationLayerNode
            Dim aspxAscxNode As DesignerTreeNode = treeview.GetFirstApplicationAspxAscxNode(presentationLayerNode, False)

            applicationDir = SharedUtils.GetApplicationDirectory

            projectDirectory = CommonUtils.GetDeploymentProjectFolder
            Dim debugFolder As String
            Dim releaseFolder As String
            debugFolder = CommonUtils.GetDeploymentDebugFolder()
            releaseFolder = CommonUtils.GetDeploymentReleaseFolder()
            Dim releaseFolderPath As String
            releaseFolderPath = releaseFolder

            ' Walks the tree node by node through GetNextApplicationAspxAscxNode until that
            ' returns Nothing.
            While Not aspxAscxNode Is Nothing

                filePath = aspxAscxNode.CBFFile
                If File.Exists(filePath) Then
                    filePath = filePath.Replace(applicationDir, projectDirectory & "\" & releaseFolderPath)

                    If File.Exists(filePath) Then
                        File.Delete(filePath)
                    End If

                End If

                aspxAscxNode = treeview.GetNextApplicationAspxAscxNode(aspxAscxNode)
            End While

            'TBF

            Dim isblForIndex As Integer
            Dim isblDefn As XmlTableDefinition
            Dim isblColl As List(Of XmlTableDefinition)

            isblColl = ApplicationFunctions.GetLinkedTables(True, False)
            filePath = ""
            For isblForIndex = 0 To isblColl.Count - 1
                isblDefn = isblColl.Item(isblForIndex)
                filePath = isblDefn.FilePath

                If File.Exists(filePath) Then
                    filePath = filePath.Replace(applicationDir, projectDirectory & "\" & releaseFolderPath)

                    If File.Exists(filePath) Then
                        File.Delete(filePath)
                    End If

                End If
            Next

            Return True

        End Function

        ''' <summary>
        ''' For each EXCLUDE_FROM_WSP pattern, every file under the application whose name contains
        ''' it is looked up at the mapped deployment path and deleted there. The result is True
        ''' whenever no exception occurs.
        ''' </summary>
        Friend Shared Function DeleteMobileImagesfromDeployment() As Boolean

            Dim applicationDir As String
            Dim projectDirectory As String

            applicationDir = SharedUtils.GetApplicationDirectory

            projectDirectory = CommonUtils.GetDeploymentProjectFolder
            Dim debugFolder As String
            Dim releaseFolder As String

            debugFolder = CommonUtils.GetDeploymentDebugFolder()
            releaseFolder = CommonUtils.GetDeploymentReleaseFolder()
            Dim releaseFolderPath As String
            releaseFolderPath = releaseFolder
            Dim deployImagesPath As String
            deployImagesPath = applicationDir

            'Image Files
            Dim mobilePatterm As String
            Dim listFileNames() As String
            Dim tempfilePath As String
            Dim tempfilePathMod As String

            For Each mobilePatterm In ProjectUtils.EXCLUDE_FROM_WSP
                listFileNames = Directory.GetFiles(deployImagesPath, "*" & mobilePatterm & "*", SearchOption.AllDirectories)
                For Each tempfilePath In listFileNames
                    If File.Exists(tempfilePath) Then
                        tempfilePathMod = tempfilePath.Replace(applicationDir, projectDirectory & releaseFolderPath)
                        If File.Exists(tempfilePathMod) Then
                            File.Delete(tempfilePathMod)
                        End If
                    End If
                Next
            Next

            Return True

        End Function
        ''' <summary>
        ''' Copy the deployment installer project to the appropriate location.
        ''' </summary>
        Private Shared Sub CopyDeploymentFile(ByVal sourcePath As String, ByVal destPath As String)

            ' Copies only when the source exists and the destination does not, so an existing file
            ' is never replaced and a missing source is not an error.
            If File.Exists(sourcePath) AndAlso Not File.Exists(destPath) Then
                File.Copy(sourcePath, destPath)
            End If

        End Sub

        ' modify web project file
        Friend Shared Function RenameWebPublishProfileData _
            (ByVal applicationName As String, _
             ByVal buildConfiguration As String, _
             ByVal packagePath As String, _
             ByVal fileList As ArrayList _
             ) As Boolean
            ' Fills three tokens in each listed publish-profile file: build configuration, package
            ' location and project name. A file that reads as Nothing is skipped.
            Dim filePath As String
            Dim listOfFiles As ArrayList
            listOfFiles = fileList
            ' go through all the project files
            For Each filePath In listOfFiles

                Dim fileContents As String
                fileContents = CommonUtils.ReadTextFile(filePath)
                If IsNothing(fileContents) Then
                    Continue For
                End If
                ' empty the file contents in memory and set the flag
                ' to indicate whether re-save is necessary
                Dim addFileReferenceForFileNeeded As Boolean
                Dim fileContentBuilder As StringBuilder = New StringBuilder(fileContents)

                addFileReferenceForFileNeeded = False

                Dim applicationDirectory As String
                applicationDirectory = filePath.Substring(0, filePath.LastIndexOf("\"))

                Dim fileName As String
                fileName = filePath.Substring(filePath.LastIndexOf("\") + 1)
                Dim fileExtension As String = fileName.Substring(fileName.IndexOf(".", StringComparison.InvariantCulture) + 1).ToLower(System.Globalization.CultureInfo.InvariantCulture)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, APPLICATION_BUILD_CONFIGURATION, buildConfiguration, addFileReferenceForFileNeeded)
                Dim packageLocation As String
                ' The package path is createDir plus the application name, so createDir D:\Build
                ' and application Orders give D:\Build\Orders.zip.
                packageLocation = packagePath + "\" + applicationName + ".zip"

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PUBLISH_PACKAGE_LOCATION, packageLocation, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_PROJECT_VAR, applicationName, addFileReferenceForFileNeeded)

                ' save the modified file contents back to the file
                If addFileReferenceForFileNeeded AndAlso Not PageUtils.AreFileAndStringIdentical(filePath, fileContentBuilder.ToString) Then
                    ' Yes writes the file. Cancel returns False at once and leaves later files
                    ' untouched. Any other answer skips only this file.
                    Dim overwrite As DialogResult = PageUtils.IsWriteAllowedWithCancel(filePath, False, True, "saved")
                    Select Case overwrite
                        Case DialogResult.Yes
                            SharedUtils.WriteTextFile(filePath, fileContentBuilder.ToString, False, True, "UTF8")
                        Case DialogResult.Cancel
                            Return False
                    End Select

                End If


            Next


            Return True


        End Function


        ' modify web project file
#Region "Change to WebDeployment Project"

        Friend Shared Function RenameWebDeploymentProjData _
            (ByVal applicationName As String, _
             ByVal deploymentProjectName As String, _
             ByVal installerName As String, _
             ByVal applicationDir As String, _
             ByVal deploymentDir As String, _
             ByVal installerDir As String, _
             ByVal applicationVirtualDir As String, _
             ByVal fileList As ArrayList, _
             ByVal applicationCodeLang As CodeLanguage, _
             ByVal vsForSolutionFile As String _
             ) As Boolean
            ' One set of GUIDs is made for the whole call, so every listed file gets the same
            ' project, installer, deployment and code GUIDs and their cross-references agree.
            Dim filePath As String
            Dim GUIDproject As String = GetNewGUID()
            Dim GUIDinstaller As String = GetNewGUID()

            Dim GUIDdeployment As String = GetNewGUID()
            Dim GUIDporductCode As String = GetNewGUID()
            Dim GUIDpackageCode As String = GetNewGUID()
            Dim GUIDupgradeCode As String = GetNewGUID()
            ' AssemblyInfo supplies the installer's product data with fallbacks. Product and
            ' description default to installerName, company to Default Company Name, and the
            ' version to 1.0.0; a wildcard version such as 1.0.* becomes 1.0.0.
            Dim assemblyEditor As AssemblyInfoEditor = New AssemblyInfoEditor()
            Dim assemblyProductName As String = assemblyEditor.Product
            If String.IsNullOrEmpty(assemblyProductName) Then assemblyProductName = installerName
            Dim FWVersion As String = assemblyEditor.Version
            If String.IsNullOrEmpty(FWVersion) Then FWVersion = "1.0.0"
            FWVersion = FWVersion.Replace("*", "0")
            Dim assemblyDescription As String = assemblyEditor.Description
            If String.IsNullOrEmpty(assemblyDescription) Then assemblyDescription = installerName
            Dim assemblyCompanyName As String = assemblyEditor.Company
            If String.IsNullOrEmpty(assemblyCompanyName) Then assemblyCompanyName = "Default Company Name"
            Dim assemblyCopyrightName As String = assemblyEditor.Copyright
            Dim assemblyTrademarkName As String = assemblyEditor.Trademark

            ' go through all the project files
            For Each filePath In fileList
                ' empty the file contents in memory and set the flag
                ' to indicate whether re-save is necessary
                Dim fileContents As String
                fileContents = CommonUtils.ReadTextFile(filePath)
                Dim fileContentBuilder As StringBuilder = New StringBuilder(fileContents)

                Dim addFileReferenceForFileNeeded As Boolean
                addFileReferenceForFileNeeded = False

                Dim applicationDirectory As String
                applicationDirectory = filePath.Substring(0, filePath.LastIndexOf("\"))

                Dim fileName As String
                fileName = filePath.Substring(filePath.LastIndexOf("\") + 1)
                Dim fileExtension As String = fileName.Substring(fileName.IndexOf(".", StringComparison.InvariantCulture) + 1).ToLower(System.Globalization.CultureInfo.InvariantCulture)

                ' The application type and the debug and release folder names are read again for
                ' each file; they do not change within the loop.
                Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
                Dim appDeployDir As String = CommonUtils.GetDeploymentDebugFolder()
                Dim appDeployDirReleases As String = CommonUtils.GetDeploymentReleaseFolder()

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_PRODUCT, assemblyProductName, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_VERSION, FWVersion, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_DESCRIPTION, assemblyDescription, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_COMPANY, assemblyCompanyName, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_COPYRIGHT, assemblyCopyrightName, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASSEMBLY_TRADEMARK, assemblyTrademarkName, addFileReferenceForFileNeeded)


                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, DEPLOYMENT_GUID, GUIDdeployment, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_NAME, applicationName, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_DEBUG, appDeployDir, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_RELEASE, appDeployDirReleases, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_PROJECT_DEPLOYMENT, deploymentProjectName, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_PROJECT_INSTALLER, installerName, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_PROJECT_LOCATION, applicationDir, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TEMPLATE_DEFAULT_VIRTUAL_DIR, applicationVirtualDir, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_DEPLOYMENT_LOCATION, deploymentDir, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_INSTALLER_LOCATION, installerDir, addFileReferenceForFileNeeded)


                ' GUIDs
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_GUID, GUIDproject, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, INSTALLER_GUID, GUIDinstaller, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, INSTALLER_PRODUCT_CODE, GUIDporductCode, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, INSTALLER_PACKAGE_CODE, GUIDpackageCode, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, INSTALLER_UPGRADE_CODE, GUIDupgradeCode, addFileReferenceForFileNeeded)
                'web deployment project

                Dim vsVersion As String
                vsVersion = Nothing

                Select Case VS2005SolutionFile.GetVSVersion()
                    Case "VS2013"
                        vsVersion = "VS2013"
                    Case "VS2012"
                        vsVersion = "VS2012"
                    Case "VS2010"
                        vsVersion = "VS2010"
                    Case "VS2008"
                        vsVersion = "VS2008"
                    Case "VS2005"
                        vsVersion = "VS2005"
                    Case Else
                        vsVersion = GetVisualStudioVersion()
                End Select

                Dim languageType As String = "VisualBasic"
                If applicationCodeLang = CodeLanguage.CSharp Then
                    languageType = "CSharp"
                End If

                Dim vsVersionLabel As String
                Dim importProject As String
                Dim importProjectPath As String
                Dim importProjectDeployment As String
                Dim projectToolsVersion As String
                Dim productVersion As String
                Dim vsVersionNumber As String

                ' Version tokens are replaced in every listed file here, unlike ModifyProjectFile,
                ' which limits them to project and solution files.
                GetVSsettings(languageType, vsVersion, vsVersionLabel, vsVersionNumber, projectToolsVersion, importProject, importProjectPath, importProjectDeployment, productVersion, vsForSolutionFile)


                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_VERSION_NUMBER, vsVersionNumber, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_VERSION, vsVersionLabel, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_TOOLS_VERSION, projectToolsVersion, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT, importProject, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT_PATH, importProjectPath, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_IMPORT_PROJECT_DEPLOYMENT, importProjectDeployment, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, VS_PRODUCT_VERSION, productVersion, addFileReferenceForFileNeeded)
                'replace the framework settings
                Dim frameWork As String
                Dim targetFramework As String
                Dim aspNet As String
                Dim depSolutionTargetFramework As String
                frameWork = ""
                targetFramework = ""
                aspNet = ""
                depSolutionTargetFramework = ""

                ' For framework 4.5, TARGET_FRAMEWORK_VERSION becomes v4.5, the ASP.NET token
                ' 4.5.50709.0 and the solution target 4.5.
                GetFWSettings(frameWork, targetFramework, aspNet, depSolutionTargetFramework)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_FRAMEWORK, frameWork, addFileReferenceForFileNeeded)
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, TARGET_FRAMEWORK_VERSION, targetFramework, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, ASP_NET_VERSION, aspNet, addFileReferenceForFileNeeded)

                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, DEPLOY_SOLUTION_TARGET_FRAMEWORK, depSolutionTargetFramework, addFileReferenceForFileNeeded)

                Dim spValue As String = "FALSE"
                If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                    spValue = "TRUE"
                End If
                fileContentBuilder = GetFileContentReplacement(Nothing, filePath, fileContents, fileContentBuilder, PROJECT_SHAREPOINT, spValue, addFileReferenceForFileNeeded)


                ' save the modified file contents back to the file
                If addFileReferenceForFileNeeded AndAlso Not PageUtils.AreFileAndStringIdentical(filePath, fileContentBuilder.ToString) Then
                    ' Yes writes the file and Cancel aborts the whole rename with False. Any other
                    ' answer leaves this file's content unsaved but still renames it below.
                    Dim overwrite As DialogResult = PageUtils.IsWriteAllowedWithCancel(filePath, False, True, "saved")
                    Select Case overwrite
                        Case DialogResult.Yes
                            SharedUtils.WriteTextFile(filePath, fileContentBuilder.ToString, False, True, "UTF8")
                        Case DialogResult.Cancel
                            Return False
                    End Select

                End If

                ' rename the file references if necessary
                Dim newFileName As String
                Dim newFilePath As String
                ' ProjectTemplate, ProjectDeployment and ProjectInstaller in a file name become
                ' the application, deployment project and installer names;
                ' ProjectDeployment.wdproj becomes <deployment folder name>.wdproj. A Cancel from
                ' any move returns False.
                If fileName.IndexOf(TEMPLATE_DEFAULT_PROJECT, StringComparison.InvariantCulture) >= 0 Then
                    newFileName = fileName.Replace(TEMPLATE_DEFAULT_PROJECT, applicationName)
                    newFilePath = applicationDirectory & "\" & newFileName
                    Dim deleteOK As DialogResult = PageUtils.MoveFileConditionallyWithCancel(applicationDirectory & "\" & fileName, newFilePath, False, True)
                    If deleteOK = DialogResult.Cancel Then
                        Return False
                    End If
                End If
                If fileName.IndexOf(TEMPLATE_PROJECT_DEPLOYMENT, StringComparison.InvariantCulture) >= 0 Then
                    newFileName = fileName.Replace(TEMPLATE_PROJECT_DEPLOYMENT, deploymentProjectName)
                    newFilePath = applicationDirectory & "\" & newFileName
                    Dim moveOK As DialogResult = PageUtils.MoveFileConditionallyWithCancel(applicationDirectory & "\" & fileName, newFilePath, False, True)
                    If moveOK = DialogResult.Cancel Then
                        Return False
                    End If

                End If
                If fileName.IndexOf(TEMPLATE_PROJECT_INSTALLER, StringComparison.InvariantCulture) >= 0 Then
                    newFileName = fileName.Replace(TEMPLATE_PROJECT_INSTALLER, installerName)
                    newFilePath = applicationDirectory & "\" & newFileName

                    Dim moveOK As DialogResult = PageUtils.MoveFileConditionallyWithCancel(applicationDirectory & "\" & fileName, newFilePath, False, True)
                    If moveOK = DialogResult.Cancel Then
                        Return False
                    End If

                End If

            Next

            Return True
        End Function

#End Region
        Friend Shared Sub RenameLANRODEXVersionInFile(ByVal filePath As String)

            If Not System.IO.File.Exists(filePath) Then
                Return
            End If


            Dim fileContents As String
            fileContents = CommonUtils.ReadTextFile(filePath)
            ' Only the bare token is replaced, so braces around it stay: "{ProjectLANRODEXVersion}"
            ' becomes the version wrapped in braces. A missing file returns quietly, and a
            ' write-protected one is left unchanged.
            If fileContents.IndexOf(PROJECT_LANRODEX_VERSION, StringComparison.InvariantCulture) > 0 Then
                Dim projectLanrodexVersion As String = SharedUtils.GetVersionMajorMinorBuild()
                Dim replaceString As String = PROJECT_LANRODEX_VERSION
                Dim newString As String = projectLanrodexVersion
                fileContents = fileContents.Replace(replaceString, newString)
                If PageUtils.IsWriteAllowed(filePath, False, True, "modified", False) Then

                    SharedUtils.WriteTextFile(filePath, fileContents, False, True, "UTF8")
                End If
            End If


        End Sub

        ' Add all files in the project to the list
        Friend Shared Sub GetFilesInProj(ByVal targetDirectory As String, ByRef filesList As ArrayList, ByVal includeEmptyFolders As Boolean, Optional ByVal topExtnList As List(Of String) = Nothing)

            Dim fileEntries As String()
            Dim attributes As FileAttributes
            Dim isHidden As Integer
            Dim isSystem As Integer

            ' Process the list of files found in the directory
            fileEntries = Directory.GetFiles(targetDirectory)
            ' An empty folder is listed only when includeEmptyFolders is set, as its path ending
            ' in PATHSEPR. CopyMissingProjectFiles relies on that trailing separator to create the
            ' folder instead of copying a file.
            If fileEntries.Length = 0 Then
                If includeEmptyFolders Then
                    If Not targetDirectory.EndsWith(SharedUtils.PATHSEPR, StringComparison.InvariantCultureIgnoreCase) Then
                        targetDirectory = targetDirectory & SharedUtils.PATHSEPR
                    End If
                    filesList.Add(targetDirectory)
                End If
            End If
            ' add the files from this directory
            If IsNothing(topExtnList) OrElse topExtnList.Count > 0 Then
                ' topExtnList filters only this first level. Nothing takes all files, an empty
                ' list takes none, and a non-empty list takes files whose extension, dot included
                ' and case-sensitive, is in it, such as .bat. The recursion below passes Nothing,
                ' so subfolders contribute all their files.
                For Each fileName As String In fileEntries
                    ' skip hidden and system files
                    attributes = File.GetAttributes(fileName)
                    isHidden = CInt(attributes And FileAttributes.Hidden)
                    isSystem = CInt(attributes And FileAttributes.System)

                    ' Hidden or system files are left out at every level of the walk.
                    If isHidden <= 0 _
                            AndAlso isSystem <= 0 Then

                        Dim extension As String = Path.GetExtension(fileName)
                        If IsNothing(topExtnList) OrElse topExtnList.Contains(extension) Then
                            filesList.Add(fileName)
                        End If

                    End If
                Next
            End If

            ' recurse into subdirectories of this directory
            Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
            For Each subdirectory As String In subdirectoryEntries
                GetFilesInProj(subdirectory, filesList, includeEmptyFolders, Nothing)
            Next subdirectory

        End Sub


        ''' <summary>
        ''' Returns the name of the folder that directly holds the file in a backslash-separated
        ''' relative path. a\b\c.txt and b\c.txt both give b, and c.txt or \c.txt give an empty
        ''' string.
        ''' </summary>
        Private Shared Function GetFileDir(ByVal relativeFilePath As String) As String
            Dim dirDelimIdx2 As Integer
            Dim dirDelimIdx1 As Integer = relativeFilePath.LastIndexOf("\")
            If dirDelimIdx1 <= 0 Then
                Return ""
            End If

            dirDelimIdx2 = relativeFilePath.LastIndexOf("\", dirDelimIdx1 - 1)

            If dirDelimIdx2 >= 0 Then
                Return relativeFilePath.Substring(dirDelimIdx2 + 1, dirDelimIdx1 - dirDelimIdx2 - 1)
            Else
                Return relativeFilePath.Substring(0, dirDelimIdx1)
            End If
        End Function
        ''' <summary>
        ''' Looks for a compTab row whose TemplatePath lies under the application path and ends in
        ''' &lt;parent folder&gt;\&lt;name up to its first dot&gt;.&lt;anything&gt;;
        ''' Pages\Orders.aspx.vb gives the pattern %\Pages\Orders.%. Any exception counts as a
        ''' match.
        ''' </summary>
        Private Shared Function IsInvalidFile(ByRef compTab As DataTable, ByVal filePath As String) As Boolean
            Try
                Dim fileInfo As New System.IO.FileInfo(filePath)
                ' Invalid file is the file whose name is identical to the file in the template project and is
                ' at the same relative path (relative to the project root) as in the template project.
                Dim dirName As String = fileInfo.Directory.Name
                Dim appDirName As String = SharedUtils.GetApplicationPath("", "", "")
                Dim fileNameWithNoExtension As String = System.IO.Path.GetFileNameWithoutExtension(fileInfo.Name)
                If fileNameWithNoExtension.IndexOf("."c) >= 0 Then
                    fileNameWithNoExtension = fileNameWithNoExtension.Substring(0, fileNameWithNoExtension.IndexOf("."c))
                End If

                Dim fileWithExt As String = ".%"

                ' replace occurrences of the apostrophe with the wildcard
                ' string '%' is wildcard - escape it
                dirName = dirName.Replace("'", "%")
                dirName = dirName.Replace("%", "[%]")

                Dim selStr As String = "(TemplatePath LIKE '" & appDirName & "\%') AND "
                selStr = selStr & "(TemplatePath LIKE '%\" & dirName & "\" & fileNameWithNoExtension & ".%')"

                Dim compRows() As DataRow = compTab.Select(selStr)
                If compRows.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return True
            End Try
        End Function

        ' get the visual studio version used for the project
        ' related to the current LANRODEX Version
        Friend Shared Function GetVisualStudioVersion() As String
            ' Follows the current framework setting; the overload below holds the mapping.
            Dim frameWorkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Return GetVisualStudioVersion(frameWorkVersion)
        End Function

        ''' <summary>
        ''' Frameworks 1.0 through 4.5 map in order to VS2002, VS2003, VS2005, VS2008, VS2010 and
        ''' VS2012. Any other value throws, with the raw FrameworkVersion option in the message.
        ''' </summary>
        Friend Shared Function GetVisualStudioVersion(ByVal frameworkVersion As DesignerSettings.WhichFrameworkVersion) As String

            Dim vsVersion As String
            Select Case frameworkVersion
                Case DesignerSettings.WhichFrameworkVersion.v1_0
                    vsVersion = ProjectFileFormatValue.VS2002
                Case DesignerSettings.WhichFrameworkVersion.v1_1
                    vsVersion = ProjectFileFormatValue.VS2003
                Case DesignerSettings.WhichFrameworkVersion.v2_0
                    vsVersion = ProjectFileFormatValue.VS2005
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                    vsVersion = ProjectFileFormatValue.VS2008
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    vsVersion = ProjectFileFormatValue.VS2010
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    vsVersion = ProjectFileFormatValue.VS2012
                Case Else
                    Dim fw As String = CStr(AppInfoSettings.Current.GetOptionValue("FrameworkVersion", Nothing, DeviceSizeEnum.Large))
                    Throw New Exception(fw & "is an invalid framework version.")
            End Select

            Return vsVersion
        End Function
        ''' <summary>
        ''' Adds or removes a pages validateRequest=false element in system.web, depending on the
        ''' runtime the designer itself runs on. On a runtime reported as V1.1 the element and its
        ''' explanatory comment are inserted when missing. On any other runtime an existing pages
        ''' element is removed together with that comment. The file is written only after a change
        ''' and only when write access is granted.
        ''' </summary>
        Friend Shared Sub SetPagesValidateRequest(ByVal configFilePath As String)
            Dim versionNumber As String
            Dim commentText As String = "      <!--  PAGE VALIDATION" & Chr(13) & Chr(10) & _
                                        "            .NET Framework version 1.1 and 2.0 includes a page validation feature.  By default" & Chr(13) & Chr(10) & _
                                        "            it is set to true, meaning that the page gets validated to ensure that no" & Chr(13) & Chr(10) & _
                                        "            raw XML is submitted.  Microsoft advises that if there are cases where XML" & Chr(13) & Chr(10) & _
                                        "            is valid input, then page validation can be turned off.  But it is highly" & Chr(13) & Chr(10) & _
                                        "            reccommended that custom " & Chr(34) & "filters" & Chr(34) & " be developed so that only valid XML is" & Chr(13) & Chr(10) & _
                                        "            accepted.  The generated pages include custom validation," & Chr(13) & Chr(10) & _
                                        "            so in order to allow XML as input, page validation is disabled." & Chr(13) & Chr(10) & _
                                        "      -->"
            Dim validationElement As String = "<pages validateRequest=" & Chr(34) & "false" & Chr(34) & " />"
            Dim modified As Boolean = False

            ' GetSystemVersion returns text such as v4.0.30319. Upper-casing it lets the V1.1
            ' prefix test work whatever case the runtime reports.
            versionNumber = System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Dim xmlDoc As XmlDocument

            If File.Exists(configFilePath) Then
                xmlDoc = New XmlDocument()
                ' With no XmlResolver, loading does not fetch external DTDs or entities.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.LoadXml(CacheUtils.GetFile(configFilePath))
                If Not IsNothing(xmlDoc) Then
                    Dim rootElement As XmlElement = xmlDoc.DocumentElement
                    If Not IsNothing(rootElement) Then
                        Dim systemWebElement As XmlElement = rootElement("system.web")
                        If Not IsNothing(systemWebElement) Then
                            Dim pagesElement As XmlElement = systemWebElement("pages")
                            If Not IsNothing(pagesElement) Then
                                If Not versionNumber.StartsWith("V1.1") Then
                                    RemovePageValidationCommentElement(systemWebElement)
                                    ' The whole pages element is removed, including any other
                                    ' attributes or children it holds.
                                    systemWebElement.RemoveChild(pagesElement)
                                    modified = True
                                End If
                            Else
                                If versionNumber.StartsWith("V1.1") Then
                                    ' The comment and element are placed as raw XML in front of
                                    ' the existing inner content, separated by CR/LF.
                                    systemWebElement.InnerXml = vbCrLf & commentText & vbCrLf & validationElement & vbCrLf & systemWebElement.InnerXml
                                    modified = True
                                End If

                            End If
                        End If
                    End If
                End If
            End If

            If modified Then
                If PageUtils.IsWriteAllowed(configFilePath, False, True, "saved", False) Then
                    SharedUtils.WriteXmlFile(configFilePath, xmlDoc, System.Text.Encoding.UTF8)
                End If
            End If

        End Sub

        Private Shared Sub RemovePageValidationCommentElement(ByRef systemElement As XmlElement)
            Dim childNode As XmlNode
            ' Returning right after RemoveChild keeps the For Each from going on over a collection
            ' it just changed. The inserted comment begins with spaces, so its marker is found
            ' past index zero.
            For Each childNode In systemElement.ChildNodes()
                If TypeOf childNode Is XmlComment AndAlso childNode.InnerText.IndexOf("PAGE VALIDATION", StringComparison.InvariantCulture) > 0 Then
                    systemElement.RemoveChild(childNode)
                    Return
                End If
            Next
        End Sub

        Friend Shared Function GetApplicationBasePagePath() As String
            ' For frameworks 2.0 through 4.5, web application types keep BaseApplicationPage under
            ' Shared and other types under App_Code\Shared. Any other framework uses Shared. The
            ' returned path has no extension.
            If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() OrElse ApplicationFunctions.IsFrameWork40() OrElse ApplicationFunctions.IsFrameWork45() Then

                Dim currApplicationAppType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
                If currApplicationAppType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse currApplicationAppType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                    Return SharedUtils.GetApplicationDirectory & "\Shared\" & "BaseApplicationPage"
                Else
                    Return SharedUtils.GetApplicationDirectory & "\App_Code\Shared\" & "BaseApplicationPage"
                End If
            End If
            Return SharedUtils.GetApplicationDirectory & "\Shared\" & "BaseApplicationPage"

        End Function
        Friend Shared Function GetDeploymentInstallerProjectPath() As String
            Dim frameWorkVersion As DesignerSettings.WhichFrameworkVersion
            Dim appName As String
            appName = ApplicationFunctions.GetApplicationName()
            ' No application name gives an empty path, and File.Exists is false for an empty path,
            ' so callers treat the installer as absent.
            If IsNothing(appName) OrElse appName.Length = 0 Then
                Return ""
            End If

            frameWorkVersion = AppInfoSettings.Current.GetFrameworkFromString
            ' Frameworks 2.0 and 3.5 use <DefaultDeploymentFolder>\<setup
            ' folder>\<name>_setup.vdproj. Later ones use <application dir>\<name>
            ' Deployment.vdproj, for example Orders Deployment.vdproj.
            If frameWorkVersion = DesignerSettings.WhichFrameworkVersion.v3_5 OrElse frameWorkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                Dim deplDir As String
                Dim setupDir As String
                deplDir = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, DeviceSizeEnum.Large))
                setupDir = deplDir & "\" & CommonUtils.GetFramework20SetupFolderName
                Return IO.Path.Combine(setupDir, appName & "_setup.vdproj")
            Else
                Dim applicationDir As String
                applicationDir = SharedUtils.GetApplicationDirectory()
                Return IO.Path.Combine(applicationDir, appName & " Deployment.vdproj")
            End If
        End Function

        ''' <summary>
        ''' Updates an existing installer project from AssemblyInfo and the shipped DLLs.
        ''' ProductVersion becomes the assembly version's major.minor.build, ProductName the
        ''' assembly product, and Manufacturer the company or Default Company Name. The BaseClasses
        ''' and ApplicationInstaller version strings become those of the DLLs on disk. A missing
        ''' project does nothing, and a write-protected one throws before any change.
        ''' </summary>
        Friend Shared Sub UpdateDeploymentInstallerProductInformation()
            Dim productVersionMajorMinorBuild As Version
            Dim productVersionMajorMinorBuildItem As Version
            Dim fileText As String
            Dim startIdx As Integer
            Dim endIdx As Integer
            Dim projectPath As String = GetDeploymentInstallerProjectPath()

            If IO.File.Exists(projectPath) Then
                If Not PageUtils.IsWriteAllowed(projectPath, False, True, "saved", False) Then
                    Dim ex As New Exception("Can not over write " & projectPath)
                    Throw ex
                End If
                Dim assemblyEditor As AssemblyInfoEditor
                assemblyEditor = New AssemblyInfoEditor()
                Dim productVerInAssembly As String = assemblyEditor.Version.Replace(".*", ".0")
                If IsNothing(productVersionMajorMinorBuild) Then
                    Try
                        Dim wholeVer As New Version(productVerInAssembly)
                        productVersionMajorMinorBuild = New Version(wholeVer.Major, wholeVer.Minor, wholeVer.Build)
                    Catch ex As Exception
                        productVersionMajorMinorBuild = New Version(1, 0, 0)
                    End Try
                End If
                fileText = CommonUtils.ReadTextFile(projectPath)
                ' The stored value runs from the end of this prefix to the next double quote. If
                ' the stored value is 1.2.0 and the assembly says 1.3.0, every prefix-plus-1.2.0
                ' is rewritten as prefix-plus-1.3.0.
                Dim replaceStr As String = "ProductVersion"" = ""8:"
                startIdx = fileText.IndexOf(replaceStr, StringComparison.InvariantCulture)
                If startIdx >= 0 Then
                    'reading the local version from .vdproj file
                    startIdx = startIdx + replaceStr.Length
                    endIdx = fileText.IndexOf("""", startIdx, StringComparison.InvariantCulture)
                    If endIdx >= startIdx Then
                        Dim productVer As String = fileText.Substring(startIdx, endIdx - startIdx)
                        productVersionMajorMinorBuildItem = New Version(productVer)
                        ' Version equality compares every component, so an equal version leaves
                        ' the text as it is.
                        If productVersionMajorMinorBuild <> productVersionMajorMinorBuildItem Then
                            Dim replaceStrNew As String = replaceStr & productVer
                            Dim replaceStrOld As String = replaceStr & productVersionMajorMinorBuild.ToString

                            fileText = fileText.Replace(replaceStrNew, replaceStrOld)
                        End If

                    End If

                End If
                ' Product name and manufacturer follow the same read-then-replace pattern. Each
                ' value is taken at its first occurrence and every identical occurrence is
                ' replaced.
                replaceStr = "ProductName"" = ""8:"
                startIdx = fileText.IndexOf(replaceStr, StringComparison.InvariantCulture)

                If startIdx >= 0 Then
                    startIdx = startIdx + replaceStr.Length
                    endIdx = fileText.IndexOf("""", startIdx, StringComparison.InvariantCulture)
                    If endIdx >= startIdx Then
                        Dim productName As String = fileText.Substring(startIdx, endIdx - startIdx)
                        Dim replaceStrNew As String = replaceStr & productName
                        Dim replaceStrOld As String = replaceStr & assemblyEditor.Product
                        fileText = fileText.Replace(replaceStrNew, replaceStrOld)

                    End If

                End If
                replaceStr = "Manufacturer"" = ""8:"

                startIdx = fileText.IndexOf(replaceStr, StringComparison.InvariantCulture)

                If startIdx >= 0 Then
                    startIdx = startIdx + replaceStr.Length
                    endIdx = fileText.IndexOf("""", startIdx, StringComparison.InvariantCulture)
                    If endIdx >= startIdx Then
                        Dim company As String = fileText.Substring(startIdx, endIdx - startIdx)

                        Dim assemblyCompanyName As String
                        assemblyCompanyName = assemblyEditor.Company
                        If IsNothing(assemblyCompanyName) OrElse assemblyCompanyName.Length = 0 Then
                            assemblyCompanyName = "Default Company Name"
                        End If
                        Dim replaceStrNew As String = replaceStr & company
                        Dim replaceStrOld As String = replaceStr & assemblyCompanyName
                        fileText = fileText.Replace(replaceStrNew, replaceStrOld)

                    End If
                End If
                'replacing baseclass dll version in .vdproj file with dll verison value in Baseclasses.dll component
                Dim baseClassesVersion As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(CommonUtils.GetBaseClassesPath("bin\" & ProjectFileFormatValue.VS2008.ToString, "BaseClasses.dll"))
                ' GetAssemblyName reads the version of BaseClasses.dll under bin\VS2008 without
                ' loading it. The text from BaseClasses, Version= up to the next comma is swapped
                ' for that version.
                If Not IsNothing(baseClassesVersion) Then
                    replaceStr = "BaseClasses, Version="
                    startIdx = fileText.IndexOf(replaceStr, StringComparison.InvariantCulture)
                    If startIdx >= 0 Then
                        Dim replaceStrOld As String
                        Dim replaceStrNew As String
                        Dim baseClassesOldVersionValue As String

                        startIdx = startIdx + replaceStr.Length
                        endIdx = fileText.IndexOf(",", startIdx, StringComparison.InvariantCulture)
                        If endIdx >= startIdx Then
                            baseClassesOldVersionValue = fileText.Substring(startIdx, endIdx - startIdx)
                            replaceStrOld = replaceStr & baseClassesOldVersionValue
                            replaceStrNew = replaceStr & baseClassesVersion.Version.ToString

                            fileText = fileText.Replace(replaceStrOld, replaceStrNew)

                        End If

                    End If
                End If
                'replacing ApplicationInstaller dll version in .vdproj file with dll verison value available in Application Installer.dll component
                Dim appInstallerVersion As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(CommonUtils.GetApplicationInstallerPath("bin", "ApplicationInstaller.dll"))
                ' Same swap for ApplicationInstaller, using the DLL from the installer bin folder.
                If Not IsNothing(appInstallerVersion) Then
                    replaceStr = "ApplicationInstaller, Version="
                    startIdx = fileText.IndexOf(replaceStr, StringComparison.InvariantCulture)
                    If startIdx >= 0 Then
                        Dim replaceStrOld As String
                        Dim replaceStrNew As String
                        Dim appInstallerOldVersion As String

                        startIdx = startIdx + replaceStr.Length
                        endIdx = fileText.IndexOf(",", startIdx, StringComparison.InvariantCulture)
                        If endIdx >= startIdx Then
                            appInstallerOldVersion = fileText.Substring(startIdx, endIdx - startIdx)
                            replaceStrOld = replaceStr & appInstallerOldVersion
                            replaceStrNew = replaceStr & appInstallerVersion.Version.ToString
                            fileText = fileText.Replace(replaceStrOld, replaceStrNew)
                        End If
                    End If
                End If
                ' The file is written whenever it exists, even if no value changed.
                SharedUtils.WriteTextFile(projectPath, fileText, False, True, "UTF8")
            End If
        End Sub

        Friend Shared Sub UpdateDeploymentInstallerProductName()
            Dim projectPath As String
            Dim assemblyEditor As AssemblyInfoEditor = New AssemblyInfoEditor()
            Dim assemblyProductName As String = assemblyEditor.Product
            Dim fileText As String
            projectPath = ProjectUtils.GetDeploymentInstallerProjectPath()
            If IO.File.Exists(projectPath) Then
                fileText = CommonUtils.ReadTextFile(projectPath)

            End If

        End Sub

        ''' <summary>
        ''' Replaces every value written as 8:&lt;old name&gt; with 8:&lt;new name&gt; in the
        ''' installer project, so other mentions of the old name stay. A protected file throws, and
        ''' the file is rewritten only after the old name is found in it.
        ''' </summary>
        Friend Shared Sub UpdateVirtualDirectoryNameInDeploymentInstaller(ByVal oldVirtualDirName As String, ByVal newVirtualDirName As String)
            Dim projectPath As String
            Dim fileText As String
            projectPath = ProjectUtils.GetDeploymentInstallerProjectPath()
            If IO.File.Exists(projectPath) Then
                If Not PageUtils.IsWriteAllowed(projectPath, False, True, "saved", False) Then
                    Dim ex As New Exception("Can not over write " & projectPath)
                    Throw ex
                End If

                fileText = CommonUtils.ReadTextFile(projectPath)
                If fileText.IndexOf(oldVirtualDirName, StringComparison.InvariantCulture) > 0 Then

                    fileText = fileText.Replace("8:" & oldVirtualDirName, "8:" & newVirtualDirName)
                    SharedUtils.WriteTextFile(projectPath, fileText, False, True, "UTF8")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reports folder names used more than once anywhere below dirPath, ignoring case. X\Images
        ''' and X\Pages\images share the key IMAGES, so both full paths are appended to
        ''' duplicateFolderList and True is returned. dirPath itself is not counted.
        ''' </summary>
        Friend Shared Function CheckForDuplicateFolders(ByVal dirPath As String, ByVal duplicateFolderList As ArrayList) As Boolean
            Dim dir As DirectoryInfo = New DirectoryInfo(dirPath)
            Dim folderName As String
            Dim pathsList As ArrayList
            Dim foundDupFolders As Boolean
            Dim i As Integer

            Dim folderList As SortedList = New SortedList()
            foundDupFolders = False
            GetAllSubdirectories(dir, folderList)

            For Each folderName In folderList.Keys
                pathsList = CType(folderList.Item(folderName), ArrayList)
                If pathsList.Count > 1 Then
                    foundDupFolders = True
                    For i = 0 To pathsList.Count - 1
                        duplicateFolderList.Add(pathsList(i))
                    Next

                End If
            Next

            Return foundDupFolders
        End Function
        ''' <summary>
        ''' Depth-first walk that groups full paths under the upper-cased folder name in resultList;
        ''' a Nothing folder adds nothing.
        ''' </summary>
        Private Shared Sub GetAllSubdirectories(ByVal di As DirectoryInfo, ByVal resultList As SortedList)
            If di IsNot Nothing Then
                Dim arrayDI() As IO.DirectoryInfo
                Dim i As Integer
                Dim nextDI As DirectoryInfo
                Dim tempResultList As ArrayList
                Dim newPath As ArrayList

                arrayDI = di.GetDirectories
                For i = 0 To arrayDI.Length - 1
                    nextDI = arrayDI(i)
                    If resultList.ContainsKey(nextDI.Name.ToUpper) Then
                        tempResultList = CType(resultList.Item(nextDI.Name.ToUpper), ArrayList)
                        tempResultList.Add(nextDI.FullName)
                        resultList.Item(nextDI.Name.ToUpper) = tempResultList
                    Else
                        newPath = New ArrayList
                        newPath.Add(nextDI.FullName)
                        resultList.Add(nextDI.Name.ToUpper, newPath)
                    End If
                    GetAllSubdirectories(nextDI, resultList)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Deletes Global.asax.cs or Global.asax.vb in the given or current application folder. For
        ''' WebApplicationForDotNet it also deletes CompileApplication.rsp. The type check reads the
        ''' current application, not appDirPath.
        ''' </summary>
        Public Shared Sub DeleteFileForLaterUpdate(ByVal appCodeLang As CodeLanguage, Optional ByVal appDirPath As String = "")
            Dim fileName As String = ""
            If String.IsNullOrEmpty(appDirPath) Then
                appDirPath = SharedUtils.GetApplicationDirectory()
            End If
            Select Case appCodeLang
                Case CodeLanguage.CSharp : fileName = appDirPath & "\Global.asax.cs"
                Case CodeLanguage.VB : fileName = appDirPath & "\Global.asax.vb"
            End Select
            PageUtils.DeleteFileConditionally(fileName, True, False)
            If ApplicationFunctions.GetApplicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                PageUtils.DeleteFileConditionally(appDirPath & "\CompileApplication.rsp", True, False)
            End If
        End Sub

        'remove or add the Web API references and the WebApiConfig file in the project
        Public Shared Function AddRemoveAssemblyReferenceforRestful(ByVal projFile As VS2005ProjectFile) As Boolean
            ' WebApiConfig is resolved in the current application's App_Start with the
            ' application's code extension.
            Dim folder As String = CommonUtils.GetPathForFolders(APP_START, "", "", "")
            Dim filePath As String = folder & "\WebApiConfig." & ApplicationFunctions.GetApplicationCodeExtension()
            ' With RestfulEnabled, adds the five Web API references, four of them pointing at DLLs
            ' in bin, plus the WebApiConfig file. Otherwise removes the same references and,
            ' through RemoveWebAPIAndControllers, the WebApiConfig and Controllers entries. The
            ' result is DataChanged, which tells the caller whether the project needs saving.
            If ApplicationSettings.Current.RestfulEnabled Then
                If projFile IsNot Nothing Then
                    projFile.AddBuildReference("System.Net.Http", "", "", True)
                    projFile.AddBuildReference("System.Net.Http.Formatting, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL", "", False, "bin\System.Net.Http.Formatting.dll", True)
                    projFile.AddBuildReference("Newtonsoft.Json, Version=4.5.0.0, Culture=neutral, PublicKeyToken=30ad4fe6b2a6aeed, processorArchitecture=MSIL", "", False, "bin\Newtonsoft.Json.dll", True)
                    projFile.AddBuildReference("System.Web.Http, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL", "", False, "bin\System.Web.Http.dll", True)
                    projFile.AddBuildReference("System.Web.Http.WebHost, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL", "", False, "bin\System.Web.Http.WebHost.dll", True)
                    'synch WebApiConfig.cs file 
                    DeploymentTools.AddFileToProject(filePath)
                End If
            Else
                If projFile IsNot Nothing Then

                    projFile.RemoveBuildReference("System.Net.Http")
                    projFile.RemoveBuildReference("System.Net.Http.Formatting, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL")
                    projFile.RemoveBuildReference("Newtonsoft.Json, Version=4.5.0.0, Culture=neutral, PublicKeyToken=30ad4fe6b2a6aeed, processorArchitecture=MSIL")
                    projFile.RemoveBuildReference("System.Web.Http, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL")
                    projFile.RemoveBuildReference("System.Web.Http.WebHost, Version=5.1.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL")
                    RemoveWebAPIAndControllers(projFile, filePath, "")
                End If
            End If
            Return projFile.DataChanged
        End Function
        Friend Shared Function RemoveWebAPIAndControllers(ByVal projFile As VS2005ProjectFile, ByVal filePath As String, Optional ByVal appDirPath As String = "") As Boolean

            ' Removes only project entries; the files stay on disk. An empty appDirPath resolves
            ' the Controllers folder of the current application, as elsewhere in this class. A web
            ' site has no project, so nothing to remove.
            If projFile Is Nothing Then Return False
            projFile.RemoveFileReference(filePath, False)
            ' The WebApiConfig entry goes first, then one entry for each file directly in
            ' Controllers; files in its subfolders are not visited.
            Dim contrrollerFolder As String = CommonUtils.GetPathForFolders(APPLICATION_CONTROLLERS, "", "", appDirPath)
            If Directory.Exists(contrrollerFolder) Then
                Dim fileList() As String = Directory.GetFiles(contrrollerFolder)
                Dim temp As String
                For Each temp In fileList
                    projFile.RemoveFileReference(temp, False)
                Next
            End If
            Return projFile.DataChanged
        End Function

        ''' <summary>
        ''' Restores template files missing from the current application; Small devices use the
        ''' ProjectTemplatesMobile tree. Theme files are then filled in with old and new theme both
        ''' set to the current one, which copies only files absent from the project. Large devices
        ''' get Master Pages and Header and Footer; Small devices get Mobile Master Pages copied
        ''' into the application's Master Pages.
        ''' </summary>
        Friend Shared Sub CopyMissingProjectFiles(ByVal size As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)

            Dim projectTemplateAppPath As String
            Dim applicationDir As String
            projectTemplateAppPath = CommonUtils.GetProjectTemplatePath()
            If size = DeviceSizeEnum.Small Then
                projectTemplateAppPath = projectTemplateAppPath.Replace("ProjectTemplates", "ProjectTemplatesMobile")
            End If
            applicationDir = SharedUtils.GetApplicationDirectory()
            Dim currentTheme As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large)
            Dim vsVersion As String = GetVisualStudioVersion()
            CopyMissingProjectFiles(projectTemplateAppPath, applicationDir, vsVersion, Nothing)
            If size = DeviceSizeEnum.Large Then
                CopyThemeFiles(applicationDir, currentTheme, currentTheme, False, True, MASTER_PAGES, MASTER_PAGES)
                CopyThemeFiles(applicationDir, currentTheme, currentTheme, False, True, DESIGNER_HEADER_FOOTER, DESIGNER_HEADER_FOOTER)
            Else
                CopyThemeFiles(applicationDir, currentTheme, currentTheme, False, True, MOBILE_MASTER_PAGES, MASTER_PAGES)
            End If
        End Sub

        ''' <summary>
        ''' Copies each template file missing from targetFolder, runs it through ModifyProjectFile
        ''' and creates empty template folders. Template project and solution files are skipped when
        ''' their renamed versions (&lt;App&gt;.vbproj, &lt;App&gt;.sln, the Business and Data
        ''' projects) already exist. The template deployment solution and vdproj are never copied,
        ''' and all files copied in one call share freshly generated GUIDs.
        ''' </summary>
        Friend Shared Sub CopyMissingProjectFiles(ByVal templateFolder As String, ByVal targetFolder As String, ByVal ffv As String, Optional ByVal topExtnList As List(Of String) = Nothing)

            Dim templateFileList As New ArrayList(100)
            ' includeEmptyFolders is on, so empty template folders arrive as paths ending in
            ' PATHSEPR. topExtnList limits only the template's top-level files.
            GetFilesInProj(templateFolder, templateFileList, True, topExtnList)

            Dim appCodeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            Dim templateFilePath As String
            Dim targetFilePath As String

            Dim projFilePath As String = targetFolder & "\" & ApplicationFunctions.GetApplicationName & "." _
                                        & CommonUtils.GetProjectFileExtension(appCodeLang)

            Dim projSolutionFilePath As String = targetFolder & "\" & ApplicationFunctions.GetApplicationName & ".sln"

            Dim projSolutionFile As VS2005SolutionFile = Nothing

            If File.Exists(projSolutionFilePath) Then
                projSolutionFile = VS2005SolutionFile.Instance("")
            End If

            Dim newProjectGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectBusinessGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectDataGuid As String = ProjectUtils.GetNewGUID
            Dim newProjectSolutionInstallerGuid As String = ProjectUtils.GetNewGUID
            Dim newEncryptionKeyGuid As String = ProjectUtils.GetNewGUID

            Dim deploymentSolutionFilePathTemplate As String = templateFolder & "\ProjectTemplate Deployment.sln"
            Dim deploymentVDProjFilePathTemplate As String = templateFolder & "\ProjectTemplate Deployment.vdproj"

            ' Options read once for all files: GenerateEntityFramework and the SolutionFileValue
            ' label passed to ModifyProjectFile.
            Dim entityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, DeviceSizeEnum.Large))
            Dim vsForSolutionFile As String = AppInfoSettings.Current.GetOptionValue("SolutionFileValue", Nothing, DeviceSizeEnum.Large).ToString()
            Dim appName As String = ApplicationFunctions.GetApplicationName()

            For Each templateFilePath In templateFileList
                ' The target path is the template path with the template root swapped for the
                ' target root: <template>\Shared\x.aspx becomes <target>\Shared\x.aspx.
                targetFilePath = templateFilePath.Replace(templateFolder, targetFolder)

                If targetFilePath.EndsWith(SharedUtils.PATHSEPR) Then
                    ' targetFilePath is actually targetFolder
                    ' create directory if necessary
                    If Not Directory.Exists(targetFilePath) Then
                        Directory.CreateDirectory(targetFilePath)
                    End If
                Else
                    ' targetFilePath is a file name
                    ' make sure the copy is neccessary with the right file
                    If BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\HeaderClassic.xml")) OrElse _
                        BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\ThemeButtonClassic.xml")) Then
                        If SharedUtils.IsModernFamily() Then
                            Continue For
                        Else
                            targetFilePath = targetFilePath.Replace("Classic.xml", ".xml")
                        End If
                    ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\HeaderModern.xml")) OrElse _
                        BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\ThemeButtonModern.xml")) OrElse _
                         BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\ThemeButtonWithArrowModern.xml")) Then
                        If SharedUtils.IsModernFamily() Then
                            targetFilePath = targetFilePath.Replace("Modern.xml", ".xml")
                        Else
                            Continue For
                        End If
                    ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(targetFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantLCase("\PaginationModern.xml")) AndAlso Not SharedUtils.IsModernFamily() Then
                        Continue For
                    End If
                    ' In the modern family Images and SharedClassic are skipped, while
                    ' ImagesModern lands in Images and SharedModern in Shared. The classic family
                    ' does the reverse.
                    If SharedUtils.IsModernFamily() Then
                        If targetFilePath.Contains("\Images\") Then
                            Continue For
                        ElseIf targetFilePath.Contains("\ImagesModern\") Then
                            targetFilePath = targetFilePath.Replace("\ImagesModern", "\Images")
                        End If

                        If targetFilePath.Contains("\SharedClassic\") Then
                            Continue For
                        ElseIf targetFilePath.Contains("\SharedModern\") Then
                            targetFilePath = targetFilePath.Replace("\SharedModern", "\Shared")
                        End If
                    Else
                        If targetFilePath.Contains("\ImagesModern\") Then
                            Continue For
                        End If
                        If targetFilePath.Contains("\SharedModern\") Then
                            Continue For
                        ElseIf targetFilePath.Contains("\SharedClassic\") Then
                            targetFilePath = targetFilePath.Replace("\SharedClassic", "\Shared")
                        End If
                    End If

                    Dim fileAlreadyExists As Boolean = False

                    Dim newBusinessLayerProjSolutionFile As String = templateFolder & "\Business Layer\ProjectBusinessLayer." _
                                                                     & CommonUtils.GetProjectFileExtension(appCodeLang)
                    Dim newDataLayerProjSolutionFile As String = templateFolder & "\Data Access Layer\ProjectDataLayer." _
                                                                 & CommonUtils.GetProjectFileExtension(appCodeLang)

                    Dim newBusinessLayerProjFile As String = targetFolder & "\Business Layer\" & _
                                                             ApplicationFunctions.GetApplicationName() _
                                                             & ".Business" _
                                                             & "." _
                                                             & CommonUtils.GetProjectFileExtension(appCodeLang)

                    Dim newDataLayerProjFile As String = targetFolder & "\Data Access Layer\" & _
                                                         ApplicationFunctions.GetApplicationName() _
                                                         & ".Data" _
                                                         & "." _
                                                         & CommonUtils.GetProjectFileExtension(appCodeLang)


                    Dim projFileTemplatePath As String = templateFolder & "\ProjectTemplate." & CommonUtils.GetProjectFileExtension(appCodeLang)
                    Dim solutionFileTemplatePath As String = templateFolder _
                                                    & "\ProjectTemplate.sln"

                    ' A template project or solution counts as present when the target already
                    ' holds it under the application's name.
                    If (templateFilePath = projFileTemplatePath AndAlso File.Exists(projFilePath)) _
                    OrElse (templateFilePath = solutionFileTemplatePath AndAlso File.Exists(projSolutionFilePath)) _
                    OrElse (templateFilePath = newBusinessLayerProjSolutionFile AndAlso File.Exists(newBusinessLayerProjFile)) _
                    OrElse (templateFilePath = newDataLayerProjSolutionFile AndAlso File.Exists(newDataLayerProjFile)) _
                    Then
                        fileAlreadyExists = True
                    End If

                    If Not fileAlreadyExists _
                    AndAlso Not File.Exists(targetFilePath) _
                    AndAlso templateFilePath <> deploymentSolutionFilePathTemplate _
                    AndAlso templateFilePath <> deploymentVDProjFilePathTemplate Then

                        ' file not found in the target directory
                        Dim targetFile As FileInfo


                        ' ProjectName in a target path becomes the application name; a file named
                        ' ProjectName.xml turns into Orders.xml.
                        If targetFilePath.Contains("ProjectName") Then
                            targetFilePath = targetFilePath.Replace("ProjectName", appName)
                        End If

                        targetFile = New FileInfo(targetFilePath)
                        ' StartMobile.xml is copied only when DefaultMobileMenuLocation is set and
                        ' the Small-device start page is empty or Shared/Default.aspx.
                        If BaseClasses.Utils.StringUtils.InvariantLCase(targetFile.Name) = BaseClasses.Utils.StringUtils.InvariantLCase("StartMobile.xml") Then
                            Dim sPage As String
                            sPage = ApplicationFunctions.GetStartPage(DeviceSizeEnum.Small)
                            If AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", DeviceSizeEnum.Large) = "" Then
                                Continue For
                            ElseIf (sPage <> "" AndAlso sPage <> "Shared/Default.aspx") Then
                                Continue For
                            End If
                        End If
                        If Not Directory.Exists(targetFile.DirectoryName) Then
                            Directory.CreateDirectory(targetFile.DirectoryName)
                        End If

                        ' For ProjectTemplate project files, the source path swaps the ffv label
                        ' for VS2012 or VS2013 when the solution reports one. A path containing
                        ' VS2010 with ffv VS2010 is then read from the VS2012 variant.
                        If targetFilePath.Contains("\ProjectTemplate.") AndAlso Not targetFilePath.Contains("sln") Then
                            'update framework version
                            Dim vsVersionForTemplate As String = ""
                            Select Case VS2005SolutionFile.GetVSVersion()
                                Case "VS2012"
                                    vsVersionForTemplate = "VS2012"
                                Case "VS2013"
                                    vsVersionForTemplate = "VS2013"
                                Case ""

                            End Select
                            If Not String.IsNullOrEmpty(vsVersionForTemplate) Then
                                templateFilePath = templateFilePath.Replace(ffv, vsVersionForTemplate)
                            End If
                        End If
                        File.Copy(templateFilePath, targetFilePath)
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(targetFilePath, False)

                        Dim newBusinessLayerName As String = ApplicationFunctions.GetApplicationName() & ".Business"
                        Dim newDataLayerName As String = ApplicationFunctions.GetApplicationName() & ".Data"

                        ' Each copied file is edited with the current application's names and this
                        ' call's fresh GUIDs, and the installer arguments are empty. overwrite is
                        ' False, so a rename onto an existing name deletes the copy instead.
                        ModifyProjectFile(targetFilePath, ApplicationFunctions.GetApplicationName, _
                                            ApplicationFunctions.GetApplicationType(), _
                                            newBusinessLayerName, _
                                            newDataLayerName, _
                                            ApplicationFunctions.GetApplicationNamespace, _
                                            AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large), _
                                            targetFolder, _
                                            ApplicationFunctions.GetApplicationVirtualDirectory, _
                                            newProjectGuid, _
                                            newProjectDataGuid, _
                                            newProjectBusinessGuid, _
                                            newProjectSolutionInstallerGuid, _
                                            newEncryptionKeyGuid, _
                                            Nothing, Nothing, Nothing, Nothing, _
                                            "", "", "", "", _
                                            False, ffv, appCodeLang, vsForSolutionFile)

                        ' Follow-up work by file: SetLanguagePage.xml refreshes the language menu,
                        ' files in Header and Footer get theme and language updates, and every
                        ' copied file goes through UpdateControlIDForMasterPage.
                        If BaseClasses.Utils.StringUtils.InvariantLCase(targetFile.Name) = BaseClasses.Utils.StringUtils.InvariantLCase("SetLanguagePage.xml") Then
                            ApplicationFunctions.UpdateMenuForSetLanguagePage(targetFolder)
                        End If

                        If targetFile.DirectoryName.ToLowerInvariant.Contains(ProjectUtils.DESIGNER_HEADER_FOOTER.ToLowerInvariant) Then
                            AppWizardUtils.UpdateHeaderXML(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large), targetFile.FullName)
                            AppWizardUtils.UpdateHeaderXMLLanguages(targetFile.FullName)
                        End If
                        ApplicationFunctions.UpdateControlIDForMasterPage(targetFolder, targetFile.FullName)
                    End If
                End If
            Next

        End Sub

        '''<summary>
        '''Copy the theme files from the /ProjectTemplates/../Themes/<theme>/Master Pages to /ProjectName/Master Pages and
        '''from the /ProjectTemplates/../Themes/<theme>/Header and Footer to /ProjectName/Header and Footer if the file does not exist,
        '''or if user selected 'ok' to overwrite the .master and header.xml files and container.
        '''This is used both by the ImportProject dialog and the ProjectSettings->AppearanceCSV page.
        ''' testMode: a bool value; if set to true, just check if we can overwrite the destination file. Do not copy anything.
        ''' overwriteOK: a bool value; if set to true, overwrite the destination even if that file already exists. 
        ''' returns: the list of files that cannot be written.
        ''' </summary>
        Friend Shared Function CopyThemeFiles(ByVal applicationSourcePath As String, _
                                              ByVal oldTheme As String, _
                                              ByVal newTheme As String, _
                                              ByVal testMode As Boolean, _
                                              ByVal overwriteOK As Boolean, _
                                              ByVal sourceFolder As String, _
                                              ByVal destFolder As String) As List(Of String)

            Dim nonWritableList As List(Of String) = New List(Of String)

            Dim sourceThemeFolder As String
            Dim destThemeFolder As String
            Dim currentThemeFolder As String
            ' Comparison files come from the old theme and candidates from the new theme, both in
            ' sourceFolder. The project copy lives in destFolder under applicationSourcePath,
            ' which lets a mobile folder feed the project's Master Pages.
            sourceThemeFolder = SharedUtils.GetDesignThemesPath(oldTheme & "\" & sourceFolder, "")
            destThemeFolder = SharedUtils.GetDesignThemesPath(newTheme & "\" & sourceFolder, "")
            currentThemeFolder = applicationSourcePath & "\" & destFolder

            Dim fileList() As String
            Dim destFilePath As String
            Dim destFilePathSrcSame As String
            Dim destFilePathInProject As String

            Dim filesTobeCopied As New System.Collections.Generic.Dictionary(Of String, String)
            If IO.Directory.Exists(destThemeFolder) Then

                ' if destFolder doesn't exists, create it
                If Not Directory.Exists(currentThemeFolder) Then
                    Directory.CreateDirectory(currentThemeFolder)
                End If

                fileList = Directory.GetFiles(destThemeFolder)

                ' check if the theme files can be copied
                For Each destFilePath In fileList
                    ' When the old and new theme are the same, the old-theme counterpart is the
                    ' file itself. Every file already in the project is then skipped and only
                    ' missing ones are queued.
                    destFilePathSrcSame = destFilePath.Replace(destThemeFolder, sourceThemeFolder)
                    destFilePathInProject = destFilePath.Replace(destThemeFolder, currentThemeFolder)

                    ' copy the file unconditionally if it doesn't exist in the project or
                    ' if the file differs from the original in the source theme folder.
                    If System.IO.File.Exists(destFilePathInProject) _
                    AndAlso PageUtils.AreFilesIdentical(destFilePath, destFilePathSrcSame) Then
                        If System.IO.File.Exists(destFilePathSrcSame) _
                        OrElse Not IO.File.Exists(destFilePath) Then
                            Continue For
                        End If
                    End If
                    ' Keys are new-theme paths from one folder listing, so Add cannot meet a
                    ' duplicate key.
                    filesTobeCopied.Add(destFilePath, destFilePathInProject)

                Next
            End If

            Dim nextSourceFilePath As KeyValuePair(Of String, String)
            Dim fileEnum As System.Collections.Generic.Dictionary(Of String, String).Enumerator
            fileEnum = filesTobeCopied.GetEnumerator()

            Dim shortFileName As String
            Dim copiedFolderList As New List(Of String)

            ' each iteration of the while copies all the theme files
            Do While (fileEnum.MoveNext())

                shortFileName = IO.Path.GetFileName(fileEnum.Current.Key)

                ' don’t copy over the template file if it already exists in the application unless you're overwriting
                If Not System.IO.File.Exists(currentThemeFolder & "\" & shortFileName) OrElse overwriteOK Then
                    ' testMode copies nothing and only collects target paths that cannot be
                    ' written, so the caller can show that list before running again with testMode
                    ' off.
                    If testMode Then
                        ' in 'testMode', we don't copy anything over. Just check write permission.
                        nextSourceFilePath = fileEnum.Current
                        If Not PageUtils.IsWriteAllowed(nextSourceFilePath.Value, False, False, "saved", False) Then
                            nonWritableList.Add(nextSourceFilePath.Value)

                        End If
                    Else
                        nextSourceFilePath = fileEnum.Current
                        If PageUtils.CopyFileConditionally(nextSourceFilePath.Key, nextSourceFilePath.Value, True, False) Then
                            nextSourceFilePath = fileEnum.Current
                            If nextSourceFilePath.Value.Contains(currentThemeFolder) Then
                                copiedFolderList.Add(nextSourceFilePath.Value)
                            End If
                        End If
                    End If

                End If
            Loop
            ' Header.xml languages are refreshed only when the copy landed in the current
            ' application's Header and Footer folder, compared by exact path.
            If copiedFolderList.Contains(SharedUtils.GetCombinedPath(SharedUtils.GetApplicationDirectory, ProjectUtils.DESIGNER_HEADER_FOOTER, "Header.xml")) Then
                AppWizardUtils.UpdateHeaderXMLLanguages()
            End If
            For Each nextCopiedFile As String In copiedFolderList
                ApplicationFunctions.UpdateControlIDForMasterPage(applicationSourcePath, nextCopiedFile, SharedUtils.ApplicationProjectType.WebApplicationForSharePoint)
            Next
            Return nonWritableList
        End Function

        ''' <summary>
        ''' This method copies the css style files the /themes/<theme> folder to /<projectname>/styles/<theme> base folder
        ''' and each <variation> folder in /<projectname>/styles/<theme> folder. It copies styles.css and baseStyles.css files from 
        ''' each theme variation folder. 
        ''' testMode: Setting it to true to only check for write access instead of actually copying over the files. 
        ''' overwriteFiles: Current setting is always to overwrite the css files.
        ''' replaceStyleCSS: The flag controls whether styles.css will be copied over. 
        ''' If the project is for Sharepoint, than it also copies _Core.css for each theme including the Cameleon themes.
        ''' </summary>
        ''' <param name="testMode"></param> 
        ''' <param name="applicationSourcePath"></param> 
        ''' <param name="themeName"></param> 
        ''' <param name="setToRightToLeft"></param> 
        ''' <param name="overwriteFiles"></param> 
        ''' <param name="replaceStyleCSS"></param> 
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function CopyStyleSheets(ByVal testMode As Boolean, _
                                               ByVal applicationSourcePath As String, _
                                               ByVal themeName As String, ByVal setToRightToLeft As Boolean, _
                                               ByVal overwriteFiles As Boolean, ByVal replaceStyleCSS As Boolean) As List(Of String)


            Dim colors As List(Of String)
            Dim currentColor As String
            Dim copiedFiles As Boolean
            Dim sourceThemeFilePath As String
            Dim sourceThemeSharePointFilePath As String
            Dim targetThemeFileDir As String
            Dim targetThemeFilePath As String
            Dim targetSharepointStyleSheetFilePath As String
            Dim appType As SharedUtils.ApplicationProjectType
            Dim appName As String

            Dim isAppNamePropertySp As Boolean
            appName = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", DeviceSizeEnum.Large)
            ' A Cameleon theme expands to its colour variations, each read from
            ' <theme>\Variations\<colour>. Any other theme is a single entry named after itself.
            isAppNamePropertySp = SharedUtils.IsCameleonTheme(themeName)

            colors = New List(Of String)
            Dim nonWritableList As New List(Of String)

            If isAppNamePropertySp Then
                colors = SharedUtils.GetCameleonThemeColors(themeName)
            Else
                colors.Add(themeName)
            End If
            copiedFiles = False
            For Each currentColor In colors

                sourceThemeFilePath = SharedUtils.GetDesignThemesPath(currentColor, "BaseStyles.css")
                If isAppNamePropertySp Then
                    sourceThemeFilePath = SharedUtils.GetDesignThemesPath(themeName, "") & "\" & _
                                          "Variations\" & _
                                          currentColor & _
                                          "\BaseStyles.css"
                End If

                targetThemeFileDir = SharedUtils.GetApplicationThemesDirectory()
                ' Targets are per colour style folder. The themes folder and the style folder are
                ' created when missing before any copy.
                Dim targetStylesDir As String = SharedUtils.GetApplicationCurrentStyleDirectory(currentColor, False)
                targetThemeFilePath = targetStylesDir & "\BaseStyles.css"

                If System.IO.File.Exists(sourceThemeFilePath) Then

                    ' check if the directory tree exists under the target application.
                    ' if not, create it
                    If Not System.IO.Directory.Exists(targetThemeFileDir) Then
                        System.IO.Directory.CreateDirectory(targetThemeFileDir)
                    End If
                    If Not System.IO.Directory.Exists(targetStylesDir) Then
                        System.IO.Directory.CreateDirectory(targetStylesDir)
                    End If

                    ' BaseStyles.css is written when missing or when overwriteFiles is set; in
                    ' testMode its path is only checked for write access.
                    If Not System.IO.File.Exists(targetThemeFilePath) OrElse overwriteFiles Then
                        If testMode Then

                            ' check if all of the theme files can be overwritten
                            If Not PageUtils.IsWriteAllowed(targetThemeFilePath, False, False, "saved", False) Then
                                nonWritableList.Add(targetThemeFilePath)
                            End If

                        Else

                            If PageUtils.CopyFileConditionally(sourceThemeFilePath, targetThemeFilePath, True, False) Then
                                copiedFiles = True

                                ' For themes where IsSharePointTheme is true, {ProjectTemplate} in
                                ' the copied BaseStyles.css is replaced with the Name option, and
                                ' CacheUtils.RemoveFile is called for the file after the write.
                                If SharedUtils.IsSharePointTheme(currentColor) Then
                                    'replace the application name in baseStyles.css file 
                                    Dim fileText As String
                                    fileText = CommonUtils.ReadTextFile(targetThemeFilePath)
                                    If fileText.IndexOf(ProjectUtils.TEMPLATE_DEFAULT_PROJECT_VAR) >= 0 Then
                                        fileText = fileText.Replace(ProjectUtils.TEMPLATE_DEFAULT_PROJECT_VAR, appName)
                                        SharedUtils.WriteTextFile(targetThemeFilePath, fileText, False, True, "UTF8")
                                        CacheUtils.RemoveFile(targetThemeFilePath)
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

                sourceThemeFilePath = SharedUtils.GetDesignThemesPath(currentColor, "Styles.css")

                If isAppNamePropertySp Then
                    sourceThemeFilePath = SharedUtils.GetDesignThemesPath(themeName, "") & "\" & _
                                          "Variations\" & _
                                          currentColor & _
                                          "\Styles.css"

                End If
                'note that targetStylesDir was set previously
                targetThemeFilePath = targetStylesDir & "\Styles.css"

                If System.IO.File.Exists(sourceThemeFilePath) Then
                    ' Styles.css follows the same rules, but only when replaceStyleCSS is set.
                    If replaceStyleCSS Then
                        If Not System.IO.File.Exists(targetThemeFilePath) OrElse overwriteFiles Then
                            If testMode Then
                                ' check if all of the theme files can be overwritten
                                If Not PageUtils.IsWriteAllowed(targetThemeFilePath, False, False, "saved", False) Then
                                    nonWritableList.Add(targetThemeFilePath)
                                End If
                            Else
                                PageUtils.CopyFileConditionally(sourceThemeFilePath, targetThemeFilePath, True, False)
                                copiedFiles = True
                            End If
                        End If
                    End If

                End If
                'copy sharepoint _Core.css
                appType = AppInfoSettings.Current.GetAppType()
                ' _Core.css is added only for WebApplicationForSharePoint applications whose
                ' colour passes IsSharePointTheme.
                If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint AndAlso SharedUtils.IsSharePointTheme(currentColor) Then
                    sourceThemeSharePointFilePath = SharedUtils.GetDesignThemesPath(currentColor, "_Core.css")
                    targetSharepointStyleSheetFilePath = targetStylesDir & "\_Core.css"

                    If System.IO.File.Exists(sourceThemeSharePointFilePath) Then
                        If Not System.IO.File.Exists(targetSharepointStyleSheetFilePath) OrElse overwriteFiles Then
                            If testMode Then
                                If Not PageUtils.IsWriteAllowed(targetSharepointStyleSheetFilePath, False, False, "saved", False) Then
                                    nonWritableList.Add(targetSharepointStyleSheetFilePath)
                                End If
                            Else
                                PageUtils.CopyFileConditionally(sourceThemeSharePointFilePath, targetSharepointStyleSheetFilePath, True, False)
                                copiedFiles = True
                            End If
                        End If
                    End If
                End If
            Next
            ' only set the app direction if the theme files were copied
            If copiedFiles Then
                Dim lToBNonWritableList As List(Of String)
                ' Direction setup runs only after at least one real copy. In testMode nothing is
                ' copied, so its write checks are never added here.
                lToBNonWritableList = AppWizardUtils.SetupAppThemeDirection(applicationSourcePath, themeName, setToRightToLeft, testMode, False)
                If Not lToBNonWritableList Is Nothing AndAlso lToBNonWritableList.Count > 0 Then
                    nonWritableList.AddRange(lToBNonWritableList)
                End If
            End If
            Return nonWritableList

        End Function

#Region " Invoke Runtime Compilers "

        ' delete the app specific references in the CompileApplication.rsp file        
        Friend Shared Function RemoveFromRspFile(ByVal newval As String) As Boolean

            ' Edits the first line of the current application's CompileApplication.rsp that starts
            ' with /reference:, where the match stops at the first whitespace. When that token is
            ' longer than 12 characters, that is /reference: plus more than one character, newval
            ' is removed together with a neighbouring comma: /reference:a.dll,b.dll with newval
            ' b.dll becomes /reference:a.dll. Without such a line, or without newval in it, the
            ' file is left alone.
            Try
                Dim rsp As New FileInfo(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp")

                Dim str As StreamReader = New StreamReader(rsp.FullName)
                Dim content As String = str.ReadToEnd()
                str.Close()

                Dim contentreg As Regex = New Regex("^/reference:\S*", RegexOptions.Multiline)
                Dim contentreg_sub As Match = contentreg.Match(content)
                Dim contentstr As String
                Dim extraComma As String = ""

                If contentreg_sub.Success Then
                    contentstr = contentreg_sub.Groups.Item(0).Captures.Item(0).Value
                    Select Case contentstr.Length
                        Case Is > 12
                            extraComma = ","
                    End Select
                Else
                    ' it is the end of the /reference line - no change required
                    Return True
                End If

                If contentstr.IndexOf(newval, StringComparison.InvariantCulture) < 0 Then
                    Return True
                End If

                contentstr = contentstr.Replace(extraComma & newval, "")
                contentstr = contentstr.Replace(newval & extraComma, "")
                contentstr = contentstr.Replace(newval, "")
                ' String.Replace rewrites every identical copy of the matched line in the file,
                ' not only the first.
                content = content.Replace(contentreg_sub.ToString(), contentstr)
                Dim sw As StreamWriter = New StreamWriter(rsp.FullName)
                sw.Write(content)
                sw.Close()

            Catch ex As Exception
                ' Any read, match or write failure is wrapped in one exception, with the original
                ' as the inner exception.
                Throw New Exception("Unable to update CompileApplication.rsp.", ex)
            End Try
            Return True

        End Function
        ' add the app specific references in the CompileApplication.rsp file        
        Friend Shared Function UpdateRspFile(ByVal newval As String) As Boolean
            ' Appends newval to the first /reference: token, with a comma when that token already
            ' has more than one character after the prefix: /reference:a.dll plus b.dll gives
            ' /reference:a.dll,b.dll. With no such line, a new /reference: line is appended after
            ' a CR/LF. The file is left alone when newval already occurs past the start of the
            ' token.
            Dim contentstr2 As String
            Dim contentstr As String
            Dim contentreg_sub As Match
            Dim extraComma As String

            Try
                Dim rsp As New FileInfo(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp")

                Dim str As StreamReader = New StreamReader(rsp.FullName)
                Dim content As String = str.ReadToEnd()
                str.Close()

                Dim contentreg As Regex = New Regex("^/reference:\S*", RegexOptions.Multiline)

                extraComma = ""
                contentreg_sub = contentreg.Match(content)
                If contentreg_sub.Success Then
                    contentstr = contentreg_sub.Groups.Item(0).Captures.Item(0).Value
                    Select Case contentstr.Length
                        Case Is > 12
                            extraComma = ","
                    End Select
                Else
                    contentstr = "/reference:"
                End If

                If contentstr.IndexOf(newval, StringComparison.InvariantCulture) > 0 Then
                    Return True
                End If

                contentstr2 = contentstr & extraComma & newval
                If contentreg_sub.Success Then
                    content = content.Replace(contentreg_sub.ToString(), contentstr2)
                Else
                    ' no references in the App specifig compilaiton directive yet
                    content = content & vbCrLf & contentstr2
                End If
                Dim sw As StreamWriter = New StreamWriter(rsp.FullName)
                sw.Write(content)
                sw.Close()

            Catch ex As Exception
                ' Failures are wrapped the same way as in RemoveFromRspFile, so callers handle one
                ' message for both.
                Throw New Exception("Unable to update CompileApplication.rsp.", ex)
            End Try
            Return True
        End Function
#End Region

#End Region

#End Region

    End Class

End Namespace
