' Upgrades an existing generated web application to a newer layout format, as part of the
' MigrationUtils class. The code-migration methods refresh shared source files from the project
' template folder into the application. They pick .vb or .cs from the configured code language,
' pick the Shared or App_Code\Shared folder from the target framework, and run
' ReplaceProjectTemplate on each copy. The layout-migration methods parse a page's layout HTML
' into an XML tree, then use that tree to rewrite the page's companion XML component definition
' and the layout text itself. Migrate40Layout drives that sequence, and its order matters because
' later steps read attributes, such as InsideControl, that earlier steps write.
Imports BaseClasses.Data.BaseApplication
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports GalvaVik.Designer.Constants
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Cdf
Imports GalvaVik.DesignerUI.PageBuilder.CompWidgets
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.LayoutDefintion
Imports GalvaVik.Designer.Components
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Common
Imports DotNetMagic.Controls
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition

Namespace Designer
	Partial Class MigrationUtils


#Region "Member Variables"


#End Region

#Region "Properties"


#End Region

#Region "Code Migration"


		''' <summary>
		''' Retires one controls file by moving it aside to a ".back" name, except the sign-in
		''' control's controls file, which is left where it is.
		''' </summary>
		Private Sub MigrateControlsFile(ByVal controlsFile As FileInfo)

			Dim path As String
			Dim backupPath As String
			Dim fileName As String

			path = controlsFile.FullName
			fileName = controlsFile.Name

			' Backup this file by appending a .back to its filename
			' Then, delete it.
			If (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase("SignIn_Control.Controls" & controlsFile.Extension)) Then
				'Do not make a backup for SignIn_Control file
			Else
                ' Reached for every file except the sign-in one. That name is built from the
                ' file's own extension, which includes its dot, so ".vb" gives
                ' "signin_control.controls.vb", compared in lower case on both sides.
                backupPath = path & ".back"
                If (File.Exists(path)) Then
                    ' The existence check makes a repeat call for a file that was already moved do
                    ' nothing.
                    MoveFileNoBack(path, backupPath, True)
                    ShowDeletedMessage(path)
                End If
            End If

		End Sub
        ''' <summary>
        ''' Replaces the application's LargeListSelector page with the template copy. It removes the
        ''' old .html/.xml layout pair, copies the .aspx and its code-behind into the application's
        ''' Shared folder, and copies the Controls code file into a folder chosen by the target
        ''' framework. ReplaceProjectTemplate is called only on destination paths, after each copy,
        ''' so the template files themselves are not edited.
        ''' </summary>
        Private Sub MigrateLargeListSelector()
            Dim appSharedDir As String
            Dim appSharedPath As String
            Dim appSharedPage As String
            Dim appSharedTemp As String
            Dim sharedCodeBehind As String

            Dim templateSharedPage As String

            Dim templateSharedCode As String

            Dim tmpPath As String

            Dim sharedCodeLanguage As CodeLanguage

            Dim sharedPageExtension As String

            Dim templatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\"

            ' VB is the default; only a C# code language switches the extension, so any other
            ' language value yields .vb files.
            sharedPageExtension = "vb"

            sharedCodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If (sharedCodeLanguage = CodeLanguage.CSharp) Then

                sharedPageExtension = "cs"

            End If


            Dim templateSharedDir As String = templatePath & "Shared\"
            ' tmpPath starts as the template's App_Code\Shared folder and is used only in the
            ' 2.0/3.5 branch below, where the file name is appended to it.
            tmpPath = templatePath & "App_Code\Shared\"


            appSharedDir = SharedUtils.GetApplicationDirectory() & "\Shared\"
            appSharedPath = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"


            Dim projectSharedHtml As String
            Dim projectSharedXml As String

            projectSharedHtml = appSharedDir + "LargeListSelector.html"
            ' The old page's HTML and XML layout files are removed so that only the .aspx page
            ' copied next remains.
            DeleteFile(projectSharedHtml, True)

            projectSharedXml = appSharedDir + "LargeListSelector.xml"
            DeleteFile(projectSharedXml, True)

            templateSharedPage = templateSharedDir + "LargeListSelector.aspx"
            appSharedPage = appSharedDir + "LargeListSelector.aspx"
            CopyFileEx(templateSharedPage, appSharedPage)

            ReplaceProjectTemplate(appSharedPage)

            ' The code-behind path is the page path plus the language extension, e.g.
            ' LargeListSelector.aspx.cs for a C# project. It always lands in Shared next to the
            ' page, whatever the framework.
            templateSharedCode = templateSharedPage & "." & sharedPageExtension
            appSharedTemp = appSharedPage & "." & sharedPageExtension

            CopyFileEx(templateSharedCode, appSharedTemp)
            ReplaceProjectTemplate(appSharedTemp)


            ' Frameworks other than 2.0 and 3.5 keep the Controls code file beside the page in
            ' Shared. For 2.0 and 3.5 it is taken from and put into App_Code\Shared instead.
            If (Not ApplicationFunctions.IsFrameWork20() AndAlso Not ApplicationFunctions.IsFrameWork35()) Then


                templateSharedCode = templateSharedDir + "LargeListSelector.Controls." & sharedPageExtension
                sharedCodeBehind = appSharedDir + "LargeListSelector.Controls." & sharedPageExtension

                CopyFileEx(templateSharedCode, sharedCodeBehind)

                ReplaceProjectTemplate(sharedCodeBehind)


            Else


                ' Appending here turns the folder held in tmpPath into a full template file path,
                ' e.g. ...\App_Code\Shared\LargeListSelector.Controls.vb.
                tmpPath = tmpPath + "LargeListSelector.Controls." & sharedPageExtension

                Dim appTmpPath As String = appSharedPath + "LargeListSelector.Controls." & sharedPageExtension
                CopyFileEx(tmpPath, appTmpPath)

                ReplaceProjectTemplate(appTmpPath)


            End If

        End Sub

        ''' <summary>
        ''' Refreshes the application's base page and base control classes plus two hyperlink helper
        ''' classes from the project template. Each file is copied and then ReplaceProjectTemplate
        ''' runs on the copy. Source and destination always use the same folder kind, so both trees
        ''' must share one layout for the chosen framework.
        ''' </summary>
        Private Sub MigrateAllBaseFiles()
            Dim appSharedDir As String

            Dim templateSharedDir As String


            Dim sharedCodeLanguage As CodeLanguage

            Dim projectBaseAppPage As String
            Dim projectBaseAppRecordControl As String
            Dim projectBaseAppTableControl As String
            Dim projectBaseAppUserControl As String
            Dim projectBaseAppMenuControl As String
            Dim projectBaseDropDownTemplate As String
            Dim projectBaseLlsHyperLink As String

            Dim templateBaseAppPage As String
            Dim templateBaseAppRecordControl As String
            Dim templateBaseAppTableControl As String
            Dim templateBaseAppUserControl As String
            Dim templateBaseAppMenuControl As String
            Dim templateBaseDropDownTemplate As String
            Dim templateBaseLlsHyperLink As String

            Dim templatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\"

            Dim sharedPageExtension As String


            sharedPageExtension = "vb"

            sharedCodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If (sharedCodeLanguage = CodeLanguage.CSharp) Then

                sharedPageExtension = "cs"

            End If


            templateSharedDir = templatePath & "Shared\"
            appSharedDir = SharedUtils.GetApplicationDirectory() & "\Shared\"

            ' Unlike the LargeListSelector page files, for 2.0 and 3.5 both the template source
            ' and the application destination move to App_Code\Shared. Other frameworks use Shared
            ' on both sides.
            If (ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35()) Then

                templateSharedDir = templatePath & "App_Code\Shared\"
                appSharedDir = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"


            End If


            templateBaseAppPage = templateSharedDir + "BaseApplicationPage." & sharedPageExtension
            projectBaseAppPage = appSharedDir + "BaseApplicationPage." & sharedPageExtension

            ' Copy first, then substitute in the application copy. In the reverse order the
            ' substitution would run on the old file and then be overwritten by the raw template.
            CopyFileEx(templateBaseAppPage, projectBaseAppPage)
            ReplaceProjectTemplate(projectBaseAppPage)

            templateBaseAppRecordControl = templateSharedDir + "BaseApplicationRecordControl." & sharedPageExtension
            projectBaseAppRecordControl = appSharedDir + "BaseApplicationRecordControl." & sharedPageExtension

            CopyFileEx(templateBaseAppRecordControl, projectBaseAppRecordControl)
            ReplaceProjectTemplate(projectBaseAppRecordControl)


            templateBaseAppTableControl = templateSharedDir + "BaseApplicationTableControl." & sharedPageExtension
            projectBaseAppTableControl = appSharedDir + "BaseApplicationTableControl." & sharedPageExtension


            CopyFileEx(templateBaseAppTableControl, projectBaseAppTableControl)
            ReplaceProjectTemplate(projectBaseAppTableControl)


            templateBaseAppUserControl = templateSharedDir + "BaseApplicationUserControl." & sharedPageExtension
            projectBaseAppUserControl = appSharedDir + "BaseApplicationUserControl." & sharedPageExtension

            CopyFileEx(templateBaseAppUserControl, projectBaseAppUserControl)
            ReplaceProjectTemplate(projectBaseAppUserControl)

            templateBaseAppMenuControl = templateSharedDir + "BaseApplicationMenuControl." & sharedPageExtension
            projectBaseAppMenuControl = appSharedDir + "BaseApplicationMenuControl." & sharedPageExtension

            CopyFileEx(templateBaseAppMenuControl, projectBaseAppMenuControl)
            ReplaceProjectTemplate(projectBaseAppMenuControl)

            templateBaseDropDownTemplate = templateSharedDir + "FvDsHyperLink." & sharedPageExtension
            projectBaseDropDownTemplate = appSharedDir + "FvDsHyperLink." & sharedPageExtension
            ' FvDsHyperLink is optional and is copied only when the template has it, whereas
            ' FvLlsHyperLink below is copied unconditionally.
            If File.Exists(templateBaseDropDownTemplate) Then
                CopyFileEx(templateBaseDropDownTemplate, projectBaseDropDownTemplate)
                ReplaceProjectTemplate(projectBaseDropDownTemplate)
            End If

            templateBaseLlsHyperLink = templateSharedDir + "FvLlsHyperLink." & sharedPageExtension
            projectBaseLlsHyperLink = appSharedDir + "FvLlsHyperLink." & sharedPageExtension

            CopyFileEx(templateBaseLlsHyperLink, projectBaseLlsHyperLink)
            ReplaceProjectTemplate(projectBaseLlsHyperLink)

        End Sub

#End Region

#Region "Layout Migration"

        ''' <summary>
        ''' Regenerates the pagination layout for one device size. The project's existing Pagination
        ''' HTML and XML files are deleted, and PanelBuilder.CreatePaginationComponent builds the
        ''' project HTML from the theme's template.
        ''' </summary>
        Private Sub ReplacePaginationFilesForSize(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)

            Dim paginationHtmlPath_Project As String
            Dim paginationHtmlPath_Template As String
            Dim paginationXmlPath As String

            Dim suffix As String = ""
            Dim theme As String

            ' Only the Small size gets the Mobile suffix, so Small works on
            ' PaginationMobile.html/.xml and Large on Pagination.html/.xml.
            If deviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small Then
                suffix = "Mobile"
            End If
            ' The theme is always read from the Large size options, even when regenerating the
            ' Small files, so both sizes draw their template from the same theme.
            theme = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

            paginationHtmlPath_Template = SharedUtils.GetDesignThemesPath(theme, "\Shared\Pagination" + suffix + ".html")
            paginationXmlPath = _appPath + "\Shared\Pagination" + suffix + ".xml"
            paginationHtmlPath_Project = _appPath + "\Shared\Pagination" + suffix + ".html"

            ' Both project files are removed first; only the template and project .html paths are
            ' handed on to CreatePaginationComponent.
            DeleteFile(paginationHtmlPath_Project, True)
            DeleteFile(paginationXmlPath, True)


            GalvaVik.Designer.PanelBuilder.CreatePaginationComponent(paginationHtmlPath_Template, paginationHtmlPath_Project, deviceSize)

        End Sub

        ''' <summary>
        ''' Runs the regeneration for the Large and then the Small pagination files; the two calls
        ''' use different file names.
        ''' </summary>
        Private Sub ReplacePaginationFiles()

            ReplacePaginationFilesForSize(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            ReplacePaginationFilesForSize(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small)

        End Sub

        ''' <summary>
        ''' Tags each control placed inside a named table or record element by writing the
        ''' container's name into that control's compositor as InsideControl. The search goes two
        ''' levels only: direct children of the container, and direct children of any ITEMTEMPLATE
        ''' or GROUP child. Deeper controls, unnamed elements and names with no compositor in the
        ''' definition are skipped.
        ''' </summary>
        Private Sub AddInsideControlAttribute(ByVal def As ComponentDefinition, ByVal tableRecordControlList As XmlNodeList, ByVal nameSpaceMgr As XmlNamespaceManager)
            For Each tableElem As XmlElement In tableRecordControlList
                If (Not tableElem.Attributes("GEN:NAME") Is Nothing) Then
                    Dim tableName As String = tableElem.Attributes("GEN:NAME").Value

                    Dim allChildElements As XmlElement() = GetAllElementsNonRecursive(tableElem, nameSpaceMgr)

                    For Each elem As XmlElement In allChildElements
                        ' Element names are compared exactly and case-sensitively against the
                        ' upper-case names. An ITEMTEMPLATE or GROUP is treated only as a wrapper
                        ' and is not itself tagged.
                        If (elem.Name = "GEN:ITEMTEMPLATE" OrElse elem.Name = "GEN:GROUP") Then


                            Dim itemTemplateColumnList As XmlElement() = GetAllElementsNonRecursive(elem, nameSpaceMgr)

                            For Each subElem As XmlElement In itemTemplateColumnList
                                If (Not subElem.Attributes("GEN:NAME") Is Nothing) Then
                                    Dim controlName As String = subElem.Attributes("GEN:NAME").Value

                                    If (def.IsCompositorExisting(controlName)) Then
                                        Dim tableComp As ComponentAttributeGroup = def.GetCompositor(controlName, False)
                                        tableComp.CreateOrUpdateAttribute("InsideControl", tableName)

                                        ' Only columns of an item template also get
                                        ' InsideItemTemplate=true. For example, a control in table
                                        ' T1's GROUP gets InsideControl=T1 alone.
                                        If (elem.Name = "GEN:ITEMTEMPLATE") Then
                                            tableComp.CreateOrUpdateAttribute("InsideItemTemplate", "true")
                                        End If
                                    End If

                                End If

                            Next ' subElem

                        ElseIf (Not elem.Attributes("GEN:NAME") Is Nothing) Then

                            ' Named direct children that are not wrappers, such as a table-level
                            ' button, get the container name without the item-template flag.
                            Dim controlName As String = elem.Attributes("GEN:NAME").Value

                            If (def.IsCompositorExisting(controlName)) Then
                                Dim tableComp As ComponentAttributeGroup = def.GetCompositor(controlName, False)
                                tableComp.CreateOrUpdateAttribute("InsideControl", tableName)

                            End If

                        End If

                    Next ' elem


                End If

            Next

        End Sub

        ''' <summary>
        ''' Converts one page using its layout HTML text and the matching .xml component definition
        ''' beside it. The StringBuilder is edited in place and left for the caller. The HTML is
        ''' parsed into an XML tree for lookups, but edits to the layout are made by text
        ''' replacement on the builder. Definition changes happen only when the .xml file exists.
        ''' </summary>
        Private Sub Migrate40Layout(ByVal htmlFilePath As String, ByVal layoutFileContentsBldr As StringBuilder)
            Dim layoutRoot As XmlElement

            Dim parser As FastImlParser
            Dim nameSpaceMgr As XmlNamespaceManager
            Dim xmlSerializer As LanrodexXmlSerializer

            Dim rootNode As LanrodexRootElement

            layoutRoot = Nothing
            parser = New FastImlParser()

            ' The ".html" argument tells the parser which syntax to expect. The serializer turns
            ' the parse result into an XmlElement tree, and the namespace manager registers the
            ' layout prefix so tag lookups resolve.
            rootNode = parser.Parse(layoutFileContentsBldr.ToString(), ".html")

            xmlSerializer = New LanrodexXmlSerializer

            layoutRoot = CType(xmlSerializer.Visit(rootNode), XmlElement)
            nameSpaceMgr = New XmlNamespaceManager(layoutRoot.OwnerDocument.NameTable)
            nameSpaceMgr.AddNamespace(ImlNameSpace, GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)

            ' Turns the sign-in page URL into a relative HTML file path, e.g. a value like
            ' /Security/SignIn.aspx becomes security\signin.html. The leading backslash is
            ' stripped so joining with _appPath gives a single separator.
            Dim appPageSignIn As String = InvariantLCase(ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)).Replace("/", "\").Replace(".aspx", ".html")
            If appPageSignIn.StartsWith("\", StringComparison.InvariantCulture) Then
                appPageSignIn = appPageSignIn.Substring(1)
            End If

            Dim appFileSignIn As String = _appPath + "\" + appPageSignIn

            ' Only the sign-in page itself has its SignIn_Control.html sub-layout reference
            ' switched to the .ascx control; the full-path comparison ignores case.
            If (InvariantLCase(htmlFilePath) = InvariantLCase(appFileSignIn)) Then

                Dim sharedSubLayoutElemsList As XmlNodeList = GetElementsByTagName(layoutRoot, "USE", nameSpaceMgr, True)

                For Each subLayoutElem As XmlElement In sharedSubLayoutElemsList

                    Dim subLayoutPath As String = subLayoutElem.GetAttribute("GEN:FILE")
                    If (InvariantLCase(subLayoutPath).IndexOf(InvariantLCase("SignIn_Control.html"), StringComparison.InvariantCulture) > -1) Then

                        Dim newSubLayoutPath As String = InvariantLCase(subLayoutPath).Replace(InvariantLCase("SignIn_Control.html"), "SignIn_Control.ascx")
						Dim str As String = InvariantLCase(layoutFileContentsBldr.ToString())

                        ' The search runs on a lower-cased copy, and the found index then cuts out
                        ' the original-case text, so Replace matches the exact spelling. This
                        ' depends on lower-casing keeping the string length the same.
                        ' StringBuilder.Replace changes every occurrence of that text, not only
                        ' the first.
                        Dim oldPath As String = "<gen:use file=""" & InvariantLCase(subLayoutPath) & """"
                        Dim newPath As String = "<GEN:USE FILE=""" & newSubLayoutPath & """"
                        Dim index2 As Integer = str.IndexOf(oldPath, StringComparison.InvariantCulture)
                        If (index2 > -1) Then

                            Dim originalPath As String = layoutFileContentsBldr.ToString().Substring(index2, oldPath.Length)
                            layoutFileContentsBldr.Replace(originalPath, newPath)

                        End If


                    End If
                Next
            End If

            ' The definition path is the lower-cased HTML path with .html replaced by .xml, e.g.
            ' c:\app\orders.html gives c:\app\orders.xml. Without that file, no definition
            ' migration happens.
            Dim appXmlFile As String = InvariantLCase(htmlFilePath).Replace(".html", ".xml")
            If (File.Exists(appXmlFile)) Then
                Dim appXmlFileBuilder As StringBuilder = New StringBuilder(CommonUtils.ReadTextFile(appXmlFile))

                ' In the definition text the sign-in sub-layout reference is switched for every
                ' page, not only the sign-in page, and only in this exact letter case.
                appXmlFileBuilder.Replace("SignIn_Control.html", "SignIn_Control.ascx")

                Dim appFileDef As ComponentDefinition = New ComponentDefinition
                appFileDef.FromStrXml(appXmlFileBuilder.ToString())

                'adding InsideControl attribute to the children of tables/records
                Dim gridsList As XmlNodeList = GetElementsByTagName(layoutRoot, "Table", nameSpaceMgr, True)
                ' InsideControl tagging must come before the button step, which reads it to add
                ' delete confirmations. It must also come before the pagination step, which reads
                ' it to bind pagination to its table.
                AddInsideControlAttribute(appFileDef, gridsList, nameSpaceMgr)
                Dim recordsList As XmlNodeList = GetElementsByTagName(layoutRoot, "Record", nameSpaceMgr, True)
                AddInsideControlAttribute(appFileDef, recordsList, nameSpaceMgr)

                'adding "SelectAll" checkbox inside selection column of the tables
                Dim columnList As XmlNodeList = GetElementsByTagName(layoutRoot, "ItemTemplate", nameSpaceMgr, True)
                ' Collects the names of tables whose item template holds a Selection control.
                ' AddSelectAllCheckBox runs only when at least one was found, and it receives the
                ' layout builder.
                Dim tableSelectionList As ArrayList = New ArrayList()
                For Each child As XmlElement In columnList
                    If (child.ParentNode.Name = "GEN:TABLE") Then
                        Dim selectionList As XmlNodeList = GetElementsByTagName(child, "Selection", nameSpaceMgr, False)
                        If (selectionList.Count > 0) Then
                            tableSelectionList.Add(child.ParentNode.Attributes("GEN:NAME").Value)
                        End If
                    End If
                Next
                If (tableSelectionList.Count > 0) Then
                    AddSelectAllCheckBox(layoutFileContentsBldr, tableSelectionList, appFileDef)
                End If

                'matching button to their parents (instead of 'table', it will be assigned to grid/record)
                Dim buttonList As XmlNodeList = GetElementsByTagName(layoutRoot, "Button", nameSpaceMgr, True)
                ' The same consumer rewrite is applied to the three button kinds, each found
                ' anywhere in the tree.
                ChangeParentConsumerPropertyOfButtons(appFileDef, buttonList)

                Dim imageButtonList As XmlNodeList = GetElementsByTagName(layoutRoot, "ImageButton", nameSpaceMgr, True)
                ChangeParentConsumerPropertyOfButtons(appFileDef, imageButtonList)

                Dim linkButtonList As XmlNodeList = GetElementsByTagName(layoutRoot, "LinkButton", nameSpaceMgr, True)
                ChangeParentConsumerPropertyOfButtons(appFileDef, linkButtonList)

                'changing css & button binding of controls
                ChangeCssAndButtonBindingAttributes(appFileDef)

                'migrating paging and pagination controls
                Dim pagingControlList As XmlNodeList = GetElementsByTagName(layoutRoot, "PagingControl", nameSpaceMgr, True)

                ' After this step and the select-all edit, the layout text in the builder may
                ' differ from the tree that was parsed at the start.
                MigratePagingAndPaginationControls(appFileDef, layoutFileContentsBldr, pagingControlList, nameSpaceMgr)

                'removing the bindings that were deleted from generated components from html
                rootNode = parser.Parse(layoutFileContentsBldr.ToString(), ".html")
                ' The layout is parsed and serialized again, with a fresh namespace manager, so
                ' DeleteUneededBindings works on the edited text rather than on the first tree.
                layoutRoot = CType(xmlSerializer.Visit(rootNode), XmlElement)
                nameSpaceMgr = New XmlNamespaceManager(layoutRoot.OwnerDocument.NameTable)
                nameSpaceMgr.AddNamespace(ImlNameSpace, GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)

                DeleteUneededBindings(layoutRoot, appFileDef, nameSpaceMgr)

                'writing back changes to xml file
                If TestMode Then
                    ' In test mode the definition is not saved: the file is only checked for
                    ' writability, and a file that may not be written is added to ReadOnlyFiles
                    ' before returning. Outside test mode the definition is written back over the
                    ' .xml file.
                    If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(appXmlFile, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(appXmlFile)
                        Return
                    End If
                Else
                    appFileDef.PrintToFile(appXmlFile)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Rewrites relative consumer values on buttons to the actual container name and adds a
        ''' delete confirmation for delete buttons inside tables. Only buttons that have a
        ''' compositor in the definition are touched.
        ''' </summary>
        Private Sub ChangeParentConsumerPropertyOfButtons(ByVal def As ComponentDefinition, ByVal buttonList As XmlNodeList)

            For Each buttonElem As XmlElement In buttonList

                Dim buttonName As String = buttonElem.GetAttribute("GEN:NAME")

                If (def.IsCompositorExisting(buttonName)) Then
                    Dim buttonComp As ComponentAttributeGroup = def.GetCompositor(buttonName, False)


                    'change the parent of buttons from 'table' to grid/record
                    If (buttonComp.IsPropertyExists("Button-Consumers", False)) Then
                        Dim consumerList As String = buttonComp.GetPropertyString("Button-Consumers", False, Nothing)
                        ' A value of parent:table, in any case, becomes the parent element's name,
                        ' but only when that parent is a GEN:TABLE; e.g. a button under table T1
                        ' gets Button-Consumers=T1. Both checks compare the value read before any
                        ' update, so at most one of them changes it.
                        If (InvariantLCase(consumerList) = InvariantLCase("parent:table")) Then
                            If (Not buttonElem.ParentNode Is Nothing AndAlso buttonElem.ParentNode.Name = "GEN:TABLE") Then
                                Dim tableName As String = buttonElem.ParentNode.Attributes("GEN:NAME").Value
                                buttonComp.CreateOrUpdatePassthroughAttribute("Button-Consumers", tableName)
                            End If
                        End If

                        If (InvariantLCase(consumerList) = InvariantLCase("parent:record")) Then
                            If (Not buttonElem.ParentNode Is Nothing AndAlso buttonElem.ParentNode.Name = "GEN:RECORD") Then
                                Dim recordName As String = buttonElem.ParentNode.Attributes("GEN:NAME").Value
                                buttonComp.CreateOrUpdatePassthroughAttribute("Button-Consumers", recordName)
                            End If
                        End If

                    End If


                    ' The plain Consumers property gets the same parent:table and parent:record
                    ' rewrite, independently of Button-Consumers.
                    If (buttonComp.IsPropertyExists("Consumers", False)) Then
                        Dim consumerList As String = buttonComp.GetPropertyString("Consumers", False, Nothing)
                        If (InvariantLCase(consumerList) = InvariantLCase("parent:table")) Then
                            If (Not buttonElem.ParentNode Is Nothing AndAlso buttonElem.ParentNode.Name = "GEN:TABLE") Then
                                Dim tableName As String = buttonElem.ParentNode.Attributes("GEN:NAME").Value
                                buttonComp.CreateOrUpdatePassthroughAttribute("Consumers", tableName)
                            End If
                        End If

                        If (InvariantLCase(consumerList) = InvariantLCase("parent:record")) Then
                            If (Not buttonElem.ParentNode Is Nothing AndAlso buttonElem.ParentNode.Name = "GEN:RECORD") Then
                                Dim recordName As String = buttonElem.ParentNode.Attributes("GEN:NAME").Value
                                buttonComp.CreateOrUpdatePassthroughAttribute("Consumers", recordName)
                            End If
                        End If
                    End If


                    'add confirmation message that is shown to the user when a record is deleted
                    If (buttonComp.IsAttributePresent("InsideControl")) Then
                        Dim controlName As String = buttonComp.GetAttribute("InsideControl", Nothing)
                        If (def.IsCompositorExisting(controlName)) Then
                            Dim tableComp As ComponentAttributeGroup = def.GetCompositor(controlName, False)
                            Dim compType As String = tableComp.GetAttribute("Type", Nothing)
                            If (compType = "Table") Then
                                If (buttonComp.IsPropertyExists("Button-CommandName", False)) Then
                                    Dim buttonCommand As String = buttonComp.GetPropertyString("Button-CommandName", True, Nothing)
                                    If (buttonCommand = "DeleteRecord") Then
                                        ' The confirmation is the key DeleteConfirm with the value
                                        ' type DependsOnLanguage, spelled through Enum.GetName so
                                        ' the stored text is the enum member's name.
                                        buttonComp.CreateOrUpdatePassthroughAttribute("ConfirmMessage", "DeleteConfirm", [Enum].GetName(GetType(PassThroughValueType), PassThroughValueType.DependsOnLanguage))
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Converts paging controls inside tables into labels, then wires each pagination component
        ''' to its table. The first pass edits the layout text and the paging compositors, and
        ''' records each table name against its paging control name. The second pass takes each
        ''' compositor of Type Pagination that has InsideControl, writes pagination pass-through
        ''' attributes onto that table, and adjusts the pagination's own consumers.
        ''' </summary>
        Private Sub MigratePagingAndPaginationControls(ByVal def As ComponentDefinition, ByVal layoutFileContentsBldr As StringBuilder, ByVal pagingControlList As XmlNodeList, ByVal nameSpaceMgr As XmlNamespaceManager)

            Dim tableColumnNameMap As New Hashtable()

            For Each pagingControlNode As XmlElement In pagingControlList
                If (Not pagingControlNode.ParentNode Is Nothing) Then
                    ' The lower-cased text is rebuilt for each paging control so that the index
                    ' search sees replacements made for earlier controls.
                    Dim appPageStrToLowerCase As String = InvariantLCase(layoutFileContentsBldr.ToString())

                    If (pagingControlNode.ParentNode.Name = "GEN:TABLE") Then
                        'Fetching table name attribute
                        Dim tableName As String = ""
                        If (Not pagingControlNode.ParentNode.Attributes("GEN:NAME") Is Nothing) Then
                            tableName = pagingControlNode.ParentNode.Attributes("GEN:NAME").Value
                        End If
                        'now fetching the name and type of pagination control
                        Dim paginationControlName As String = ""
                        If (Not pagingControlNode.Attributes("GEN:NAME") Is Nothing) Then
                            paginationControlName = pagingControlNode.Attributes("GEN:NAME").Value
                        End If
                        Dim paginationControlType As String = ""
                        If (Not pagingControlNode.Attributes("GEN:TYPE") Is Nothing) Then
                            paginationControlType = pagingControlNode.Attributes("GEN:TYPE").Value
                        End If

                        ' A paging control lacking either a name or a type is left as it is in
                        ' both the text and the definition.
                        If (paginationControlName <> "" AndAlso paginationControlType <> "") Then
                            'constructing two PaginationControl tag format to replace the one that gets generated in html
                            Dim oldPaginationPathWithName As String = "<GEN:PAGINGCONTROL NAME=""" & paginationControlName & """ TYPE=""" & paginationControlType & """></GEN:PAGINGCONTROL>"
                            ' The tag is searched first in paired form and, if absent, in
                            ' self-closing form. The text must match one of these spellings apart
                            ' from letter case, with NAME before TYPE and single spaces, or
                            ' nothing is replaced.
                            Dim paginationPathIndexWithName As Integer = appPageStrToLowerCase.IndexOf(InvariantLCase(oldPaginationPathWithName), StringComparison.InvariantCulture)
                            If (paginationPathIndexWithName < 0) Then
                                oldPaginationPathWithName = "<GEN:PAGINGCONTROL NAME=""" & paginationControlName & """ TYPE=""" & paginationControlType & """ />"
                                paginationPathIndexWithName = appPageStrToLowerCase.IndexOf(InvariantLCase(oldPaginationPathWithName), StringComparison.InvariantCulture)
                            End If

                            If (paginationPathIndexWithName >= 0) Then
                                ' NAME="P1" TYPE="T" becomes &nbsp;<GEN:LABEL
                                ' NAME="P1"></GEN:LABEL>. The compositor's Type is set to Label
                                ' below to agree with it.
                                Dim newpaginationPathWithName As String = "&nbsp;<GEN:LABEL NAME=""" & paginationControlName & """></GEN:LABEL>"
                                ' As in the sign-in step, the original-case text is cut out at the
                                ' found index, and every occurrence of that exact text is
                                ' replaced.
                                Dim originalPathWithName As String = layoutFileContentsBldr.ToString().Substring(paginationPathIndexWithName, oldPaginationPathWithName.Length)
                                layoutFileContentsBldr.Replace(originalPathWithName, newpaginationPathWithName)

                                'removing unused pagination-type attribute from paging control
                                If (def.IsCompositorExisting(paginationControlName)) Then
                                    Dim compAttrGrp As ComponentAttributeGroup = def.GetCompositor(paginationControlName, False)
                                    ' The compositor is retyped to Label to agree with the new
                                    ' tag, and PaginationType is removed when present.
                                    compAttrGrp.CreateOrUpdateAttribute("Type", "Label")
                                    If (compAttrGrp.IsAttributePresent("PaginationType")) Then
                                        compAttrGrp.RemoveAttribute("PaginationType")
                                    End If
                                End If

                                'adding the name of paging control to a list which we will use later for making pagination control usable
                                If (tableName <> "") Then
                                    ' The map holds one paging control per table name;
                                    ' Hashtable.Add raises an ArgumentException if the same table
                                    ' name is added again.
                                    tableColumnNameMap.Add(tableName, paginationControlName)
                                End If

                            End If
                        End If
                    End If

                End If
            Next

            'pagination component binding migration
            Dim compAttribGrpList As ComponentAttributeGroup() = def.GetCompositors("")
            For Each compAttribGrp As ComponentAttributeGroup In compAttribGrpList
                If (compAttribGrp.GetAttribute("Type", Nothing) IsNot Nothing) Then
                    ' The Type match ignores case; compositors without a Type are excluded by the
                    ' check above.
                    If (InvariantLCase(compAttribGrp.GetAttribute("Type", Nothing)) = InvariantLCase("Pagination")) Then
                        Dim paginationName As String = compAttribGrp.GetAttribute("Name", Nothing)

                        If (compAttribGrp.IsAttributePresent("InsideControl")) Then
                            Dim tableName As String = compAttribGrp.GetAttribute("InsideControl", Nothing)
                            'binding the pagination component with table through consumers attribute
                            If (def.IsCompositorExisting(tableName)) Then
                                Dim tableComponent As ComponentAttributeGroup = def.GetCompositor(tableName, False)
                                ' Each pagination output is exposed on the table under a name
                                ' built from the pagination component, e.g. pagination Pg gives
                                ' Pg-CurrentPage, Pg-PageSize and Pg-TotalPages.
                                tableComponent.CreateOrUpdatePassthroughAttribute("PaginationCurrentPage", paginationName & "-CurrentPage")
                                tableComponent.CreateOrUpdatePassthroughAttribute("PaginationPageSize", paginationName & "-PageSize")

                                Dim tableTotalItemPropValue As String = ""
                                If (tableColumnNameMap.ContainsKey(tableName)) Then
                                    ' When the first pass converted a paging control in this
                                    ' table, that label comes first, e.g. label P1 and pagination
                                    ' Pg give PaginationTotalItems=P1,Pg-TotalItems; otherwise the
                                    ' value is Pg-TotalItems.
                                    tableTotalItemPropValue = CStr(tableColumnNameMap(tableName) & ",")
                                End If
                                tableComponent.CreateOrUpdatePassthroughAttribute("PaginationTotalItems", tableTotalItemPropValue & paginationName & "-TotalItems")
                                tableComponent.CreateOrUpdatePassthroughAttribute("PaginationTotalPages", paginationName & "-TotalPages")

                            End If

                            'removing the page size dropdown consumers of the pagination component
                            If (compAttribGrp.IsPropertyExists("PageSize-Consumers", False)) Then
                                def.RemoveCompositorPassthroughAttribute(paginationName, "PageSize-Consumers", False)
                            End If

                            'adding button surrogate in tablecontrol for GotoPage button binding
                            def.CreateOrUpdateCompositorPassthroughAttribute(paginationName, "PageSizeButton-Consumers", tableName, False)
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Sets fixed CSS classes on filter inputs and adjusts button bindings across the
        ''' compositors of one definition. For a filter, the first property whose name ends in
        ''' :cssclass is replaced by a CssClass pass-through. For buttons, menu items lose
        ''' Button-Consumers, while other buttons get defaults tied to the Redirect command and to
        ''' CancelButton.
        ''' </summary>
        Private Sub ChangeCssAndButtonBindingAttributes(ByVal def As ComponentDefinition)
            Dim allComps As ComponentAttributeGroup() = def.GetCompositors("")

            ' The definition's own Type controls menu handling: buttons count as menu items only
            ' in a definition whose Type is Menu.
            Dim defType As String = def.GetSelfAttribute("Type", Nothing)
            For Each attribGrp As ComponentAttributeGroup In allComps

                Dim compType As String = InvariantUCase(attribGrp.GetAttribute("Type", Nothing))
                Dim cssClassPropName As String = ""
                Dim cssClassPropValue As String = ""
                Dim compName As String = attribGrp.GetAttribute("Name", Nothing)

                ' Types are upper-cased on both sides so the match ignores case; compositors of
                ' any other type are left unchanged.
                Select Case compType
                    Case InvariantUCase("SearchFilter")
                        'if css binding is changed in 3.6, update the property key here
                        For Each propName As String In attribGrp.GetPropertyNames()
                            ' Only the first matching property is converted; a SearchFilter gets
                            ' CssClass=Search_Input and a FieldFilter gets Filter_Input.
                            If (InvariantLCase(propName).EndsWith(":cssclass", StringComparison.InvariantCulture)) Then
                                cssClassPropName = propName
                                cssClassPropValue = "Search_Input"
                                Exit For
                            End If
                        Next

                    Case InvariantUCase("FieldFilter")
                        'if css binding is changed in 3.6, update the property key here
                        For Each propName As String In attribGrp.GetPropertyNames()
                            If (InvariantLCase(propName).EndsWith(":cssclass", StringComparison.InvariantCulture)) Then
                                cssClassPropName = propName
                                cssClassPropValue = "Filter_Input"
                                Exit For
                            End If
                        Next

                    Case InvariantUCase("Button")

                        Dim buttonName As String = attribGrp.GetAttribute("Name", Nothing)

                        Dim isMenuButton As Boolean = False
                        If (defType = "Menu") Then
                            isMenuButton = True
                        End If

                        Dim isMenuItem As Boolean = False
                        ' A menu item needs the Menu prefix and a MenuItem or MenuItemHilited
                        ' suffix, e.g. MenuHomeMenuItem, whereas MenuHome stays an ordinary
                        ' button.
                        If (isMenuButton AndAlso buttonName.StartsWith("Menu", StringComparison.InvariantCulture)) Then
                            If (buttonName.EndsWith("MenuItem", StringComparison.InvariantCulture) OrElse buttonName.EndsWith("MenuItemHilited", StringComparison.InvariantCulture)) Then
                                isMenuItem = True
                            End If
                        End If


                        If (Not isMenuItem) Then
                            'consumers property of button will be set to 'page' if command property is set to 3.5 command values
                            If (attribGrp.IsPropertyExists("Button-CommandName", False)) Then
                                Dim cmdValue As String = attribGrp.GetPropertyString("Button-CommandName", True, Nothing)
                                ' A Redirect button with no Button-Consumers gets page as its
                                ' consumer; an existing consumer value is kept.
                                If (cmdValue = "Redirect") Then
                                    If (Not attribGrp.IsPropertyExists("Button-Consumers", False)) Then
                                        def.CreateOrUpdateCompositorPassthroughAttribute(compName, "Button-Consumers", "page", False)
                                    End If
                                End If
                            End If

                            'command property of cancel button will be set if it is not present
                            If (buttonName = "CancelButton") Then
                                If (Not attribGrp.IsPropertyExists("Button-CommandName", False)) Then
                                    def.CreateOrUpdateCompositorPassthroughAttribute(compName, "Button-CommandName", "Redirect", False)
                                End If
                            End If

                        Else

                            ' Menu item buttons drop Button-Consumers entirely.
                            If (attribGrp.IsPropertyExists("Button-Consumers", False)) Then
                                attribGrp.RemoveProperty("Button-Consumers", False)
                            End If
                        End If

                End Select

                'css binding change
                If (cssClassPropName <> "" AndAlso cssClassPropValue <> "") Then
                    ' The change is made on the attribute group and again through the definition
                    ' by compositor name, each time removing the old property and adding CssClass.
                    attribGrp.RemoveProperty(cssClassPropName, False)
                    attribGrp.CreateOrUpdatePassthroughAttribute("CssClass", cssClassPropValue)
                    def.RemoveCompositorPassthroughAttribute(compName, cssClassPropName, False)
                    def.CreateOrUpdateCompositorPassthroughAttribute(compName, "CssClass", cssClassPropValue, False)
                End If

            Next

        End Sub

#End Region

    End Class
End Namespace
