' Holds migration helpers that bring an application folder in line with the current designer. They
' merge designer option groups into the app's own option tree, stamp component-definition xml
' files with a new version, and comment out a named method in page and control code files. They
' also walk the app folder to collect files to migrate. Several file-changing helpers check the
' shared TestMode flag: in test mode they only probe whether each target may be written and add
' blocked paths to ReadOnlyFiles; otherwise they rewrite, move or delete. Progress text goes
' through ShowMigrationMessage, and a set of XPath helpers look up GEN-prefixed elements through a
' namespace manager the caller supplies.
Imports System.IO
Imports System.Collections.Generic
Imports ICSharpCode.SharpZipLib.Zip
Imports BaseClasses.Utils
Imports System.Xml
Imports System.Xml.XPath
Imports BaseClasses
Imports System.Web.UI
Imports System.Management
Imports GalvaVik.Designer
Imports GalvaVik.Designer.PageBuilderDocument
Imports GalvaVik.Designer.Cdf
Imports SRA.IsxUtilities
Imports GalvaVik.PageBuilder
Imports System.ComponentModel
Imports System.Windows.Forms
Imports CSharpUtilities
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Web
Imports System.Security.Permissions
Imports System.Security
Imports System.Globalization
Imports System.Text.RegularExpressions.Regex
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports GalvaVik.DesignerUI.ProjectManager
Imports GalvaVik.DesignerUI.HrefIntegration

Namespace Designer
    Partial Friend Class MigrationUtils

#Region "Fields"

#End Region

        ''' <summary>
        ''' Migrate the value of options from Designer to App's appOptions.xml
        ''' </summary>
        Private Sub MigrateAppGroupAndOptionValue(ByVal designerOptionGroup As GalvaVik.Designer.OptionGroup, ByVal appOptionGroup As GalvaVik.Designer.OptionGroup)
            ' Either side missing means there is nothing to merge; the recursive call below also
            ' relies on this to stop.
            If designerOptionGroup Is Nothing OrElse appOptionGroup Is Nothing Then
                Return
            End If

            ' Groups are merged only when their names match exactly. For example, a designer group
            ' "Grid" against an app group "Forms" returns without touching anything.
            If designerOptionGroup.name <> appOptionGroup.name Then
                Return
            End If

            'migrate value of optiongroup
            appOptionGroup.displayname = designerOptionGroup.displayname
            appOptionGroup.description = designerOptionGroup.description
            appOptionGroup.feature = designerOptionGroup.feature

            'add new subgroups into appOptionsGroup
            'or remove obselete subgroups
            If Not designerOptionGroup.optiongroup Is Nothing AndAlso Not appOptionGroup.optiongroup Is Nothing Then
                ' newGroups keeps only the app subgroups that have a same-named designer subgroup,
                ' in the designer's order. App subgroups the designer no longer defines are
                ' dropped, and the app's own subgroup objects (with their values) are reused.
                Dim newGroups As New List(Of OptionGroup)

                For Each designerSubGrp As OptionGroup In designerOptionGroup.optiongroup
                    For Each appSubGrp As OptionGroup In appOptionGroup.optiongroup
                        If designerSubGrp.name = appSubGrp.name Then
                            newGroups.Add(appSubGrp)
                            ' Stops at the first name match, so each designer subgroup keeps at
                            ' most one app subgroup even if the app holds duplicate names.
                            Exit For
                        End If
                    Next
                Next

                ' Apps first created before 6.2.0 keep their LargeListSelectorControls subgroup
                ' even when the designer has none. The Contains test skips it when the name loop
                ' above already kept that same object.
                If _appSettings.GetOriginalVersionAsVersion < New Version(6, 2, 0) Then
                    For Each appSubGrp As OptionGroup In appOptionGroup.optiongroup
                        If appSubGrp.name = "LargeListSelectorControls" AndAlso Not newGroups.Contains(appSubGrp) Then
                            newGroups.Add(appSubGrp)
                        End If
                    Next
                End If

                ' The trimmed array is stored before recursing, so the recursive pass below sees
                ' only the kept subgroups.
                appOptionGroup.optiongroup = newGroups.ToArray
                For Each designerSubGrp As OptionGroup In designerOptionGroup.optiongroup
                    For Each appSubGrp As OptionGroup In appOptionGroup.optiongroup
                        If designerSubGrp.name = appSubGrp.name Then
                            ' Recursion applies the same merge to each pair of same-named
                            ' subgroups at every depth. The name check at the top of the method
                            ' always passes for these pairs.
                            MigrateAppGroupAndOptionValue(designerSubGrp, appSubGrp)
                        End If
                    Next
                Next
            End If

            'migrate value of option
            'remove obselete options
            If Not designerOptionGroup.option Is Nothing AndAlso Not appOptionGroup.option Is Nothing Then
                ' Unlike subgroups, options keep the app's order because the outer loop runs over
                ' app options. App options with no designer counterpart are dropped.
                Dim newOptions As New List(Of [Option])

                For Each appOption As [Option] In appOptionGroup.option
                    For Each designerOption As [Option] In designerOptionGroup.option
                        If designerOption.name = appOption.name Then
                            newOptions.Add(appOption)
                            Exit For
                        End If
                    Next
                Next

                appOptionGroup.option = newOptions.ToArray
                For Each designerOption As [Option] In designerOptionGroup.option
                    For Each appOption As [Option] In appOptionGroup.option
                        If designerOption.name = appOption.name Then

                            ' The app's stored value and value descriptor are replaced only when
                            ' the data type changed. With an unchanged type, the app's value
                            ' survives the migration.
                            If designerOption.datatype <> appOption.datatype Then
                                appOption.datatype = designerOption.datatype
                                appOption.value = designerOption.value
                                appOption.valuedescriptor = designerOption.valuedescriptor
                            End If
                            ' Descriptive fields and the default value are always taken from the
                            ' designer, whatever the type check decided.
                            appOption.displayname = designerOption.displayname
                            appOption.description = designerOption.description
                            appOption.feature = designerOption.feature
                            appOption.defaultvalue = designerOption.defaultvalue

                            ' merge value list
                            Dim newList As New List(Of OptnListItem)
                            ' The merged list puts every designer item first (cloned), then
                            ' appends app items whose value no designer item has. Example:
                            ' designer items A,B and app items B,C give A,B,C, with B taken from
                            ' the designer.
                            If Not designerOption.valuedescriptor Is Nothing Then
                                ' Continue For moves to the next app option in the inner loop, so
                                ' an app option without a descriptor keeps none.
                                If appOption.valuedescriptor Is Nothing Then Continue For

                                ' Both descriptors are cast to ValueList; an Item of another type
                                ' makes the cast throw.
                                For Each designeritem As OptnListItem In CType(designerOption.valuedescriptor.Item, ValueList).optionitem
                                    newList.Add(designeritem.Clone)
                                Next

                                For Each appitem As OptnListItem In CType(appOption.valuedescriptor.Item, ValueList).optionitem
                                    Dim existed As Boolean = False

                                    ' The existence test scans all designer items for each app
                                    ' item, so the cost grows with the product of the two list
                                    ' sizes.
                                    For Each designeritem As OptnListItem In CType(designerOption.valuedescriptor.Item, ValueList).optionitem
                                        If appitem.value = designeritem.value Then
                                            existed = True
                                        End If
                                    Next
                                    If Not existed Then
                                        newList.Add(appitem.Clone)
                                    End If
                                Next

                                ' A fresh ValueList replaces the descriptor's Item, while the
                                ' app's descriptor object itself is kept.
                                Dim valueList As New ValueList
                                valueList.optionitem = newList.ToArray
                                appOption.valuedescriptor.Item = valueList
                            End If
                        End If

                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets the SolutionFileValue option. When GetVSVersion returns nothing, the value follows
        ''' the framework: v3_5 gives VS2008, v4_0 gives VS2010, and v4_5 gives VS2013 if
        ''' SharedUtils reports it installed, else VS2012. A detected string is copied only if it is
        ''' one of the four known values; any other framework or string leaves the option unchanged.
        ''' </summary>
        Private Sub UpdateAppOptionsValue()
            Dim frameworkVer As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            Dim vsVer As String = VS2005SolutionFile.GetVSVersion()
            If String.IsNullOrEmpty(vsVer) Then
                ' The match is on the enum's ToString, so these labels must equal the enum member
                ' names.
                Select Case frameworkVer.ToString()
                    Case "v3_5" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2008", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Case "v4_0" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2010", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Case "v4_5"
                        If SharedUtils.IsVS2013Installed Then
                            AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2013", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                        Else
                            AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2012", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                        End If
                End Select
            Else
                Select Case vsVer
                    Case "VS2008" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2008", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Case "VS2010" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2010", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Case "VS2012" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2012", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Case "VS2013" : AppInfoSettings.Current.SetOptionValue("SolutionFileValue", "VS2013", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Stamps every xml file found under the app path (outside "Data Access Layer" paths) with
        ''' SharedUtils.GetVersion. A file is stamped when its version is strictly between 6.1.1 and
        ''' 7.0.0: 6.2.0 is rewritten, while 6.1.1 and 7.0.0 are left alone.
        ''' </summary>
        Private Sub MigrateCBFVersion()

            Dim cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition

            Dim CbfFileList As New ArrayList
            GetCbfFileNames(CbfFileList)

            For Each CbfFileName As String In CbfFileList

                ' Only paths that still exist are processed.
                If System.IO.File.Exists(CbfFileName) Then
                    Dim hasChangeCBF As Boolean = False
                    ' Any failure to load or write a single file is swallowed, so the loop goes on
                    ' with the next file.
                    Try
                        cdfComponent = New GalvaVik.Designer.Cdf.ComponentDefinition(CbfFileName)
                        If Not cdfComponent Is Nothing Then
                            If cdfComponent.GetVersion() < New Version(7, 0, 0) AndAlso cdfComponent.GetVersion() > New Version(6, 1, 1) Then
                                hasChangeCBF = True
                                ' In test mode the file is only probed for write access, and a
                                ' blocked path is recorded in ReadOnlyFiles instead of being
                                ' written.
                                If TestMode Then
                                    If Not PageUtils.IsWriteAllowed(CbfFileName, False, False, "saved", False) Then
                                        ReadOnlyFiles.Add(CbfFileName)
                                    End If
                                Else
                                    cdfComponent.SetVersion(SharedUtils.GetVersion)
                                    cdfComponent.PrintToFile(CbfFileName)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try


                End If
            Next
        End Sub

        ''' <summary>
        ''' Same walk as the overload above, but it rewrites only files whose version equals fromVer
        ''' and sets them to toVer. It follows the same test-mode probing and per-file error
        ''' swallowing.
        ''' </summary>
        Private Sub MigrateCBFVersion(ByVal fromVer As Version, ByVal toVer As Version)
            Dim cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition

            Dim CbfFileList As New ArrayList
            GetCbfFileNames(CbfFileList)

            For Each CbfFileName As String In CbfFileList

                If System.IO.File.Exists(CbfFileName) Then
                    Dim hasChangeCBF As Boolean = False
                    Try
                        cdfComponent = New GalvaVik.Designer.Cdf.ComponentDefinition(CbfFileName)
                        If Not cdfComponent Is Nothing Then
                            If cdfComponent.GetVersion() = fromVer Then
                                hasChangeCBF = True
                                If TestMode Then
                                    If Not PageUtils.IsWriteAllowed(CbfFileName, False, False, "saved", False) Then
                                        ReadOnlyFiles.Add(CbfFileName)
                                    End If
                                Else
                                    cdfComponent.SetVersion(toVer)
                                    cdfComponent.PrintToFile(CbfFileName)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try


                End If
            Next
        End Sub
        ''' <summary>
        ''' Searches every xml file under the app path at all depths and derives its code file from
        ''' the page test. The suffix is .aspx plus codeLang for a Page and .ascx plus codeLang
        ''' otherwise, so "Home.xml" with codeLang ".vb" becomes "Home.aspx.vb". It then comments
        ''' out methodName in the class named by the xml's Name attribute and writes the file back.
        ''' </summary>
        Private Sub CommentOutPageClassMethod(ByVal methodName As String)
            If Directory.Exists(_appPath) Then
                'get all xml files
                Dim xmlFileInApp() As String
                xmlFileInApp = Directory.GetFiles(_appPath, "*.xml", SearchOption.AllDirectories)
                For Each xmlFile As String In xmlFileInApp
                    'check if xml file is a page type
                    'get the pagename and its corresponding code file
                    Dim xmlContent As String = CommonUtils.ReadTextFile(xmlFile)
                    Dim codeFile As String = ""
                    ' IsType requires the first <Type> element in the raw text to be exactly
                    ' <Type>Page</Type>.
                    If IsType("Page", xmlContent) Then
                        codeFile = xmlFile.Replace(".xml", ".aspx" + Me.codeLang)
                    Else
                        codeFile = xmlFile.Replace(".xml", ".ascx" + Me.codeLang)
                    End If
                    If File.Exists(codeFile) Then
                        Dim pageName As String
                        ' If loading fails, pageName stays unset. In VB an unset string compares
                        ' equal to "", so that file is skipped below.
                        Try
                            Dim CbfFile As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(xmlFile)
                            pageName = CbfFile.GetSelfAttribute("Name", Nothing)
                        Catch
                        End Try
                        If pageName <> "" Then
                            Dim content As String = CommonUtils.ReadTextFile(codeFile)
                            Dim parser As CodeParser = CodeManager.GetParsedString(content)
                            parser.CommentOutMethod(pageName, methodName, False, False, False, True)
                            content = parser.Contents
                            WriteFile(codeFile, content, False)
                            ' CodeManager is flushed and a collection forced once per rewritten
                            ' file, before the next file is parsed.
                            CodeManager.FlushAll()
                            GC.Collect()
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Forwards schema-management status text to the migration message channel, and stays
        ''' silent in test mode.
        ''' </summary>
        Private Sub ReportStatusCallBack(ByVal message As GalvaVik.Designer.SchemaManagement.StatusMessage)
            If Not TestMode Then
                ShowMigrationMessage(message.Message)
            End If
        End Sub
        ''' <summary>
        ''' Each Show*Message helper formats a fixed verb phrase around the paths and stays silent
        ''' in test mode.
        ''' </summary>
        Private Sub ShowMovedFileMessage(ByVal source As String, ByVal dest As String)
            If Not TestMode Then
                ShowMigrationMessage("Moved " + source + " to " + dest)
            End If
        End Sub
        Private Sub ShowCopiedFileMessage(ByVal source As String, ByVal dest As String)
            If Not TestMode Then
                ShowMigrationMessage("Copied " + source + " to " + dest)
            End If
        End Sub
        Private Sub ShowMovedRenamedMessage(ByVal source As String, ByVal dest As String)
            If Not TestMode Then
                ShowMigrationMessage("Moved and renamed " + source + " to " + dest)
            End If
        End Sub
        Private Sub ShowRenamedMessage(ByVal source As String, ByVal dest As String)
            If Not TestMode Then
                ShowMigrationMessage("Renamed " + source + " to " + dest)
            End If
        End Sub
        Private Sub ShowDeletedMessage(ByVal source As String)
            If Not TestMode Then
                ShowMigrationMessage("Deleted " + source)
            End If
        End Sub
        Private Sub ShowChangedMessage(ByVal source As String)
            If Not TestMode Then
                ShowMigrationMessage("Changed the file " + source)
            End If
        End Sub
        Private Sub ShowCreatedMessage(ByVal source As String)
            If Not TestMode Then
                ShowMigrationMessage("Created " + source)
            End If
        End Sub
        Private Sub ShowMigrationMessage(ByVal message As String)
            ' The Show* wrappers already return in test mode, so only a direct caller gets this
            ' fixed permission-check notice in place of its own text.
            If TestMode Then
                message = "Preparing for migration: verifying files permission to be overwritten"
            End If
            'fire the event into ui
            If Not _messageDelegate Is Nothing Then
                ' With a delegate registered, the message goes to it with a null sender at
                ' information level; otherwise it is shown through StatusMessage.Show.
                _messageDelegate.Invoke(Nothing, New StatusMessageEventArgs(message, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal))
            Else
                StatusMessage.Show(StatusMessage.MessageLevel.Information, message, StatusMessage.MessagePriority.Normal, False)
            End If
        End Sub

        Private Sub GetMigratableFileNames(ByVal filesList As ArrayList)
            ' Starts the recursive collection at the app root and appends to the caller's list.
            GetMigratableFileNames(_appPath, filesList)
        End Sub

        Friend Shared Sub GetMigratableFileNames(ByVal targetDirectory As String, ByVal filesList As ArrayList)
            ' Files of a folder are added before its subfolders are visited, so the list is
            ' depth-first with parents before children.
            Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
            Dim fileName As String
            For Each fileName In fileEntries
                ' AndAlso binds tighter than OrElse, so an xml file is taken only when a
                ' same-named .html exists ("Home.xml" needs "Home.html"). The other accepted names
                ' end in .html, proj, .aspx, .ascx, .vb, .cs or .config, or contain
                ' "HyperLink.safe" after the first character. These EndsWith checks are
                ' case-sensitive.
                If ((fileName.EndsWith(".xml")) AndAlso (File.Exists(fileName.Replace(".xml", ".html"))) OrElse fileName.EndsWith(".html") OrElse fileName.EndsWith("proj") OrElse fileName.EndsWith(".aspx") OrElse fileName.EndsWith(".ascx") OrElse fileName.EndsWith(".vb") OrElse fileName.EndsWith(".cs") OrElse fileName.EndsWith(".config") OrElse fileName.IndexOf("HyperLink.safe") > 0) Then
                    filesList.Add(fileName)
                End If
            Next

            Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
            Dim subdirectory As String
            For Each subdirectory In subdirectoryEntries
                GetMigratableFileNames(subdirectory, filesList)
            Next
        End Sub

        ''' <summary>
        ''' Collects bare file names of all .html files under the app path.
        ''' </summary>
        Private Sub GetLayoutFileNames(ByRef filesList As ArrayList)
            GetLayoutFileNames(_appPath, filesList)
        End Sub

        Private Sub GetLayoutFileNames(ByVal targetDirectory As String, ByRef filesList As ArrayList)
            Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
            Dim fileName As String
            For Each fileName In fileEntries
                If fileName.EndsWith(".html", StringComparison.InvariantCulture) Then
                    ' Only the part after the last backslash is stored, so same-named layouts in
                    ' different folders appear in the list more than once.
                    filesList.Add(fileName.Substring(fileName.LastIndexOf("\", StringComparison.InvariantCulture) + 1))
                End If
            Next

            Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
            Dim subdirectory As String
            For Each subdirectory In subdirectoryEntries
                GetLayoutFileNames(subdirectory, filesList)
            Next
        End Sub

        ''' <summary>
        ''' Being Shared, this reads _appPath as shared state, which must be set before any version
        ''' migration runs.
        ''' </summary>
        Private Shared Sub GetCbfFileNames(ByRef filesList As ArrayList)
            GetCbfFileNames(_appPath, filesList)
        End Sub

        Private Shared Sub GetCbfFileNames(ByVal targetDirectory As String, ByRef filesList As ArrayList)
            Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
            Dim fileName As String
            For Each fileName In fileEntries
                ' The exclusion tests the whole path, so every xml file inside any folder named
                ' "Data Access Layer" is skipped too.
                If fileName.EndsWith(".xml", StringComparison.InvariantCulture) AndAlso Not fileName.Contains("Data Access Layer") Then
                    filesList.Add(fileName)
                End If
            Next

            Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
            Dim subdirectory As String
            For Each subdirectory In subdirectoryEntries
                GetCbfFileNames(subdirectory, filesList)
            Next
        End Sub

        ''' <summary>
        ''' Returns the name unchanged if it is not yet in the list. Otherwise it inserts the first
        ''' free number before the dot: with "Main.html" and "Main1.html" present, it tries
        ''' "Main1.html" and then returns "Main2.html". The lookup is an exact, case-sensitive
        ''' match.
        ''' </summary>
        Private Function GetUniqueLayoutFileName(ByVal fileName As String, ByVal filesList As ArrayList) As String

            Dim index As Integer = 1

            If filesList.IndexOf(fileName) < 0 Then
                Return fileName
            End If

            Do Until filesList.IndexOf(fileName.Replace(".", index.ToString + ".")) < 0

                index = index + 1
            Loop

            Return fileName.Replace(".", index.ToString + ".")

        End Function

        ''' <summary>
        ''' Walks the folder tree depth-first and calls FileUtils.SetFileReadOnly with False on each
        ''' file. In test mode both loops skip every entry, so no file is touched and no subfolder
        ''' is visited.
        ''' </summary>
        Private Sub SetDirectoryReadOnly(ByVal path As String)
            Dim fileEntries() As String = Directory.GetFiles(path)
            Dim fileName As String
            For Each fileName In fileEntries

                If TestMode Then
                    Continue For
                End If


                FileUtils.SetFileReadOnly(fileName, False)
            Next

            Dim subdirectoryEntries() As String = Directory.GetDirectories(path)
            Dim subdirectory As String
            For Each subdirectory In subdirectoryEntries

                If TestMode Then
                    Continue For
                End If

                SetDirectoryReadOnly(subdirectory)
            Next
        End Sub

        ''' <summary>
        ''' Checks only the first &lt;Type&gt; element. For content
        ''' "&lt;Type&gt;Page&lt;/Type&gt;…&lt;Type&gt;Control&lt;/Type&gt;", asking for Control
        ''' returns False because the expected tag is found later than the first &lt;Type&gt;.
        ''' </summary>
        Private Function IsType(ByVal type As String, ByVal cbfContent As String) As Boolean
            Dim firstOccur As Integer = cbfContent.IndexOf("<Type>", StringComparison.InvariantCulture)
            If firstOccur < 0 Then
                Return False
            End If

            Dim expectedType As String = "<Type>" + type + "</Type>"
            Dim actualSecondOccur As Integer = cbfContent.IndexOf(expectedType, StringComparison.InvariantCulture)
            ' The expected tag counts only where it starts the first <Type> occurrence; finding it
            ' later in the text does not count.
            If Not actualSecondOccur = firstOccur Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Given any one of five related paths, it fills all five ByRef paths from the same base
        ''' name and returns the xml text. The code suffix comes from the project's code language.
        ''' Example in a VB project: "Foo.html" yields "Foo.xml", "Foo.ascx", "Foo.gen.ascx.vb" and
        ''' "Foo.safe.ascx.vb". Unmatched inputs return Nothing and leave the ByRef paths as passed.
        ''' </summary>
        Private Function GetCbfFileContent(ByVal filePath As String, ByRef cbfFilePath As String, ByRef layoutFilePath As String, ByRef ascxFilePath As String, ByRef genFilePath As String, ByRef safeFilePath As String) As String
            Dim content As String = Nothing
            Dim codeExtension As String = ".vb"
            Dim designerLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
            If designerLanguage = CodeLanguage.CSharp Then
                codeExtension = ".cs"
            End If
            If Path.GetExtension(filePath) = ".xml" Then
                cbfFilePath = filePath
                layoutFilePath = filePath.Replace(".xml", ".html")
                ascxFilePath = filePath.Replace(".xml", ".ascx")
                genFilePath = filePath.Replace(".xml", ".gen.ascx" & codeExtension)
                safeFilePath = filePath.Replace(".xml", ".safe.ascx" & codeExtension)

                ' For an xml input only the html partner is checked, and for an html input only
                ' the xml; the other branches need both to exist before reading.
                If File.Exists(layoutFilePath) Then
                    content = CommonUtils.ReadTextFile(cbfFilePath)
                End If
            ElseIf Path.GetExtension(filePath) = ".html" Then
                layoutFilePath = filePath
                cbfFilePath = filePath.Replace(".html", ".xml")
                ascxFilePath = filePath.Replace(".html", ".ascx")
                genFilePath = filePath.Replace(".html", ".gen.ascx" & codeExtension)
                safeFilePath = filePath.Replace(".html", ".safe.ascx" & codeExtension)

                If File.Exists(cbfFilePath) Then
                    content = CommonUtils.ReadTextFile(cbfFilePath)
                End If
            ElseIf Path.GetExtension(filePath) = ".ascx" Then
                ascxFilePath = filePath
                cbfFilePath = filePath.Replace(".ascx", ".xml")
                layoutFilePath = filePath.Replace(".ascx", ".html")
                genFilePath = filePath.Replace(".ascx", ".gen.ascx" & codeExtension)
                safeFilePath = filePath.Replace(".ascx", ".safe.ascx" & codeExtension)

                If File.Exists(cbfFilePath) AndAlso File.Exists(layoutFilePath) Then
                    content = CommonUtils.ReadTextFile(cbfFilePath)
                End If
            ElseIf filePath.EndsWith(".gen.ascx.vb", StringComparison.InvariantCulture) OrElse filePath.EndsWith(".gen.ascx.cs", StringComparison.InvariantCulture) Then
                ' Reached because Path.GetExtension gives ".vb" or ".cs" for these names, so the
                ' branches above miss them. Both Replace calls run so either language suffix maps
                ' back, while the safe path uses the project's suffix.
                genFilePath = filePath
                cbfFilePath = filePath.Replace(".gen.ascx.vb", ".xml").Replace(".gen.ascx.cs", ".xml")
                layoutFilePath = filePath.Replace(".gen.ascx.vb", ".html").Replace(".gen.ascx.cs", ".html")
                ascxFilePath = filePath.Replace(".gen.ascx.vb", ".ascx").Replace(".gen.ascx.cs", ".ascx")
                safeFilePath = filePath.Replace(".gen.ascx.vb", ".safe.ascx" & codeExtension).Replace(".gen.ascx.cs", ".safe.ascx" & codeExtension)

                If File.Exists(cbfFilePath) AndAlso File.Exists(layoutFilePath) Then
                    content = CommonUtils.ReadTextFile(cbfFilePath)
                End If
            ElseIf filePath.EndsWith(".safe.ascx.vb", StringComparison.InvariantCulture) OrElse filePath.EndsWith(".safe.ascx.cs", StringComparison.InvariantCulture) Then
                ' Mirrors the gen branch; here the gen path is built with the project's code
                ' suffix, not the input's.
                safeFilePath = filePath
                cbfFilePath = filePath.Replace(".safe.ascx.vb", ".xml").Replace(".safe.ascx.cs", ".xml")
                layoutFilePath = filePath.Replace(".safe.ascx.vb", ".html").Replace(".safe.ascx.cs", ".html")
                ascxFilePath = filePath.Replace(".safe.ascx.vb", ".ascx").Replace(".safe.ascx.cs", ".ascx")
                genFilePath = filePath.Replace(".safe.ascx.vb", ".gen.ascx" & codeExtension).Replace(".safe.ascx.cs", ".gen.ascx" & codeExtension)

                If File.Exists(cbfFilePath) AndAlso File.Exists(layoutFilePath) Then
                    content = CommonUtils.ReadTextFile(cbfFilePath)
                End If
            End If
            Return content
        End Function

        ''' <summary>
        ''' Outside test mode the source is copied then deleted. If the destination exists, the copy
        ''' goes to destination plus ".back" instead, replacing any older .back file and leaving the
        ''' existing destination untouched. Example: moving a.vb to b.vb when b.vb exists writes
        ''' b.vb.back. In test mode both the .back target and the source are only probed for write
        ''' access.
        ''' </summary>
        Private Sub MoveFile(ByVal sourceFile As String, ByVal destFile As String)
            If TestMode Then
                If Not PageUtils.IsWriteAllowed(destFile + ".back", False, False, "saved", False) Then
                    ' The plain destination is recorded even though the probe checked the .back
                    ' name.
                    ReadOnlyFiles.Add(destFile)
                End If

                If Not PageUtils.IsWriteAllowed(sourceFile, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(sourceFile)
                End If
            Else
                If File.Exists(destFile) Then
                    destFile = destFile + ".back"
                End If
                If File.Exists(destFile) Then
                    DeleteFile(destFile, True)
                End If
                CopyFile(sourceFile, destFile, True)

                DeleteFile(sourceFile, True)
            End If
        End Sub

        ''' <summary>
        ''' Upper-cases the tag name invariantly, so "FieldValue" searches GEN:FIELDVALUE. recursive
        ''' selects all descendants (.//) and otherwise direct children only (./).
        ''' </summary>
        Private Function GetElementsByTagName(ByVal parent As XmlElement, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager, ByVal recursive As Boolean) As XmlNodeList
            Dim xpath As String
            If recursive Then
                xpath = ".//GEN:" & name.ToUpper(CultureInfo.InvariantCulture)
            Else
                xpath = "./GEN:" & name.ToUpper(CultureInfo.InvariantCulture)
            End If

            Return parent.SelectNodes(xpath, nameSpaceMgr)

        End Function
        ''' <summary>
        ''' Returns the first descendant of the given tag, optionally with a matching GEN:NAME, or
        ''' Nothing when there is no match. A blank or whitespace name means any name.
        ''' </summary>
        Private Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement
            Dim xpath As String = ".//GEN:" + type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            If name IsNot Nothing AndAlso name.Trim <> "" Then
                xpath = xpath + "[@GEN:NAME='" + name + "']"
            End If
            Return CType(parent.SelectSingleNode(xpath, nameSpaceMgr), XmlElement)
        End Function

        ''' <summary>
        ''' Same lookup as FindElement but limited to direct children of parent.
        ''' </summary>
        Private Function FindElementNonRecursive(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement
            Dim xpath As String = "./GEN:" + type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            If name IsNot Nothing AndAlso name.Trim <> "" Then
                xpath = xpath + "[@GEN:NAME='" + name + "']"
            End If
            Return CType(parent.SelectSingleNode(xpath, nameSpaceMgr), XmlElement)
        End Function

        ''' <summary>
        ''' The path starts with //, so it selects every GEN element in parent's whole document, not
        ''' only those under parent.
        ''' </summary>
        Private Function GetAllElements(ByVal parent As XmlNode, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement()
            Dim childNode As XmlNode

            Dim elementList As System.Collections.ArrayList = New System.Collections.ArrayList(100)
            Dim xpath As String = "//GEN:*"
            For Each childNode In parent.SelectNodes(xpath, nameSpaceMgr)
                elementList.Add(childNode)
            Next

            Dim rts As Type = GetType(XmlElement)
            Return CType(elementList.ToArray(rts), XmlElement())
        End Function

        ''' <summary>
        ''' The relative path "GEN:*" selects only parent's direct GEN child elements.
        ''' </summary>
        Private Function GetAllElementsNonRecursive(ByVal parent As XmlNode, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement()
            Dim childNode As XmlNode

            Dim elementList As System.Collections.ArrayList = New System.Collections.ArrayList(100)
            Dim xpath As String = "GEN:*"
            For Each childNode In parent.SelectNodes(xpath, nameSpaceMgr)
                elementList.Add(childNode)
            Next

            Dim rts As Type = GetType(XmlElement)
            Return CType(elementList.ToArray(rts), XmlElement())
        End Function


        ''' <summary>
        ''' Gathers the distinct GEN:NAME values of every GEN descendant of RootNode, upper-cased so
        ''' "Name1" and "NAME1" count once. It then hands this set to PanelBinder.CleanCompositors
        ''' with the component. Only the keys of the Hashtable are meaningful.
        ''' </summary>
        Friend Shared Sub DeleteUneededBindings(ByVal RootNode As XmlElement, ByVal cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal nameSpaceMgr As XmlNamespaceManager)
            Dim childNode As XmlNode
            Dim xpath As String = ".//GEN:*"
            Dim nodeList As XmlNodeList
            nodeList = RootNode.SelectNodes(xpath, nameSpaceMgr)
            Dim childElement As XmlElement

            Dim childIdentifier As Hashtable = New Hashtable(100)

            For Each childNode In nodeList
                childElement = CType(childNode, XmlElement)
                Dim name As String

                If childElement.HasAttribute("GEN:NAME") Then
                    name = StringUtils.InvariantUCase(childElement.GetAttribute("GEN:NAME"))
                    If Not childIdentifier.Contains(name) Then
                        childIdentifier.Add(name, "")
                    End If
                End If

            Next

            PanelBinder.CleanCompositors(childIdentifier, cdfComponent)
        End Sub


        ''' <summary>
        ''' Returns True on the first descendant FieldValue whose GEN:NAME names a compositor with a
        ''' FieldDisplayStyle of CheckBox, DropDownList, FileUpload or ListBox. Any other style,
        ''' such as TextBox, keeps searching, and False comes back only after every FieldValue is
        ''' checked.
        ''' </summary>
        Private Function IsComponentEditable(ByVal element As XmlElement, ByVal component As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal nameSpaceMgr As XmlNamespaceManager) As Boolean

            Dim subElement As XmlElement
            For Each subElement In GetElementsByTagName(element, "FieldValue", nameSpaceMgr, True)
                If subElement.HasAttribute("GEN:NAME") Then
                    Dim name As String = subElement.GetAttribute("GEN:NAME")
                    If component.IsCompositorExisting(name) AndAlso component.IsCompositorAttributeExisting(name, "FieldDisplayStyle") Then
                        Dim compositorFieldDisplayStyle As String = component.GetCompositorAttribute(name, "FieldDisplayStyle")
                        Select Case compositorFieldDisplayStyle
                            Case "CheckBox", "DropDownList", "FileUpload", "ListBox"
                                Return True
                            Case Else
                                Continue For
                        End Select
                    End If
                End If
            Next

            Return False
        End Function


    End Class

End Namespace
