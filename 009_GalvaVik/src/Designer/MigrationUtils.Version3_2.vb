' Migrates a generated application to the 3.2 layout and component conventions, and only when the
' application version is below 3.2.0. Migrate_3_2 first runs the on-disk renames: Button becomes
' ThemeButton, and the "Header & Footer" folder becomes "Header and Footer". These renames also
' add old/new text pairs to a shared replacement list. It then refreshes the selector, theme,
' script and resource files. Next it reads each migratable file into one StringBuilder and passes
' it through a chain of Migrate* functions that edit it in place and return change flags. It
' applies the collected replacement pairs and writes the file back only when some step flagged a
' change.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Collections
Imports System.Text
Imports System.Xml
Imports System.Web.UI
Imports System.Web
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.Management

Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils
Imports BaseClasses
Imports BaseClasses.Data.OracleAccess

Imports GalvaVik.Data
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.AbsolutePosition
Imports GalvaVik.DesignerUI.BaseClasses
Imports GalvaVik.DesignerUI.MVC
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Diagrammer
Imports GalvaVik.Diagrammer.Data
Imports GalvaVik.Exceptions
Imports GalvaVik.ExpressionEditor
Imports GalvaVik.ExpressionEditor.ExpressionEditorExpressionTreeParser
Imports Iron.Interop
Imports GalvaVik.Designer.DataAccessLayer.Oracle
Imports GalvaVik.ExpressionEditor.ExpressionEditorExpressionElements
Imports XmlManipulator
Imports Acl = BaseClasses.Web.Security.ACL

Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf

Imports GalvaVik.Designer.MigrationUtils
Imports Iron.Interop.Constants

Namespace Designer
Partial Friend Class MigrationUtils

    ' for testing - have to be up here 

#Region "Project migration specific to version 3.2"

    ''' <summary>
    ''' Picks the project file by code language: .csproj for C#, otherwise .vbproj. Returns quietly
    ''' when that file is missing. Otherwise it backs the file up beside itself with a ".back"
    ''' suffix, then adds the reference through VS2005ProjectFile and saves it.
    ''' </summary>
    Private Sub AddFileReferencesInProjectFile(ByVal relativeFilePath As String, ByVal buildAction As String, ByVal otherArgs As Dictionary(Of String, String))
        Dim projectFileExt As String = ".vbproj"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.CSharp Then
            projectFileExt = ".csproj"
        End If
        ' For example, an application named Shop whose code language is C# resolves to
        ' _appPath\Shop.csproj.
        Dim projectFilePath As String = _appPath + "\" + ApplicationFunctions.GetApplicationName() + projectFileExt

        If Not File.Exists(projectFilePath) Then
            Return
        End If

        ' make a backup copy of the file
        CopyFile(projectFilePath, projectFilePath + ".back", True)
        ShowCopiedFileMessage(projectFilePath, projectFilePath + ".back")

        ' Add the specified file to the project file
        Dim projectFile As New VS2005ProjectFile
        projectFile.AddFileReference(relativeFilePath, buildAction, otherArgs)
        projectFile.Save(True, False)
    End Sub

    ''' <summary>
    ''' Runs the whole 3.2 migration. The renames and replacement pairs are gathered first, shared
    ''' support files are copied next, and every migratable file is then rewritten in one pass.
    ''' </summary>
    Private Sub Migrate_3_2()

        ' Any version from 3.2.0 upward returns at once, so only older applications are touched,
        ' for example 3.1.5.
        If Not _appVersion < New System.Version(3, 2, 0) Then
            Return
        End If

        Dim filePaths As ArrayList
        Dim filePath As String
        Dim newFiles As List(Of String)

        ' Each entry is a DictionaryEntry whose Key is the old text and whose Value is the new
        ' text. Entries are applied in insertion order to every file in the loop below, so an
        ' earlier pair can already have consumed text that a later pair targets.
        Dim stringsToReplace As New ArrayList(100)

        ' These two calls must run before the loop: they move files on disk and add the
        ' replacement pairs that point references at the new names.
        MigrateButtonComponent(stringsToReplace)
        MigrateHeaderAndFooterFolder(stringsToReplace)

        ' Page template names lose the ampersand, e.g. "Add Record & 1 Table.html" is rewritten to
        ' "Add Record and 1 Table.html" wherever a file mentions it.
        stringsToReplace.Add(New DictionaryEntry("Add Record & 1 Table.html", "Add Record and 1 Table.html"))
        stringsToReplace.Add(New DictionaryEntry("Add Record & 2 Tables.html", "Add Record and 2 Tables.html"))
        stringsToReplace.Add(New DictionaryEntry("Edit Record & 1 Table.html", "Edit Record and 1 Table.html"))
        stringsToReplace.Add(New DictionaryEntry("Edit Record & 2 Tables.html", "Edit Record and 2 Tables.html"))
        stringsToReplace.Add(New DictionaryEntry("Show Record & 1 Table.html", "Show Record and 1 Table.html"))
        stringsToReplace.Add(New DictionaryEntry("Show Record & 2 Tables.html", "Show Record and 2 Tables.html"))

        CopySelectors()

        ' The theme is read for the Large device size. Any file names CopyThemeFiles returns are
        ' recorded in ReadOnlyFiles.
        Dim theme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large))
        newFiles = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, True, False, _appVersion, False, TestMode, "", True)

        ' A Nothing or empty list adds nothing to ReadOnlyFiles.
        If Not (newFiles Is Nothing) AndAlso newFiles.Count > 0 Then
            ReadOnlyFiles.AddRange(newFiles)
        End If

        ' after the update the theme will have all the new code in it, so again
        ' its not necessary to copy over the code since copying the theme should
        ' overwrite the existing code file with the new one
        _ThemeUpdated = True

        ' copy the new java scipt file
        CopyJavaScriptFiles()

        ' copy over the resource freamworks
        CopyResourceFiles()

        ' and then change the layout text around
        filePaths = New ArrayList(500)
        ' Collects the paths of the files the loop below rewrites into filePaths.
        GetMigratableFileNames(filePaths)

        Dim changed As Boolean

        For Each filePath In filePaths
            Try
                ' Reset for every file so one file's changes never cause another to be written.
                changed = False
                ' One builder is shared by all steps, so each step sees earlier edits. For
                ' example, MigrateHeaderAndFooterComponents turns name="Header" into
                ' name="PageHeader", which MigrateLayout508Compliance then searches for.
                ' MigrateScrollingTables turns header_cell_scrolling into header_cell before the
                ' 508 step converts header_cell cells to th.
                Dim fileContentBldr As New StringBuilder(CommonUtils.ReadTextFile(filePath))
                ' LayoutPageStartEndHtml
                If MigrateLayoutPageStartEndHtml(filePath, fileContentBldr) Then
                    changed = True
                End If

                'HtmlOrAspx_ScrollingTables
                If MigrateScrollingTables(filePath, fileContentBldr) Then
                    changed = True
                End If

                'Layout_XHTML_Compliance
                If MigrateLayoutXHTMLCompliance(filePath, fileContentBldr) Then
                    changed = True
                End If

                'Header_Footer_Components
                If MigrateHeaderAndFooterComponents(filePath, fileContentBldr) Then
                    changed = True
                End If

                'Layout_508_Compliance
                If MigrateLayout508Compliance(filePath, fileContentBldr) Then
                    changed = True
                End If

                'Migrate Consumers for Consumer Refactor
                If MigrateBindingsConsumers(filePath, fileContentBldr) Then
                    changed = True
                End If

                ' search and replace various strings
                If fileContentBldr.ToString.IndexOf("<Name>Operator</Name>", StringComparison.InvariantCulture) >= 0 Then
                    fileContentBldr.Replace("<Name>Operator</Name>", "<Name>FilterOperator</Name>")
                    changed = True
                End If

                Dim sr As DictionaryEntry
                ' Replace swaps every occurrence of a key. For example,
                ' "<Layout>..\Shared\Button.html</Layout>" is already caught by the earlier
                ' "\Button.html</Layout>" pair and becomes
                ' "<Layout>..\Shared\ThemeButton.html</Layout>". The later full-path pair then
                ' finds nothing.
                For Each sr In stringsToReplace
                    If fileContentBldr.ToString.IndexOf(sr.Key, StringComparison.InvariantCulture) >= 0 Then
                        fileContentBldr.Replace(sr.Key, sr.Value)
                        changed = True
                    End If
                Next

                ' Files with no reported change are not rewritten.
                If changed Then
                    WriteFile(filePath, fileContentBldr.ToString(), False)
                    ShowMigrationMessage("Changed the file " + filePath)
                End If

            Catch ex As Exception
                ' A failure on one file, such as a read error, is reported with the path and
                ' message, and the loop moves on. That file is left as it was on disk.
                ShowMigrationMessage("Failed to migrate " + filePath + ". Reason: " + ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Renames the Shared Button component to ThemeButton: its html, xml, ascx and code-behind
    ''' files. It deletes the BaseButton code file and queues the text replacements that point
    ''' layouts and code at the new names. If Shared\Button.html is missing, nothing is renamed and
    ''' no pairs are added.
    ''' </summary>
    Private Sub MigrateButtonComponent(ByVal stringsToReplace As ArrayList)
        Dim buttonHtmlPath As String = _appPath + "\Shared\Button.html"
        If Not File.Exists(buttonHtmlPath) Then
            Return
        End If

        ' Rename the Button component to ThemeButton
        Dim newButtonHtmlPath As String = _appPath + "\Shared\ThemeButton.html"
        MoveFile(buttonHtmlPath, newButtonHtmlPath)
        ShowRenamedMessage(buttonHtmlPath, newButtonHtmlPath)

        Dim buttonXmlPath As String = _appPath + "\Shared\Button.xml"
        If File.Exists(buttonXmlPath) Then
            Dim newButtonXmlPath As String = _appPath + "\Shared\ThemeButton.xml"
            MoveFile(buttonXmlPath, newButtonXmlPath)
            ShowRenamedMessage(buttonXmlPath, newButtonXmlPath)

            Dim newButtonXmlText As String = CommonUtils.ReadTextFile(newButtonXmlPath)
            ' Keeps the text up to and including the first "<Name>", inserts ThemeButton, and
            ' resumes at the first "</Name>". For example, "<Name>Button</Name>" becomes
            ' "<Name>ThemeButton</Name>" while later Name elements stay as they were.
            newButtonXmlText = newButtonXmlText.Substring(0, newButtonXmlText.IndexOf("<Name>", StringComparison.InvariantCulture) + "<Name>".Length) _
                + "ThemeButton" _
                + newButtonXmlText.Substring(newButtonXmlText.IndexOf("</Name>", StringComparison.InvariantCulture))
            WriteFile(newButtonXmlPath, newButtonXmlText, False)
            ShowChangedMessage(newButtonXmlPath)
        End If

        ' The code-behind extension follows the application's language: .cs for C#, otherwise .vb.
        Dim codeFileExt As String = ".vb"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.CSharp Then
            codeFileExt = ".cs"
        End If

        Dim buttonAscxPath As String = _appPath + "\Shared\Button.ascx"
        If File.Exists(buttonAscxPath) Then
            Dim newButtonAscxPath As String = _appPath + "\Shared\ThemeButton.ascx"
            MoveFile(buttonAscxPath, newButtonAscxPath)
            ShowCopiedFileMessage(buttonAscxPath, newButtonAscxPath)
        End If

        Dim buttonAscxCodeFilePath As String = _appPath + "\Shared\Button.ascx" + codeFileExt
        If File.Exists(buttonAscxCodeFilePath) Then
            Dim newButtonAscxCodeFilePath As String = _appPath + "\Shared\ThemeButton.ascx" + codeFileExt
            MoveFile(buttonAscxCodeFilePath, newButtonAscxCodeFilePath)
            ShowCopiedFileMessage(buttonAscxCodeFilePath, newButtonAscxCodeFilePath)
        End If

        Dim baseButtonAscxPath As String = _appPath + "\Shared\BaseButton" + codeFileExt
        If File.Exists(baseButtonAscxPath) Then
            ' BaseButton's code file is deleted rather than renamed. The Inherits and C# class
            ' pairs below point the renamed class at BaseThemeButton instead.
            DeleteFile(baseButtonAscxPath, True)
            ShowDeletedMessage(baseButtonAscxPath)
        End If

        ' Both slash styles are matched, and both are rewritten with a backslash.
        stringsToReplace.Add(New DictionaryEntry("\Button.html</Layout>", "\ThemeButton.html</Layout>"))
        stringsToReplace.Add(New DictionaryEntry("/Button.html</Layout>", "\ThemeButton.html</Layout>"))
        stringsToReplace.Add(New DictionaryEntry("<DisplayName>Button</DisplayName>", "<DisplayName>ThemeButton</DisplayName>"))
        stringsToReplace.Add(New DictionaryEntry("file=""Button.html""", "file=""ThemeButton.html"""))
        stringsToReplace.Add(New DictionaryEntry("<Layout>..\Shared\Button.html</Layout>", "<Layout>..\Shared\ThemeButton.html</Layout>"))
        stringsToReplace.Add(New DictionaryEntry("<Layout>../Shared/Button.html</Layout>", "<Layout>..\Shared\ThemeButton.html</Layout>"))
        stringsToReplace.Add(New DictionaryEntry("<Layout>Button.html</Layout>", "<Layout>ThemeButton.html</Layout>"))
        stringsToReplace.Add(New DictionaryEntry("file=""../Shared/Button.html""", "file=""../Shared/ThemeButton.html"""))
        stringsToReplace.Add(New DictionaryEntry("file=""..\Shared\Button.html""", "file=""../Shared/ThemeButton.html"""))

        ' e.g.   public class Button : BaseButton
        stringsToReplace.Add(New DictionaryEntry("Public Class Button", "Public Class ThemeButton"))
        ' VB code-behind form of the base class change. The C# form below matches the whole class
        ' declaration in one pair.
        stringsToReplace.Add(New DictionaryEntry("Inherits BaseButton", "Inherits BaseThemeButton"))
        stringsToReplace.Add(New DictionaryEntry("public class Button : BaseButton", "public class ThemeButton : BaseThemeButton"))

        ' e.g. <%PanelControls.Button "Add", %>
        stringsToReplace.Add(New DictionaryEntry(".PanelControls.Button", ".PanelControls.ThemeButton"))
    End Sub

    Private Sub MigrateHeaderAndFooterFolder(ByVal stringsToReplace As ArrayList)
        Dim oldHeaderAndFooterPath As String = _appPath + "\Header & Footer"
        Dim newHeaderAndFooterPath As String = _appPath + "\Header and Footer"

        If Not Directory.Exists(oldHeaderAndFooterPath) Then
            Return

        End If

        MoveDirectory(oldHeaderAndFooterPath, newHeaderAndFooterPath, True)
        ShowRenamedMessage(oldHeaderAndFooterPath, newHeaderAndFooterPath)

        ' Two spellings are needed because html layouts hold the raw ampersand, while XML files
        ' hold the &amp; entity.
        stringsToReplace.Add(New DictionaryEntry("Header & Footer", "Header and Footer"))
        stringsToReplace.Add(New DictionaryEntry("Header &amp; Footer", "Header and Footer"))

        Dim footerPath As String = newHeaderAndFooterPath + "\" + "Footer.html"
        Dim footerText As String
        If File.Exists(footerPath) Then
            footerText = CommonUtils.ReadTextFile(footerPath)
            ' Only the exact case-sensitive text Name="Footer" is changed in the layout.
            footerText = footerText.Replace("Name=""Footer""", "Name=""Copyright""")
            WriteFile(footerPath, footerText, False)
            ShowChangedMessage(footerPath)
            Dim footerXMLPath As String = newHeaderAndFooterPath + "\" + "Footer.xml"
            If File.Exists(footerXMLPath) Then
                ' Only the XML edit is guarded. Any exception from reading or slicing Footer.xml
                ' is reported instead of stopping the migration.
                Try
                    Dim footerXmlText As String
                    footerXmlText = CommonUtils.ReadTextFile(footerXMLPath)
                    footerXmlText = footerXmlText.Substring(0, _
                                                            footerXmlText.IndexOf("<Name>", footerXmlText.IndexOf("<Name>", StringComparison.InvariantCulture) + 1, StringComparison.InvariantCulture) + "<Name>".Length) _
                        + "Copyright" _
                        + footerXmlText.Substring(footerXmlText.IndexOf("</Name>", footerXmlText.IndexOf("</Name>", StringComparison.InvariantCulture) + 1, StringComparison.InvariantCulture))
                    WriteFile(footerXMLPath, footerXmlText, False)
                    ShowChangedMessage(footerXMLPath)
                Catch ex As Exception
                    ShowMigrationMessage("Failed to migrate " + footerXMLPath + ". Reason: " + ex.Message)
                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Overwrites the two application script files in the application root with the copies from the
    ''' project template path. Each copy is reported after it is made.
    ''' </summary>
    Private Sub CopyJavaScriptFiles()
        'copy ApplicationWebForm.js & ApplicationWebUIValidation.js
        Dim sourcePath As String = CommonUtils.GetProjectTemplatePath() + "\ApplicationWebForm.js"
        Dim javascriptFile As String = _appPath + "\" + "ApplicationWebForm.js"
        CopyFile(sourcePath, javascriptFile, True)
        ' In TestMode the copied file's read-only flag is left as CopyFile produced it.
        If Not TestMode Then
            FileUtils.SetFileReadOnly(javascriptFile, False)
        End If
        ShowCopiedFileMessage(sourcePath, javascriptFile)


        sourcePath = CommonUtils.GetProjectTemplatePath() + "\ApplicationWebUIValidation.js"
        javascriptFile = _appPath + "\" + "ApplicationWebUIValidation.js"
        CopyFile(sourcePath, javascriptFile, True)
        If Not TestMode Then
            FileUtils.SetFileReadOnly(javascriptFile, False)
        End If
        ShowCopiedFileMessage(sourcePath, javascriptFile)

    End Sub

    ''' <summary>
    ''' Applies only to an .html layout whose same-named .xml is a Page definition. It wraps the
    ''' layout in the XHTML doctype, html, head, body and form markup and closes those tags at the
    ''' end. It moves the DisplayName and LoginRequired attributes out of the XML and into the title
    ''' and the BasePageSettings tag, then rewrites the XML.
    ''' </summary>
    Private Function MigrateLayoutPageStartEndHtml(ByVal filePath As String, ByVal fileContentBldr As StringBuilder) As Boolean
        Dim pageLayout As String
        Dim comDef As ComponentDefinition

        Dim ext As String = Path.GetExtension(filePath)
        ' For example, C:\App\Orders\Edit.html pairs with C:\App\Orders\Edit.xml.
        Dim xmlFilePath As String = Path.GetDirectoryName(filePath) + "\" + Path.GetFileNameWithoutExtension(filePath) + ".xml"

        ' The extension check is case-insensitive because both sides are upper-cased, so ".HTML"
        ' also qualifies.
        If Not StringUtils.InvariantUCase(ext).Equals(StringUtils.InvariantUCase(".html")) OrElse Not File.Exists(xmlFilePath) Then
            Return False
        End If

        ' TestMode only records a read-only XML file and reports True, without touching the
        ' builder or the XML.
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(xmlFilePath, False, False, "saved", False) Then ' read-only?
                ReadOnlyFiles.Add(xmlFilePath)
            End If
            Return True
        End If

        pageLayout = CommonUtils.ReadTextFile(xmlFilePath)

        ' Layouts whose XML is not of type Page, such as shared components, are left alone.
        If Not IsType("Page", pageLayout) Then
            Return False
        End If

        ' This is the content that will be added to the File
        Dim tags2Ins As String = "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" + vbCrLf + _
                                "<html xmlns=""http://www.w3.org/1999/xhtml"">" + vbCrLf + _
                                "  <head id=""Head1"" runat=""server"">" + vbCrLf + _
                                "    <title><!--Title--></title>" + vbCrLf + _
                                "    <link rel=""stylesheet"" rev=""stylesheet"" type=""text/css"" href=""../Styles/Style.css"" />" + vbCrLf + _
                                "  </head>" + vbCrLf + _
                                "  <body id=""Body1"" runat=""server"" class=""pageBackground"">" + vbCrLf + _
                                "    <form id=""Form1"" method=""post"" runat=""server"">" + vbCrLf + _
                                "      <BaseClasses:BasePageSettings id=""PageSettings"" <!--Security--> runat=""server"" />" + vbCrLf

        ' This is the content that will be added at the end of the file
        Dim tags2AddAtEnd As String = vbCrLf + _
                                "    </form>" + vbCrLf + _
                                "  </body>" + vbCrLf + _
                                "</html>"

        'create a component definition object
        'We need access to the DisplayName
        comDef = New ComponentDefinition()
        ' The XML is parsed again into a ComponentDefinition so its self attributes can be read
        ' and removed, then saved back.
        comDef.FromStrXml(CommonUtils.ReadTextFile(xmlFilePath))

        Dim title As String = ""
        ' Without a DisplayName the title stays empty, so the <!--Title--> placeholder is simply
        ' erased.
        If comDef.IsSelfAttributeExisting("DisplayName") Then
            title = comDef.GetSelfAttribute("DisplayName", Nothing)
            comDef.RemoveSelfAttribute("DisplayName")
        End If

        ' The doctype acts as the marker that the layout is already wrapped. A second run finds it
        ' and returns False, so the markup is never added twice.
        Dim tagThatShouldNotExists As String
        tagThatShouldNotExists = "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">"

        'if the Layout contains <DOCTYPE... don't do anything
        If StringUtils.InvariantLCase(fileContentBldr.ToString).IndexOf(StringUtils.InvariantLCase(tagThatShouldNotExists), StringComparison.InvariantCulture) < 0 Then
            ' strip the stylesheet...that's already in the top part of the file.
            fileContentBldr.Replace("<link rel=""stylesheet"" rev=""stylesheet"" type=""text/css"" href=""../Styles/Style.css"">", "")
            ' The header block goes in at position 0 and the closing block at the end, so the
            ' original content ends up inside the form.
            fileContentBldr.Insert(0, tags2Ins)
            fileContentBldr.Append(tags2AddAtEnd)
            fileContentBldr.Replace("class=""holder_table""", "")
            fileContentBldr.Replace("class=""master_table""", "")

            ' Fills the title placeholder that the inserted head block introduced.
            fileContentBldr.Replace("<!--Title-->", title)

            ' For example, LoginRequired="True" in the XML becomes LoginRequired="True" on the
            ' BasePageSettings tag. Without the attribute the <!--Security--> placeholder is
            ' replaced with nothing.
            Dim strLoginRequired As String = ""
            If comDef.IsSelfAttributeExisting("LoginRequired") Then
                strLoginRequired = comDef.GetSelfAttribute("LoginRequired", Nothing)
                strLoginRequired = "LoginRequired=""" + strLoginRequired + """"
                comDef.RemoveSelfAttribute("LoginRequired")
            End If
            fileContentBldr.Replace("<!--Security-->", strLoginRequired)

            'Write Page Layout Xml to File
            comDef.PrintToFile(xmlFilePath)

            Return True
        End If

        ' An already wrapped layout is reported unchanged, and the XML is not rewritten.
        Return False

    End Function

    ''' <summary>
    ''' Renames the header_cell_scrolling class to header_cell throughout the builder.
    ''' </summary>
    Private Function MigrateScrollingTables(ByVal filePath As String, ByVal fileContentBldr As StringBuilder) As Boolean
        'The following Css classes were not being used
        'LookUp_Button
        'EditBox
        'CheckBox
        'header_cell_scrolling
        'Label
        fileContentBldr.Replace("header_cell_scrolling", "header_cell")
        ' The result is always False, whatever the replacement did.
        Return False
    End Function

    ''' <summary>
    ''' For .html layouts, gives three input class values their capitalized form and lower-cases
    ''' every tag and attribute found. It then adds alt to img tags, closes void tags, removes
    ''' &lt;nobr&gt; and strips fixed widths from icon and totals cells. For .xml files, it
    ''' capitalizes the same three values where they appear as element text. Any other extension
    ''' returns False.
    ''' </summary>
    Private Function MigrateLayoutXHTMLCompliance(ByVal filePath As String, ByVal fileContentBldr As StringBuilder) As Boolean
        Dim extension As String = Path.GetExtension(filePath)

        'This keeps track of the change
        Dim layoutModified As Boolean = False

        If StringUtils.InvariantUCase(extension).Equals(StringUtils.InvariantUCase(".html")) Then
            'The "Layout_XHTML_Compliance.sql" script demands that certain 
            'Attributes on Tags have the correct case.
            'The correct case is the same as that in this script.
            Dim fileContent As String = fileContentBldr.ToString
            ' Checks use the snapshot taken before these edits. Replace on the builder changes
            ' every occurrence, e.g. ="filter_input" becomes ="Filter_Input".
            If fileContent.IndexOf("=""filter_input""", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace("=""filter_input""", "=""Filter_Input""")
                layoutModified = True
            End If
            If fileContent.IndexOf("=""patination_input""", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace("=""patination_input""", "=""Patination_Input""")
                layoutModified = True
            End If
            If fileContent.IndexOf("=""search_input""", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace("=""search_input""", "=""Search_Input""")
                layoutModified = True
            End If

            'Find all the tags and attributes in the file.
            Dim tagsAndAttrs As String() = GetAllTagsAndAttributes(fileContentBldr.ToString)

            'Then lower case all tags and attributes
            Dim tagAndAttr As String
            ' layoutModified becomes True whenever GetAllTagsAndAttributes returns at least one
            ' entry, even if that entry was already lower case.
            For Each tagAndAttr In tagsAndAttrs
                fileContentBldr.Replace(tagAndAttr, StringUtils.InvariantLCase(tagAndAttr))
                layoutModified = True
            Next tagAndAttr

            'Then Add an attribute "alt" to all img tags
            If InsertAttributeInTag("img", "alt", "", fileContentBldr) Then
                layoutModified = True
            End If

            'Then add closing tags to img, meta, link, br tags.
            If CloseTag("img", fileContentBldr) Or CloseTag("meta", fileContentBldr) Or CloseTag("link", fileContentBldr) Or CloseTag("br", fileContentBldr) Then
                layoutModified = True
            End If

            'Then remove the <nobr> tag
            If fileContent.IndexOf("<nobr>", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace("<nobr>", "")
                layoutModified = True
            End If

            'Then Column Layout Compliance
            'If columns in the table have fixed widths then browsers. 
            'Particularly Safari cannot handle the layout
            fileContent = fileContentBldr.ToString
            ' The snapshot is refreshed first so these checks see the earlier edits. For example,
            ' class="icon_cell" width="48" becomes class="icon_cell" followed by a space, leaving
            ' the column width to the browser.
            If fileContent.IndexOf("class=""icon_cell"" width=""1""", StringComparison.InvariantCulture) > 0 Then
                fileContentBldr.Replace("class=""icon_cell"" width=""1""", "class=""icon_cell"" ")
                layoutModified = True
            End If
            If fileContent.IndexOf("class=""icon_cell"" width=""48""", StringComparison.InvariantCulture) > 0 Then
                fileContentBldr.Replace("class=""icon_cell"" width=""48""", "class=""icon_cell"" ")
                layoutModified = True
            End If
            If fileContent.IndexOf("class=""totals_cell"" width=""1""", StringComparison.InvariantCulture) > 0 Then
                fileContentBldr.Replace("class=""totals_cell"" width=""1""", "class=""totals_cell"" ")
                layoutModified = True
            End If
            If fileContent.IndexOf("class=""totals_cell"" width=""48""", StringComparison.InvariantCulture) > 0 Then
                fileContentBldr.Replace("class=""totals_cell"" width=""48""", "class=""totals_cell"" ")
                layoutModified = True
            End If

        ElseIf StringUtils.InvariantUCase(extension).Equals(StringUtils.InvariantUCase(".xml")) Then
            'The "Layout_XHTML_Compliance.sql" script demands that certain 
            'Attributes on Tags have the correct case.
            'The correct case is the same as that in this script.
            Dim fileContent As String = fileContentBldr.ToString
            ' In XML definitions the class names are element values, so they are matched between >
            ' and <, e.g. >search_input< becomes >Search_Input<.
            If fileContent.ToString.IndexOf(">filter_input<", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace(">filter_input<", ">Filter_Input<")
                layoutModified = True
            End If
            If fileContent.ToString.IndexOf(">patination_input<", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace(">patination_input<", ">Patination_Input<")
                layoutModified = True
            End If
            If fileContent.ToString.IndexOf(">search_input<", StringComparison.InvariantCulture) >= 0 Then
                fileContentBldr.Replace(">search_input<", ">Search_Input<")
                layoutModified = True
            End If

        End If

        Return layoutModified

    End Function

    ''' <summary>
    ''' Renames the Header and Footer controls used inside other layouts to PageHeader and
    ''' PageFooter. This avoids clashing with the Header and Footer components themselves. Html
    ''' layouts change only when such a control is present; any .xml file that reaches the XML
    ''' branch is reported as changed.
    ''' </summary>
    Private Function MigrateHeaderAndFooterComponents(ByVal filePath As String, ByVal fileContentBldr As StringBuilder) As Boolean
        Dim layoutMigrated As Boolean = False
        Dim extension As String = Path.GetExtension(filePath)

        Dim fileName As String = Path.GetFileNameWithoutExtension(filePath)
        'This Script will not work for Footer and Header so skip them
        If StringUtils.InvariantUCase(fileName).Equals(StringUtils.InvariantUCase("Footer")) OrElse StringUtils.InvariantUCase(fileName).Equals(StringUtils.InvariantUCase("Header")) Then
            Return layoutMigrated
        End If

        If StringUtils.InvariantUCase(extension).Equals(StringUtils.InvariantUCase(".html")) Then
            Dim fileContent As String = fileContentBldr.ToString
            'We have to check this because modifying the Header and Footer components
            'would result in catistrphic changes to the applications in the field.
            If fileContent.IndexOf("name=""Footer""", StringComparison.InvariantCulture) >= 0 OrElse fileContent.IndexOf("name=""Header""", StringComparison.InvariantCulture) >= 0 Then
                layoutMigrated = True
                fileContentBldr.Replace("name=""Footer""", "name=""PageFooter""")
                fileContentBldr.Replace("name=""Header""", "name=""PageHeader""")
            End If

        End If

        If StringUtils.InvariantUCase(extension).Equals(StringUtils.InvariantUCase(".xml")) Then
            Dim fileContent As String = fileContentBldr.ToString
            fileContentBldr.Replace("<Name>Footer</Name>", "<Name>PageFooter</Name>")
            fileContentBldr.Replace("<Name>Header</Name>", "<Name>PageHeader</Name>")
            ' Set without checking for a match, so the caller writes every such XML file back even
            ' when nothing was replaced.
            layoutMigrated = True
        End If

        Return layoutMigrated
    End Function

    ''' <summary>
    ''' Applies 508 accessibility changes to .html layouts. Header cells become th with a column
    ''' scope, and icon cells get row scope through InsertHeaderRowScope. A skip-navigation link
    ''' table is inserted before the table holding the PageHeader control. A matching hyperlink is
    ''' bound in the layout's XML, and an anchor is placed at the start of the page content.
    ''' </summary>
    Private Function MigrateLayout508Compliance(ByVal filePath As String, ByVal fileContentBldr As StringBuilder) As Boolean

        Dim extension As String = Path.GetExtension(filePath)
        Dim layoutMigrated As Boolean

        If StringUtils.InvariantUCase(extension).Equals(StringUtils.InvariantUCase(".html")) Then

            Dim fileContent As String = fileContentBldr.ToString

            'if the header_cell tags are used as Headers then change
            'the opening tag to <th> and the closing one to </th>
            'else don't do anything 
            If fileContent.IndexOf("<td class=""header_cell""", StringComparison.InvariantCulture) >= 0 Then
                ' Only the opening tag text is rewritten here; FixClosingTagForHeader then adjusts
                ' the matching closing tags in the same builder.
                fileContentBldr.Replace("<td class=""header_cell""", "<th class=""header_cell"" scope=""col""")
                FixClosingTagForHeader(fileContentBldr)
                layoutMigrated = True
            End If

            fileContent = fileContentBldr.ToString
            'if the icon_cell tags are used as Headers then change
            'the opening tag to <th scope="row"> and the closing one to </th>
            'else don't do anything 
            If fileContent.IndexOf("<td class=""icon_cell""", StringComparison.InvariantCulture) >= 0 Then
                InsertHeaderRowScope(fileContentBldr)

                layoutMigrated = True
            End If

            fileContent = fileContentBldr.ToString
            ' IndexOf returns -1 when PageHeader is absent, which also passes "<> 0"; that case is
            ' filtered at indexOfPageHeader >= 0 below. The case-insensitive search for an
            ' existing skipnavigationlinks hyperlink stops the table being added twice on a rerun.
            If fileContent.IndexOf("name=""PageHeader""", StringComparison.InvariantCulture) <> 0 AndAlso StringUtils.InvariantLCase(fileContent).IndexOf("<gen:hyperlink name=""skipnavigationlinks""", StringComparison.InvariantCulture) = -1 Then
                Dim skipLinksContent As String = vbCrLf + _
                                        "<table cellspacing=""0"" cellpadding=""0"" border=""0"" width=""100%"">" + vbCrLf + _
                                        "<tr>" + vbCrLf + _
                                        "  <td>" + vbCrLf + _
                                        "      <GEN:Hyperlink Name=""SkipNavigationLinks"" />" + vbCrLf + _
                                        "  </td>" + vbCrLf + _
                                        "</tr>" + vbCrLf + _
                                        "</table>" + vbCrLf

                Dim indexOfPageHeader As Integer = fileContent.IndexOf("name=""PageHeader""", StringComparison.InvariantCulture)
                Dim indexOfPageStart As Integer
                If indexOfPageHeader >= 0 Then
                    Dim beforeHtml As String = fileContent.Substring(0, indexOfPageHeader)
                    ' LastIndexOf finds the nearest "<table" before the PageHeader control. In
                    ' "<table><tr><td><GEN:Panel name="PageHeader"", the skip table goes directly
                    ' in front of that table. A table at position 0 fails the > 0 test and gets
                    ' nothing.
                    indexOfPageStart = beforeHtml.LastIndexOf("<table", StringComparison.InvariantCulture)
                    If indexOfPageStart > 0 Then

                        fileContentBldr.Insert(indexOfPageStart, skipLinksContent)
                        ' The snapshot is refreshed so the page_yellow search below uses positions
                        ' after the skip table was inserted.
                        fileContent = fileContentBldr.ToString

                        ' Also , if found, add a hyper link  named  SkipNavigationLinks
                        ' to XML file

                        Dim xmlFilePath As String = Path.GetDirectoryName(filePath) & "\" & Path.GetFileNameWithoutExtension(filePath) & ".xml"
                        If File.Exists(xmlFilePath) Then
                            ' In TestMode the builder already holds the skip table, but the XML
                            ' and the anchor are left untouched, and only read-only XML files are
                            ' recorded.
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(xmlFilePath, False, False, "saved", False) Then ' read-only?
                                    ReadOnlyFiles.Add(xmlFilePath)
                                End If
                                Return layoutMigrated
                            End If

                            Dim cmpDef As ComponentDefinition
                            ' The hyperlink bound here targets #StartOfPageContent, the id of the
                            ' anchor inserted just below, so the link jumps to the page content.
                            cmpDef = New ComponentDefinition(xmlFilePath)
                            Dim panelBinder As PanelBinder
                            panelBinder = New PanelBinder(cmpDef)

                            panelBinder.BindHyperLink("SkipNavigationLinks", _
                                                        "#StartOfPageContent", _
                                                        "Txt:SkipNavigation", _
                                                        True, _
                                                        "Txt:SkipNavigation", _
                                                        True, _
                                                        "skipNavigationLinks", _
                                                        Nothing, _
                                                        False)

                            cmpDef.PrintToFile(xmlFilePath)
                        End If

                        ' Add the anchor for start of content 
                        indexOfPageStart = fileContent.IndexOf("<td class=""page_yellow"">", StringComparison.InvariantCulture)
                        If indexOfPageStart >= 0 Then
                            ' The anchor goes right after the opening page_yellow cell tag, e.g.
                            ' <td class="page_yellow"> followed by a line break, <a
                            ' id="StartOfPageContent"></a> and another line break.
                            fileContentBldr.Insert(indexOfPageStart + "<td class=""page_yellow"">".Length, vbCrLf + "<a id=""StartOfPageContent""></a>" + vbCrLf)
                        End If
                    End If
                End If

            End If

        End If

        ' The skip-table insertion and the XML binding do not change this flag; only the th and
        ' icon_cell conversions set it.
        Return layoutMigrated
    End Function

#End Region

End Class
End Namespace
