' Brings an application's resource (.resx) files, shared selector files and web.config settings in
' line with the designer's project templates during migration. CopyResourceFiles overwrites each
' matching application and BaseClasses .resx file with its template counterpart.
' MigrarteResourceFiles instead merges only missing keys into those files through
' MigrarteResourceFile, which compares the key tables that GetDataValueTable builds for the
' template and for the application file. Both resource passes share the _ResourcesUpdated flag, so
' whichever runs first in a session does the work and the other returns at once. In TestMode,
' RemoveSignInOutTemplates and MigrarteResourceFile write nothing; they only check write access
' and record unwritable files in ReadOnlyFiles.
Imports System.IO
Imports System.Configuration
Imports System.Xml
Imports System.Web
Imports System.Web.Caching
Imports BaseClasses.Utils
Imports System.Text
Imports BaseClasses.Web.UI
Imports System.Runtime.InteropServices
Imports System.Collections
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Management
Imports GalvaVik.Logging
Imports GalvaVik.Internationalization
Imports BaseClasses.Data
Imports BaseClasses.Data.CodeSnippetLanguage
Imports System.Text.RegularExpressions.Group
Imports Microsoft.Win32
Imports GalvaVik.DesignerUI
Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer.Utils


Namespace Designer
Partial Class MigrationUtils

#Region " Class Variables "

    'indicate that the upgrade of the resx files is completed

#End Region

    ''' <summary>
    ''' Replaces application and BaseClasses resource files wholesale with their template versions,
    ''' discarding any local edits. The flag is set before any file work, so if a copy fails partway
    ''' the pass is not retried later in the same session.
    ''' </summary>
    Private Sub CopyResourceFiles()
        If Not _ResourcesUpdated Then
            _ResourcesUpdated = True

            Dim applicationName As String = ApplicationFunctions.GetApplicationName()
            Dim vTemplateResxFileName As String
            Dim version As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim FrameworkVersion As String = "" 'related to FrameworkVersionType
            ' Application resx files are searched in \bin by default, or in \App_GlobalResources
            ' for framework v2_0 or v3_5. For example, v3_5 gives the folder _appPath &
            ' "\App_GlobalResources".
            FrameworkVersion = "\bin"
            If version = DesignerSettings.WhichFrameworkVersion.v2_0 OrElse version = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                'In .Net 2.0 resx files located in App_GlobalResources
                FrameworkVersion = "\App_GlobalResources"
            End If


            'update local resx files
            Dim fileList() As FileInfo
            Dim directory As DirectoryInfo
            Dim resxName As String
            Dim strBaseApplicationResx As String
            Dim resourceObj As ResourceObj
            Dim vBSTemplateResxFileName As String
            Dim vBSTemplatePath As String
            Dim vBSApplicationResxFileName As String

            ' update application specific resource files
            'Attention!!DO NOT CHANGE This is very sensitive to 1.3
            directory = New DirectoryInfo(_appPath & FrameworkVersion)
            ' Update all resx files in bin directory
            For Each fi As FileInfo In FileUtils.FindFiles(directory, applicationName & ".*.resx", False)
                resxName = fi.FullName
                vTemplateResxFileName = "\ProjectTemplates\Resources"
                strBaseApplicationResx = "ProjectTemplate"

                ' FindDefaultResxFile uses the ResourceObj built from the existing file to locate
                ' the matching template, using the base name ProjectTemplate and the
                ' \ProjectTemplates\Resources folder.
                resourceObj = New ResourceObj(fi.FullName, True)
                vBSTemplateResxFileName = G10NRoutines.FindDefaultResxFile(resourceObj, strBaseApplicationResx, vTemplateResxFileName)

                CopyFile(vBSTemplateResxFileName, resxName, True)
                ShowCopiedFileMessage(vBSTemplateResxFileName, resxName)
                ' The neutral applicationName.resx in the same folder is overwritten on every
                ' iteration, so it ends up holding the template chosen for the last file
                ' enumerated.
                CopyFile(vBSTemplateResxFileName, fi.DirectoryName & "\" & applicationName & ".resx", True)
            Next

            ' update BaseClasses resource files
            directory = New DirectoryInfo(Path.Combine(_appPath, "Bin"))
            fileList = FileUtils.FindFiles(directory, "BaseClasses.*.resx", False)
            For Each fi As FileInfo In fileList
                resxName = fi.FullName
                vBSTemplatePath = "\BaseClasses\Bin"
                strBaseApplicationResx = "BaseClasses"

                resourceObj = New ResourceObj(fi.FullName, True)
                ' The template is looked up with the base name BaseClasses under \BaseClasses\Bin.
                vBSApplicationResxFileName = G10NRoutines.FindDefaultResxFile(resourceObj, strBaseApplicationResx, vBSTemplatePath)

                ' update the existing resource files
                CopyFile(vBSApplicationResxFileName, resxName, True)
                ShowCopiedFileMessage(vBSApplicationResxFileName, resxName)
                ' make a copy for the default language name
                CopyFile(vBSApplicationResxFileName, fi.DirectoryName & "\BaseClasses.resx", True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the DateSelector design files in the application's Shared folder, copies the
    ''' FvDsHyperlink code file when the template provides one, and deletes leftover files that are
    ''' no longer used.
    ''' </summary>
    Private Sub CopySelectors()
        Dim tempName As String
        Dim fileSuffix As String

        Dim shortName As String
        Dim selectorXMLTemplateLocation As String
        Dim selectorASPXTemplateLocation As String

        Dim sharedPath As String = _appPath & "\Shared\"


        ' The code-file extension is used only to build the names of the leftover files deleted at
        ' the end, for example "DateSelector.safe.aspx." & fileSuffix & ".back".
        fileSuffix = CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())

        shortName = "DateSelector"

        'copy shared design files
        selectorASPXTemplateLocation = CommonUtils.GetProjectTemplatePath() + "\Shared\" & shortName & ".html"
        tempName = sharedPath & shortName & ".html"
        CopyFile(selectorASPXTemplateLocation, tempName, True)
        ShowCopiedFileMessage(selectorASPXTemplateLocation, tempName)


        selectorXMLTemplateLocation = CommonUtils.GetProjectTemplatePath() + "\Shared\" & shortName & ".xml"
        tempName = sharedPath & shortName & ".xml"
        CopyFileEx(selectorXMLTemplateLocation, tempName)
        ShowCopiedFileMessage(selectorXMLTemplateLocation, tempName)

        'copy FvDsHyperlink class.
        Dim fileExtension As String = "cs"
        ' Any language other than VB falls through to the "cs" default.
        Dim codeExtension As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
        If codeExtension = CodeLanguage.VB Then
            fileExtension = "vb"
        End If

        Dim shareFolder As String = ApplicationFunctions.GetApplicationProjectTemplatePath
        ' For framework 2.0 or 3.5 the template sits under App_Code\Shared; otherwise it sits
        ' directly under Shared. The destination is _appPath\Shared in both cases.
        If ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35 Then
            shareFolder = shareFolder & "\App_Code"
        End If

        Dim shareLocation As String = shareFolder & "\Shared\FvDsHyperlink." & fileExtension
        ' When the template does not exist, the hyperlink file is skipped without any message.
        If File.Exists(shareLocation) Then
            Dim fileLocation As String = _appPath & "\Shared\FvDsHyperlink." & fileExtension
            CopyFile(shareLocation, fileLocation, True)
            ' The replacement runs on the copied file, so the template itself stays untouched.
            ReplaceProjectTemplate(fileLocation)
            ShowCopiedFileMessage(shareLocation, fileLocation)
        End If

        'in 3.2 we do not use this file, need to remove it to keep app clean from leftover files
        Dim tempFilename As String
        ' Each leftover file is deleted only if it exists, so running the migration again is
        ' harmless.
        tempFilename = _appPath & "\Shared\LargeListSelector.safe.aspx." & fileSuffix & ".back"
        If File.Exists(tempFilename) Then
            DeleteFile(tempFilename, True)
        End If

        tempFilename = _appPath & "\Shared\DateSelector.safe.aspx." & fileSuffix & ".back"
        If File.Exists(tempFilename) Then
            DeleteFile(tempFilename, True)
        End If

        tempFilename = _appPath & "\Shared\SignOut.aspx." & fileSuffix
        If File.Exists(tempFilename) Then
            'Files are deleted when moved to target location.
            DeleteFile(tempFilename, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the path of "&lt;application name&gt;.vbproj" or ".csproj" from the application's
    ''' code language. Any other language returns Nothing, which callers must handle.
    ''' </summary>
    Private Function GetVSProjectFileName() As String
        Dim appCodeLanguage As String = ApplicationFunctions.GetApplicationCodeLanguage()
        Select Case appCodeLanguage
            Case CodeLanguage.VB
                Return SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".vbproj", "")
            Case CodeLanguage.CSharp
                Return SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".csproj", "")
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Removes the SignInTemplate and SignOutTemplate app settings from web.config.
    ''' </summary>
    Private Sub RemoveSignInOutTemplates()
        Dim webConfig As WebConfigSettings = New WebConfigSettings(False)

        If webConfig Is Nothing Then
            ShowMigrationMessage("Web.config is not accessable.")
        End If

        Dim signInTemplate As String = ApplicationFunctions.GetConfiguredPageUrl(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SignInTemplate)
        Dim signOutTemplate As String = ApplicationFunctions.GetConfiguredPageUrl(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SignOutTemplate)

        ' A key is deleted only when GetConfiguredPageUrl returns a value for it, so a key that is
        ' not configured is left alone.
        If signInTemplate IsNot Nothing Then
            'update web.config, remove the setting SignIn Template
            webConfig.DeleteAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SignInTemplate.ToString)
        End If

        If signOutTemplate IsNot Nothing Then
            'update web.config, remove the setting Signout Template
            webConfig.DeleteAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SignOutTemplate.ToString)
        End If

        ' In test mode web.config is never saved; it is only checked for writability so that the
        ' file can be reported if it is read-only.
        If TestMode Then
            'run in test mode still need to make web.config file editable
            If Not PageUtils.IsWriteAllowed(webConfig.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(webConfig.FilePath)
            End If
        Else
            'Save the web.config
            webConfig.Save(False)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same file discovery as CopyResourceFiles but merges template keys into existing
    ''' files instead of overwriting them. The application folder is fixed at \App_GlobalResources
    ''' whatever the framework version.
    ''' </summary>
    Private Sub MigrarteResourceFiles()
        If Not _ResourcesUpdated Then
            _ResourcesUpdated = True

            Dim applicationName As String = ApplicationFunctions.GetApplicationName()
            Dim vTemplateResxFileName As String
            Dim version As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim FrameworkVersion As String = "" 'related to FrameworkVersionType
            FrameworkVersion = "\App_GlobalResources"

            'update local resx files
            Dim fileList() As FileInfo
            Dim directory As DirectoryInfo
            Dim resxName As String
            Dim strBaseApplicationResx As String
            Dim resourceObj As ResourceObj
            Dim vBSTemplateResxFileName As String
            Dim vBSTemplatePath As String
            Dim vBSApplicationResxFileName As String

            ' update application specific resource files
            'Attention!!DO NOT CHANGE This is very sensitive to 1.3
            directory = New DirectoryInfo(_appPath & FrameworkVersion)
            ' Update all resx files in App_GlobalResources directory
            For Each fi As FileInfo In FileUtils.FindFiles(directory, applicationName & ".*.resx", False)
                resxName = fi.FullName
                vTemplateResxFileName = "\ProjectTemplates\Resources"
                strBaseApplicationResx = "ProjectTemplate"

                resourceObj = New ResourceObj(fi.FullName, True)
                vBSTemplateResxFileName = G10NRoutines.FindDefaultResxFile(resourceObj, strBaseApplicationResx, vTemplateResxFileName)

                ' Only keys missing from the application file are added, and its existing values
                ' are kept.
                MigrarteResourceFile(vBSTemplateResxFileName, resxName)
                ShowCopiedFileMessage(vBSTemplateResxFileName, resxName)
                ' The neutral file gains any keys still missing from it. After the first template
                ' supplies a key, later passes find that key present and leave its value as it is.
                MigrarteResourceFile(vBSTemplateResxFileName, fi.DirectoryName & "\" & applicationName & ".resx")
            Next

            ' update BaseClasses resource files
            directory = New DirectoryInfo(Path.Combine(_appPath, "Bin"))
            fileList = FileUtils.FindFiles(directory, "BaseClasses.*.resx", False)
            For Each fi As FileInfo In fileList
                resxName = fi.FullName
                vBSTemplatePath = "\BaseClasses\Bin"
                strBaseApplicationResx = "BaseClasses"

                resourceObj = New ResourceObj(fi.FullName, True)
                vBSApplicationResxFileName = G10NRoutines.FindDefaultResxFile(resourceObj, strBaseApplicationResx, vBSTemplatePath)

                ' update the existing resource files
                MigrarteResourceFile(vBSApplicationResxFileName, resxName)
                ShowCopiedFileMessage(vBSApplicationResxFileName, resxName)
                ' make a copy for the default language name
                MigrarteResourceFile(vBSApplicationResxFileName, fi.DirectoryName & "\BaseClasses.resx")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds to appResx a data entry for each name in templateResx that appResx lacks, and never
    ''' alters existing entries. The outer handler reports failures reading the template; the inner
    ''' one reports failures loading, editing or writing the application file, including a missing
    ''' file. _ResxFilesChanged is reset on entry and set only when this call writes, so it
    ''' describes only the latest file.
    ''' </summary>
    Private Sub MigrarteResourceFile(ByVal templateResx As String, ByVal appResx As String)
        Try
            Dim resourceKey As String

            _ResxFilesChanged = False

            Dim templateResources As Hashtable
            templateResources = GetDataValueTable(templateResx)
            Try
                Dim addedNewKey As Boolean = False
                Dim appResources As Hashtable = GetDataValueTable(appResx)

                Dim newElement As XmlNode
                Dim newElementValue As XmlNode
                Dim parent As XmlNode
                Dim newElementAttribute As XmlAttribute
                Dim xmlDoc As New XmlDocument()
                Dim resxFile As StreamWriter

                ' Whitespace is preserved because the whole document is written back, and existing
                ' formatting should survive the rewrite.
                xmlDoc.PreserveWhitespace = True
                xmlDoc.Load(appResx)

                'make sure all keys in template resources are in app resx
                For Each resourceKey In templateResources.Keys
                    ' Hashtable keys use the default comparer, so names differing only in case
                    ' count as distinct and both are kept.
                    If Not appResources.ContainsKey(resourceKey) Then
                        '<data name="CAP_float_ctl_TeamMembers_TeamMemberRole_Notes" xml:space="preserve">
                        '     <value>Notes</value>
                        '</data>
                        newElement = xmlDoc.CreateNode(XmlNodeType.Element, "data", Nothing)
                        newElementAttribute = xmlDoc.CreateAttribute("name")
                        newElementAttribute.Value = resourceKey

                        newElement.Attributes.Append(newElementAttribute)

                        newElementValue = xmlDoc.CreateNode(XmlNodeType.Element, "value", Nothing)
                        newElementValue.InnerText = CType(templateResources.Item(resourceKey), String)

                        ' If the document element is not named root, parent is Nothing and the
                        ' resulting exception goes to the inner handler.
                        parent = xmlDoc.SelectSingleNode("root")
                        parent.AppendChild(xmlDoc.CreateTextNode("  "))
                        parent.AppendChild(newElement)
                        parent.AppendChild(xmlDoc.CreateTextNode(vbCrLf))

                        newElement.AppendChild(xmlDoc.CreateTextNode(vbCrLf))
                        newElement.AppendChild(xmlDoc.CreateTextNode("    "))
                        newElement.AppendChild(newElementValue)
                        newElement.AppendChild(xmlDoc.CreateTextNode(vbCrLf))
                        newElement.AppendChild(xmlDoc.CreateTextNode("  "))

                        addedNewKey = True
                    End If
                Next

                ' The file is written only if at least one key was added, so unchanged files keep
                ' their timestamps.
                If addedNewKey Then
                    If TestMode Then
                        'run in test mode still need to make resx file editable
                        If Not PageUtils.IsWriteAllowed(appResx, False, False, "saved", False) Then
                            ReadOnlyFiles.Add(appResx)
                        End If
                    Else
                        ' Append is False, so the file is replaced entirely by the edited document
                        ' and written as UTF-8.
                        resxFile = New StreamWriter(appResx, False, Encoding.UTF8)
                        resxFile.Write(xmlDoc.OuterXml)
                        resxFile.Flush()
                        resxFile.Close()
                        _ResxFilesChanged = True
                    End If
                End If
            Catch ex As Exception
                ShowMigrationMessage("Unable to update resource file " & appResx & ": " & ex.Message)
            End Try
        Catch ex As Exception
            ShowMigrationMessage("Unable to read resource template " & templateResx & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Maps each root/data name to the inner text of its value child. Entries without a value child
    ''' are left out, and for duplicate names the first occurrence wins. The starting capacity of
    ''' 100 is only a hint and does not limit the table.
    ''' </summary>
    Private Function GetDataValueTable(ByVal fileName As String) As Hashtable
        Dim table As Hashtable = New Hashtable(100)

        Dim doc As XmlDocument = New XmlDocument()
        doc.Load(fileName)
        For Each node As XmlNode In doc.SelectNodes("root/data")
            'Skip elements relating to translator name/company 
            'and the language specific to app
            If "[Language][Translator:Name][Translator:Company]".IndexOf("[" & node.Attributes.ItemOf("name").Value & "]") < 0 Then
                Dim valueNode As XmlNode = node.SelectSingleNode("value")
                If valueNode IsNot Nothing Then
                    If Not table.Contains(node.Attributes.ItemOf("name").Value) Then
                        table.Add(node.Attributes.ItemOf("name").Value, valueNode.InnerText)
                    End If
                End If
            End If
        Next

        Return table
    End Function

End Class

End Namespace
