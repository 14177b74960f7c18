Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Globalization
Imports Microsoft.Win32
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web
Imports BaseClasses.Web.UI.WebControls
Imports System.ServiceProcess
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Logging

Namespace Designer
Partial Friend Class DeploymentTools

#Region "SharePoint Solution Files"

    ''' <summary>
    ''' Moves the generated application from the layouts copy into the server layout. It renames
    ''' pages and master pages, trims and rewrites Web.config, and copies dlls to 80\Bin. It also
    ''' copies themes and .resx files to 80\resources\&lt;app&gt;, adds stylesheet links to
    ''' desktop pages, and writes the menu site-map config.
    ''' </summary>
    Private Shared Sub DeployInSharePoint(ByVal deployPath As String, ByVal appName As String)
        ' We pick up a bunch of information from SharePoint layouts subdirectory to the projectPath 
        ' master pages/home page

        ' We assume the files are posted in ..\LAYOUTS directory
        '                In folder names with the same name as the application
        '                File names have the same name as the application
        '                Paths in files are relative to their base ("bin" for dlls)


        'Need to get the _layouts folder in this location
        ' http://msdn2.microsoft.com/en-us/library/ms473610.aspx
        'C:\Program Files\Common Files\Microsoft Shared\web server extensions\12\TEMPLATE\LAYOUTS

        ' Do file copies 
        Dim layoutsPath As String
        Dim appDir As String

        ' The hive folder is "12" by default and "14" for the 2010 type. For example,
        ' deployPath\14\Template\Layouts\MyApp.
        Dim spFolder As String = "12"
        If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
            spFolder = "14"
        End If

        layoutsPath = System.IO.Path.Combine(deployPath, spFolder, "Template", "Layouts")
        layoutsPath = System.IO.Path.Combine(layoutsPath, appName)

        ' We need to handle renames differently because the copy action did not remove the target files - so file.copy does not work
        ' We do the copy into the new names now 
        Dim originalDefaultPath As String = System.IO.Path.Combine(layoutsPath, "default_original.aspx")
        Dim defaultPath As String = System.IO.Path.Combine(layoutsPath, "default.aspx")
        Dim altPath As String = System.IO.Path.Combine(layoutsPath, "defaultsp.aspx")
        ' Order matters here. The old default_original.aspx is removed first so File.Move has a
        ' free target. Then default.aspx becomes default_original.aspx, and defaultsp.aspx takes
        ' the name default.aspx.
        If File.Exists(originalDefaultPath) Then
            File.Delete(originalDefaultPath)
        End If
        If File.Exists(defaultPath) Then
            File.Move(defaultPath, originalDefaultPath)
        End If
        If File.Exists(altPath) Then
            File.Move(altPath, defaultPath)
        End If

        ' Masterpages are conditionally named so we pick up those here
        Dim masterPath As String = ""
        Dim filePath As String = ""
        filePath = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointDefault.saved")
        masterPath = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointDefault.master")
        ' A .saved master page is restored only when no .master of that name exists. An existing
        ' .master is kept, unlike in RunWSPBuilder, which overwrites it.
        If (Not File.Exists(masterPath)) AndAlso File.Exists(filePath) Then
            File.Move(filePath, masterPath)
        End If

        Dim basicPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointBasic.master")
        Dim tmpBasicPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointBasic.saved")
        If (Not File.Exists(basicPath)) AndAlso File.Exists(tmpBasicPath) Then
            File.Move(tmpBasicPath, basicPath)
        End If

        Dim blankPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointBlank.master")
        Dim tmpBlankPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointBlank.saved")
        If (Not File.Exists(blankPath)) AndAlso File.Exists(tmpBlankPath) Then
            File.Move(tmpBlankPath, blankPath)
        End If

        Dim fullPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointFull.master")
        Dim tmpFullPath As String = System.IO.Path.Combine(layoutsPath, "Master Pages\SharePointFull.saved")
        If (Not File.Exists(fullPath)) AndAlso File.Exists(tmpFullPath) Then
            File.Move(tmpFullPath, fullPath)
        End If

        Dim filename As String
        filename = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
        ' The option path is made relative to layoutsPath. For example, "../Master
        ' Pages/Main.master" becomes "Master Pages\Main.master".
        Dim filebase As String = filename.Replace("/", "\")
        If filebase.StartsWith("..\") Then
            filebase = filebase.Substring(3)
        End If

        Dim appGMP As String = System.IO.Path.Combine(layoutsPath, filebase)

        Dim sampleGMP As String = System.IO.Path.Combine(layoutsPath, ("Master Pages\SharePointMaster.master"))
        ' The chosen master page is copied over SharePointMaster.master. The old copy is deleted
        ' first because File.Copy does not overwrite here.
        If File.Exists(appGMP) AndAlso Not appGMP.Equals(sampleGMP) Then
            If (File.Exists(sampleGMP)) Then
                File.Delete(sampleGMP)
            End If
            File.Copy(appGMP, sampleGMP)
        End If

        Dim filenameMobile As String
        filenameMobile = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
        Dim filebaseMobile As String = filenameMobile.Replace("/", "\")
        If filebaseMobile.StartsWith("..\") Then
            filebaseMobile = filebaseMobile.Substring(3)
        End If
        Dim appMMP As String = System.IO.Path.Combine(layoutsPath, filebaseMobile)
        Dim sampleMMP As String = System.IO.Path.Combine(layoutsPath, ("Master Pages\SharePointMobile.master"))
        ' The equality check keeps the source from being deleted when the option already names
        ' SharePointMobile.master.
        If File.Exists(appMMP) AndAlso Not appMMP.Equals(sampleMMP) Then
            If (File.Exists(sampleMMP)) Then
                File.Delete(sampleMMP)
            End If
            File.Copy(appMMP, sampleMMP)
        End If

        ' Web.config file
        Dim configFile As String = System.IO.Path.Combine(layoutsPath, "Web.config")
        Dim fi As FileInfo = New FileInfo(configFile)
        Dim SPhost As String = ""
        Dim SPopts As WebConfigSettings = New WebConfigSettings(fi, SPhost)

        Dim parentElement As XmlNode

        ' SiteMap management
        parentElement = SPopts.GetSystemElement("siteMap")

        ' The provider nodes are taken before the siteMap section is removed below. They are used
        ' at the end of this method to build the separate menu config.
        Dim providers As XmlNodeList = parentElement.SelectNodes("providers/add")

        ' Some elements  need to be cleared out
        SPopts.RemoveSystemSetting("roleManager", "", "")
        SPopts.RemoveSystemSetting("trust", "", "")
        SPopts.RemoveSystemSetting("siteMap", "", "")
        SPopts.RemoveSystemSetting("compilation", "buildProviders", "")

        ' Standard Sharepoint settings that our application needs to be aligned with
        SPopts.RemoveSystemSetting("authentication", "", "")
        SPopts.RemoveSystemSetting("sessionState", "", "")

        If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
            SPopts.RemoveSectionGroupSetting("scriptResourceHandler", "system.web.extensions", "scripting", "")
            SPopts.RemoveSectionGroupSetting("jsonSerialization", "system.web.extensions", "scripting", "webServices")
            SPopts.RemoveSectionGroupSetting("profileService", "system.web.extensions", "scripting", "webServices")
            SPopts.RemoveSectionGroupSetting("authenticationService", "system.web.extensions", "scripting", "webServices")

            Dim controlsSearch As New System.Collections.Hashtable
            controlsSearch.Add("namespace", "System.Web.UI")
            SPopts.RemoveSystemSetting("pages", "controls", "add", controlsSearch)
        End If

        ' Then the elements that need to be shared getting added
        ' Our assemblies come through in the build and other generation parts of our IDE
        SPopts.DeleteAppSetting("WebServer")

        ' Some setting to make sure SharePoint is replicated for the apps
        SPopts.SetSystemSetting("pages", "enableSessionState", "true")
        SPopts.SetSystemSetting("pages", "enableViewState", "true")
        SPopts.SetSystemSetting("pages", "enableViewStateMac", "true")

        Dim themeAttr As String
        themeAttr = SPopts.GetSystemSetting("pages", "theme")

        ' The theme folder we deploy will pickup the name of the application as a prefix for the folder
        ' NOT Sharepoint. So we need to adjust the them attribute to get us to our theme
        themeAttr = appName + themeAttr
        SPopts.SetSystemSetting("pages", "theme", themeAttr)

        SPopts.RemoveSystemSetting("customErrors", "", "")


        ' The config is written before the files are copied, so the copied pages and resources do
        ' not depend on it.
        SPopts.Write(configFile)

        ' Create a new bin folder under .. \ 80
        ' Copy dlls over
        Dim binPath As String
        Dim binPath80 As String
        Dim dllPath As String

        Dim files() As String
        Dim FileNameConfigTuples As New List(Of String)


        binPath = System.IO.Path.Combine(layoutsPath, "Bin")
        binPath80 = System.IO.Path.Combine(deployPath, "80", "Bin")

        System.IO.Directory.CreateDirectory(binPath80)

        ' We copy all the dlls
        files = System.IO.Directory.GetFiles(binPath)

        Dim ext, dllFileName As String

        For Each dllPath In files
            ext = System.IO.Path.GetExtension(dllPath)
            If (ext.Equals(".dll", StringComparison.InvariantCultureIgnoreCase)) Then
                dllFileName = Path.GetFileName(dllPath)
                ' Not the AppAuto specific or Sharepoint ones
                If (Not dllFileName.Equals("ApplicationInstaller.dll", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                    Not dllFileName.Equals(appName + "_deploy.dll", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                    Not dllFileName.StartsWith("Microsoft.SharePoint", StringComparison.InvariantCultureIgnoreCase)) Then
                    Dim tgtFilename As String = System.IO.Path.Combine(binPath80, Path.GetFileName(dllPath))
                    ' A dll already in 80\Bin is not overwritten. Only newly copied files are
                    ' added to the list.
                    If (Not File.Exists(tgtFilename)) Then
                        System.IO.File.Copy(dllPath, tgtFilename)
                        ' We might diff a custom config in the ..\80 directory in this bin
                        FileNameConfigTuples.Add(tgtFilename)
                    End If
                End If
            End If
        Next

        ' app_themes directory
        Dim themePath As String
        Dim themePage As String
        Dim themeDirectories() As String

        themePath = System.IO.Path.Combine(layoutsPath, "App_Themes")
        themeDirectories = System.IO.Directory.GetDirectories(themePath)
        Dim tgtPath As String
        Dim sTemp As String

        'Process/Create new directory for App_Theme files
        tgtPath = System.IO.Path.Combine(deployPath, "80", "resources", appName, "App_Themes")
        System.IO.Directory.CreateDirectory(tgtPath)

        For Each themePage In themeDirectories

            ' Then the rest of the page paths
            ' make copies

            sTemp = Path.GetFileName(themePage)

            ' The comparison ignores case so that an already prefixed folder is not prefixed again
            ' on a later run. "Blue" becomes "MyAppBlue", while "myappBlue" is left as it is.
            If Not sTemp.ToLowerInvariant.StartsWith(appName.ToLowerInvariant) Then
                System.IO.Directory.Move(themePage, System.IO.Path.Combine(themePath, appName + sTemp))
            End If

        Next

        ' The directories are listed again because the renames above changed the folder names.
        themeDirectories = System.IO.Directory.GetDirectories(themePath)
        Dim sPath80 As String
        Dim sFolder As String

        Dim sDestFile As String
        For Each themePage In themeDirectories
            sFolder = Path.GetFileName(themePage)
            sPath80 = System.IO.Path.Combine(tgtPath, sFolder)

            ' A theme folder that already exists under resources is skipped as a whole. Its
            ' files are not refreshed.
            If Not System.IO.Directory.Exists(sPath80) Then
                System.IO.Directory.CreateDirectory(sPath80)
                files = System.IO.Directory.GetFiles(themePage)
                For Each dllPath In files
                    ext = System.IO.Path.GetFileName(dllPath)

                    ' We don't need a core css 
                    If (Not ext.Equals("_Core.css", StringComparison.InvariantCultureIgnoreCase)) Then
                        sDestFile = System.IO.Path.Combine(sPath80, ext)
                        If Not System.IO.File.Exists(sDestFile) Then
                            System.IO.File.Copy(dllPath, sDestFile)
                        End If
                    End If
                Next
            End If
        Next



        Dim GlobalPath As String
        GlobalPath = SharedUtils.GetApplicationPath("App_GlobalResources", Nothing, "")
        If System.IO.Directory.Exists(GlobalPath) Then
            Dim rsxPath As String
            rsxPath = System.IO.Path.Combine(deployPath, "80", "resources", appName, "App_GlobalResources")
            System.IO.Directory.CreateDirectory(rsxPath)

            files = System.IO.Directory.GetFiles(GlobalPath)
            For Each dllPath In files
                ' Only .resx files are copied, and the extension test is case-sensitive. Files
                ' whose names start with "wss" are left out.
                If System.IO.Path.GetExtension(dllPath) = ".resx" AndAlso Not System.IO.Path.GetFileName(dllPath).StartsWith("wss", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim destFile As String = System.IO.Path.Combine(rsxPath, System.IO.Path.GetFileName(dllPath))
                    If (Not System.IO.File.Exists(destFile)) Then
                        System.IO.File.Copy(dllPath, destFile)
                    End If
                End If
            Next

        End If

        ' ASPX layout directory modifications
        Dim subs() As String
        ' Only the immediate subfolders are scanned. .aspx files directly in layoutsPath, such as
        ' default.aspx, are not changed.
        subs = System.IO.Directory.GetDirectories(layoutsPath)

        For Each sFolder In subs

            files = System.IO.Directory.GetFiles(sFolder)

            For Each dllPath In files
                ' We might need less code generated if we use '_layout/<application>' to do our aspx references. This will need
                ' some runtime tests to validate. The build reference rules can just be hooked locally as well and get reverted as well
                If System.IO.Path.GetExtension(dllPath) = ".aspx" Then

                    ' Make sure all of our files contain standard reference to our core StyleSheet  to bootstrap everything
                    Dim tgtFile As String = dllPath.Replace("/", "\")
                    ' The last two path parts give the folder and file used to find the source
                    ' page in the application. For example, "...\MyApp\Shared\Page.aspx" gives
                    ' "Shared" and "Page.aspx".
                    Dim sParts() As String = tgtFile.Split("\"c)
                    Dim sFile As String = ""
                    Dim sSubFolder As String = ""
                    If (sParts.Count >= 1) Then
                        sFile = sParts(sParts.Count - 1)
                        If (sParts.Count >= 2) Then
                            sSubFolder = sParts(sParts.Count - 2)
                        End If
                    End If

                    filePath = SharedUtils.GetApplicationPath(sSubFolder, sFile, "")
                    Dim sDeviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum

                    sDeviceSize = PageUtils.GetMasterPageDeviceSize(filePath, True)

                    ' Only desktop pages get the links. They go right after the StartOfPageContent
                    ' anchor, and a page without that anchor is written back unchanged.
                    If (sDeviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large) Then
                        Dim sContents As String
                        sContents = CommonUtils.ReadTextFile(dllPath)

                        ' To use _layouts style attributes
                        sContents = sContents.Replace("<a id=""StartOfPageContent""></a>",
                                                     "<a id=""StartOfPageContent""></a>" & vbCrLf & _
                                                     "<link rel=""stylesheet"" type=""text/css"" href=""/_layouts/" & appName & "/App_Themes/" & themeAttr & "/_Core.css"" />" & vbCrLf & _
                                                     "<link rel=""stylesheet"" type=""text/css"" href=""/_layouts/" & appName & "/App_Themes/" & themeAttr & "/BaseStyles.css"" />" & vbCrLf & _
                                                     "<link rel=""stylesheet"" type=""text/css"" href=""/_layouts/" & appName & "/App_Themes/" & themeAttr & "/Styles.css"" />" & vbCrLf)


                        File.WriteAllText(dllPath, sContents)
                    End If
                End If
            Next

        Next

        ' Add the web.config on ..\80 by copying our layouts web.config and editing some settings

        Dim xSiteMapDoc As XmlDocument
        xSiteMapDoc = New XmlDocument

        Dim rootNode, sysWebNode, xSiteMapChild, providersNode, binAdd As XmlNode
        Dim siteMapFileAttr, s1s, s2s, chAttr, newVal As String
        Dim tenPos As Integer
        Dim secAttr As XmlAttribute

        ' The new document holds only configuration/system.web/siteMap/providers.
        rootNode = xSiteMapDoc.CreateNode(XmlNodeType.Element, "configuration", Nothing)
        xSiteMapDoc.AppendChild(rootNode)

        sysWebNode = xSiteMapDoc.CreateNode(XmlNodeType.Element, "system.web", Nothing)
        rootNode.AppendChild(sysWebNode)

        xSiteMapChild = xSiteMapDoc.CreateNode(XmlNodeType.Element, "siteMap", Nothing)
        sysWebNode.AppendChild(xSiteMapChild)

        providersNode = xSiteMapDoc.CreateNode(XmlNodeType.Element, "providers", Nothing)
        xSiteMapChild.AppendChild(providersNode)

        ' Now add the modified providers
        Dim attNode As XmlAttribute
        For Each binAdd In providers
            ' Settings for the providers to be added
            attNode = binAdd.Attributes.ItemOf("type")
            attNode.Value = "System.Web.XmlSiteMapProvider"

            attNode = binAdd.Attributes.ItemOf("siteMapFile")
            siteMapFileAttr = attNode.Value
            ' At lest for our situation the path should be Menu Panels\<App name>_menu.sitemap"
            tenPos = siteMapFileAttr.IndexOf("Menu Panels")
            s1s = siteMapFileAttr.Substring(0, tenPos)
            s2s = siteMapFileAttr.Substring(tenPos)

            newVal = s1s + "_layouts/" + appName + "/" + s2s

            attNode.Value = newVal

            ' Need to make sure no securityTrimmedEnabled
            chAttr = "securityTrimmingEnabled"
            secAttr = binAdd.Attributes.ItemOf(chAttr)
            If Not (IsNothing(secAttr)) Then
                ' securityTrimmingEnabled is dropped from every copied provider when present.
                binAdd.Attributes.Remove(secAttr)
            End If

            ' The provider node belongs to the Web.config document, so it is imported into the new
            ' document rather than appended directly.
            AddToXDoc(xSiteMapDoc, providersNode, binAdd)

        Next

        Dim sMenuPath As String
        ' The result is written to 80\resources\<app>\config\<app>_Menu.config, where the SharePoint feature reads it.
        sMenuPath = System.IO.Path.Combine(deployPath, "80", "resources", appName, "config", appName + "_Menu.config")

        SharedUtils.WriteXmlFile(sMenuPath, xSiteMapDoc)

    End Sub

    ''' <summary>
    ''' A deep import is used so that the node's attributes and children come across into xDoc.
    ''' </summary>
    Private Shared Sub AddToXDoc(ByVal xDoc As XmlDocument, ByVal xParent As XmlNode, ByVal xNode As XmlNode)
        ' Quickie to help me copy to a new doc
        Dim xCopiedNode As Xml.XmlNode
        xCopiedNode = xDoc.ImportNode(xNode, True)
        xParent.AppendChild(xCopiedNode)
    End Sub

    ''' <summary>
    ''' Appends a new element with up to four attributes. A pair whose attribute name is "" is
    ''' skipped.
    ''' </summary>
    Private Shared Sub AddToXDoc(ByVal xDoc As XmlDocument, ByVal xParent As XmlNode, _
                                 ByVal elName As String, _
                                 Optional ByVal attr1 As String = "", Optional ByVal val1 As String = "", _
                                 Optional ByVal attr2 As String = "", Optional ByVal val2 As String = "", _
                                 Optional ByVal attr3 As String = "", Optional ByVal val3 As String = "", _
                                 Optional ByVal attr4 As String = "", Optional ByVal val4 As String = "")
        ' Quickie to help me copy to a new doc
        Dim xCopiedEl As XmlElement
        xCopiedEl = xDoc.CreateElement(elName)

        If (attr1 <> "") Then
            xCopiedEl.SetAttribute(attr1, val1)
        End If
        If (attr2 <> "") Then
            xCopiedEl.SetAttribute(attr2, val2)
        End If
        If (attr3 <> "") Then
            xCopiedEl.SetAttribute(attr3, val3)
        End If
        If (attr4 <> "") Then
            xCopiedEl.SetAttribute(attr4, val4)
        End If

        xParent.AppendChild(xCopiedEl)
    End Sub

    ''' <summary>
    ''' Returns the full path of WSPBuilder.exe, or "" after showing a message when the tool is
    ''' missing or a rejected version is found.
    ''' </summary>
    Private Shared Function GetWSPBuilder(ByVal messageDelegate As StatusMessageEventHandler) As String
        Dim WSPBuilderDir As String = CommonUtils.GetWSPBuilderDirectory()
        Dim WSPBuilderExe As String = ""
        Dim errMsg As String = ""
        Dim errMsg1 As String = ""
        Dim errMsg2 As String = ""

        If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
            errMsg2 += vbCrLf + "The WSPBuilder Extensions program for Microsoft SharePoint 2010 is required to create a SharePoint 2010 solution file for deployment."
        Else
            errMsg2 += vbCrLf + "The WSPBuilder Extensions program is required to create a SharePoint solution file for deployment."
        End If
        errMsg2 += vbCrLf + "WSPBuilder is not installed on this machine."
        errMsg2 += vbCrLf + "The program can be downloaded from: http://www.codeplex.com/wspbuilder"

        errMsg = "The WSPBuilder Extensions program for Microsoft SharePoint 2010 is required to create a Microsoft SharePoint 2010 solution file for deployment."
        errMsg += vbCrLf + "Your machine has an older version of {WSP} installed."
        errMsg += vbCrLf + "Please uninstall {WSP} and install the latest WSPBuilder Extensions version supporting Microsoft SharePoint 2010."
        errMsg += vbCrLf + "Download WSPBuilder Extensions at http://www.codeplex.com/wspbuilder"

        If (String.IsNullOrEmpty(WSPBuilderDir)) Then
            errMsg1 = errMsg2
        Else
            Try
                WSPBuilderExe = Path.Combine(WSPBuilderDir, "WSPBuilder.exe")
                If Not File.Exists(WSPBuilderExe) Then
                    errMsg1 = errMsg2
                    ' Exit Try skips the registry search. errMsg1 already holds the not-installed
                    ' text, so "" is returned.
                    Exit Try
                End If

                ' See if the right version of WSPBuilder Exe is installed on the system.
                ' This only applies to SharePoint 2010.
                If AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
                    Dim found As Boolean = False
                    ' The search looks first in the machine-wide Installer\Products, then in the
                    ' current user's, then in every hive under HKEY_USERS. Each stage runs only if
                    ' the earlier ones found nothing.
                    Dim installerRegKey As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("Installer\Products", False)
                    If (Not installerRegKey Is Nothing) Then
                        For Each subkeyName As String In installerRegKey.GetSubKeyNames()
                            If (found) Then
                                Exit For
                            End If
                            Dim subkey As Microsoft.Win32.RegistryKey = installerRegKey.OpenSubKey(subkeyName, False)
                            Dim productName As String = ""
                            If subkey.GetValue("ProductName") IsNot Nothing Then
                                ' The name is lower-cased with the invariant culture and has its
                                ' spaces removed. "WSPBuilder Extensions" therefore compares equal
                                ' to "wspbuilderextensions".
                                productName = subkey.GetValue("ProductName").ToString().ToLower(CultureInfo.InvariantCulture).Replace(" ", "")
                            End If
                            If productName.Contains("wspbuilder") Then
                                If (productName.Contains("1.06") OrElse productName.Contains("1.05") OrElse productName.Contains("1.04") OrElse productName.Contains("1.03") OrElse productName.Contains("1.00")) Then
                                    ' We cannot allow version 1.03 or the older version to works.
                                    errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                ElseIf (productName = "wspbuilderextensions") Then
                                    ' The Version value is compared as an integer. Values at or
                                    ' below the threshold are rejected in the same way as the
                                    ' named old versions.
                                    If (CInt(subkey.GetValue("Version")) <= 16777220) Then
                                        ' Version 1.1.4 decimal value is 16777220
                                        errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                    End If
                                End If
                                ' found is set for the first product whose name holds
                                ' "wspbuilder", whether or not it was rejected. No later product
                                ' or hive is then looked at.
                                found = True
                            End If
                            subkey.Close()
                        Next
                        installerRegKey.Close()
                    End If
                    If (Not found) Then
                        installerRegKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Installer\Products")
                        If (Not installerRegKey Is Nothing) Then
                            For Each subkeyName As String In installerRegKey.GetSubKeyNames()
                                If (found) Then
                                    Exit For
                                End If
                                Dim subkey As Microsoft.Win32.RegistryKey = installerRegKey.OpenSubKey(subkeyName, False)
                                Dim productName As String = ""
                                If subkey.GetValue("ProductName") IsNot Nothing Then
                                    productName = subkey.GetValue("ProductName").ToString().ToLower(CultureInfo.InvariantCulture).Replace(" ", "")
                                End If
                                If productName.Contains("wspbuilder") Then
                                    If (productName.Contains("1.06") OrElse productName.Contains("1.05") OrElse productName.Contains("1.04") OrElse productName.Contains("1.03") OrElse productName.Contains("1.00")) Then
                                        ' We cannot allow version 1.03 or the older version to works.
                                        errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                    ElseIf (productName = "wspbuilderextensions") Then
                                        If (CInt(subkey.GetValue("Version")) <= 16777220) Then
                                            ' Version 1.1.4 decimal value is 16777220
                                            errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                        End If
                                    End If
                                    found = True
                                End If
                                subkey.Close()
                            Next
                            installerRegKey.Close()
                        End If
                    End If

                    If (Not found) Then
                        Dim userKey As Microsoft.Win32.RegistryKey = Registry.Users
                        If (Not userKey Is Nothing) Then
                            For Each subkeyName As String In userKey.GetSubKeyNames()
                                If (found) Then
                                    Exit For
                                End If
                                Dim subkey1 As Microsoft.Win32.RegistryKey = userKey.OpenSubKey(subkeyName)
                                If Not subkey1 Is Nothing Then
                                    installerRegKey = subkey1.OpenSubKey("Software\Microsoft\Installer\Products")
                                    If (Not installerRegKey Is Nothing) Then
                                        For Each subkeyName2 As String In installerRegKey.GetSubKeyNames()
                                            If (found) Then
                                                Exit For
                                            End If
                                            Dim subkey As Microsoft.Win32.RegistryKey = installerRegKey.OpenSubKey(subkeyName2, False)
                                            Dim productName As String = ""
                                            If subkey.GetValue("ProductName") IsNot Nothing Then
                                                productName = subkey.GetValue("ProductName").ToString().ToLower(CultureInfo.InvariantCulture).Replace(" ", "")
                                            End If
                                            If productName.Contains("wspbuilder") Then
                                                If (productName.Contains("1.06") OrElse productName.Contains("1.05") OrElse productName.Contains("1.04") OrElse productName.Contains("1.03") OrElse productName.Contains("1.00")) Then
                                                    ' We cannot allow version 1.03 or the older version to works.
                                                    errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                                ElseIf (productName = "wspbuilderextensions") Then
                                                    If (CInt(subkey.GetValue("Version")) <= 16777220) Then
                                                        ' Version 1.1.4 decimal value is 16777220
                                                        errMsg1 = errMsg.Replace("{WSP}", subkey.GetValue("ProductName").ToString())
                                                    End If
                                                End If
                                                found = True
                                            End If
                                            subkey.Close()
                                        Next
                                        installerRegKey.Close()
                                    End If

                                End If
                            Next
                        End If
                    End If

                End If
            Catch ex As Exception
            End Try

        End If
        ' The path is returned only when no message was set. Because the Catch above ignores
        ' errors, an interrupted search leaves whatever errMsg1 held at that point.
        If (String.IsNullOrEmpty(errMsg1)) Then
            Return WSPBuilderExe
        Else
            ShowMessage(messageDelegate, errMsg1, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        Return ""
    End Function

    Friend Shared Function RunWSPBuilder(ByVal messageDelegate As StatusMessageEventHandler, ByVal projPath As String) As Integer

        Dim exitCode As Integer = -1
        Dim p As New Process()
        Dim WSPBuilderExe As String = GetWSPBuilder(messageDelegate)

        ' -1 is returned without starting a process when no usable builder was found.
        ' GetWSPBuilder has already shown the reason.
        If (String.IsNullOrEmpty(WSPBuilderExe)) Then
            Return -1
        End If

        Dim appName As String = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

        Dim cmdPath As String = CommonUtils.GetDeploymentReleaseFolder
        cmdPath = cmdPath + "\Master Pages\SharePointDefault"
        Dim filePath As String = System.IO.Path.Combine(projPath, cmdPath & ".master")
        Dim tmpPath As String = System.IO.Path.Combine(projPath, cmdPath & ".saved")
        ' Each .saved master page replaces the .master of the same name before the build. An
        ' existing .master is deleted first because File.Move will not overwrite.
        If File.Exists(tmpPath) Then
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
            File.Move(tmpPath, filePath)
        End If

        cmdPath = CommonUtils.GetDeploymentReleaseFolder
        cmdPath = cmdPath + "\Master Pages\SharePointBasic"
        filePath = System.IO.Path.Combine(projPath, cmdPath & ".master")
        tmpPath = System.IO.Path.Combine(projPath, cmdPath & ".saved")
        If File.Exists(tmpPath) Then
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
            File.Move(tmpPath, filePath)
        End If

        cmdPath = CommonUtils.GetDeploymentReleaseFolder
        cmdPath = cmdPath + "\Master Pages\SharePointFull"
        filePath = System.IO.Path.Combine(projPath, cmdPath & ".master")
        tmpPath = System.IO.Path.Combine(projPath, cmdPath & ".saved")
        If File.Exists(tmpPath) Then
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
            File.Move(tmpPath, filePath)
        End If

        p.EnableRaisingEvents = False
        p.StartInfo.UseShellExecute = False
        ' Redirect the output stream of the child process.
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.RedirectStandardError = True
        p.StartInfo.CreateNoWindow = True
        p.StartInfo.WorkingDirectory = projPath

        p.StartInfo.FileName = WSPBuilderExe
        ' Double quotes are stripped from the application name so the -WSPName value stays a
        ' single quoted argument. For example, My"App becomes "MyApp.wsp".
        p.StartInfo.Arguments = "-WSPName """ + appName.Replace("""", "") + ".wsp"" -BuildCAS false"

        Dim message As String = "GalvaVik Designer RunWSPBuilder: " & p.StartInfo.FileName & "  " & p.StartInfo.Arguments & "  started."
        BaseClasses.Utils.MiscUtils.LogApplicationEvent(message, EventLogEntryType.Information, True)

        p.Start()


        Dim stdOutput As StreamReader = p.StandardOutput
        Dim stdError As StreamReader = p.StandardError
        ' Read the output stream first and then wait.

        Dim err As StringBuilder = New StringBuilder(1024)
        Dim outStr As StringBuilder = New StringBuilder(1024)
        ' Both streams are read while the builder runs. The reads after the loop pick up output
        ' written after the last pass, before ExitCode is taken.
        Dim readErr As Func(Of String) = AddressOf stdError.ReadToEnd
        Dim errResult As IAsyncResult = readErr.BeginInvoke(Nothing, Nothing)
        Do While p.HasExited = False
            outStr.Append(stdOutput.ReadToEnd())
            p.WaitForExit(50)
        Loop

        outStr.Append(stdOutput.ReadToEnd())
        err.Append(readErr.EndInvoke(errResult))

        Dim build_out As String = outStr.ToString()
        Dim build_err As String = err.ToString()

        exitCode = p.ExitCode

        stdOutput.Close()
        stdError.Close()

        p.Close()

        ' Determine if the deployment succeeds.
        If (exitCode = 1 AndAlso build_err.Length = 0 AndAlso (build_out.Length = 0 OrElse build_out.Contains("The project is up to date") OrElse build_out.Contains("Building satellite assemblies..."))) Then
            ' We find that WSPBuilder exe still returns errorcode 1 even if deployment passes.
            exitCode = 0
        End If

        ' Output is only reported when the exit code is still non-zero after the adjustment above.
        ' Line breaks become "<br>" plus spaces for the status display.
        If build_out.Length > 0 AndAlso exitCode <> 0 Then

            TracingUtils.LogTracingMessage("Compile error: " & build_out, False, 1)

            ShowMessage(messageDelegate, build_out.Replace(ControlChars.NewLine, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        If build_err.Length > 0 AndAlso exitCode <> 0 Then

            TracingUtils.LogTracingMessage("Compiler error: " & build_err, False, 1)

            ShowMessage(messageDelegate, build_err.Replace(ControlChars.NewLine, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        Return exitCode
    End Function

    ''' <summary>
    ''' Returns "" when the file is missing or blank, or when the summary reports zero failures.
    ''' Returns the whole file text when it reports one or more failures, or when no summary with
    ''' "====" and "failed" can be found.
    ''' </summary>
    Friend Shared Function parseLogFile(ByVal fileName As String) As String
        'Parse the log file to by skipping all lines without line number
        ' If in the summary section there are errors the build result is reported as 0 with a summary report like:
        '
        '       ========== Build: 0 succeeded, 2 failed, 0 up-to-date, 0 skipped ==========
        ' We will adopt the returning the whole file - etc if this format is found. If not we will just be lookking at the contents 
        ' returned from the command line, and return whatever we find there. 

        ' We look for something like
        ' .. , 0 failed, ..
        If (Not File.Exists(fileName)) Then
            Return ""
        End If

        Dim contents As String = System.IO.File.ReadAllText(fileName)
        If Not (contents Is Nothing) AndAlso (Not contents.Trim() = "") Then
            Dim i, k, j, endIdx As Integer
            Dim sError As String
            Dim cLine As String

            ' The summary section starts with ==== as follows:
            '========== Build: 0 succeeded, 2 failed, 0 up-to-date, 0 skipped ==========
            ' So we look for the section with the same ending, i.e.
            j = -1
            j = contents.IndexOf("====")
            ' With no "====" marker there is no summary to check, so the full log is returned as
            ' it is.
            If j < 0 Then Return contents
            sError = StringUtils.InvariantLCase(contents.Substring(j))
            If sError Is Nothing OrElse sError.Trim = "" Then Return contents
            k = sError.IndexOf("failed")
            If k < 0 Then Return contents

            ' The count sits between the last comma before "failed" and the word itself. For
            ' "========== build: 0 succeeded, 2 failed, 0 up-to-date ==========" this gives " 2 ",
            ' trimmed to "2", so the whole log is returned.
            i = sError.Substring(0, k - 1).LastIndexOf(","c)
            If i < 0 Then Return contents
            cLine = sError.Substring(i + 1, k - i - 1)
            cLine = cLine.Trim()
            endIdx = 0
            ' When TryParse fails, endIdx is left at 0. An unreadable count is therefore treated
            ' like "0 failed" and gives "".
            Integer.TryParse(cLine, endIdx)
            If endIdx > 0 Then
                Return contents
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Upgrade Code for VB/C#"

    ''' <summary>
    ''' Converts the project between VB and C#. On failure it shows a warning in the build dialog,
    ''' logs the exception and throws it again to the caller.
    ''' </summary>
    Friend Shared Sub ConvertApplicationCodeLanguage(ByVal newCodeLang As System.Management.CodeLanguage, ByVal buildDlg As BuildStatusDialog)
        'This functions converts the application code language VB<=> C#
        Dim appName As String = ApplicationFunctions.GetApplicationName()
        Try
            Dim currCodeLang As System.Management.CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()
            ' Get the Project Name, and equivalent Code Code Path
            Dim appNamespace As String = ApplicationFunctions.GetApplicationNamespace()
            Dim AppDirectory As String = SharedUtils.GetApplicationDirectory()
            Dim codeImportDirectory As String = Nothing
            Dim workingCodeDirectory As String = CommonUtils.GetProjectTemplatePath(newCodeLang, _
                                ProjectUtils.GetVisualStudioVersion())
            Dim updateEntityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

            ' The cache is flushed both before and after the conversion. Errors from the flush or
            ' the collection are ignored so they cannot stop the conversion.
            Try
                CacheUtils.Flush()
                GC.Collect()
            Catch ex As Exception
            End Try

            ProjectUtils.ChangeProjectCodeLanguage(appName, _
                                                   appNamespace, _
                                                   AppDirectory, _
                                                   currCodeLang, _
                                                   codeImportDirectory, _
                                                   newCodeLang, _
                                                   workingCodeDirectory, _
                                                   updateEntityFramework, _
                                                   buildDlg)

            ' Set the RegenerateFilesOlderThan option to it's default value at this time.  The reason is that
            ' we don't know whether the current application file information is correct, but because we have
            ' just upgraded the code, we know that the application file information is correct.  This is 
            ' important information to give the application because it needs to know whether all of the files
            ' have been upgraded.

            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", DateTime.MinValue.ToBinary(), Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            Try
                CacheUtils.Flush()
                GC.Collect()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Dim msg As String

            ' Note that the application has not been successfully upgraded.
            msg = String.Format("Language conversion failed for application '{0}'.", appName)

            Dim warningEvent As StatusMessageEventArgs = New StatusMessageEventArgs(msg, StatusMessage.MessageLevel.Warning, StatusMessage.MessagePriority.High)

            buildDlg.ShowStatusMessage(warningEvent)

            ' Do not write out this warning in this format.  The message is written out in a pretty way to the
            ' build text box.

            CommonUtils.LogException(ex, msg, "DeploymentTools.ConvertApplicationCodeLanguage", EventLogEntryType.Warning)

            ' We need to throw the exception so that the caller knows to give some message to the user.

            Throw ex
        End Try
    End Sub

#End Region

End Class
End Namespace
