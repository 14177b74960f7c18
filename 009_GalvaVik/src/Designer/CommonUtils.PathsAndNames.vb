' Shared helpers used by the designer to produce strings and paths: escaping text for JavaScript
' literals, emitting HTML dialog chrome and an Enter-key script, and mapping project folders to
' file system or web paths. The data-layer, business-layer and generic folder paths depend on the
' Visual Studio version from ProjectUtils and on the ApplicationType option in AppInfoSettings,
' which adds an App_Code prefix for WebSite projects. File reads go through CacheUtils, and
' WriteBinaryFile removes the written file from that cache so a later ReadTextFile sees the new
' content. Other members convert database names to display names, encode URLs, follow master
' layouts to a device size and locate a .NET Framework folder through the registry.
Imports System.Globalization
Imports System.IO
Imports BaseClasses.Utils
Imports Microsoft.Win32
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Web
Imports System.Xml

Namespace Designer
    Partial Class CommonUtils

#Region "Shared String Utils"

        ''' <summary>
        ''' Returns "" for Nothing. Otherwise it escapes backslashes, line breaks and double quotes
        ''' so the text can sit inside a double-quoted JavaScript literal, and single quotes pass
        ''' through unchanged. Example: the text a"b\c followed by CR LF becomes a\"b\\c\n.
        ''' </summary>
        Friend Shared Function FormatStringToJavascriptString(ByVal str As String) As String
            Dim retstr As String = str
            If IsNothing(str) Then
                retstr = ""
            Else
                ' Backslashes are doubled first. Done later, this step would also double the
                ' backslashes that the following replacements insert.
                retstr = retstr.Replace("\", "\\")
                ' CR LF is replaced before lone CR and LF, so one Windows line break yields one
                ' "\n" rather than two.
                retstr = retstr.Replace(vbCrLf, "\n")
                retstr = retstr.Replace(vbCr, "\n")
                retstr = retstr.Replace(vbLf, "\n")
                retstr = retstr.Replace("""", "\""")
            End If

            Return retstr
        End Function

#End Region

#Region "Shared HTML Utils"

        ''' <summary>
        ''' Opens a three-level table layout with a title bar and leaves the body cell and every
        ''' enclosing element open. The caller appends the dialog content and then
        ''' createDialogFooter, which closes them. The title and width are inserted as given, so
        ''' markup in the title is rendered as HTML.
        ''' </summary>
        Friend Shared Function createDialogHeader(ByVal strTitle As String, ByVal strWidth As String) As String
            Dim strHTML As String = ""

            strHTML &= "<table border='1' cellpadding='1' cellspacing='0' bordercolorlight='#950407' bordercolordark='#FFFFFF' width='" & strWidth & "'>" & vbCrLf
            strHTML &= "  <tr>" & vbCrLf
            strHTML &= "    <td>" & vbCrLf
            strHTML &= "      <table align='center' border='0' cellpadding='0' cellspacing='0' width='100%'>" & vbCrLf
            strHTML &= "        <tr>" & vbCrLf
            strHTML &= "          <td>" & vbCrLf
            strHTML &= "            <table width='100%' border='0' cellpadding='0' cellspacing='0'>" & vbCrLf
            strHTML &= "              <tr class='dialogTitle'>" & vbCrLf
            strHTML &= "                <td height='20' valign='center' align='middle' width='20'>" & vbCrLf
            strHTML &= "                  <img src='/Designer/Images/DesignerIcon.gif'>" & vbCrLf
            strHTML &= "                </td>" & vbCrLf
            strHTML &= "                <td height='20' nowrap>" & vbCrLf
            strHTML &= strTitle & vbCrLf
            strHTML &= "                </td>" & vbCrLf
            strHTML &= "              </tr>" & vbCrLf
            strHTML &= "            </table>" & vbCrLf
            strHTML &= "          </td>" & vbCrLf
            strHTML &= "        </tr>" & vbCrLf
            strHTML &= "        <tr>" & vbCrLf
            strHTML &= "          <td>" & vbCrLf
            strHTML &= "            <table width='100%' border='0' cellpadding='0' cellspacing='5'>" & vbCrLf
            strHTML &= "              <tr>" & vbCrLf
            ' Left open on purpose, because the dialog body is written into this cell.
            strHTML &= "                <td align='Left' class='bodyText'>" & vbCrLf

            Return strHTML
        End Function

        ''' <summary>
        ''' Closes the td, tr and table elements that createDialogHeader leaves open, innermost
        ''' first. The two must be used as a pair, or the page's table nesting breaks.
        ''' </summary>
        Friend Shared Function createDialogFooter() As String
            Dim strHTML As String = ""

            strHTML &= "                </td>" & vbCrLf
            strHTML &= "              </tr>" & vbCrLf
            strHTML &= "            </table>" & vbCrLf
            strHTML &= "          </td>" & vbCrLf
            strHTML &= "        </tr>" & vbCrLf
            strHTML &= "      </table>" & vbCrLf
            strHTML &= "    </td>" & vbCrLf
            strHTML &= "  </tr>" & vbCrLf
            strHTML &= "</table>" & vbCrLf

            Return strHTML
        End Function

        ''' <summary>
        ''' Returns a script block that installs a page-wide keypress handler. Enter (key code 13)
        ''' clicks the given button of the given form and cancels the key, and every other key is
        ''' allowed. Assigning document.onkeypress replaces any handler set before it. The names are
        ''' joined into a dotted expression, so both must be plain JavaScript identifiers.
        ''' </summary>
        Friend Shared Function CaptureEnter(ByVal formName As String, ByVal submitButton As String) As String
            Dim strHTML As String = ""

            strHTML &= "<script language=""javascript"" type=""text/javascript"">" & vbCrLf
            strHTML &= "  document.onkeypress = pressNext;" & vbCrLf
            strHTML &= "  function pressNext(evt) {" & vbCrLf
            strHTML &= "    var key;" & vbCrLf
            ' Older Internet Explorer exposes document.all and passes the key through
            ' window.event. Other browsers pass the event object, whose which property holds the
            ' key.
            strHTML &= "    if (document.all) {" & vbCrLf
            strHTML &= "      key = window.event.keyCode;" & vbCrLf
            strHTML &= "    } else {" & vbCrLf
            strHTML &= "      key = evt.which;" & vbCrLf
            strHTML &= "    }" & vbCrLf
            strHTML &= "    // If press enter" & vbCrLf
            strHTML &= "    if ( key == 13 ) {" & vbCrLf
            strHTML &= "      document." & formName & "." & submitButton & ".click();" & vbCrLf
            strHTML &= "      return false;" & vbCrLf
            strHTML &= "    }" & vbCrLf
            strHTML &= "    return true;" & vbCrLf
            strHTML &= "  }" & vbCrLf
            strHTML &= "</script>" & vbCrLf

            Return strHTML
        End Function


#End Region

#Region "Shared File Utils"

        ''' <summary>
        ''' Reads through the file cache. WriteBinaryFile removes the entry after writing, so reads
        ''' after a save see the new bytes.
        ''' </summary>
        Friend Shared Function ReadTextFile(ByVal filename As String) As String
            Return CacheUtils.GetFile(filename)
        End Function

        ''' <summary>
        ''' Writes the whole array to the file, replacing any existing content because
        ''' FileMode.Create truncates, then tells CodeManager and the cache that the file changed.
        ''' The stream is closed in Finally so a failed write does not keep the file locked.
        ''' </summary>
        Friend Shared Sub WriteBinaryFile(ByVal filename As String, ByRef bytes() As Byte, Optional ByVal append As Boolean = False)
            ' The directory is everything up to and including the last backslash:
            ' "C:\App\Images\logo.gif" gives "C:\App\Images\".
            Dim directoryName As String = Left(filename, InStrRev(filename, "\"))
            If Not Directory.Exists(directoryName) Then
                Directory.CreateDirectory(directoryName)
            End If

            ' When writing is not allowed, the method returns silently and the directory created
            ' above stays in place.
            If Not PageUtils.IsWriteAllowed(filename, False, True, "saved", False) Then
                Return
            End If

            Dim saveImage As System.IO.FileStream = New FileStream(filename, FileMode.Create)
            Try
                saveImage.Write(bytes, 0, bytes.Length)
            Finally
                saveImage.Close()
            End Try
            ' Runs only after the stream is closed, so the new content is complete. A failure to
            ' drop the cache entry is ignored, since the file itself is already saved.
            GalvaVik.DesignerUI.CodeManager.FlushOne(filename)
            Try
                CacheUtils.RemoveFile(filename)
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Shared CodeBehind Utils"

        Friend Shared Function GetLongCodePath() As String
            Return SharedUtils.GetLongFilename(SharedUtils.GetCodePath())
        End Function

#End Region

#Region "GetPath Functions"

        ''' <summary>
        ''' Joins the two parts with "/" only when both are non-empty. ("Pages", "Home.aspx") gives
        ''' "Pages/Home.aspx", ("", "Home.aspx") gives "Home.aspx", and two empty parts give "".
        ''' Slashes already present are not trimmed.
        ''' </summary>
        Friend Shared Function GetApplicationPathURL(ByVal directoryName As String, ByVal fileName As String) As String
            Dim retstr As String = ""

            If Not IsNothing(directoryName) AndAlso directoryName <> "" Then
                retstr &= directoryName
            End If

            If Not IsNothing(fileName) AndAlso fileName <> "" Then
                If retstr.Length > 0 Then
                    retstr &= "/"
                End If
                retstr &= fileName
            End If

            Return retstr
        End Function

        ''' <summary>
        ''' A directory that is Nothing, empty or only spaces selects the StoredProcedures root.
        ''' Otherwise the subfolder is appended with a backslash.
        ''' </summary>
        Friend Shared Function GetApplicationStoredProcedurePath(ByVal directoryName As String, ByVal fileName As String) As String
            If (directoryName Is Nothing) OrElse (directoryName.Trim = "") Then
                Return SharedUtils.GetApplicationPath("StoredProcedures", fileName, "")
            Else
                Return SharedUtils.GetApplicationPath("StoredProcedures\" & directoryName, fileName, "")
            End If
        End Function

        ''' <summary>
        ''' VS2002 and VS2003 projects keep data access code in "DataAccess\&lt;dir&gt;". VS2005 to
        ''' VS2012 use "Data Access Layer\&lt;dir&gt;", under App_Code for a WebSite. Any other
        ''' version string, VS2013 included, throws.
        ''' </summary>
        Friend Shared Function GetDataAccessPath(ByVal directoryName As String, ByVal fileName As String) As String
            Select Case ProjectUtils.GetVisualStudioVersion()
                Case "VS2002", "VS2003"
                    Return SharedUtils.GetApplicationPath("DataAccess\" & directoryName, fileName, "")
                Case "VS2005", "VS2008", "VS2010", "VS2012"

                    Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                    Dim applicationTypeEnum As SharedUtils.ApplicationProjectType = SharedUtils.ApplicationProjectType.WebSite
                    ' An empty ApplicationType keeps the WebSite default, so the App_Code prefix
                    ' is used when the option is unset.
                    If appType <> "" Then
                        applicationTypeEnum = SharedUtils.GetAppTypeNum(appType)
                    End If
                    Dim code As String = ""
                    If applicationTypeEnum = SharedUtils.ApplicationProjectType.WebSite Then
                        code = "App_Code\"
                    End If
                    Return SharedUtils.GetApplicationPath(code & "Data Access Layer\" & directoryName, fileName, "")
                Case Else
                    Throw New Exception("Cannot get the DataAccess directory path. Invalid visual studio version.")
            End Select
        End Function
        ''' <summary>
        ''' Builds the path of the generated "&lt;name&gt;.Controls" file for a page, in a folder
        ''' named after the page's parent folder. The extension comes from the application's code
        ''' language: C# gives "cs" and every other language gives "vb".
        ''' </summary>
        Friend Shared Function GetCodeBehindControlPath(ByVal filepath As String) As String
            Dim controlFileName As String = ""
            'If the filepath is not a directory, it must be a file.
            'Remove the extension and get the file name
            If filepath.Contains(".") Then
                Dim fileInfo As New FileInfo(filepath)
                ' Keeps the name up to the first dot: "Orders.aspx.vb" gives "Orders". A path with
                ' no dot leaves it "", which yields ".Controls.vb".
                controlFileName = fileInfo.Name.Substring(0, fileInfo.Name.IndexOf(".", StringComparison.InvariantCulture))
            End If
            ' Unlike GetDataAccessPath, this method passes an empty option value to GetAppTypeNum
            ' as well.
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            Dim applicationTypeEnum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
            Dim code As String = ""
            If applicationTypeEnum = SharedUtils.ApplicationProjectType.WebSite Then
                code = "App_Code\"
            End If
            ' Only the immediate parent folder name is kept: "C:\App\Shared\Orders.aspx" gives
            ' "Shared\Orders.Controls.vb" (as the build names it), under App_Code for a WebSite.
            Dim directoryName As String = Directory.GetParent(filepath).Name
            ' The file part ends with a dot so the extension chosen below can be appended to the
            ' returned path. "Orders" gives "...\Orders.Controls." and then
            ' "...\Orders.Controls.cs" for C#.
            Dim controlFileUrl As String = SharedUtils.GetApplicationPath(code & directoryName & "\", controlFileName & ".Controls.", "")
            Dim language As System.Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If language = System.Management.CodeLanguage.CSharp Then
                controlFileUrl &= "cs"
            Else
                controlFileUrl &= "vb"
            End If
            Return controlFileUrl
        End Function

        ''' <summary>
        ''' VS2002 and VS2003 projects have no separate business layer folder, so the data access
        ''' path for the same arguments is returned. VS2005 to VS2012 use "Business
        ''' Layer\&lt;dir&gt;", under App_Code for a WebSite, and any other version throws.
        ''' </summary>
        Friend Shared Function GetBusinessLayerPath(ByVal directoryName As String, ByVal fileName As String) As String
            Select Case ProjectUtils.GetVisualStudioVersion()
                Case "VS2002", "VS2003"
                    Return GetDataAccessPath(directoryName, fileName)
                Case "VS2005", "VS2008", "VS2010", "VS2012"
                    Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                    Dim applicationTypeEnum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
                    Dim code As String = ""
                    If applicationTypeEnum = SharedUtils.ApplicationProjectType.WebSite Then
                        code = "App_Code\"
                    End If
                    Return SharedUtils.GetApplicationPath(code & "Business Layer\" & directoryName, fileName, "")
                Case Else
                    Throw New Exception("Cannot get the Business Layer directory path. Invalid visual studio version.")
            End Select
        End Function

        ''' <summary>
        ''' General form of the layer paths. The caller names the top folder, and appDirPath is
        ''' passed on to GetApplicationPath where the other helpers pass "". Only VS2008 to VS2013
        ''' are accepted, so VS2005 throws here even though the data access and business layer
        ''' helpers accept it.
        ''' </summary>
        Friend Shared Function GetPathForFolders(ByVal targetDirectoryName As String, ByVal directoryName As String, ByVal fileName As String, Optional ByVal appDirPath As String = "") As String
            Select Case ProjectUtils.GetVisualStudioVersion()
                Case "VS2008", "VS2010", "VS2012", "VS2013"
                    Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                    Dim applicationTypeEnum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
                    Dim code As String = ""
                    If applicationTypeEnum = SharedUtils.ApplicationProjectType.WebSite Then
                        code = "App_Code\"
                    End If
                    Return SharedUtils.GetApplicationPath(code & targetDirectoryName & "\" & directoryName, fileName, appDirPath)
                Case Else
                    Throw New Exception("Cannot get the" & targetDirectoryName & " directory path. Invalid visual studio version.")
            End Select
        End Function


        ''' <summary>
        ''' Reads a table's definition file from the data access root (an empty directory name),
        ''' through the cache. The file name comes from TableNamingManager.
        ''' </summary>
        Friend Shared Function GetTableDefinition(ByVal tableName As String) As String
            Dim filename As String = GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName))
            Return CommonUtils.ReadTextFile(filename)
        End Function

        ''' <summary>
        ''' Returns a path relative to the current page. "logo.gif" gives "../Images/logo.gif", and
        ''' an empty name gives "../Images".
        ''' </summary>
        Friend Shared Function GetApplicationThemeURL(ByVal fileName As String) As String
            Dim retstr As String = "../Images"

            If Not IsNothing(fileName) AndAlso fileName <> "" Then
                retstr &= "/" & fileName
            End If

            Return retstr
        End Function

        ''' <summary>
        ''' Builds a site-rooted URL under /Designer, skipping empty parts: ("Images", "a.gif")
        ''' gives "/Designer/Images/a.gif".
        ''' </summary>
        Friend Shared Function GetDesignerWebPath(ByVal directoryName As String, ByVal fileName As String) As String
            Dim retstr As String = "/Designer"

            If Not IsNothing(directoryName) AndAlso directoryName <> "" Then
                retstr &= "/" & directoryName
            End If

            If Not IsNothing(fileName) AndAlso fileName <> "" Then
                retstr &= "/" & fileName
            End If

            Return retstr
        End Function

        ''' <summary>
        ''' This helper and the path helpers that follow each fix the top folder passed to
        ''' SharedUtils.GetCombinedPath.
        ''' </summary>
        Friend Shared Function GetMainPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Main", directoryName, fileName)
        End Function

        Friend Shared Function GetCodeGrammarPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("LanguageGrammar", "", fileName)
        End Function

        Friend Shared Function GetToolboxPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Toolbox Controls", directoryName, fileName)
        End Function

        Friend Shared Function GetReportPath(ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Reports", "", fileName)
        End Function

        'Get a path to the PageDefinitions folder.
        Friend Shared Function GetPageDefinitionFilePath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("PageDefinitions", "", fileName)
        End Function

        'Get a path to a Master Page file,
        'if getting the path this way makes sure the extension is .master.
        Friend Shared Function GetMasterPageFilePath(ByVal fileName As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, Optional ByVal directoryName As String = "Master Pages") As String
            ' Forces the ".master" extension, swaps in the mobile master for small devices, and
            ' returns a relative URL with forward slashes. The extension check is case-sensitive,
            ' so "Home.MASTER" has extension "MASTER" and is rewritten to "Home.master".
            Dim ext As String = BaseClasses.Utils.FileUtils.GetFileExtension(fileName)
            If ext.Equals("master") Then
                ' Do nothing 
            Else
                If ext.Equals("") Then
                    fileName = fileName + ".master"
                Else
                    ' The extension comes back without its dot, so only the letters are replaced:
                    ' "Home.html" becomes "Home.master".
                    fileName = fileName.Substring(0, fileName.Length - ext.Length) & "master"
                End If
            End If
            ' Tested against the original extension. A name given as "Home.master" is kept for
            ' every device size, while "Home" or "Home.html" with a small device becomes
            ' "Mobile.master".
            If Not ext.Equals("master") AndAlso Not fileName.EndsWith("Mobile.master") Then
                If (deviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
                    fileName = "Mobile.master"
                End If
            End If
            ' With the default folder, "Home.master" gives "../Master Pages/Home.master".
            ' Path.Combine may insert backslashes, which the Replace turns into slashes.
            Dim MasterPageUrl As String = System.IO.Path.Combine("../", System.IO.Path.Combine(directoryName, fileName))
            Return MasterPageUrl.Replace("\", "/")
        End Function

        ''' <summary>
        ''' Follows the chain of master layouts through their cached XML definitions until it
        ''' reaches one without a MasterLayout. It then returns Small if that layout's DeviceSize is
        ''' "small" in any case, and Large otherwise. A layout that names a master takes the
        ''' master's size, and its own DeviceSize is not consulted. A null path, a file not in the
        ''' cache, or any exception while loading or querying gives Large.
        ''' </summary>
        Friend Shared Function GetDeviceSizeFromFilePath(ByVal cbfPath As String) As Cdf.Constants.DeviceSizeEnum
            If Not IsNothing(cbfPath) Then
                Try
                    Dim xmldoc As New XmlDocument
                    Dim cbfString As String
                    ' Every ".." becomes the application directory. So a layout value like
                    ' "../Master Pages/Home.master" turns into a full path with the host's
                    ' separators, then its ".xml" layout file.
                    cbfPath = cbfPath.Replace("..", SharedUtils.GetApplicationDirectory()).Replace("/", "\").Replace("\"c, Path.DirectorySeparatorChar)
                    'Short Circuit: Replace the .html with .xml before checking the cache
                    cbfPath = cbfPath.Replace(".html", ".xml").Replace(".master", ".xml")
                    'Verify that the Layout Definition is in the Cache
                    cbfString = CacheUtils.GetFile(cbfPath)
                    If cbfString Is Nothing Then
                        Return Cdf.Constants.DeviceSizeEnum.Large
                    End If
                    xmldoc.LoadXml(cbfString)
                    Dim cbfNavigator As XPath.XPathNavigator = xmldoc.CreateNavigator()
                    Dim xmlnsmanager As XmlNamespaceManager = New XmlNamespaceManager(cbfNavigator.NameTable)
                    ' The definition elements live in a namespace, so XPath queries need a prefix
                    ' bound to it. Both selects below use "cbf".
                    xmlnsmanager.AddNamespace("cbf", "http://www.galvavik.com/designer")
                    Dim masterLayout As XPath.XPathNavigator = cbfNavigator.SelectSingleNode("/cbf:ComponentDefinition/cbf:Self/cbf:MasterLayout", xmlnsmanager)
                    Dim parentMasterLayout As String = ""
                    Dim deviceSize As String = ""
                    Dim deviceSizeNode As XPath.XPathNavigator = cbfNavigator.SelectSingleNode("/cbf:ComponentDefinition/cbf:Self/cbf:DeviceSize", xmlnsmanager)


                    If masterLayout IsNot Nothing AndAlso masterLayout.Value <> "" Then
                        parentMasterLayout = masterLayout.Value
                    End If

                    If deviceSizeNode IsNot Nothing AndAlso deviceSizeNode.Value <> "" Then
                        deviceSize = deviceSizeNode.Value
                    End If
                    ' The parent's stored value goes through the same path mapping in the next
                    ' call, so a chain of any depth ends at the first layout without a master.
                    If parentMasterLayout <> "" Then
                        Return GetDeviceSizeFromFilePath(parentMasterLayout)
                    ElseIf deviceSize <> "" AndAlso deviceSize.ToLowerInvariant() = "small" Then
                        Return Cdf.Constants.DeviceSizeEnum.Small
                    End If
                Catch ex As Exception

                End Try
            End If
            Return Cdf.Constants.DeviceSizeEnum.Large
        End Function

        'Get a list of all the html templates with Panel Type as 'XML' in the designer.settings file for Theme = appinfo.settings Theme
        Friend Shared Function GetThirdPartyPanelTemplates() As PanelTemplate()
            ' Loads all panel templates for the application's Theme option and keeps those whose
            ' PanelType is "XML". The comparison uses invariant upper case, so any casing matches.
            ' No match gives an empty array.
            Dim appTheme As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
            Dim tmpls() As PanelTemplate
            tmpls = PanelTemplateManager.GetTemplatesByTheme(appTheme)
            Dim thirdPartyTmpls As New ArrayList()
            For Each tmpl As PanelTemplate In tmpls
                If StringUtils.InvariantUCase(tmpl.PanelType).Equals(StringUtils.InvariantUCase("XML")) Then
                    thirdPartyTmpls.Add(tmpl)
                End If
            Next
            Return thirdPartyTmpls.ToArray(GetType(PanelTemplate))
        End Function
        Friend Shared Function GetCodeCustomizationsPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Code Customizations", directoryName, fileName)
        End Function

        Friend Shared Function GetBaseClassesPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath(BASE_CLASSES, directoryName, fileName)
        End Function

        Friend Shared Function GetChartDllPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Chart Controls", directoryName, fileName)
        End Function

        Friend Shared Function GetReportDLLPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Report", directoryName, fileName)
        End Function

        Friend Shared Function GetBaseClassesCSPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("BaseClassesCS", directoryName, fileName)
        End Function

        Friend Shared Function GetApplicationInstallerPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("ApplicationInstaller", directoryName, fileName)
        End Function

        ''' <summary>
        ''' Points at the designer's own template folder rather than into the application.
        ''' </summary>
        Friend Shared Function GetCodeBehindTemplatePath() As String
            Return SharedUtils.GetDesignerPath("\CodeGenerator\Templates", "")
        End Function

        Friend Shared Function GetRestfulDllPath(ByVal directoryName As String, ByVal fileName As String) As String
            Return SharedUtils.GetCombinedPath("Restful", directoryName, fileName)
        End Function

        ''' <summary>
        ''' Returns "" for a missing upload, an empty file name or empty content. Otherwise it reads
        ''' the whole stream as text, using StreamReader's default UTF-8 decoding and byte order
        ''' mark detection.
        ''' </summary>
        Friend Shared Function HttpPostedFileToString(ByVal postedFile As System.Web.HttpPostedFile) As String
            If postedFile Is Nothing Then
                Return ""
            End If
            If postedFile.FileName = "" Or postedFile.ContentLength < 1 Then
                Return ""
            Else
                Dim sr As New System.IO.StreamReader(postedFile.InputStream)
                Dim retString As String = sr.ReadToEnd()
                Return retString
            End If
        End Function

        ''' <summary>
        ''' Turns text into an identifier-like name by deleting the listed punctuation and spaces,
        ''' splitting on them and joining with nothing. Characters not in the list, such as "-" or
        ''' "=", are kept. Example: "Order Date#1" gives "OrderDate1", "2nd item" gives
        ''' "Number2nditem", and text made only of listed characters gives "Component".
        ''' </summary>
        Friend Shared Function PrettyWord(ByVal word As String) As String

            Dim words() As String = word.Split("~!@#$%^&*()_+{}|:""<>?[]\;',./ ".ToCharArray)

            Dim output As String = String.Join("", words)

            If output = "" Then
                output = "Component"
            End If

            If IsNumeric(output.Chars(0)) Then
                output = "Number" & output
            End If

            Return output
        End Function


        'This routine translate design time template file name to ComponentDefinitionFile file name
        'Input:
        'TemplateName	--full path of design time template file
        'Return:
        'String		--full path of name of corresponding ComponentDefinitionFile file

        Friend Shared Function GetCDFNameFromTemplateName(ByVal TemplateName As String) As String
            ' Only the exact spellings ".html" and ".HTML" are replaced, anywhere in the path, so
            ' "Page.Html" is returned unchanged.
            Return TemplateName.Replace(".html", ".xml").Replace(".HTML", ".xml")
        End Function

        ''' <summary>
        ''' Returns False for the listed folders, which hold framework, data, style, editor or tool
        ''' content. Matching is on the single folder name, ignoring case, and any other name,
        ''' including "", is accepted.
        ''' </summary>
        Friend Shared Function IsValidPageDirectory(ByVal folderName As String) As Boolean
            Select Case StringUtils.InvariantLCase(folderName)
                Case StringUtils.InvariantLCase(BASE_CLASSES), StringUtils.InvariantLCase(BIN_DIR), StringUtils.InvariantLCase("DataAccess"), StringUtils.InvariantLCase("Data Access Layer"), StringUtils.InvariantLCase("doc"), StringUtils.InvariantLCase("Images"), StringUtils.InvariantLCase("Styles"), StringUtils.InvariantLCase("StoredProcedures"), StringUtils.InvariantLCase("_vti_cnf"), StringUtils.InvariantLCase("Web References"), StringUtils.InvariantLCase("TestConfiguration"), StringUtils.InvariantLCase("Troubleshooting"), StringUtils.InvariantLCase("App_GlobalResources"), StringUtils.InvariantLCase("AzManDemoStore"), StringUtils.InvariantLCase("FCKeditor"), StringUtils.InvariantLCase("CKEditor"), StringUtils.InvariantLCase("CuteSoft_Client")
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The name a database name is shown under: underscores and dashes become spaces and, with
        ''' splitWords, words run together in mixed case are split ("order_date" and "OrderDate"
        ''' give "Order Date", "CustomerID" gives "Customer ID"); each word starts in upper case.
        ''' </summary>
        Friend Shared Function ConvertDBNameToUIName(ByVal dbName As String, ByVal splitWords As Boolean) As String
            If dbName Is Nothing Then Return ""
            Dim name As String = dbName.Replace("_"c, " "c).Replace("-"c, " "c)
            If splitWords Then
                ' The first alternative splits a lower-case letter or digit from a following
                ' capital ("OrderDate", "Order2Date"). The second splits a run of capitals before
                ' its last capital when a lower-case letter follows, so "XMLParser" gives "XML
                ' Parser". A capital followed by a digit is not split.
                name = System.Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ")
            End If
            Dim words As New List(Of String)
            ' RemoveEmptyEntries drops the empty pieces left by repeated or leading separators, so
            ' "__order__id" gives "Order Id". Only the first letter of each word is changed, so
            ' "ORDER_ID" gives "ORDER ID".
            For Each word As String In name.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                words.Add(Char.ToUpperInvariant(word(0)) & word.Substring(1))
            Next
            Return String.Join(" ", words.ToArray())
        End Function

        Friend Shared Function ConvertFieldNameToDisplayName(ByVal fieldName As String, ByVal displayName As String, ByVal physicalTableAlias As String, ByVal tableType As String) As String
            ' "%LANRODEX_DEFAULT%" asks for a name built from the field. Any other value is returned
            ' unchanged.
            If displayName = "%LANRODEX_DEFAULT%" Then
                Dim fieldDisplayName As String = fieldName
                ' For a virtual table the physical table alias is put in front. Alias "Cust" and
                ' field "order_date" give "Cust order_date", then "Cust Order Date". The type
                ' comparison ignores case.
                If tableType.ToUpper(CultureInfo.InvariantCulture).Equals(Definition.TABLETYPES.VIRTUAL.ToString.ToUpper(CultureInfo.InvariantCulture)) Then
                    fieldDisplayName = physicalTableAlias & " " & fieldName
                End If
                Return CommonUtils.ConvertDBNameToUIName(fieldDisplayName, True)
            Else
                Return displayName
            End If
        End Function

        ''' <summary>
        ''' The application name is appended unchanged: "Shop" gives "LANRODEXRunningShop".
        ''' </summary>
        Friend Shared Function RunningApplicationFrameName(ByVal appName As String) As String
            ' "LANRODEXRunning" is used in code behind for accessing iframe element from body element and vice versa 
            ' to reload urls in iframe and body accordingly
            Return "LANRODEXRunning" & appName
        End Function

        Friend Shared Function encodeURL(ByVal URL As String) As String
            Dim retstr As String
            Dim parts() As String
            Dim i As Integer
            Dim beginChar As String

            Dim scheme As String = ""

            If URL.ToLower(CultureInfo.InvariantCulture).StartsWith("file:///") Then
                scheme = "file:///"
                URL = URL.Substring(scheme.Length)
            ElseIf URL.ToLower(CultureInfo.InvariantCulture).StartsWith("http://") Then
                scheme = "http://"
                URL = URL.Substring(scheme.Length)
            ElseIf URL.ToLower(CultureInfo.InvariantCulture).StartsWith("https://") Then
                scheme = "https://"
                URL = URL.Substring(scheme.Length)
            End If

            ' Backslashes are treated as separators, so Windows paths split into segments the same
            ' way URLs do.
            Dim TmpURL As String = URL.Replace("\", "/")
            parts = TmpURL.Split("/".ToCharArray())
            Dim part As String = ""
            retstr = ""
            beginChar = ""
            ' Taken after the scheme is removed, so for web URLs it is the first character of the
            ' host.
            If URL.Length > 0 Then
                beginChar = URL.Substring(0, 1)
            End If
            For i = 0 To parts.Length - 1
                part = parts(i)
                If retstr <> "" Then
                    retstr &= "/"
                End If
                ' The first segment (a host, drive or leading folder) is copied unencoded.
                If i = 0 Then
                    retstr &= part
                Else
                    If scheme = "file:///" Then
                        retstr &= System.Web.HttpContext.Current.Server.UrlPathEncode(System.Web.HttpContext.Current.Server.UrlPathEncode(part))
                    Else
                        ' UrlEncode writes a space as "+" and a literal "+" as "%2b", so the "+"
                        ' replacement below affects only encoded spaces.
                        retstr &= System.Web.HttpUtility.UrlEncode(part)
                    End If
                End If

            Next

            ' For file URLs the lower-case "%2b" becomes "%20".
            If scheme = "file:///" Then
                retstr = retstr.Replace("%2b", "%20")
            ElseIf (beginChar = "/") Or (scheme = "http://") Or (scheme = "https://") Then
                ' Instead of changing the "+"s to "%25b"s, change them straight to "%20"s
                ' to avoid having double encoded value.
                retstr = retstr.Replace("+", "%20")
            End If

            ' A relative path with no scheme gets its separators back as backslashes and keeps "+"
            ' for spaces: "Pages\My Page.aspx" gives "Pages\My+Page.aspx".
            If (beginChar <> "/") And (scheme <> "file:///") And (scheme <> "http://") And (scheme <> "https://") Then
                retstr = retstr.Replace("/", "\")
            End If
            retstr = scheme & retstr

            Return retstr
        End Function

        ''' <summary>
        ''' Maps an enum name to its display text by turning "_" into "." and dropping the first
        ''' character, so v4_5 gives "4.5". This relies on every member name starting with a single
        ''' letter.
        ''' </summary>
        Friend Shared Function FrameworkVersionDisplayString(ByVal version As DesignerSettings.WhichFrameworkVersion) As String
            Dim value As String = version.ToString.Replace("_", ".").Substring(1)
            Return value
        End Function

        ''' <summary>
        ''' Finds the Framework folder for a version under the InstallRoot value read from HKLM
        ''' Software\Microsoft\.NetFramework, switching between the 32-bit and 64-bit roots as
        ''' use64Bit asks. Returns Nothing when the root does not exist or no folder there starts
        ''' with the version's name.
        ''' </summary>
        Friend Shared Function GetFrameworkDirectory(ByVal version As DesignerSettings.WhichFrameworkVersion, Optional ByVal use64Bit As Boolean = False) As String
            'try to read the registry to find the .NET framework installation directory
            Dim frameworkRegKey As String = "Software\Microsoft\.NetFramework"
            Dim result As String = ""
            Using netFramework As RegistryKey = Registry.LocalMachine.OpenSubKey(frameworkRegKey, False)
                result = netFramework.GetValue("InstallRoot").ToString
            End Using
            Dim confirm As String = ""

            'check for x64 architecture
            'if present, replace with x86
            Dim pos As Integer
            pos = result.ToLower(CultureInfo.InvariantCulture).IndexOf("\framework64")
            If pos >= 0 Then
                Dim remainder As String = ""
                ' Skipping "\framework" plus two characters drops the "64":
                ' "C:\Windows\Microsoft.NET\Framework64\" gives
                ' "C:\Windows\Microsoft.NET\Framework\". The 32-bit root is used only if it exists
                ' and use64Bit is False.
                If result.Length > pos + "\framework".Length + 2 Then
                    remainder = result.Substring(pos + "\framework".Length + 2)
                End If

                confirm = result.Substring(0, pos + "\framework".Length) & remainder
                If Directory.Exists(confirm) AndAlso Not use64Bit Then
                    result = confirm
                End If
            End If

            ' Reached only when the root has no "\framework64". "64" is inserted after
            ' "\framework", so "...\Framework\" becomes "...\Framework64\".
            If use64Bit AndAlso pos = -1 Then
                'this is an x86 operating system
                ' append the 64
                pos = result.ToLower(CultureInfo.InvariantCulture).IndexOf("\framework")
                Dim remainder As String = ""
                If result.Length > pos + "\framework".Length Then
                    remainder = result.Substring(pos + "\framework".Length)
                End If
                result = result.Substring(0, pos + "\framework".Length) & "64" & remainder
            End If

            'point to correct version of the .NET framework
            Dim versionDir As String = ""
            Dim use45 As Boolean = False
            ' v4_0 and v4_5 share the folder "v4.0.30319". Only v4_0 sets use45, which makes an
            ' exact folder name match return at once.
            Select Case version
                Case DesignerSettings.WhichFrameworkVersion.v1_0
                    versionDir = "v1.0"
                Case DesignerSettings.WhichFrameworkVersion.v1_1
                    versionDir = "v1.1"
                Case DesignerSettings.WhichFrameworkVersion.v2_0
                    versionDir = "v2.0"
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                    versionDir = "v3.5"
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    versionDir = "v4.0.30319"
                    use45 = True
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    versionDir = "v4.0.30319"
            End Select

            'only look further if the directory was found
            If Directory.Exists(result) Then
                'find the directory
                Dim versions As String() = Directory.GetDirectories(result)

                'find the directory with the highest version - we'll select this one
                For indexA As Integer = 0 To versions.Length - 1
                    Dim info As DirectoryInfo = New DirectoryInfo(versions(indexA))
                    ' A prefix match, so "v2.0" matches "v2.0.50727".
                    If info.Name.StartsWith(versionDir) Then
                        'Give back the exact version if it is present
                        If use45 AndAlso String.Equals(info.Name, versionDir, StringComparison.InvariantCultureIgnoreCase) Then Return versions(indexA)

                        'at this point we've found our first directory with the right number
                        'so look some more
                        Dim tmp As Integer = indexA
                        ' Starting from the first match, indexB ends on the last matching folder
                        ' in the order Directory.GetDirectories returns, and that folder is
                        ' returned.
                        Dim indexB As Integer = indexA
                        For tmp = indexA To versions.Length - 1
                            info = New DirectoryInfo(versions(tmp))
                            If info.Name.StartsWith(versionDir) Then indexB = tmp
                        Next

                        Return versions(indexB)
                    End If
                Next
            End If
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
