Imports System.Text.RegularExpressions
Imports System.Web.Mail
Imports CodeModelBuilder
Imports PropertySheetCommands
Imports System.Drawing

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.CodeParser
Imports Crypto = GalvaVik.WebUtils.Crypto
Imports GalvaVik.DesignerUI.TelescopeShared
Imports GalvaVik.Design
Imports System.IO
Imports System.Web.UI
Imports System.Environment
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports GalvaVik.Community
Imports Microsoft.Win32
Imports System.Management
Imports GalvaVik.Design.Cdf
Imports System.Collections.Generic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NameUtils
Imports BaseClasses.Data.SqlProvider

Namespace Designer
    Friend Partial Class MigrationUtils

        Private Function GetFirstAvailableTableControlClass(ByVal classes As ArrayList) As String
            Dim cInfo As ClassInfo
            Dim classsign As String = ""
            For Each cInfo In classes
                If cInfo.Type = NodeTypes.TableControl AndAlso StringUtils.InvariantUCase(cInfo.Name).EndsWith("TABLE", StringComparison.InvariantCulture) Then
                    classsign = cInfo.Name
                    Exit For
                End If
            Next
            Return classsign
        End Function


        Private Function GetUpdatedTableControlRecontrolClassName(ByVal className As String, ByVal codeParser As CodeParser) As String
            Dim RenamedClassName As String
            Dim newClassName As String = ""
            If StringUtils.InvariantUCase(className).EndsWith("RECORDCONTROL", StringComparison.InvariantCulture) Then
                RenamedClassName = className.Replace("RecordControl", "")
                Dim renamedClass As ClassInfo = codeParser.FindClass(RenamedClassName)
                If renamedClass IsNot Nothing Then
                    newClassName = className.Replace("RecordControl", "Row")
                Else
                    newClassName = className
                End If
            Else
                newClassName = className
            End If
            Return newClassName
        End Function

        Private Function IsClassTableOrRecordControlClass(ByVal className As String, ByVal controlsParser As CodeParser) As Boolean
            Dim name As ClassInfo = controlsParser.FindClass(className)
            If name IsNot Nothing Then
                Return True
            End If
            Return False
        End Function


        Private Function GetNonMethodContentFromClass(ByVal parser As CodeParser, ByVal cInfo As ClassInfo) As String
            Dim generatedCodeRegions As ArrayList = New ArrayList(100)
            Dim nonMethodNonRegions As ArrayList = New ArrayList(100)
            Dim blankLinesRegex As Regex

            Dim classContent As String

            Dim offset As Integer = cInfo.innerBlock.StartPosition
            Dim generatedCodeRegion As RegionInfo = parser.FindRegion("Generated Code", cInfo.Name, 1, False)
            If generatedCodeRegion IsNot Nothing Then
                Dim posInfo As PositionInfo
                Dim mInfo As MethodInfo
                For Each mInfo In cInfo.Methods
                    Dim mPosInfo As PositionInfo = New PositionInfo
                    If mInfo.StartPosition > generatedCodeRegion.EndPosition Then
                        mPosInfo.StartPos = mInfo.StartPosition - offset
                        mPosInfo.EndPos = mInfo.EndPosition - offset
                        mPosInfo.IsRegion = False
                        generatedCodeRegions.Add(mPosInfo)
                    ElseIf mInfo.StartPosition < generatedCodeRegion.StartPosition AndAlso mInfo.EndPosition < generatedCodeRegion.StartPosition Then
                        mPosInfo.StartPos = mInfo.StartPosition - offset
                        mPosInfo.EndPos = mInfo.EndPosition - offset
                        mPosInfo.IsRegion = False
                        nonMethodNonRegions.Add(mPosInfo)
                    End If
                Next
                generatedCodeRegions.Sort(New PositionInfoComparer)
                nonMethodNonRegions.Sort(New PositionInfoComparer)
                classContent = parser.GetClassCode(cInfo.Name, True)
                For Each posInfo In generatedCodeRegions
                    classContent = classContent.Remove(posInfo.StartPos, posInfo.EndPos - posInfo.StartPos)
                Next
                classContent = classContent.Remove(generatedCodeRegion.StartPosition - offset, generatedCodeRegion.EndPosition - generatedCodeRegion.StartPosition)
                For Each posInfo In nonMethodNonRegions
                    classContent = classContent.Remove(posInfo.StartPos, posInfo.EndPos - posInfo.StartPos)
                Next
            Else ' No generated code region found
                Dim mInfo As MethodInfo
                For Each mInfo In cInfo.Methods
                    Dim mPosInfo As PositionInfo = New PositionInfo
                    mPosInfo.StartPos = mInfo.StartPosition - offset
                    mPosInfo.EndPos = mInfo.EndPosition - offset
                    mPosInfo.IsRegion = False
                    generatedCodeRegions.Add(mPosInfo)
                Next
                Dim rInfo As RegionInfo
                For Each rInfo In parser.Regions
                    If rInfo.StartPosition >= cInfo.StartPosition AndAlso rInfo.EndPosition <= cInfo.EndPosition Then
                        Dim posInfo As PositionInfo = New PositionInfo
                        posInfo.StartPos = rInfo.StartPosition - offset
                        posInfo.EndPos = rInfo.EndPosition - offset
                        posInfo.IsRegion = True
                        generatedCodeRegions.Add(posInfo)
                    End If
                Next
                generatedCodeRegions.Sort(New PositionInfoComparer)
                classContent = parser.GetClassCode(cInfo.Name, True)
                Dim pInfo As PositionInfo
                For Each pInfo In generatedCodeRegions
                    If pInfo.IsRegion Then
                        Dim tmp As String = classContent.Substring(pInfo.StartPos, pInfo.EndPos - pInfo.StartPos)
                        If AreAllComments(tmp) Then
                            classContent = classContent.Remove(pInfo.StartPos, pInfo.EndPos - pInfo.StartPos)
                        End If
                    Else
                        If pInfo.StartPos < classContent.Length AndAlso pInfo.EndPos <= classContent.Length Then
                            classContent = classContent.Remove(pInfo.StartPos, pInfo.EndPos - pInfo.StartPos)
                        End If
                    End If
                Next
            End If

            If AreAllComments(classContent) Then
                Return ""
            Else
                blankLinesRegex = New Regex("\r\n\s*\r\n", RegexOptions.Multiline Or RegexOptions.Compiled)
                classContent = blankLinesRegex.Replace(classContent, ControlChars.CrLf)
                Return classContent
            End If
        End Function

        Private Shared Function GetFileExtension() As String
            Dim lang As Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
            Select Case lang
                Case CodeLanguage.VB
                    Return ".vb"
                Case CodeLanguage.CSharp
                    Return ".cs"
            End Select
            Return Nothing
        End Function

        Private Function AreAllComments(ByVal CodeLines As String) As Boolean
            CodeLines = Regex.Replace(CodeLines, "^\s*'.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*#Region.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*#End\s+Region.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*$", "", RegexOptions.Multiline)

            CodeLines = Regex.Replace(CodeLines, "^\s*//.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*#region.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*#endregion.*$", "", RegexOptions.Multiline)
            CodeLines = Regex.Replace(CodeLines, "^\s*$", "", RegexOptions.Multiline)

            If CodeLines.Length = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Private Function GetNewFileName(ByVal OldFilePath As String) As String
            Dim NewFileName As String = Nothing
            Dim ext As String = GetFileExtension()
            Dim isDataAccess As Boolean = CBool(IsDataAccessFile(OldFilePath))
            Dim idx As Integer = OldFilePath.LastIndexOf("\", StringComparison.InvariantCulture) + 1

            Dim basePath As String = OldFilePath.Substring(0, idx)
            NewFileName = OldFilePath.Substring(idx)

            If isDataAccess Then
                Dim fileName As String = NewFileName.Substring(0, NewFileName.IndexOf(".", StringComparison.InvariantCulture))
                If fileName.EndsWith("SqlAccess", StringComparison.InvariantCulture) Then
                    NewFileName = fileName.Substring(0, fileName.LastIndexOf("SqlAccess", StringComparison.InvariantCulture)) + "SqlTable" + ext
                ElseIf fileName.EndsWith("SqlTable", StringComparison.InvariantCulture) Then
                    ' Do nothing
                ElseIf fileName.EndsWith("SqlView", StringComparison.InvariantCulture) Then
                    ' Do nothing
                ElseIf fileName.EndsWith("Access", StringComparison.InvariantCulture) Then
                    NewFileName = fileName.Substring(0, fileName.LastIndexOf("Access", StringComparison.InvariantCulture)) + "Table" + ext
                ElseIf fileName.EndsWith("Table", StringComparison.InvariantCulture) Then
                    ' Do nothing
                ElseIf fileName.EndsWith("View", StringComparison.InvariantCulture) Then
                    ' Do nothing
                ElseIf fileName.EndsWith("Record", StringComparison.InvariantCulture) Then
                    NewFileName = fileName + ext
                Else
                    NewFileName = Nothing
                End If
            Else
                Dim lowercaseFileName As String = StringUtils.InvariantLCase(NewFileName)
                If lowercaseFileName.IndexOf(".safe", StringComparison.InvariantCulture) > -1 Then
                    NewFileName = NewFileName.Substring(0, NewFileName.IndexOf(".", StringComparison.InvariantCulture)) + ".aspx" + ext
                Else
                    NewFileName = lowercaseFileName.Replace(".back", "")
                End If
            End If

            If IsNothing(NewFileName) Then
                Return Nothing
            Else
                Return basePath + NewFileName
            End If
        End Function

        Friend Shared Sub GetSafeClassBackupFileNames(ByVal targetDirectory As String, ByVal filesList As ArrayList)
            If targetDirectory.EndsWith("DataAccess", StringComparison.InvariantCulture) Then
                Return
            End If
            Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
            Dim fileName, subdirectory As String
            Dim subdirectoryEntries As String()
            For Each fileName In fileEntries
                If fileName.EndsWith(GetFileExtension() & ".back", StringComparison.InvariantCulture) Then
                    filesList.Add(fileName)
                End If
            Next
            subdirectoryEntries = Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries
                GetSafeClassBackupFileNames(subdirectory, filesList)
            Next
        End Sub

        Friend Shared Sub GetCustomFiles(ByVal targetDirectory As String, ByRef filesList As ArrayList)
            If targetDirectory.EndsWith("DataAccess", StringComparison.InvariantCultureIgnoreCase) OrElse
               targetDirectory.EndsWith("Data Access Layer", StringComparison.InvariantCultureIgnoreCase) OrElse
               targetDirectory.EndsWith("Business Layer", StringComparison.InvariantCultureIgnoreCase) Then
                Return
            End If

            Dim appType As String
            Dim fileEntries As String()
            Dim ext As String = GetFileExtension()
            fileEntries = Directory.GetFiles(targetDirectory, "*" & ext)
            appType = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            Dim fileName, subdirectory As String
            Dim subdirectoryEntries As String()
            Dim originalFileName, shortFileName, designFileName, xmlFileName, controlsPath, pagePath, xmlName, appCodePath, appCodeXmlName As String
            For Each fileName In fileEntries
                xmlFileName = Nothing
                designFileName = Nothing
                shortFileName = fileName.Substring(fileName.LastIndexOf("\", StringComparison.InvariantCulture) + 1)
                originalFileName = fileName
                fileName = StringUtils.InvariantLCase(fileName)
                If fileName.EndsWith(".aspx" & ext, StringComparison.InvariantCultureIgnoreCase) Then
                    xmlFileName = fileName.Replace(".aspx" & ext, ".xml")
                ElseIf fileName.EndsWith(".ascx" & ext, StringComparison.InvariantCultureIgnoreCase) Then
                    xmlFileName = fileName.Replace(".ascx" & ext, ".xml")
                ElseIf fileName.EndsWith(".controls" & ext, StringComparison.InvariantCultureIgnoreCase) Then
                    If appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) OrElse appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                        xmlFileName = fileName.Replace(".controls" & ext, ".xml")
                    ElseIf fileName.IndexOf("\app_code\", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                        controlsPath = fileName.Replace("\app_code\", "\")
                        xmlFileName = controlsPath.Replace(".controls" & ext, ".xml")
                    End If
                ElseIf appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) OrElse appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                    If shortFileName.StartsWith("i", StringComparison.InvariantCultureIgnoreCase) Then
                        xmlName = shortFileName.Substring(1)
                        xmlName = xmlName.Replace(ext, ".xml")
                        pagePath = fileName
                        pagePath = fileName.Replace(StringUtils.InvariantLCase(shortFileName), xmlName)
                        xmlFileName = pagePath
                    End If
                ElseIf fileName.IndexOf("\app_code\", StringComparison.InvariantCultureIgnoreCase) > -1 AndAlso shortFileName.StartsWith("i", StringComparison.InvariantCultureIgnoreCase) Then
                    appCodeXmlName = shortFileName.Substring(1)
                    appCodeXmlName = appCodeXmlName.Replace(ext, ".xml")
                    appCodePath = fileName.Replace("\app_code\", "\")
                    appCodePath = appCodePath.Replace(StringUtils.InvariantLCase(shortFileName), appCodeXmlName)
                    xmlFileName = appCodePath
                End If

                If Not IsNothing(xmlFileName) Then
                    If Not File.Exists(xmlFileName) AndAlso
                       Not shortFileName.StartsWith("imenu_item", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("imenu_itemVertical", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("imenu_item_highlighted", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("imenu_item_highlightedvertical", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("ithemebutton", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("idatepagination", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("iemailheader", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("iemailfooter", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("iheader", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("ifooter", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("iincludecomponent", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("ipagination", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("iforgotuser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("isenduserinfo", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("menu_item", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("menu_itemVertical", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("menu_item_highlighted", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("menu_item_highlightedvertical", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("themebutton", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("datepagination", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("emailheader", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("emailfooter", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("header", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("footer", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("includecomponent", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("pagination", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("forgotuser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("senduserinfo", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("importdataitems", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("signin", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("signout", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("selectfiletoimport", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("forbidden", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("importData", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("show_error", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("exportfieldvalue", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("largelistselector", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("showcrystalreport", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("SharePointMenuRedirect", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("signin_control", StringComparison.InvariantCultureIgnoreCase) Then
                        filesList.Add(originalFileName)
                    End If
                ElseIf Not shortFileName.StartsWith("AccessParser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("assemblyinfo", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("baseapplicationmenucontrol", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("baseapplicationpage", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("baseapplicationrecordcontrol", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("baseapplicationtablecontrol", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("baseapplicationusercontrol", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("calendarextendarclass", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("crypto", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("csvparser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("customeditor", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("htmleditor", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.Equals("data" & ext, StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("ExcelParser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("exportdata", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("exportfieldvalue", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("fvdshyperlink", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("fvllshyperlink", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("formulautils", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("formulaevaluator", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("global.asax", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("importdataitems", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("largelistselector", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("menuxmlsitemapprovider", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("imenu", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("parser", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("signin_control", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("isignin_control", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("SharePointUtils", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not shortFileName.StartsWith("signinstate", StringComparison.InvariantCultureIgnoreCase) AndAlso
                       Not (Not IsNothing(designFileName) AndAlso File.Exists(designFileName)) Then
                    filesList.Add(originalFileName)
                End If
            Next
            subdirectoryEntries = Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries
                GetCustomFiles(subdirectory, filesList)
            Next
        End Sub

        Friend Shared Sub GetSafeDataAccessBackupFileNames(ByVal targetDirectory As String, ByVal filesList As ArrayList)
            Dim appType As String
            Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim fileEntries As String()
            Dim fileName As String
            Dim layerDirectory As String = ""
            appType = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            If appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) OrElse appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                layerDirectory = targetDirectory & "\Data Access Layer"
            Else
                layerDirectory = targetDirectory & "\App_Code\Data Access Layer"
            End If
            fileEntries = Directory.GetFiles(layerDirectory, "*.back")
            Dim businessFileEntries As String()
            For Each fileName In fileEntries
                filesList.Add(fileName)
            Next
            If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                If appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) OrElse appType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                    layerDirectory = targetDirectory & "\Business Layer"
                Else
                    layerDirectory = targetDirectory & "\App_Code\Business Layer"
                End If
                businessFileEntries = Directory.GetFiles(layerDirectory, "*.back")
                For Each fileName In businessFileEntries
                    filesList.Add(fileName)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Carries the code customizations kept in the backup (.back) files into the files that
        ''' replace them (GetNewFileName). In each class of a backup, the methods outside its
        ''' "Generated Code" region are customizations, and so is any other content outside that
        ''' region; each is brought up to date by MigrateContent. A scan (doMigrate False) lists every
        ''' customization in MigrationCustomCode.txt. A migration adds each method to its class in the
        ''' new file (a renamed record control class under its new name) and lists only what it could
        ''' not place there: no new file or class, a method of that name already in the class, and
        ''' content other than methods.
        ''' </summary>
        Friend Sub MigrateCodeCustomizations(ByVal fileList As ArrayList, ByVal doMigrate As Boolean)
            Dim report As New System.Text.StringBuilder()
            For Each backupFile As String In fileList
                If Not File.Exists(backupFile) Then
                    Continue For
                End If
                Dim newFile As String = GetNewFileName(backupFile)
                Dim oldParser As CodeParser = CodeManager.GetParsedString(CommonUtils.ReadTextFile(backupFile))
                Dim newParser As CodeParser = Nothing
                If Not IsNothing(newFile) AndAlso File.Exists(newFile) Then
                    newParser = CodeManager.GetParsedString(CommonUtils.ReadTextFile(newFile))
                End If
                Dim isChanged As Boolean = False
                Dim notPlaced As New System.Text.StringBuilder()
                For Each cInfo As ClassInfo In oldParser.Classes
                    Dim targetClass As String = cInfo.Name
                    If newParser IsNot Nothing Then
                        targetClass = GetUpdatedTableControlRecontrolClassName(cInfo.Name, newParser)
                        If Not IsClassTableOrRecordControlClass(targetClass, newParser) AndAlso cInfo.Type = NodeTypes.TableControl Then
                            targetClass = GetFirstAvailableTableControlClass(newParser.Classes)
                        End If
                    End If
                    Dim canPlace As Boolean = doMigrate AndAlso newParser IsNot Nothing AndAlso IsClassTableOrRecordControlClass(targetClass, newParser)
                    Dim classCode As New System.Text.StringBuilder()
                    Dim generatedCodeRegion As RegionInfo = oldParser.FindRegion("Generated Code", cInfo.Name, 1, False)
                    Dim mInfo As MethodInfo
                    For Each mInfo In cInfo.Methods
                        If generatedCodeRegion IsNot Nothing AndAlso mInfo.StartPosition > generatedCodeRegion.StartPosition AndAlso mInfo.EndPosition < generatedCodeRegion.EndPosition Then
                            Continue For
                        End If
                        Dim code As String = MigrateContent(oldParser.Contents.Substring(mInfo.StartPosition, mInfo.EndPosition - mInfo.StartPosition))
                        If canPlace AndAlso Not newParser.IsMethodDefined(targetClass, mInfo.Name) AndAlso _
                           newParser.InsertCodeAtClassEnd(targetClass, vbCrLf & code & vbCrLf, False, False, False) Then
                            isChanged = True
                        Else
                            classCode.Append(code).Append(vbCrLf)
                        End If
                    Next
                    Dim otherCode As String = GetNonMethodContentFromClass(oldParser, cInfo)
                    If otherCode.Trim() <> "" Then
                        classCode.Append(MigrateContent(otherCode)).Append(vbCrLf)
                    End If
                    If classCode.Length > 0 Then
                        notPlaced.Append("Class ").Append(cInfo.Name).Append(" -> ").Append(targetClass).Append(":").Append(vbCrLf).Append(classCode.ToString())
                    End If
                Next
                If isChanged Then
                    WriteFile(newFile, newParser.Contents, False)
                End If
                If notPlaced.Length > 0 Then
                    report.Append(backupFile).Append(" -> ").Append(newFile).Append(vbCrLf).Append(notPlaced.ToString()).Append(vbCrLf)
                End If
            Next
            WriteFile(_appPath & MigrateCustomCodeFile, report.ToString(), False)
        End Sub

        Private Function IsDataAccessFile(ByVal filePath As String) As Object
            Return REDataAccess.IsMatch(filePath)
        End Function

        Private Function MigrateContent(ByVal content As String) As String
            content = RE1.Replace(content, "")
            content = RE2.Replace(content, "BaseClasses")
            content = RE3.Replace(content, "ApplicationEvent")
            content = RE4.Replace(content, "FindControlRecursively")
            content = RE5.Replace(content, "Private Sub Rec_PostGetUIData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PostGetUIData")
            content = RE7.Replace(content, "GetRecordList(")
            content = RE8.Replace(content, "")
            content = RE9.Replace(content, "Handles MyBase.PostCommitTransaction")
            content = RE10.Replace(content, "Authorize(")
            content = RE11.Replace(content, "EnforceSSL(")
            content = RE12.Replace(content, "Export(")
            content = RE13.Replace(content, "DeleteRecordControl(")
            content = RE14.Replace(content, "GetSelectedRecordControl(")
            content = RE15.Replace(content, "ResetFilterControls(")
            content = RE16.Replace(content, "ExportFieldData(")
            content = RE17.Replace(content, "GetRecordListCount(")
            content = RE18.Replace(content, "GetColumnValues(")
            content = RE19.Replace(content, "GetColumnStatistics(")
            content = RE20.Replace(content, "ExportRecordData(")
            content = RE21.Replace(content, "DeleteRecordList(")
            content = RE22.Replace(content, "PreGetUIData(")
            content = RE23.Replace(content, "PostGetUIData(")
            content = RE24.Replace(content, "PreSetUIData(")
            content = RE25.Replace(content, "PostSetUIData(")
            content = RE26.Replace(content, "RecordControlAdded(")
            content = RE27.Replace(content, "RecordControlDeleted(")
            content = RE28.Replace(content, "PreChangePageIndex(")
            content = RE29.Replace(content, "PostChangePageIndex(")
            content = RE30.Replace(content, "PreChangePageSize(")
            content = RE31.Replace(content, "PostChangePageSize(")
            content = RE32.Replace(content, "PrimaryKeyTable")
            content = RE33.Replace(content, "KeylessTable")
            content = RE34.Replace(content, "VirtualTable")
            content = RE35.Replace(content, "PrimaryKeyRecord")
            content = RE36.Replace(content, "KeylessRecord")
            content = RE37.Replace(content, "KeylessVirtualRecord")
            content = RE38.Replace(content, "BaseClasses.Data.BaseTable")
            BuildDataAccessClassNamesHashtable()

            Dim className As String
            Dim classMatch As Match = RE6.Match(content)
            Dim classNames As Hashtable = New Hashtable
            Dim newClassName As String
            While classMatch.Success
                className = classMatch.Groups(1).Value
                Try
                    newClassName = NamingPolicy.GetTableAccessClassName(CStr(DataAccessClassNames(className)))
                    If Not classNames.Contains(className) Then
                        classNames.Add(className, newClassName)
                    End If
                Catch ex As Exception
                End Try
                classMatch = classMatch.NextMatch()
            End While

            For Each className In classNames.Keys
                content = Regex.Replace(content, className & "Access", classNames(className))
            Next
            Return content
        End Function

    End Class
End Namespace
