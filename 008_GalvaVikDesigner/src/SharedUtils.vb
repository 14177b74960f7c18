Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Web.UI
Imports System.Collections.Generic
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Utils

''' <summary>
''' Being a Module, every member is shared and callable without qualification. The Private fields
''' below are process-wide caches, and nothing in this module ever resets them once filled.
''' </summary>
Public Module SharedUtils
    ''' <summary>
    ''' Style-sheet file names. The mobile constants hold the same names as the plain ones, so
    ''' mobile and desktop styles differ by folder and not by file name;
    ''' GetApplicationCurrentStyleDirectory appends " Mobile" to the theme folder name.
    ''' </summary>
    Public Const LEFT_TO_RIGHT_STYLE As String = "BaseStyles.LeftToRight.css"
    Public Const RIGHT_TO_LEFT_STYLE As String = "BaseStyles.RightToLeft.css"
    Public Const DEFAULT_STYLE As String = "BaseStyles.css"
    Public Const MOBILE_LEFT_TO_RIGHT_STYLE As String = "BaseStyles.LeftToRight.css"
    Public Const MOBILE_RIGHT_TO_LEFT_STYLE As String = "BaseStyles.RightToLeft.css"
    Public Const MOBILE_DEFAULT_STYLE As String = "BaseStyles.css"
    Public Const SHAREPOINT_THEME As String = "Inherited"
    Public Const SHAREPOINT2010_THEME As String = "Inherited2010"
    ''' <summary>
    ''' IsSharePointTheme and IsSharePoint2010Theme both require a file with this name in the theme
    ''' folder before they look at BaseStyles.css.
    ''' </summary>
    Public Const SHAREPOINT_CORE As String = "_Core.css"
    Public Const IMAGES_FOLDER As String = "Images"
    ''' <summary>
    ''' Folder names that are joined to the application folder or to the code root to build paths.
    ''' Some contain spaces, so they must be joined with Path.Combine or quoted wherever they reach
    ''' a command line.
    ''' </summary>
    Public Const THEME_DIR_NAME As String = "ApplicationThemes"
    Public Const APPLICATION_BIN As String = "Bin"
    Public Const APPLICATION_DOCUMENTATION As String = "doc"
    Public Const APPLICATION_STORED_PROCEDURES As String = "StoredProcedures"
    Public Const APPLICATION_WEB_REFERENCES As String = "Web References"
    Public Const APPLICATION_FRONT_PAGE_EXTENSIONS As String = "_vti_cnf"
    Public Const APPLICATION_TEMP As String = "Temp"
    Public Const IMPORTHELPER_TEMP_FILE As String = "ImportHelper.aspx"
    Public Const APPLICATION_TEST_CONFUGURATION As String = "TestConfiguration"
    Public Const APPLICATION_TROUBLESHOOTING As String = "Troubleshooting"
    Public Const APPLICATION_APP_CODE As String = "App_Code"
    Public Const APPLICATION_APP_DATA As String = "App_Data"
    Public Const APPLICATION_APP_THEMES As String = "App_Themes"
    Public Const APPLICATION_APP_RESOURCES As String = "App_GlobalResources"
    Public Const APPLICATION_REPORT As String = "Reports"
    ''' <summary>
    ''' Two data-layer folder names exist side by side. The second one contains spaces, which the
    ''' first does not.
    ''' </summary>
    Public Const APPLICATION_DATA_ACCESS_LAYER_2003 As String = "DataAccess"
    Public Const APPLICATION_DATA_ACCESS_LAYER_2005 As String = "Data Access Layer"
    Public Const APPLICATION_BUSINESS_LAYER As String = "Business Layer"
    Public Const CODE_PARSER As String = "CodeParser"
    Public Const CODE_PARSER_DATA As String = "LanguageGrammar"
    Public Const DESIGNER_STYLES As String = "Styles"
    Public Const DESIGNER_IMAGES As String = "Images"
    Public Const DESIGNER_HEADER_FOOTER As String = "Header and Footer"
    Public Const MASTER_PAGES As String = "Master Pages"
    Public Const DESIGNER_SHARED As String = "Shared"
    Public Const DESINGER_PAGES As String = "Pages"
    Public Const DESIGNER_MENUS As String = "Menu Panels"
    Public Const DESIGNER_SECURITY As String = "Security"
    Public Const DESIGNER_LANGUAGE As String = "Language"
    ''' <summary>
    ''' DESIGN_THEMES is the folder under the code root that holds one subfolder per theme.
    ''' GetAvailableThemeNames skips DESIGN_THEMES_COMMON inside it, and DESIGN_THEMES_THUMNAILS
    ''' inside each theme holds that theme's PageStyle preview image.
    ''' </summary>
    Public Const DESIGN_THEMES As String = "Design Themes"
    Public Const DESIGN_THEMES_COMMON As String = "Common"
    Public Const DESIGN_THEMES_THUMNAILS As String = "Thumbnails"
    Public Const CODE_CUSTOMIZATIONS As String = "Code Customizations"
    Public Const TOOLBOX_CONTROLS As String = "Toolbox Controls"
    Public Const APPLICATION_FCKEDITOR As String = "FCKeditor"
    Public Const APPLICATION_CKEDITOR As String = "CKEditor"
    Public Const APPLICATION_CUTEEDITOR As String = "CuteSoft_Client"
    Public Const APPLICATION_AZMANDEMOSTORE As String = "AzManDemoStore"
    ''' <summary>
    ''' Extensions are written without the dot, each wrapped in square brackets and run together in
    ''' one string, rather than as a list.
    ''' </summary>
    Public Const INVALID_PROJECT_FILES As String = "[sln][vbproj][csproj][vdproj][webinfo][vsdisco][msi][bat][rsp][scc][old][back]"
    ''' <summary>
    ''' Display names of page and panel styles. Some values differ from their constant names: for
    ''' example, ShowRecord holds "Record" and EditSelectRecordRecord holds "Select and Show Record
    ''' - editable detail record on side". Any comparison is against the value, so renaming a value
    ''' changes what matches.
    ''' </summary>
    Public Const AddOneRecord As String = "Add One Record"
    Public Const EditOneRecord As String = "Edit One Record"
    Public Const ViewOneRecord As String = "Show One Record"
    Public Const InformationDisplay As String = "Information Display"
    Public Const EditMultipleRecords As String = "Edit Multiple Records"
    Public Const ViewMultipleRecords As String = "Show Multiple Records"
    Public Const ShowTableRecord As String = "Show Table Record"
    Public Const EditTableRecord As String = "Edit Table Record"
    Public Const ShowDetailDetail As String = "Show Detail Detail"
    Public Const Gallery As String = "Gallery"
    Public Const ShowGallery As String = "Show Gallery"
    ''' <summary>
    ''' These two gallery values have no spaces, unlike ShowGallery's "Show Gallery".
    ''' DoFieldLabelsGoInRepeater(styleNm) compares against ShowGallerywithOverlaidText and against
    ''' a separate literal.
    ''' </summary>
    Public Const GallerywithOverlaidText As String = "GallerywithOverlaidText"
    Public Const ShowGallerywithOverlaidText As String = "ShowGallerywithOverlaidText"
    Public Const ViewAndEditMultipleRecords As String = "View And Edit Multiple Records"
    ''' <summary>
    ''' Formula panel identifiers, written as single words. Unlike the page-style names above, they
    ''' contain no spaces.
    ''' </summary>
    Public Const InitializeWhenInsertingRecord As String = "InitializeInsertingRecordFormulaPanel"
    Public Const InitializeWhenReadingRecord As String = "InitializeReadingRecordFormulaPanel"
    Public Const InitializeWhenUpdatingRecord As String = "InitializeUpdatingRecordFormulaPanel"
    Public Const ValidateWhenInsertingRecord As String = "ValidateInsertingRecordFormulaPanel"
    Public Const ValidateWhenUpdatingRecord As String = "ValidateUpdatingRecordFormulaPanel"
    Public Const DefaultValueFormulaPanel As String = "DefaultValueFormulaPanel"
    Public Const DFKAFormulaPanel As String = "DFKAFormulaPanel"
    Public Const BlankPanel As String = "Blank Panel"
    Public Const SignIn As String = "Sign In"
    Public Const SignOut As String = "Sign Out"
    Public Const Page As String = "Page"
    Public Const Header As String = "Header"
    Public Const Footer As String = "Footer"
    Public Const Generic As String = "Generic"
    Public Const MultipleTemplates As String = "Multiple Templates"
    Public Const BlankPage As String = "Blank Page"
    Public Const HeaderPage As String = "Page with Header and Menu"
    Public Const ShowTablePage As String = "Show Table Page"
    Public Const EditTablePage As String = "Edit Table Page"
    Public Const ShowTableScrolling As String = "Show Table - scrolling"
    Public Const Enhanced As String = "Enhanced"
    Public Const ShowTable As String = "Show Table"
    Public Const MobileReport As String = "Report Mobile"
    Public Const Basic As String = "Basic"
    Public Const ShowTablePlain As String = "Show Table - plain"
    Public Const EnhancedWithDetailBelow As String = "Enhanced with Detail below"
    Public Const ShowTableLabelonSide As String = "Show Table - detail table below"
    Public Const ShowSearchTable As String = "Search and Show"
    Public Const EditTableScrolling As String = "Edit Table - scrolling"
    Public Const EditTable As String = "Edit Table"
    Public Const AddRecord As String = "Add Record"
    Public Const EditRecord As String = "Edit Record"
    Public Const ShowRecord As String = "Record"
    Public Const AddRecordLabelonSide As String = "Add Record - detail table below"
    Public Const EditRecordLabelonSide As String = "Edit Record - detail table below"
    Public Const ShowRecordLabelonSide As String = "Show Record - detail table below"
    Public Const AddRecordDetailonSide As String = "Add Record - detail table on side"
    Public Const EditRecordDetailonSide As String = "Edit Record - detail table on side"
    Public Const ShowRecordDetailonSide As String = "Show Record - detail table on side"
    Public Const WebReport As String = "Web Report"
    Public Const TableInTable As String = "Table in Table - detail in same row"
    Public Const GroupBy As String = "Group By"
    Public Const RecordInsideTableRecordOnSameRow As String = "Record in Table - record in same row"
    Public Const RecordInsideTableRecordInColumn As String = "Record in Table - record in separate column"
    Public Const RecordInsideTableRecordOnSeperateRow As String = "Record in Table - record in separate row"
    Public Const ShowSelectRecord As String = "Select and Show Record"
    Public Const EditSelectRecord As String = "Select and Edit Record"
    Public Const ShowSearchRecord As String = "Search and Show Record"
    Public Const EditSearchRecord As String = "Search and Edit Record"
    Public Const ShowSelectRecordRecord As String = "Select and Show Record - detail record on side"
    Public Const EditSelectRecordRecord As String = "Select and Show Record - editable detail record on side"
    Public Const EmailableRecord As String = "Emailable-Printable Record"
    Public Const EmailableTable As String = "Emailable-Printable"
    Public Const SelectRec As String = "SelectRecord"
    Public Const SearchRec As String = "SearchRecord"
    Public Const XML As String = "XML"
    Public Const PanelStyleFILE_NAME As String = "PanelStyles"

    ''' <summary>
    ''' Only WebSite, WebApplicationForDotNet and WebApplicationForSharePoint have display strings.
    ''' GetAppTypeString maps the other members to an empty string, and GetAppTypeNum never returns
    ''' them.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Enum ApplicationProjectType
        WebSite
        WebApplicationForDotNet
        WebApplicationForSharePoint
        AutoencodingAppType
        Client
        Blank
        mlm
        DBWiz
        GenericXML
    End Enum

    ''' <summary>
    ''' Produces the display text that GetAppTypeNum parses back, so the three named types survive a
    ''' round trip. Any other member gives "", which GetAppTypeNum then rejects with an exception.
    ''' </summary>
    Public Function GetAppTypeString(appNum As ApplicationProjectType) As String
        Select Case appNum
            Case ApplicationProjectType.WebApplicationForDotNet
                Return "Web Application Project"
            Case ApplicationProjectType.WebSite
                Return "Web Site"
            Case ApplicationProjectType.WebApplicationForSharePoint
                Return "Web Application for SharePoint"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Spaces are stripped first and the comparison is case-sensitive. For example, "Web
    ''' Application for SharePoint" becomes "WebApplicationforSharePoint" and matches, while "web
    ''' site" becomes "website" and throws. A Nothing argument fails at Replace with a
    ''' NullReferenceException before any branch is reached.
    ''' </summary>
    Public Function GetAppTypeNum(appTypeStr As String) As ApplicationProjectType
        Dim typStr As String = appTypeStr.Replace(" ", "")
        If typStr = "WebApplicationProject" OrElse typStr = "WebApplication" Then
            Return ApplicationProjectType.WebApplicationForDotNet
        ElseIf typStr = "WebSite" Then
            Return ApplicationProjectType.WebSite
        ElseIf typStr = "WebApplicationforSharePoint" Then
            Return ApplicationProjectType.WebApplicationForSharePoint
        Else
            Dim ex As New System.Exception(appTypeStr + " is not a valid application type.")
            Throw ex
        End If
    End Function

#Region "Api"
    ''' <summary>
    ''' Win32 GetKeyState, bound through a Declare statement. A negative result means the high-order
    ''' bit is set, that is, the key is down as far as the calling thread's message state knows.
    ''' </summary>
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' Returns True when either of the two virtual-key codes reads as down. It polls the current
    ''' state only, so a key pressed and released between two calls goes unseen.
    ''' </summary>
    Public Function IsCtrlKeyDown() As Boolean
        ' If Ctrl-C is pressed, then we will stop the export/import/generate page.
        If GetKeyState(162) < 0 OrElse GetKeyState(163) < 0 Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "File System Functions"

    ''' <summary>
    ''' Expands a short (8.3) path into its long form, one component at a time. Dir is asked for
    ''' each growing prefix and returns the long name of that prefix's last component. Null, blank,
    ''' or any component that cannot be found gives "". The input must start with a drive prefix
    ''' such as "C:\", because scanning starts after it.
    ''' </summary>
    Public Function GetLongFilename(ByVal sShortName As String) As String
        Dim s As String = ""
        Dim LastStroke As Integer

        If IsNothing(sShortName) OrElse sShortName.Trim.Length < 1 Then
            Return ""
        End If

        sShortName = sShortName.Trim()
        ' Drops trailing backslashes so that exactly one can be appended below, which gives the
        ' loop a terminator after the last component. Length > 1 stops a lone "\" from being
        ' emptied.
        While sShortName.EndsWith("\") AndAlso sShortName.Length > 1
            sShortName = sShortName.Substring(0, sShortName.Length - 1)
        End While
        sShortName = sShortName + "\"
        ' The search starts at position 4, past "X:\", so the first slash found ends the first
        ' real component. For "C:\PROGRA~1\foo\" that slash is at position 12, and Left(…, 11) is
        ' "C:\PROGRA~1".
        LastStroke = InStr(4, sShortName, "\")


        While LastStroke
            Dim sLongName As String
            ' Passing the Hidden, System and Directory attributes lets Dir match hidden and system
            ' entries and folders as well as plain files. Dir returns just the entry's name, not
            ' its path.
            sLongName = Dir(Left(sShortName, LastStroke - 1), CType(FileAttribute.Hidden + FileAttribute.System + FileAttribute.Directory, FileAttribute))
            ' A single unresolved component ends the whole conversion with "", never a partly
            ' expanded path.
            If sLongName = "" Then GetLongFilename = "" : Exit Function
            s = s + "\" + sLongName
            LastStroke = InStr(LastStroke + 1, sShortName, "\")
        End While
        ' Rebuilds the path from the drive letter and colon plus each long name. Tracing
        ' "C:\PROGRA~1\foo": the loop yields "\Program Files" and then "\foo", and the result is
        ' "C:\Program Files\foo" when that is the folder's long name.
        Return Left(sShortName, 2) + s
    End Function

    ''' <summary>
    ''' Returns the whole file as text, or Nothing when the file does not exist. A modification time
    ''' in the future is reset before reading. Read errors propagate to the caller, because the Try
    ''' has only a Finally.
    ''' </summary>
    Public Function GetFileContent(ByVal path As String) As String
        Dim sr As StreamReader = Nothing
        Try
            ' Check whether file exists
            If Not File.Exists(path) Then
                Return Nothing
            End If

            ' Before reading, update datetime if in future
            UpdateDateIfInFuture(path)

            ' Create an instance of StreamReader to read from a file
            sr = New StreamReader(path, System.Text.Encoding.UTF8)
            ' The reader decodes as UTF-8 unless the file begins with a byte-order mark, which
            ' StreamReader detects and follows by default.
            Return sr.ReadToEnd()
        Finally
            ' Any error while closing is swallowed, so a close failure can never hide the returned
            ' text or the original exception.
            If Not IsNothing(sr) Then
                Try
                    sr.Close()
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Like GetFileContent, but rebuilds the text line by line in a StringBuilder. Every line
    ''' ending becomes Environment.NewLine, and a final line ending is dropped. For example, a file
    ''' "a\r\nb\n" yields "a" + NewLine + "b". A missing file gives Nothing.
    ''' </summary>
    Public Function GetFileStringBuilder(ByVal path As String) As StringBuilder
        Dim sr As StreamReader = Nothing
        Try
            ' Check whether file exists
            If Not File.Exists(path) Then
                Return Nothing
            End If

            ' Before reading, update datetime if in future
            UpdateDateIfInFuture(path)

            sr = New StreamReader(path, System.Text.Encoding.UTF8)
            Dim sb As New StringBuilder()
            Do
                ' ReadLine strips the line terminator. On an empty file it returns Nothing, which
                ' appends nothing, and EndOfStream then ends the loop with an empty builder.
                sb.Append(sr.ReadLine())
                ' The end-of-stream check comes before AppendLine, so a separator is only ever
                ' written between two lines, never after the last.
                If sr.EndOfStream Then Exit Do
                sb.AppendLine()


            Loop

            Return sb
        Finally
            If Not IsNothing(sr) Then
                Try
                    sr.Close()
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Clamps a last-write time that lies ahead of the local clock to now, and returns the
    ''' resulting last-write time. A null or empty path, or a missing file, returns Date.MinValue
    ''' and changes nothing. Both readers call this before opening a file.
    ''' </summary>
    Public Function UpdateDateIfInFuture(ByVal path As String) As DateTime
        If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then
            Return Date.MinValue
        End If

        'Proactively check the clock skew
        If DateTime.Now < File.GetLastWriteTime(path) Then
            ' Read-only files are made writable just long enough to set the time, then marked
            ' read-only again, so the attribute the caller sees is unchanged.
            If BaseClasses.Utils.FileUtils.IsFileHasAttributes(path, FileAttributes.ReadOnly) Then
                BaseClasses.Utils.FileUtils.SetFileReadOnly(path, False)
                File.SetLastWriteTime(path, DateTime.Now)
                BaseClasses.Utils.FileUtils.SetFileReadOnly(path, True)
            Else
                'File maybe is being used by another process. There is no reason to set its attributes.
                File.SetLastWriteTime(path, DateTime.Now)
            End If
        End If

        ' The time is read again rather than reused, so the caller gets what the file system
        ' actually stored after any change.
        Return File.GetLastWriteTime(path)
    End Function

    ''' <summary>
    ''' Maps a name to an Encoding, ignoring case. Null, empty and unknown names all fall back to
    ''' UTF8, so "utf-8" and "utf-16" also give UTF8, since neither matches a case. "unicode" is the
    ''' only name that selects UTF-16 little-endian.
    ''' </summary>
    Public Function GetEncodingFromString(ByVal encodingName As String) As System.Text.Encoding
        If String.IsNullOrEmpty(encodingName) Then
            Return System.Text.Encoding.UTF8
        End If

        Select Case encodingName.ToLowerInvariant()
            Case "utf8"
                Return System.Text.Encoding.UTF8
            Case "utf32"
                Return System.Text.Encoding.UTF32
            Case "utf7"
                Return System.Text.Encoding.UTF7
            Case "ascii"
                Return System.Text.Encoding.ASCII
            Case "unicode"
                Return System.Text.Encoding.Unicode
            Case Else
                Return System.Text.Encoding.UTF8
        End Select
    End Function

    ''' <summary>
    ''' Write text to a text file.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <param name="text"></param>
    ''' <param name="append"></param>
    ''' <param name="canOverride">
    ''' Allow others to override this file or not. 
    ''' If multiple settings use this and the file is not allowed to override, then the file content will change and change.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub WriteTextFile(ByVal filename As String, ByVal text As String, Optional ByVal append As Boolean = False, Optional ByVal canOverride As Boolean = True,
                                    Optional ByVal encodingString As String = "UTF8")
        ' The folder is what precedes the last separator, \ or /. A bare file name gives an empty
        ' dir, and CreateDirectory throws before anything is written.
        Dim dir As String = Left(filename, Math.Max(InStrRev(filename, "\"), InStrRev(filename, "/")))
        ' The folder is created on demand. The loop below then opens, writes and closes the file,
        ' trying up to eleven times with one-second pauses, and finally evicts the file from
        ' CacheUtilsCommon.
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        ' Create an instance of StreamWriter.
        Dim bSaved As Boolean = False
        ' Kept outside the Try so that the Catch can close a writer left open by a failed Write or
        ' Flush before the next attempt.
        Dim sw As StreamWriter = Nothing
        Dim tryTime As Integer = 0
        Do Until bSaved
            Try
                'Remove read only. Unfortunately StreamWriter doesn't work with readonly settings.
                If canOverride Then
                    ' With canOverride, the read-only attribute is cleared on every attempt before
                    ' opening. Without it, an existing read-only file is left untouched.
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                Else
                    'If file is readonly, then don't override.
                    If File.Exists(filename) Then
                        Dim attributes As FileAttributes = File.GetAttributes(filename)
                        If (attributes And FileAttributes.ReadOnly) > 0 Then
                            ' This early Return skips both the write and the cache eviction, and
                            ' the caller gets no sign that nothing was written.
                            Return
                        End If
                    End If
                End If

                'Open the stream.
                sw = New StreamWriter(filename, append, GetEncodingFromString(encodingString))
                ' Writes the whole text in one call. With append False the file is truncated
                ' first; with append True the text goes after the existing content.
                sw.Write(text)
                sw.Flush()

                'close the stream
                sw.Close()
                bSaved = True
            Catch ex As Exception
                Try
                    If Not IsNothing(sw) Then
                        sw.Close()
                    End If
                Catch
                End Try
                ' Trace of the retries: tryTime is 0 on the first failure and rises by one after
                ' each one-second sleep. The eleventh failure finds tryTime = 10 and rethrows the
                ' last exception, so a locked file blocks for about ten seconds before the caller
                ' sees an error.
                If tryTime >= 10 Then
                    Throw ex
                End If

                Threading.Thread.Sleep(1000)
                tryTime += 1
            End Try

        Loop
        'The file might be changed. So remove the cache to make it reload.
        Try
            ' Eviction failures are ignored, because the file itself is already written at this
            ' point.
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Do not use .OuertXml to get string, because it may remove some empty space which is important to code customization.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <param name="xmlDoc"></param>
    ''' <remarks></remarks>
    Public Sub WriteXmlFile(ByVal filename As String, ByVal xmlDoc As XmlDocument)
        ' Same folder derivation as WriteTextFile: everything up to the last "\" or "/". A bare
        ' file name leaves the folder empty, and CreateDirectory throws.
        Dim dir As String = Left(filename, Math.Max(InStrRev(filename, "\"), InStrRev(filename, "/")))
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        'Remove read only. Unfortunately StreamWriter doesn't work with readonly settings.
        BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
        ' XmlDocument.Save creates or replaces the file. It takes its encoding from the document's
        ' XML declaration when one is present, and falls back to UTF-8 otherwise.
        xmlDoc.Save(filename)

        'The file might be changed. So remove the cache to make it reload.
        Try
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts every file under the application folder, recursively. A missing or unset folder, or
    ''' any exception such as denied access in a subfolder, gives 0, so a 0 does not tell an empty
    ''' tree from a failure.
    ''' </summary>
    Public Function GetApplicationFilesCount() As Integer
        Try
            Dim dir As String = GetApplicationDirectory()
            If dir Is Nothing OrElse dir = "" OrElse Not Directory.Exists(dir) Then
                Return 0
            End If
            Dim files() As String = Directory.GetFiles(dir, "*", SearchOption.AllDirectories)
            Return files.Length
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Write an xmlDocument to xml file. Line operations, e.g. saving edited file, but finally not applying, will also remove and reload the xml document cache
    ''' This function runs very slowly. Don't call it unless you need to refresh the page.cs/ascx.designer.cs.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <param name="xmlDoc"></param>
    ''' <remarks></remarks>
    Public Sub WriteXmlFile(ByVal filename As String, ByVal xmlDoc As XmlDocument, ByVal enc As System.Text.Encoding)
        ' Overload that writes through an XmlTextWriter with an explicit encoding. The folder
        ' derivation, read-only clearing and cache eviction are the same as in the two-argument
        ' version.
        Dim dir As String = Left(filename, Math.Max(InStrRev(filename, "\"), InStrRev(filename, "/")))
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        'Remove read only. Unfortunately StreamWriter doesn't work with readonly settings.
        BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
        Dim writer As xmlTextWriter = Nothing
        Try
            ' FileMode.Create truncates an existing file, so content that is longer than the new
            ' output does not remain at the end.
            Dim s As System.IO.Stream = New System.IO.FileStream(filename, IO.FileMode.Create)
            ' XmlTextWriter defaults to no indentation, so whitespace nodes held in the document
            ' are written out as they are and none are added.
            writer = New xmlTextWriter(s, enc)
            xmlDoc.WriteTo(writer)
            writer.Flush()
        Finally
            If Not IsNothing(writer) Then
                ' Closing the writer also closes the FileStream it wraps, which releases the file
                ' before the cache is evicted.
                writer.Close()
            End If
        End Try

        'The file might be changed. So remove the cache to make it reload.
        Try
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copy one directory recursively. It does not overwrite existing files.
    ''' </summary>
    ''' <param name="sourceDirName"></param>
    ''' <param name="destDirName"></param>
    ''' <param name="copySubDirs"></param>
    ''' <remarks></remarks>
    Public Sub DirectoryCopy(ByVal sourceDirName As String, ByVal destDirName As String, ByVal copySubDirs As Boolean)
        ' Get the subdirectories for the specified directory.
        Dim dir As DirectoryInfo = New DirectoryInfo(sourceDirName)
        Dim dirs() As DirectoryInfo = dir.GetDirectories

        If Not dir.Exists Then
            Throw New DirectoryNotFoundException("Source directory does not exist or could not be found: " & sourceDirName)
        End If

        ' If the destination directory does not exist, create it.
        If Not Directory.Exists(destDirName) Then
            ' A missing destination is created, including any missing parents. The recursive calls
            ' below depend on this to create each destination subfolder.
            Directory.CreateDirectory(destDirName)
        End If


        ' Get the files in the directory and copy them to the new location.
        Dim files() As FileInfo = dir.GetFiles()
        ' Only files directly in this folder are copied here. Overwrite is off, so a file already
        ' at the destination makes CopyTo throw an IOException. That stops the whole copy, and
        ' files copied before it stay in place.
        For Each sourceFile As FileInfo In files
            Dim destFilename As String = Path.Combine(destDirName, sourceFile.Name)
            'Copy the file without overwriting an existing one.
            sourceFile.CopyTo(destFilename, False)
        Next

        ' If copying subdirectories, copy them and their contents to new location.
        If copySubDirs Then
            ' Each subfolder recurses with the same flag. For example, copying A to B where A
            ' contains x\y.txt creates B\x in the nested call and then copies y.txt into it.
            For Each subdir As DirectoryInfo In dirs
                Dim destSubDirName As String = Path.Combine(destDirName, subdir.Name)
                DirectoryCopy(subdir.FullName, destSubDirName, copySubDirs)
            Next
        End If
    End Sub

    '------------------------------------------------------------------
    '
    ' GetFileCount
    '
    ' Return the number of files in a drive or folder.
    '------------------------------------------------------------------
    Public Function GetFileCount(ByVal PathName As String) As Long
        ' Uses the COM Scripting runtime's FileSystemObject. Files.Count covers only files
        ' directly in the folder; subfolders and their contents are not counted.
        Dim fso As Scripting.FileSystemObject


        fso = New Scripting.FileSystemObject

        ' A path that is not an existing folder, or an error while opening it, gives 0.
        If fso.FolderExists(PathName) Then
            ' Processing a folder.
            ' Get the folder object associated with the real path.
            Dim fld As Scripting.Folder
            Try
                fld = fso.GetFolder(PathName)

                ' Return the number of files in the folder.
                GetFileCount = fld.Files.Count
            Catch ex As Exception
                GetFileCount = 0
            End Try

        Else
            ' Error -- PathName is not a folder or drive.
            Return 0
        End If
    End Function


#End Region


#Region "Get product files path"
    ''' <summary>
    ''' Holds the platform separator as a String. It is a public field, not a constant, so any
    ''' caller can reassign it.
    ''' </summary>
    Public PATHSEPR As String = Path.DirectorySeparatorChar


    ''' <summary>
    ''' Get the current application home directory.
    ''' </summary>
    ''' <returns>Application directory.</returns>
    ''' <remarks></remarks>
    Public Function GetApplicationDirectory() As String
        ' Every application-relative path below starts from this session value. When it is unset,
        ' GetApplicationPath returns "" while the concatenating helpers return paths that begin
        ' with a bare "\".
        Return SessionState.ItemAsString("AppDirectory")
    End Function
    Public Function GetImportHelperFullName() As String
        ' Plain concatenation with no check. An unset application folder gives
        ' "\Temp\ImportHelper.aspx".
        Return GetApplicationDirectory() & "\Temp\ImportHelper.aspx"
    End Function
    ''' <summary>
    ''' Joins the application folder, a directory and a file name. A non-empty appDirPath replaces
    ''' the session folder. For example, with folder "C:\App", ("\Styles\", "BaseStyles.css") gives
    ''' "C:\App\Styles\BaseStyles.css". Returns "" when no folder is known.
    ''' </summary>
    Public Function GetApplicationPath(directoryName As String, fileName As String, Optional appDirPath As String = "") As String
        Dim appDir As String = GetApplicationDirectory()
        If String.IsNullOrEmpty(appDirPath) = False Then
            appDir = appDirPath
        End If

        Dim dirName As String = ""
        If Not directoryName Is Nothing AndAlso directoryName.Trim() <> "" Then
            ' Backslashes are trimmed from the directory because Path.Combine would otherwise
            ' treat a leading one as rooted and drop the application folder. fileName is used as
            ' given, so it must not start with a backslash.
            dirName = directoryName.Trim("\"c)
        End If

        Dim fName As String = ""
        If Not fileName Is Nothing AndAlso fileName.Trim() <> "" Then
            fName = fileName
        End If

        If Not IsNothing(appDir) AndAlso appDir.Trim() <> "" Then
            Return Path.Combine(Path.Combine(appDir, dirName), fName)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Picks the App_Themes folder of the current application that holds a theme's BaseStyles.css.
    ''' For a theme with a Variations folder, the color names come from GetCameleonThemeColors;
    ''' otherwise the theme name itself is used. IsMobile appends " Mobile" to the folder name.
    ''' </summary>
    Public Function GetApplicationCurrentStyleDirectory(ByVal apptheme As String, ByVal IsMobile As Boolean) As String

        Dim appStyleDir As String = ""
        Dim appStyleFile As String = "\BaseStyles.css"
        Dim entireThemeColorList As New List(Of String)
        If SharedUtils.IsCameleonTheme(apptheme) Then
            entireThemeColorList = GetCameleonThemeColors(apptheme)
        Else
            entireThemeColorList.Add(apptheme)
        End If

        ' Only the first entry is tested: a hit returns its folder, and a miss leaves the loop at
        ' once. With colors "Red" and "Green", only "<app>\App_Themes\Red\BaseStyles.css" is
        ' checked.
        For Each colorTheme As String In entireThemeColorList
            If IsMobile Then
                colorTheme = colorTheme + " Mobile"
                appStyleFile = "\BaseStyles.css"
            End If
            appStyleDir = GetApplicationDirectory() & "\App_Themes\" & colorTheme
            If IO.File.Exists(appStyleDir + appStyleFile) Then
                Return appStyleDir
            Else
                Exit For
            End If
        Next
        If IsMobile Then
            apptheme = apptheme + " Mobile"
        End If
        ' The fallback is returned without checking that it exists. For theme "Blue" with
        ' IsMobile, the result is "<app>\App_Themes\Blue Mobile".
        Return GetApplicationThemesDirectory() + "\" + apptheme
    End Function

    ''' <summary>
    ''' Plain concatenation, so an unset application folder yields "\App_Themes".
    ''' </summary>
    Public Function GetApplicationThemesDirectory() As String
        Return GetApplicationDirectory() & "\App_Themes"
    End Function


    ''' <summary>
    ''' Cache for GetCodePath. It stays Nothing until the first successful call; a failed call
    ''' throws and leaves it unset.
    ''' </summary>
    Private _codePath As String = Nothing

    ''' <summary>
    ''' Finds the product's code root from where the running assembly lives. It climbs to the
    ''' nearest ancestor whose full path ends in "bin" (any case), then goes two levels higher. For
    ''' "C:\P\Studio\Designer\Bin\x.dll", the Bin folder leads to "C:\P\Studio" through Designer.
    ''' Throws if any step runs out of parents.
    ''' </summary>
    Public Function GetCodePath() As String
        If Not IsNothing(_codePath) Then
            Return _codePath
        End If

        Dim location As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        'Find the directory that contains Bin
        Dim current As DirectoryInfo = Directory.GetParent(location)
        ' The match is on the end of the full path, so any folder name ending in those three
        ' letters stops the climb.
        While Not IsNothing(current) AndAlso Not current.FullName.ToLower.EndsWith("bin")
            current = current.Parent
        End While
        If IsNothing(current) Then
            Throw New Exception(location & " Invalid Code Path in Designer")
        End If

        'Find the IS studio 
        current = current.Parent
        If IsNothing(current) Then
            Throw New Exception(location & " Invalid Code Path in Designer")
        End If

        'Find the directory that contains IS studio
        current = current.Parent
        If IsNothing(current) Then
            Throw New Exception(location & " Invalid Code Path in Designer")
        End If

        ' Cached after the first success, because every designer and theme path below goes through
        ' here.
        _codePath = current.FullName
        Return _codePath
    End Function

    ''' <param name="mainDirectoryName">For example, Designer, or BaseClasses, or BizLogic</param>
    ''' <param name="subDirectoryName">Sub directory under the main directory</param>
    ''' <param name="fileName">Sub directory and the file name.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCombinedPath(ByVal mainDirectoryName As String, ByVal subDirectoryName As String, ByVal fileName As String) As String
        ' Builds codeRoot\main\sub\file, skipping any part that is Nothing or empty. For example,
        ' (DESIGN_THEMES, "Riesling", "Thumbnails\PageStyle.png") gives codeRoot\Design
        ' Themes\Riesling\Thumbnails\PageStyle.png.
        Dim codePath As String = GetCodePath()

        If Not IsNothing(mainDirectoryName) AndAlso mainDirectoryName <> "" Then
            ' Each part has its backslashes trimmed because Path.Combine drops everything
            ' before a part that starts with a backslash; the others become this host's separator. Parts that are Nothing or empty are
            ' skipped.
            codePath = Path.Combine(codePath, mainDirectoryName.Trim("\"c).Replace("\"c, Path.DirectorySeparatorChar))
        End If

        If Not IsNothing(subDirectoryName) AndAlso subDirectoryName <> "" Then
            codePath = Path.Combine(codePath, subDirectoryName.Trim("\"c).Replace("\"c, Path.DirectorySeparatorChar))
        End If

        ' Only the file name is tested after trimming whitespace, so a blank-only file name is
        ' skipped. A blank-only directory name is still combined.
        If Not fileName Is Nothing AndAlso fileName.Trim() <> "" Then
            codePath = Path.Combine(codePath, fileName.Trim("\"c).Replace("\"c, Path.DirectorySeparatorChar))
        End If

        Return codePath
    End Function

    Public Function GetDesignerPath(ByVal directoryName As String, ByVal fileName As String) As String
        ' Shorthand for paths under the code root's Designer folder.
        Return GetCombinedPath("Designer", directoryName, fileName)
    End Function

    Public Function GetAppWzdOptionsPath(ByVal directoryName As String,
                                            ByVal fileName As String) As String
        ' In VB, = "" is also true for Nothing, so both select the theme named by the Theme
        ' designer setting, or "Riesling" when that setting is unset.
        If directoryName = "" Then
            If DesignerSettings.GetSetting("Theme", Nothing) Is Nothing Then
                Return GetCombinedPath(DESIGN_THEMES, "Riesling", fileName)
            Else
                Return GetCombinedPath(DESIGN_THEMES, DesignerSettings.GetSetting("Theme", Nothing), fileName)
            End If
        Else
            Return GetCombinedPath(DESIGN_THEMES, directoryName, fileName)
        End If
    End Function

    Public Function GetDesignThemesPath(ByVal directoryName As String,
                                               ByVal fileName As String) As String
        ' With ("", "") this returns the Design Themes folder itself, which GetAvailableThemeNames
        ' lists and the no-image helpers use for their files.
        Return GetCombinedPath(DESIGN_THEMES, directoryName, fileName)
    End Function

    ''' <summary>
    ''' Recognizes a SharePoint theme by its files alone. The theme folder, _Core.css and a
    ''' non-empty BaseStyles.css must all exist, and the CSS must contain four fixed markers.
    ''' Missing pieces give False, not an error.
    ''' </summary>
    Public Function IsSharePointTheme(ByVal themeName As String) As Boolean
        Dim themePath As String = GetDesignThemesPath(themeName, "")
        If Not Directory.Exists(themePath) Then
            Return False
        End If
        Dim coreCssFilePath As String = Path.Combine(themePath, SHAREPOINT_CORE)
        If Not File.Exists(coreCssFilePath) Then
            Return False
        End If

        Dim baseCssFilePath As String = Path.Combine(themePath, "BaseStyles.css")
        If Not File.Exists(baseCssFilePath) Then
            Return False
        End If

        Dim baseCssfile As String = File.ReadAllText(baseCssFilePath)
        If String.IsNullOrEmpty(baseCssfile) Then
            Return False
        End If

        ' String.IndexOf(String) is case-sensitive, so each marker must appear with exactly this
        ' casing; all four must be present.
        If baseCssfile.IndexOf("/_layouts/") < 0 OrElse _
           baseCssfile.IndexOf("{ProjectTemplate}") < 0 OrElse _
           baseCssfile.IndexOf("ms-topnavselected") < 0 OrElse _
           baseCssfile.IndexOf("ms-topNavHover") < 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same checks as IsSharePointTheme plus a fifth marker, so every theme this accepts is also
    ''' accepted there. GetAvailableThemeNames tests both when it excludes SharePoint themes.
    ''' </summary>
    Public Function IsSharePoint2010Theme(ThemeName As String) As Boolean
        Dim themePath As String = GetDesignThemesPath(ThemeName, "")
        If Not Directory.Exists(themePath) Then
            Return False
        End If
        Dim coreCssFilePath As String = Path.Combine(themePath, SHAREPOINT_CORE)
        If Not File.Exists(coreCssFilePath) Then
            Return False
        End If

        Dim baseCssFilePath As String = Path.Combine(themePath, "BaseStyles.css")
        If Not File.Exists(baseCssFilePath) Then
            Return False
        End If

        Dim baseCssfile As String = File.ReadAllText(baseCssFilePath)
        If String.IsNullOrEmpty(baseCssfile) Then
            Return False
        End If

        If baseCssfile.IndexOf("/_layouts/") < 0 OrElse _
           baseCssfile.IndexOf("{ProjectTemplate}") < 0 OrElse _
           baseCssfile.IndexOf("ms-topnavselected") < 0 OrElse _
           baseCssfile.IndexOf("ms-topNavHover") < 0 OrElse _
           baseCssfile.IndexOf("ms-rteImage-4") < 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Compares the family from Defaults.xml with MODERN_STYLE_FAMILY, ignoring case. A theme
    ''' without Defaults.xml counts as Classic and therefore gives False.
    ''' </summary>
    Public Function IsModernFamily(ThemeName As String) As Boolean
        Dim styleFamily As String = GetThemeFamily(ThemeName)
        If styleFamily.ToUpperInvariant = MODERN_STYLE_FAMILY.ToUpperInvariant() Then
            Return True
        End If
        Return False
    End Function

    Public Function IsClassicFamily(ThemeName As String) As Boolean
        Dim styleFamily As String = GetThemeFamily(ThemeName)
        If styleFamily.ToUpperInvariant = CLASSIC_STYLE_FAMILY.ToUpperInvariant() Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern as IsModernFamily, but reads PageStyleCategory. An absent category falls back
    ''' to "Classic", so it never equals ModernGrid.
    ''' </summary>
    Public Function IsModernGrid(ThemeName As String) As Boolean
        Dim styleFamily As String = GetThemeCategory(ThemeName)
        If styleFamily.ToUpperInvariant = SharedUtils.MODERN_GRID_STYLE_CATEGORY.ToUpperInvariant() Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks the current application's Theme option at the large device size. With no
    ''' AppInfoSettings.Current it returns True.
    ''' </summary>
    Public Function IsModernFamily() As Boolean
        Dim styleFamily As String = ""
        If IsNothing(AppInfoSettings.Current) Then
            Return True
        End If

        styleFamily = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)
        Return SharedUtils.IsModernFamily(styleFamily)

    End Function

    ''' <summary>
    ''' Same as the parameterless IsModernFamily, including True when no settings are loaded.
    ''' </summary>
    Public Function IsModernGrid() As Boolean
        Dim styleFamily As String = ""
        If IsNothing(AppInfoSettings.Current) Then
            Return True
        End If

        styleFamily = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)
        Return SharedUtils.IsModernGrid(styleFamily)
    End Function

    ''' <summary>
    ''' True only for a Modern-family application whose ModernLabelsInRepeaters option, under
    ''' NewPageOptions/PageCommonOptions, equals "Inside Repeater" ignoring case. Missing settings
    ''' give False.
    ''' </summary>
    Public Function DoFieldLabelsGoInRepeater() As Boolean
        If Not IsModernFamily() Then
            Return False
        End If
        If IsNothing(AppInfoSettings.Current) Then
            Return False
        End If

        Dim cbLabelString As String = AppInfoSettings.Current.GetOptionString("ModernLabelsInRepeaters", "NewPageOptions/PageCommonOptions", "", DeviceSizeEnum.Large)
        Return cbLabelString.ToUpperInvariant().Equals("Inside Repeater".ToUpperInvariant())
    End Function

    ''' <summary>
    ''' Per-style variant. The family test uses the current application's theme, not the style, and
    ''' it runs before any style check.
    ''' </summary>
    Public Function DoFieldLabelsGoInRepeater(styleNm As String) As Boolean
        If Not IsModernFamily() Then
            Return False
        End If

        ' The literal "ShowGallery" here has no space, unlike the ShowGallery constant ("Show
        ' Gallery"), so only exactly that spelling or ShowGallerywithOverlaidText short-circuits
        ' to True.
        If styleNm.Equals("ShowGallery") OrElse styleNm.Equals(ShowGallerywithOverlaidText) Then
            Return True
        End If

        Dim cbLabelString As String
        Dim isInRepeaterFlag As Boolean = False
        Dim styleNmPath As String
        ' The style's own option path, prefixed with "NewPageOptions/", selects where
        ' ModernLabelsInRepeaters is read. This call needs AppInfoSettings.Current to be set.
        styleNmPath = Designer.AppInfoSettings.Current.GetPanelOptionPath(styleNm)
        Dim xPath As String
        xPath = "NewPageOptions/" & styleNmPath
        cbLabelString = Designer.AppInfoSettings.Current.GetOptionString("ModernLabelsInRepeaters", xPath, "", DeviceSizeEnum.Large)
        ' This overload looks for "Modern Fixed Width", not the "Inside Repeater" value the
        ' parameterless version tests; any other value gives False.
        If cbLabelString.ToUpperInvariant().Equals("Modern Fixed Width".ToUpperInvariant()) Then
            isInRepeaterFlag = True
        Else
            isInRepeaterFlag = False
        End If

        Return isInRepeaterFlag
    End Function

    ''' <summary>
    ''' A theme counts as having variations when its folder holds exactly one top-level subfolder
    ''' matched by the name "Variations". A missing theme folder gives False.
    ''' </summary>
    Public Function IsCameleonTheme(ByVal themeName As String) As Boolean
        Dim themePath As String = GetDesignThemesPath(themeName, "")
        If Not Directory.Exists(themePath) Then
            Return False
        End If
        Dim directories() As String
        directories = Directory.GetDirectories(themePath, "Variations", SearchOption.TopDirectoryOnly)
        If IsNothing(directories) OrElse directories.Length <> 1 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Lists the current application's App_Themes subfolders that belong to a theme. For a theme
    ''' with color variations, only folders named after one of its colors are kept; for any other
    ''' theme, all folders are kept. An empty theme name, a missing App_Themes, or an App_Themes
    ''' with no subfolders gives Nothing.
    ''' </summary>
    Public Function GetCameleonThemeSubDirectories(ByVal themeName As String) As List(Of String)

        If String.IsNullOrEmpty(themeName) Then Return Nothing

        Dim subFolders As New List(Of String)

        Dim cameleonColors As List(Of String) = GetCameleonThemeColors(themeName)
        Dim onlineDesigner As String = GetApplicationThemesDirectory()
        If Directory.Exists(onlineDesigner) Then
            Dim directories() As String
            directories = Directory.GetDirectories(onlineDesigner, "*", SearchOption.TopDirectoryOnly)
            If Not IsNothing(directories) AndAlso directories.Length > 0 Then
                For Each subFolder As String In directories
                    ' A Nothing or empty color list marks a theme without variations, so no
                    ' filtering is done.
                    If IsNothing(cameleonColors) OrElse cameleonColors.Count = 0 Then
                        'if this theme is not Cameleon theme, return all the folders.
                        subFolders.Add(subFolder)
                    Else
                        'if it is Cameleon theme, only return all the Cameleon folders.

                        Dim oDirInfo As New DirectoryInfo(subFolder)
                        If Not String.IsNullOrEmpty(oDirInfo.Name) Then
                            For Each strColor As String In cameleonColors
                                ' Lower-casing before removing " mobile" lets mobile folders match
                                ' too. With colors {"Red"}, folders "Red" and "Red Mobile" are
                                ' kept and "Blue" is dropped.
                                If strColor.ToLowerInvariant().Trim() = oDirInfo.Name.ToLowerInvariant().Trim().Replace(" mobile", "") Then
                                    subFolders.Add(subFolder)
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                Next
                Return subFolders
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the names of the subfolders of the theme's single Variations folder, in the order
    ''' the file system gives them. Returns Nothing, never an empty list, when the name is empty,
    ''' the theme folder is missing, Variations is not exactly one, or it has no subfolders.
    ''' </summary>
    Public Function GetCameleonThemeColors(ByVal themeName As String) As List(Of String)
        If String.IsNullOrEmpty(themeName) Then Return Nothing

        Dim directoryList As New List(Of String)

        Dim themePath As String = GetDesignThemesPath(themeName, "")
        If Not Directory.Exists(themePath) Then
            Return Nothing
        End If
        Dim directories() As String
        directories = Directory.GetDirectories(themePath, "Variations", SearchOption.TopDirectoryOnly)
        If IsNothing(directories) OrElse directories.Length <> 1 Then
            Return Nothing
        Else
            Dim subcates() As String
            ' The subfolder names themselves are the color names that the style-directory and
            ' subfolder helpers match against App_Themes folders.
            subcates = Directory.GetDirectories(directories(0), "*", SearchOption.TopDirectoryOnly)
            If Not IsNothing(subcates) AndAlso subcates.Length > 0 Then

                For Each colorPath As String In subcates
                    Dim oDirInfo As New DirectoryInfo(colorPath)
                    If Not String.IsNullOrEmpty(oDirInfo.Name) Then
                        directoryList.Add(oDirInfo.Name)
                    End If
                Next
                Return directoryList
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds codeRoot\Designer\DesignerUI\Images\dir\file. Only backslashes are trimmed here, and
    ''' separators are not converted the way GetCombinedPath converts them.
    ''' </summary>
    Public Function GetDesignerImages(ByVal directoryName As String,
                                             ByVal fileName As String) As String
        Dim codePath As String = GetCodePath()
        codePath = Path.Combine(codePath, "Designer\DesignerUI\Images")

        If Not IsNothing(directoryName) AndAlso directoryName <> "" Then
            codePath = Path.Combine(codePath, directoryName.Trim("\"c))
        End If

        If Not fileName Is Nothing AndAlso fileName.Trim() <> "" Then
            codePath = Path.Combine(codePath, fileName.Trim("\"c))
        End If

        Return codePath
    End Function

    ''' <summary>
    ''' Lazily filled cache of the running assembly's simple name.
    ''' </summary>
    Private _assemblyName As String = Nothing
    Public Function GetAssemblyName() As String
        If IsNothing(_assemblyName) Then
            _assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
        End If
        Return _assemblyName
    End Function

    ''' <summary>
    ''' Cache shared by the four version getters. Each of them fills it through GetVersion before
    ''' reading it.
    ''' </summary>
    Private _version As Version = Nothing
    Public Function GetVersion() As Version
        If IsNothing(_version) Then
            _version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        End If
        Return _version
    End Function

    Public Function GetVersionMajorMinor() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        Return _version.Major.ToString() & "." & _version.Minor.ToString
    End Function

    Public Function GetVersionMajorMinorBuild() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        Return _version.Major.ToString() & "." & _version.Minor.ToString & "." & _version.Build.ToString
    End Function

    Public Function GetVersionFull() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        Return _version.ToString
    End Function
    ''' <summary>
    ''' Each IsVS… function reduces to whether the matching Get…Directory returned a path.
    ''' </summary>
    Public Function IsVS2002Installed() As Boolean
        Return Not IsNothing(GetVS2002Directory())
    End Function
    Public Function IsVS2003Installed() As Boolean
        Return Not IsNothing(GetVS2003Directory())
    End Function

    ''' <summary>
    ''' Family and category values compared against Defaults.xml. GetAvailableThemeNames also skips
    ''' folders with exactly these names, so they are never listed as themes.
    ''' </summary>
    Public Const MODERN_STYLE_FAMILY As String = "Modern"
    Public Const CLASSIC_STYLE_FAMILY As String = "Classic"
    Public Const MODERN_GRID_STYLE_CATEGORY As String = "ModernGrid"

    ''' <summary>
    ''' GetAvailableThemeNames filters only on All, Modern and Classic. FluidiOs reaches its Case
    ''' Else, which skips every folder and yields an empty array.
    ''' </summary>
    Public Enum themeFamilyStyle
        All
        Modern
        Classic
        FluidiOs
    End Enum

    ' For Vs 2005, we need to check the registry entry of
    '    " HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\8.0"
    ' And the value of registry item "InstallDir" should exist and the directory should exist.
    Public Function IsVS2005Installed() As Boolean
        ' Relies on GetVS2005Directory, which returns a path only when both the registry value and
        ' the folder exist.
        Return Not IsNothing(GetVS2005Directory())
    End Function

    ' Gets the directory VS 2002 is installed in
    Public Function GetVS2002Directory() As String
        ' Special registry key for VS 2002
        Const Keyname As String = "Software\Microsoft\VisualStudio\7.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        ' Opens the HKLM key read-only. A missing key, a missing InstallDir value, or an
        ' InstallDir that is not an existing folder all give Nothing.
        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2002
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function

    ' Gets the directory VS 2003 is installed in
    Public Function GetVS2003Directory() As String
        ' Special registry key for VS 2003
        Const Keyname As String = "Software\Microsoft\VisualStudio\7.1"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2003
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function

    ' Gets the directory VS 2005 is installed in
    Public Function GetVS2005Directory() As String
        ' Special registry key for VS 2005
        Const Keyname As String = "Software\Microsoft\VisualStudio\8.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2005
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function


    Public Function IsVS2008Installed() As Boolean
        Return Not IsNothing(GetVS2008Directory())
    End Function
    ' For Vs 2008, we need to check the registry entry of
    '    " HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\9.0"
    ' And the value of registry item "InstallDir" should exist and the directory should exist.
    Public Function GetVS2008Directory() As String
        ' Special registry key for VS2008
        Const Keyname As String = "Software\Microsoft\VisualStudio\9.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2008
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Passes minInstallSize through to GetVS2010Directory, the only probe here with that extra
    ''' requirement.
    ''' </summary>
    Public Function IsVS2010Installed(Optional ByVal minInstallSize As Integer = 0) As Boolean
        Return Not IsNothing(GetVS2010Directory(minInstallSize))
    End Function
    ' For Vs 2010, we need to check the registry entry of
    '    " HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\10.0"
    ' And the value of registry item "InstallDir" should exist and the directory should exist.
    Public Function GetVS2010Directory(Optional ByVal minInstallSize As Integer = 0) As String
        ' Special registry key for VS2010
        Const Keyname As String = "Software\Microsoft\VisualStudio\10.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2010
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Dim files As String() = New String() {}
                ' Files are listed only when a minimum is asked for. With the default 0, the empty
                ' array passes, because 0 >= 0.
                If minInstallSize > 0 Then
                    files = System.IO.Directory.GetFiles(InstallDir)
                End If

                ' Counts only files directly in InstallDir. For example, with minInstallSize 5 and
                ' three files there, the result is Nothing even though the folder exists.
                If files.Length >= minInstallSize Then
                    Return InstallDir
                End If
            End If
        End If

        Return Nothing
    End Function

    Public Function IsVS2012Installed() As Boolean
        Return Not IsNothing(GetVS2012Directory())
    End Function
    Public Function GetVS2012Directory() As String
        ' Special registry key for VS2012
        Const Keyname As String = "Software\Microsoft\VisualStudio\11.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2012
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function

    Public Function IsVS2013Installed() As Boolean
        Return Not IsNothing(GetVS2013Directory())
    End Function
    Public Function GetVS2013Directory() As String
        ' Special registry key for VS2013
        Const Keyname As String = "Software\Microsoft\VisualStudio\12.0"

        ' Open the key
        Dim VSKey As Microsoft.Win32.RegistryKey

        VSKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Keyname, False)

        ' Check if key was successfully opened
        If Not IsNothing(VSKey) AndAlso (Not IsNothing(VSKey.GetValue("InstallDir"))) Then
            ' Receive installation path for VS2013
            Dim InstallDir As String = VSKey.GetValue("InstallDir").ToString()

            If System.IO.Directory.Exists(InstallDir) Then
                Return InstallDir
            End If
        End If

        Return Nothing
    End Function


#End Region


    ''' <summary>
    ''' HashTable for license features information, first bool says is the theme
    ''' enabled or not, second bool says is it professional theme or not, 
    ''' third bool says is it enterprise theme or not.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HashData() As Hashtable
        Get
            Return _myHashData
        End Get
        Set(ByVal value As Hashtable)
            _myHashData = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by the HashData setter. Values are Boolean arrays whose positions are read by
    ''' IsThemeEnabled and GetEditionForTheme, with keys in upper case.
    ''' </summary>
    Private _myHashData As Hashtable
    ''' <summary>
    ''' Per-theme caches for GetThemeFamily and GetThemeCategory, keyed by upper-case theme name.
    ''' They are created on first use and only gain entries for themes that have a Defaults.xml.
    ''' </summary>
    Private _themeFamilyHashTable As Hashtable = Nothing
    Private _themeCategoryHashTable As Hashtable = Nothing

    ''' <summary>
    ''' Reads position 0 of the theme's Boolean array. An unset table or an unlisted name gives
    ''' False, so every theme reads as disabled until HashData is set.
    ''' </summary>
    Private Function IsThemeEnabled(ByVal name As String) As Boolean
        'returns true if theme can be used otherwise returns false
        Dim hash As Hashtable = SharedUtils.HashData
        If IsNothing(hash) Then
            Return False
        End If
        Dim themeProp() As Boolean
        themeProp = hash(name.ToUpperInvariant)
        If IsNothing(themeProp) Then
            Return False
        End If
        Return themeProp(0)
    End Function

    ''' <summary>
    ''' Position 2 is checked before position 1, so {True, True, False} gives "Professional", {True,
    ''' False, False} gives "Trial", and any array with position 2 True gives "Enterprise".
    ''' </summary>
    Public Function GetEditionForTheme(ByVal name As String) As String
        Dim hash As Hashtable = SharedUtils.HashData
        If IsNothing(hash) Then
            'hash would be nothing only if registration service not returned theme info
            Return "Enterprise"
        End If
        'max of the edition is enterprise; it is not possible
        'that enterprise edition be true and theme be available in trial edition
        Dim themeProp() As Boolean
        themeProp = hash(BaseClasses.Utils.StringUtils.InvariantUCase(name))
        If IsNothing(themeProp) Then
            'hash entry can be nothing if the theme is in enable.xml but
            'still registration service did not return it.
            Return "Enterprise"
        ElseIf themeProp(2) Then
            Return "Enterprise"
        ElseIf themeProp(1) Then
            Return "Professional"
        Else
            Return "Trial"
        End If
    End Function

    ''' <summary>
    ''' Reads PageStyleFamily from the theme's Defaults.xml and caches the value under the
    ''' upper-case name. A theme without that file gets "Classic" without being cached, so the file
    ''' is checked again on every call. A name of Nothing fails at ToUpperInvariant.
    ''' </summary>
    Public Function GetThemeFamily(ByVal name As String) As String
        
        Dim nameUpperCase As String = name.ToUpperInvariant()
        Dim historyStyleFamily As String = CLASSIC_STYLE_FAMILY

        If IsNothing(_themeFamilyHashTable) Then
            _themeFamilyHashTable = New Hashtable
        End If

        If _themeFamilyHashTable.ContainsKey(nameUpperCase) Then
            Return _themeFamilyHashTable(nameUpperCase).ToString()
        End If
        Dim newThemeStyleFamily As String = CLASSIC_STYLE_FAMILY
        Dim defaultFile As String
        Dim defaultDocument As XmlDocument = New XmlDocument()
        ' With no resolver, Load does not fetch external DTDs or entities referenced by
        ' Defaults.xml. A malformed file still makes Load throw, and that exception propagates.
        defaultDocument.XmlResolver = Nothing

        defaultFile = GetCombinedPath(DESIGN_THEMES, name, "Defaults.xml")
        If System.IO.File.Exists(defaultFile) Then
            defaultDocument.Load(defaultFile)
            Dim defaultSecNodeList As XmlNodeList = defaultDocument.DocumentElement.ChildNodes()
            Dim themeFamilyFlag As Boolean = False
            For Each xmlSecNode As XmlNode In defaultSecNodeList
                If xmlSecNode.Name = "appSettings" Then
                    For Each addNode As XmlNode In xmlSecNode.ChildNodes
                        If addNode.Name = "add" Then
                            themeFamilyFlag = False
                            ' Attributes are read in document order: "key" sets the flag, and the
                            ' next non-key attribute supplies the value. So <add
                            ' key="PageStyleFamily" value="Modern"/> gives "Modern", but an add
                            ' that puts value before key is not picked up.
                            For Each xmlAttr As XmlAttribute In addNode.Attributes
                                If xmlAttr.Name = "key" Then
                                    If xmlAttr.Value = "PageStyleFamily" Then
                                        themeFamilyFlag = True
                                    End If
                                Else
                                    ' An empty value keeps the default or an earlier match. A
                                    ' later matching add element overwrites an earlier one, so the
                                    ' last non-empty one wins.
                                    If themeFamilyFlag Then
                                        If xmlAttr.Value = "" Then
                                            Exit For
                                        Else
                                            newThemeStyleFamily = xmlAttr.Value
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' Add runs only after a miss on ContainsKey, so each upper-case name is stored once.
            _themeFamilyHashTable.Add(nameUpperCase, newThemeStyleFamily)
            Return newThemeStyleFamily
        End If

        Return historyStyleFamily
    End Function

    ''' <summary>
    ''' Mirror of GetThemeFamily for the PageStyleCategory key, with its own cache. When the key is
    ''' absent or the file is missing, it falls back to CLASSIC_STYLE_FAMILY ("Classic"), not to a
    ''' category constant.
    ''' </summary>
    Public Function GetThemeCategory(ByVal name As String) As String
        
        Dim nameUpperCase As String = name.ToUpperInvariant()
        Dim historyStyleCategory As String = CLASSIC_STYLE_FAMILY

        If IsNothing(_themeCategoryHashTable) Then
            _themeCategoryHashTable = New Hashtable
        End If

        If _themeCategoryHashTable.ContainsKey(nameUpperCase) Then
            Return _themeCategoryHashTable(nameUpperCase).ToString()
        End If            
        Dim newThemeStyleCategory As String = CLASSIC_STYLE_FAMILY
        Dim defaultFile As String
        Dim defaultDocument As XmlDocument = New XmlDocument()
        defaultDocument.XmlResolver = Nothing

        defaultFile = GetCombinedPath(DESIGN_THEMES, name, "Defaults.xml")
        If System.IO.File.Exists(defaultFile) Then
            defaultDocument.Load(defaultFile)
            Dim defaultSecNodeList As XmlNodeList = defaultDocument.DocumentElement.ChildNodes()
            Dim themeCategoryFlag As Boolean = False
            For Each xmlSecNode As XmlNode In defaultSecNodeList
                If xmlSecNode.Name = "appSettings" Then
                    For Each addNode As XmlNode In xmlSecNode.ChildNodes
                        If addNode.Name = "add" Then
                            themeCategoryFlag = False
                            For Each xmlAttr As XmlAttribute In addNode.Attributes
                                If xmlAttr.Name = "key" Then
                                    If xmlAttr.Value = "PageStyleCategory" Then
                                        themeCategoryFlag = True
                                    End If
                                Else
                                    If themeCategoryFlag Then
                                        If xmlAttr.Value = "" Then
                                            Exit For
                                        Else
                                            newThemeStyleCategory = xmlAttr.Value
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            _themeCategoryHashTable.Add(nameUpperCase, newThemeStyleCategory)
            Return newThemeStyleCategory
        End If

        Return historyStyleCategory
    End Function

    ''' <summary>
    ''' Wraps each available theme name in ThemeProperties, with its enabled flag, edition and
    ''' Modern flag. The theme matching selectedTheme, or the default theme when selectedTheme is
    ''' blank, is marked Checked, ignoring case. The order follows GetAvailableThemeNames, which is
    ''' sorted.
    ''' </summary>
    Public Function GetAvailableThemes(ByVal selectedTheme As String, _
                                              Optional ByVal excludeSharePoint As Boolean = False, _
                                              Optional ByVal themeFamily As themeFamilyStyle = themeFamilyStyle.All) As ThemeProperties()
        Dim themeName As String
        Dim themes As ArrayList = New ArrayList(7)
        Dim availableThemes() As String

        availableThemes = GetAvailableThemeNames(excludeSharePoint, themeFamily)
        Dim defaultThemeName As String = GetDefaultThemeName()
        Dim selectedThemeName As String = selectedTheme
        If selectedThemeName Is Nothing OrElse selectedThemeName.Trim() = "" Then
            selectedThemeName = defaultThemeName
        End If
        For Each themeName In availableThemes
            If Not themeName Is Nothing AndAlso themeName.Trim() <> "" Then
                Dim enabled As Boolean = IsThemeEnabled(themeName.ToUpperInvariant)
                Dim edition As String = GetEditionForTheme(themeName.ToUpperInvariant)
                Dim thisThemeProp As ThemeProperties = New ThemeProperties(False, themeName, enabled, edition, IsModernFamily(themeName))
                ' If neither a selected nor a default theme applies, the target is "" and no entry
                ' is checked.
                If BaseClasses.Utils.StringUtils.InvariantUCase(themeName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(selectedThemeName)) Then
                    thisThemeProp.Checked = True
                End If
                themes.Add(thisThemeProp)
            End If
        Next

        Return CType(themes.ToArray(GetType(ThemeProperties)), ThemeProperties())
    End Function

    ''' <summary>
    ''' Returns the application's Theme option only when it names an available theme, ignoring case;
    ''' otherwise it returns "". The option's own casing is returned, not the folder's.
    ''' AppInfoSettings.Current must be set before calling.
    ''' </summary>
    Public Function GetDefaultThemeName() As String
        ' Get the default theme from the application settings
        Dim availableThemes() As String
        availableThemes = GetAvailableThemeNames()
        Dim defaultThemeName As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)
        If defaultThemeName Is Nothing OrElse defaultThemeName.Trim() = "" Then
            defaultThemeName = ""
        End If
        Dim themeName As String
        Dim themeNameToUse As String = ""
        For Each themeName In availableThemes
            ' Compare the default theme with the theme name in the array list.
            If BaseClasses.Utils.StringUtils.InvariantUCase(themeName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(defaultThemeName)) Then
                themeNameToUse = defaultThemeName
                Exit For
            End If
        Next
        Return themeNameToUse
    End Function

    ''' <summary>
    ''' When no themeFamily: returns list of available theme names sorted in name order.
    ''' when themeFamily is specified: returns list of available classic/modern theme names sorted in name order.
    ''' </summary>
    ''' <param name="themeFamily" default="All">gives every theme, 'Modern' gives Modern themes or 'Classic' gives Classic themes</param>
    ''' <returns>array of theme names</returns>
    ''' <remarks>With missingImagesOnly, the names of themeSet (every available theme when Nothing) that have no page style preview yet.</remarks>
    Public Function GetAvailableThemeNames(Optional ByVal exludeSharePoint As Boolean = False, Optional ByVal themeFamily As themeFamilyStyle = themeFamilyStyle.All, _
                                           Optional ByVal missingImagesOnly As Boolean = False, Optional ByVal themeSet As ArrayList = Nothing) As String()
        ' The preview-missing test is an exact string comparison with the no-image path, which
        ' GetThemeThumbnailPath returns only when neither a PNG nor a GIF exists.
        If missingImagesOnly Then
            Dim missing As New ArrayList
            For Each name As String In If(themeSet, New ArrayList(GetAvailableThemeNames(exludeSharePoint, themeFamily)))
                If GetThemeThumbnailPath(name) = GetNoImageThumbnailPath() Then missing.Add(name)
            Next
            Return CType(missing.ToArray(GetType(String)), String())
        End If
        Dim directories() As String
        Dim curDir As String
        Dim themesDir As String = GetDesignThemesPath("", "")
        ' Lists the immediate subfolders of the Design Themes folder. A missing folder makes
        ' GetDirectories throw.
        directories = Directory.GetDirectories(themesDir)
        Dim temp As ArrayList = New ArrayList(10)
        Dim themeFolderName As String
        Dim themeIsModern As Boolean
        Dim themes() As String

        For Each curDir In directories
            themeFolderName = System.IO.Path.GetFileName(curDir)
            ' Common is skipped ignoring case, but Modern, Classic and ModernGrid are skipped only
            ' with exactly that casing.
            If Not BaseClasses.Utils.StringUtils.InvariantUCase(themeFolderName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(DESIGN_THEMES_COMMON)) AndAlso themeFolderName <> MODERN_STYLE_FAMILY AndAlso themeFolderName <> CLASSIC_STYLE_FAMILY AndAlso themeFolderName <> MODERN_GRID_STYLE_CATEGORY Then
                ' IsModernFamily reads, and then caches, each theme's Defaults.xml, so the first
                ' listing touches every theme's file.
                themeIsModern = IsModernFamily(themeFolderName)
                Select Case themeFamily
                    Case themeFamilyStyle.All
                        ' Do not filter theme family, so we show all themes.
                    Case themeFamilyStyle.Modern
                        ' Add a theme only when it is Modern.
                        If themeIsModern = False Then
                            Continue For
                        End If
                    Case themeFamilyStyle.Classic
                        ' Add a theme only when it is not Modern.
                        If themeIsModern = True Then
                            Continue For
                        End If
                    Case Else
                        Continue For
                End Select
                ' See if this themeFolderName is a SharePoint theme
                If exludeSharePoint = False OrElse (IsSharePointTheme(themeFolderName) = False AndAlso IsSharePoint2010Theme(themeFolderName) = False) Then
                    temp.Add(themeFolderName)
                End If
            End If
        Next
        themes = CType(temp.ToArray(GetType(String)), String())
        ' Array.Sort with the default comparer orders names by the current culture, not by ordinal
        ' value.
        Array.Sort(themes)
        Return themes
    End Function

    ''' <summary>
    ''' True when every available theme has an Images folder. An empty theme list also gives True.
    ''' </summary>
    Public Function AreAllThemesLoaded() As Boolean
        Dim availableThemes() As String = GetAvailableThemeNames()
        Dim nextTheme As String = ""
        For Each nextTheme In availableThemes
            If Not IsThemeLoaded(nextTheme) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' A theme counts as loaded when, and only when, its Images subfolder exists; no file inside it
    ''' is checked.
    ''' </summary>
    Public Function IsThemeLoaded(ByVal themeName As String) As Boolean
        Dim themeImagesDir As String = GetCombinedPath(DESIGN_THEMES, themeName, "Images")
        ' Check if this directory exists
        If Not System.IO.Directory.Exists(themeImagesDir) Then
            Return False
        End If
        Return True
    End Function

    '''<summary>
    ''' Returns the physical path to a thumbnail image for a given theme
    ''' Image will be "PageStyle.gif" or "PageStyle.png" (changed to png 12.0), or if missing "NoImageAvailable.gif".
    ''' Note:  Too large or too small gif image will not show in Visual Studio .net. So the theme thumbnail must be <=112*112.
    ''' The theme thumbnail(170x150) control in theme wizard of 121 will add code to crop the image to 112*112.
    ''' One more problem: If the theme thumbnail has alpha channel, then a 112x112 image will not show in Visual Studio .net at well.
    ''' </summary>
    Public Function GetThemeThumbnailPath(ByVal themeName As String) As String
        ' Lookup order is PageStyle.png, then PageStyle.gif, then the shared NoImageAvailable.gif.
        ' The function therefore always returns a path, even when no theme image exists.
        Dim thumbnailPath = GetDesignThemesPath(themeName, "Thumbnails\PageStyle.png")
        If Not IO.File.Exists(thumbnailPath) Then
            'for backward compatible. Previously the thumbnail is GIF.
            thumbnailPath = GetDesignThemesPath(themeName, "Thumbnails\PageStyle.gif")
        End If
        If Not IO.File.Exists(thumbnailPath) Then
            'If not from theme directory, show NoImageAvailable
            thumbnailPath = GetNoImageThumbnailPath()
        End If
        Return thumbnailPath
    End Function

    ''' <summary>Where a downloaded page style preview of a theme is kept: the PNG GetThemeThumbnailPath looks for first.</summary>
    Public Function GetThemeThumbnailLocalPath(ByVal themeName As String) As String
        ' Points at the same file GetThemeThumbnailPath tries first, so a preview saved here is
        ' picked up at once.
        Return GetDesignThemesPath(themeName, DESIGN_THEMES_THUMNAILS & "\PageStyle.png")
    End Function

    ''' <summary>Where that preview is downloaded from: the same layout under the designer's web site.</summary>
    Public Function GetThemeThumbnailRemotePath(ByVal themeName As String) As String
        ' Keeps only the scheme, host and port of TraceURL and appends an escaped path. For theme
        ' "My Theme" the path becomes /Design%20Themes/My%20Theme/Thumbnails/PageStyle.png. The
        ' Thumbnails folder name is not escaped.
        Return New Uri(DesignerSettings.Current.TraceURL).GetLeftPart(UriPartial.Authority) & "/" & Uri.EscapeDataString(DESIGN_THEMES) & "/" & Uri.EscapeDataString(themeName) & "/" & DESIGN_THEMES_THUMNAILS & "/PageStyle.png"
    End Function

    ''' <summary>
    ''' File names for the no-image pictures, which sit directly in the Design Themes folder.
    ''' </summary>
    Public Const NoImageFile As String = "NoImageAvailable.gif"
    Public Const SmallNoImageFile As String = "NoImageAvailable.small.gif"

    Public Function GetNoImageThumbnailPath() As String
        Return GetDesignThemesPath("", NoImageFile)
    End Function

    Public Function GetNoImageSmallThumbnailPath() As String
        Return GetDesignThemesPath("", SmallNoImageFile)
    End Function

    ''' <summary>
    ''' Decides whether the application's style sheet switches to right-to-left, choosing which
    ''' sheet to read by the application's version. Below 5.2.0 it reads Styles\Style.css; from
    ''' 5.2.0 up to, but not including, 6.2.0 it reads Styles\BaseStyles.css; from 6.2.0 on, or with
    ''' no version, it reads the theme's BaseStyles.css under App_Themes.
    ''' </summary>
    Public Function IsAppThemeRightToLeft(ByVal appDir As String, Optional ByVal appVer As Version = Nothing) As Boolean
        If appDir Is Nothing OrElse appDir.Trim() = "" Then Return False
        Dim filePath As String
        Dim fileContent As String

        Dim hasLeftToRightStyleFile As Boolean = True
        Dim hasDefaultStyleFile As Boolean = True
        ' Get the style.css file based on version of the project
        Dim leftToRightStyleVersion As New Version(5, 2, 0) ' left to right style
        Dim defaultStyleVersion As New Version(6, 2, 0) ' default style
        ' Both flags start True, and each is cleared at or above its threshold. For appVer 6.0.0
        ' only the first flag clears, so the Styles\BaseStyles.css branch runs.
        If IsNothing(appVer) OrElse (appVer.CompareTo(leftToRightStyleVersion) >= 0) Then
            hasLeftToRightStyleFile = False
        End If

        If IsNothing(appVer) OrElse (appVer.CompareTo(defaultStyleVersion) >= 0) Then
            hasDefaultStyleFile = False
        End If
        filePath = ""
        If hasLeftToRightStyleFile Then
            filePath = IO.Path.Combine(appDir, "Styles", "Style.css")
        ElseIf hasDefaultStyleFile Then
            filePath = IO.Path.Combine(appDir, "Styles", "BaseStyles.css")
        Else
            ' The theme comes from the current application's options, so this branch needs
            ' AppInfoSettings.Current. For a theme with variations, only the first color's folder
            ' is tried, and a missing file returns False at once.
            Dim themeName As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large)
            Dim entireThemeColorList As New List(Of String)
            Dim IsCameleon As Boolean = IsCameleonTheme(themeName)
            If IsCameleon Then
                entireThemeColorList = GetCameleonThemeColors(themeName)
            Else
                entireThemeColorList.Add(themeName)
            End If
            For Each colorTheme As String In entireThemeColorList
                filePath = IO.Path.Combine(appDir, "App_Themes", colorTheme, "BaseStyles.css")
                If IO.File.Exists(filePath) Then
                    Exit For
                Else
                    Return False
                End If
            Next
        End If

        ' The file is read through CacheUtilsCommon, which is why the writers in this module evict
        ' their files after writing.
        fileContent = CacheUtilsCommon.GetFile(filePath)
        If fileContent Is Nothing OrElse fileContent.Trim() = "" Then Return False

        ' Both strings are upper-cased, so the match ignores case but not spacing. "direction:
        ' rtl;" matches, while "direction:rtl;" does not.
        If StringUtils.InvariantUCase(fileContent).IndexOf(
            StringUtils.InvariantUCase("direction: rtl;"),
            StringComparison.InvariantCulture) >= 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The enable table read by IsFeatureEnable, keyed by upper-case feature name. Only the
    ''' presence of a key is tested.
    ''' </summary>
    Public Property HashData2() As Hashtable
        Get
            Return _myHashData2
        End Get
        Set(ByVal value As Hashtable)
            _myHashData2 = value
        End Set
    End Property
    Private _myHashData2 As Hashtable


    ''' <summary>
    ''' The disable table read by IsFeatureEnable. A feature listed here is off even when it is also
    ''' in HashData2.
    ''' </summary>
    Public Property HashData3() As Hashtable
        Get
            Return _myHashData3
        End Get
        Set(ByVal value As Hashtable)
            _myHashData3 = value
        End Set
    End Property
    Private _myHashData3 As Hashtable

    ''' <summary>
    ''' get the GetFeatureEnableAttribute from PropertyDescriptor and evaluate the feature state
    ''' </summary>
    ''' <param name="pd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsFeatureEnable(ByVal pd As System.ComponentModel.PropertyDescriptor) As Boolean
        ' A property without a FeatureEnableAttribute is always enabled. Otherwise the attribute's
        ' FeatureName, turned to a string, decides through the string overload.
        Dim featureEnableAttr As System.Attribute = pd.Attributes(GetType(FeatureEnableAttribute))
        If Not IsNothing(featureEnableAttr) Then
            Dim name As String = CType(featureEnableAttr, FeatureEnableAttribute).FeatureName.ToString
            Return IsFeatureEnable(name)
        End If
        Return True
    End Function

    '''<summary>
    ''' evaluate the feature(key is the enum value's string) is enable
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsFeatureEnable(ByVal name As String) As Boolean
        ' Null or empty names count as enabled. Otherwise an unset HashData2 disables everything,
        ' and a name missing from HashData2 is enabled.
        If IsNothing(name) OrElse name = "" Then
            Return True
        End If
        'returns true if the feature is in the enable.xml file
        Dim hash As Hashtable = SharedUtils.HashData2

        If IsNothing(hash) Then
            Return False
        End If
        ' For a name that is in HashData2 the order is: listed in HashData3 means False; otherwise
        ' the answer is IsLocalFlag. HashData3 must be set once any name reaches this point.
        Dim result As Boolean = hash.Contains(name.ToUpperInvariant)
        If result = True Then
            'check is that feature in disable.xml file
            Dim hash2 As Hashtable = SharedUtils.HashData3
            If hash2.Contains(name.ToUpperInvariant()) = True Then
                Return False
            End If
            'if IsLocalFlag is false, which run on the server, then we should disable the feature in enable.xml file
            Return SharedUtils.IsLocalFlag
        End If

        'if result is false means, that feature not in the enable.xml, then enable it
        Return True
    End Function

    ''' <summary>
    ''' Read by IsFeatureEnable. Left at False, every feature listed in HashData2 is off.
    ''' </summary>
    Public IsLocalFlag As Boolean = False

    ''' <summary>
    ''' It is necessary to correctly convert single quote characters
    ''' to embedded single quotes before SQL saving from directly 
    ''' running SQL statements within Designer (such as, to load db 
    ''' table comments).
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CorrectSQL(ByVal sql As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal; for example,
        ' "it's" becomes "it''s". Nothing passes through as Nothing.
        If IsNothing(sql) Then
            Return Nothing
        Else
            Return sql.Replace("'", "''")
        End If

    End Function

    Public MustVerifyFUSD As Boolean = False

    ''' <summary>
    ''' Get display width of a string which may include some Chinese characters and english character. 
    ''' The English character may be bold while Chinese character may NOT be bold.
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="font"></param>
    ''' <returns></returns>
    Public Function MeasureDisplayStringWidth(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font) As Integer
        ' Measures the drawn width of text by rendering it into a 32-by-1 pixel strip and trimming
        ' blank columns from the right. The starting value is MeasureString's width, which
        ' includes padding. Bold fonts get 3 more pixels whenever the result is positive.
        Dim backColor As Integer = 255
        Dim blankColorToAdd As Integer = 32
        ' The strip uses the passed Graphics' resolution, so pixel columns match what that surface
        ' would draw.
        Dim bmp As Bitmap = New Bitmap(blankColorToAdd, 1, graphics)
        Dim result As SizeF = graphics.MeasureString(text, font)
        Dim g As Graphics = System.Drawing.Graphics.FromImage(bmp)
        Dim nWidth As Integer = CType(result.Width, Integer)
        If (Not (g) Is Nothing) Then
            g.Clear(Color.White)
            ' The x position right-aligns the measured width at the strip's right edge. Shifting
            ' up by half the font height puts the strip's only row through the middle of the
            ' glyphs. The appended "|" gives a dark pixel just after the last character.
            g.DrawString(text + "|", font, Brushes.Black, blankColorToAdd - nWidth, (-font.Height / 2))
            ' Every column scanned from the right, the dark one included, takes 1 off the width.
            ' For a measured width of 50 and a first dark pixel in column 27, columns 31 to 27
            ' give 50 - 5 = 45. A strip with no dark pixel subtracts all 32.
            For i As Integer = blankColorToAdd - 1 To 0 Step -1
                nWidth = nWidth - 1
                ' Only the red channel is compared with white, so any pixel whose red value is
                ' below 255 ends the scan.
                If bmp.GetPixel(i, 0).R <> backColor Then
                    Exit For
                End If
            Next
        End If
        If Not IsNothing(g) Then
            g.Dispose()
        End If
        bmp.Dispose()
        If nWidth > 0 AndAlso font.Bold = True Then
            nWidth = nWidth + 3
        End If
        Return nWidth
    End Function

    ''' <summary>
    ''' Walks up child's Parent chain and returns True when parent appears anywhere above it, at any
    ''' depth. A control is not its own parent, and a child with no Parent gives False.
    ''' </summary>
    Public Function IsParentAndChild(ByVal parent As Windows.Forms.Control, ByVal child As Windows.Forms.Control) As Boolean
        If IsNothing(parent) OrElse IsNothing(child) Then
            Return False
        ElseIf Not IsNothing(child.Parent) Then
            If child.Parent.Equals(parent) Then
                Return True
            Else
                Return IsParentAndChild(parent, child.Parent)
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Collects every descendant depth-first, each control followed by its own descendants. A
    ''' Nothing parent gives an empty list, never Nothing.
    ''' </summary>
    Public Function GetChildAndGrandChildControls(ByVal parent As Windows.Forms.Control) As List(Of Windows.Forms.Control)
        Dim lst As New List(Of Windows.Forms.Control)
        If parent Is Nothing OrElse parent.Controls Is Nothing Then
            Return lst
        End If

        For Each ctrl As Windows.Forms.Control In parent.Controls
            lst.Add(ctrl)
            lst.AddRange(GetChildAndGrandChildControls(ctrl))
        Next
        Return lst
    End Function
    ''' <summary>
    ''' Version labels that IsVSforFwInstalled matches exactly, case included, to pick a registry
    ''' probe.
    ''' </summary>
    Public Const VS2005 As String = "VS2005"
    Public Const VS2008 As String = "VS2008"
    Public Const VS2010 As String = "VS2010"
    Public Const VS2012 As String = "VS2012"
    Public Const VS2013 As String = "VS2013"
    ''' <summary>
    ''' GetSPTypeString has text only for SP2007 and SP2010, and GetSPTypeNum parses only those two,
    ''' so SP2013 maps to "" and cannot be parsed back.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Enum SharePointType
        SP2007
        SP2010
        SP2013
    End Enum
    Public Function GetSPTypeString(ByVal spNum As SharePointType) As String
        Select Case spNum
            Case SharePointType.SP2007
                Return "SharePoint 2007"
            Case SharePointType.SP2010
                Return "SharePoint 2010"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Spaces are removed and the match is case-sensitive. "SharePoint 2010" gives SP2010, while
    ''' "SharePoint 2013" or a blank string throws. Nothing fails at Replace.
    ''' </summary>
    Public Function GetSPTypeNum(ByVal spTypeStr As String) As SharePointType
        Dim typStr As String = spTypeStr.Replace(" ", "")
        If typStr = "SharePoint2007" Then
            Return SharePointType.SP2007
        ElseIf typStr = "SharePoint2010" Then
            Return SharePointType.SP2010
        Else
            Dim ex As New System.Exception(spTypeStr + " is not a valid SharePoint type.")
            Throw ex
        End If
    End Function

    ''' <summary>
    ''' An exact VS label takes priority. Any other non-empty label, such as "VS2015", is ignored,
    ''' and the framework version decides instead.
    ''' </summary>
    Public Function IsVSforFwInstalled(ByVal fw As DesignerSettings.WhichFrameworkVersion, ByVal vsVersion As String) As Boolean
        ' if a VS version string was passed in, give that specific check priority 
        If Not String.IsNullOrEmpty(vsVersion) Then
            Select Case vsVersion
                Case VS2013
                    Return IsVS2013Installed()
                Case VS2012
                    Return IsVS2012Installed()
                Case VS2010
                    Return IsVS2010Installed()
                Case VS2008
                    Return IsVS2008Installed()
                Case VS2005
                    Return IsVS2005Installed()
                Case Else
                    ' nothing here - pass on
            End Select
        End If

        ' Each framework version maps to one Visual Studio probe. A framework not listed here
        ' gives False, and VS2013 can be reached only through the explicit label.
        Select Case fw
            Case DesignerSettings.WhichFrameworkVersion.v2_0
                Return IsVS2005Installed()
            Case DesignerSettings.WhichFrameworkVersion.v3_5
                Return IsVS2008Installed()
            Case DesignerSettings.WhichFrameworkVersion.v4_0
                Return IsVS2010Installed()
            Case DesignerSettings.WhichFrameworkVersion.v4_5
                Return IsVS2012Installed()
        End Select
        Return False
    End Function

End Module
