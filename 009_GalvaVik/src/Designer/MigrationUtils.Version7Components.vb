' Brings a designer project's files and component definitions up to the 7.0.0 format.
' MigrateFileContent_7_0_0 gathers generated files to delete. Before deleting them, it repoints
' print-header layouts and rewrites code-behind classes. MigrateCBF_7_0_0 opens each component
' definition newer than 6.1.1 and walks its layout through InsertComponentForPanel_7_0_0. That
' walk recurses through nested gen:panel cells and adds or updates a compositor for each asp and
' gen control tag, tagging it with its container, template placement and TreatAs role. In TestMode
' the steps that write files only record files that cannot be written, in ReadOnlyFiles.
Imports System.Collections
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports System.IO
Imports System.Management
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
Partial Friend Class MigrationUtils

#Region "Migration to 7.0.0"

#Region "MigrateFiles"


    ''' <summary>
    ''' Queues generated files in one list and deletes them at the end, so every path below is only
    ''' collected until the final loop. Each candidate is checked for existence before deletion, so
    ''' queuing a path that was never generated is harmless.
    ''' </summary>
    Private Sub MigrateFileContent_7_0_0()

        Dim files As New ArrayList()
        Dim sharedPath, codeDir, frameWorkDir, sharedCodedirPath As String
        Dim allfilenames() As String

        ' Header and Footer
        Dim hfPath As String = _appPath + "\Header and Footer"
        ' Only Header or Footer definitions count. For "...\Header and Footer\Header.xml" the
        ' queued files are "Header.ascx" + codeLang, "...\App_Code\Header and
        ' Footer\Header.Controls" + codeLang, and the xml itself.
        If System.IO.Directory.Exists(hfPath) Then
            Dim xmlfiles() As String = System.IO.Directory.GetFiles(hfPath, "*.xml", IO.SearchOption.TopDirectoryOnly)
            For Each file As String In xmlfiles
                Dim content As String = CommonUtils.ReadTextFile(file)
                If IsType("Header", content) OrElse IsType("Footer", content) Then
                    If file.EndsWith("\Header.xml") OrElse file.EndsWith("\Footer.xml") OrElse file.EndsWith("\EmailHeader.xml") Then
                        files.Add(file.Replace(".xml", ".ascx" + codeLang))
                        files.Add(file.Replace(".xml", ".Controls" + codeLang).Replace("Header and Footer", "App_Code\Header and Footer"))
                    ElseIf file.EndsWith("\PrintHeader.xml") Then
                        ' PrintHeader also queues its markup file and its IPrintHeader code file.
                        ' Any other header or footer definition queues only its ".html" + codeLang
                        ' file.
                        files.Add(file.Replace(".xml", ".ascx"))
                        files.Add(file.Replace(".xml", ".ascx" + codeLang))
                        files.Add(file.Replace(".xml", ".Controls" + codeLang).Replace("Header and Footer", "App_Code\Header and Footer"))
                        files.Add(file.Replace("\PrintHeader.xml", "\IPrintHeader" + codeLang).Replace("Header and Footer", "App_Code\Header and Footer"))
                    Else
                        files.Add(file.Replace(".xml", ".html" + codeLang))
                    End If
                    ' The definition xml is queued as well, whatever branch matched above.
                    files.Add(file)
                End If
            Next

            'Now change Compositor[Header].Layout to EmailHeader.ascx if compositor.Layout = PrintHeader.ascx.
            xmlfiles = System.IO.Directory.GetFiles(_appPath, "*.xml", IO.SearchOption.AllDirectories)
            For Each file As String In xmlfiles
                ' Xml files that fail to load as component definitions are skipped silently by the
                ' empty Catch.
                Try
                    Dim cdf As New ComponentDefinition(file)
                    Dim headerCompo() As ComponentAttributeGroup = cdf.GetCompositors("Header")
                    For Each comp As ComponentAttributeGroup In headerCompo
                        If comp.GetAttribute("Layout", "") = "..\Header and Footer\PrintHeader.ascx" Then
                            ' In TestMode the file is left unchanged and only recorded when it
                            ' cannot be written.
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(file, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(file)
                                End If
                            Else
                                comp.UpdateAttribute("Layout", "..\Header and Footer\EmailHeader.ascx")
                                ' The file is saved once for each matching Header compositor.
                                cdf.PrintToFile(file)
                            End If
                        End If
                    Next
                Catch
                End Try
            Next
        End If

        ' Only VB projects queue user-control code-behind files for deletion.
        If cl = CodeLanguage.VB AndAlso System.IO.Directory.Exists(_appPath) Then
            Dim xmlfiles() As String = System.IO.Directory.GetFiles(_appPath, "*.xml", IO.SearchOption.AllDirectories)
            For Each file As String In xmlfiles
                Dim content As String = CommonUtils.ReadTextFile(file)
                If IsType("UserControl", content) Then
                    files.Add(file.Replace(".xml", ".ascx" + codeLang))
                End If
            Next
        End If

        ' For each definition with an existing code-behind (".aspx" + codeLang for pages, ".ascx"
        ' + codeLang for anything else), the class is made public and some generated overrides are
        ' commented out.
        If System.IO.Directory.Exists(_appPath) Then
            Dim xmlfiles() As String = System.IO.Directory.GetFiles(_appPath, "*.xml", IO.SearchOption.AllDirectories)
            For Each file As String In xmlfiles
                Dim content As String = CommonUtils.ReadTextFile(file)
                Dim restOfTheCodeName As String = ""
                If IsType("Page", content) Then
                    restOfTheCodeName = file.Replace(".xml", ".aspx" + codeLang)
                Else
                    restOfTheCodeName = file.Replace(".xml", ".ascx" + codeLang)
                End If
                If IO.File.Exists(restOfTheCodeName) Then
                    Dim name As String
                    ' If the definition cannot be loaded, name stays unset and the file is skipped
                    ' by the check below.
                    Try
                        Dim cdf As New ComponentDefinition(file)
                        name = cdf.GetSelfAttribute("Name", Nothing)
                    Catch
                    End Try
                    If name <> "" Then
                        Dim content1 As String = CommonUtils.ReadTextFile(restOfTheCodeName)
                        ' The IndexOf guard stops a class that is already public from gaining a
                        ' second modifier. Example: "Partial Class OrdersPage" becomes "Public
                        ' Partial Class OrdersPage", while a file already containing "Public
                        ' Partial Class OrdersPage" is left as it is.
                        If cl = CodeLanguage.VB AndAlso content1.IndexOf("Public Partial Class " + name) < 0 Then
                            content1 = content1.Replace("Partial Class " + name, "Public Partial Class " + name)
                        ElseIf cl = CodeLanguage.CSharp AndAlso content1.IndexOf("public partial class " + name) < 0 Then
                            content1 = content1.Replace("partial class " + name, "public partial class " + name)
                        End If
                        Dim parsedCode As DesignerUI.CodeParser
                        ' The text is parsed so whole methods of the named class can be commented
                        ' out, not just matched lines. GetImage is handled only for C#, and
                        ' GetRecordFieldValue for both languages.
                        parsedCode = DesignerUI.CodeManager.GetParsedString(content1)
                        If cl = CodeLanguage.CSharp Then
                            parsedCode.CommentOutMethod(name, "GetImage", False, False, False, True)
                        End If
                        parsedCode.CommentOutMethod(name, "GetRecordFieldValue", False, False, False, True)
                        content1 = parsedCode.Contents
                        WriteFile(restOfTheCodeName, content1, False)
                    End If
                End If
            Next
        End If

        ' Menu Panels
        Dim mpPath As String = _appPath + "\Menu Panels"
        ' Only top-level Menu definitions in Menu Panels have their code-behind queued.
        If System.IO.Directory.Exists(mpPath) Then
            Dim xmlfiles() As String = System.IO.Directory.GetFiles(mpPath, "*.xml", IO.SearchOption.TopDirectoryOnly)
            For Each file As String In xmlfiles
                Dim content As String = CommonUtils.ReadTextFile(file)
                If IsType("Menu", content) Then
                    files.Add(file.Replace(".xml", ".ascx" + codeLang))
                End If
            Next
        End If

        ' shared files
        sharedCodedirPath = _appPath + "\App_Code\Shared\"
        sharedPath = _appPath + "\Shared\"

        ' These App_Code\Shared files are queued by fixed name, with the codeLang suffix appended.
        files.Add(sharedCodedirPath + "BaseApplicationPage" + codeLang)
        files.Add(sharedCodedirPath + "ExportData" + codeLang)
        files.Add(sharedCodedirPath + "FvLlsHyperLink" + codeLang)
        files.Add(sharedCodedirPath + "LargeListSelector.Controls" + codeLang)
        files.Add(sharedCodedirPath + "BaseApplicationRecordControl" + codeLang)
        files.Add(sharedCodedirPath + "BaseApplicationTableControl" + codeLang)
        files.Add(sharedCodedirPath + "SignInState" + codeLang)
        files.Add(sharedCodedirPath + "Crypto" + codeLang)

        ' A file in Shared is queued only if a file with the same name exists in the project
        ' template's Shared folder for the current framework version. Custom files with no
        ' template counterpart are kept.
        allfilenames = System.IO.Directory.GetFiles(sharedPath, "*.*")
        Dim vsVersion As DesignerSettings.WhichFrameworkVersion
        vsVersion = AppInfoSettings.Current.GetFrameworkFromString()
        frameWorkDir = ProjectUtils.GetVisualStudioVersion(vsVersion)
        codeDir = CommonUtils.GetProjectTemplatePath(cl, frameWorkDir)
        For Each fileName As String In allfilenames
            ' A failure on one file skips only that file.
            Try
                Dim fi As New System.IO.FileInfo(fileName)
                Dim templatedir As String = codeDir + "\Shared\" + fi.Name
                If System.IO.File.Exists(templatedir) Then
                    files.Add(fileName)
                End If
            Catch ex As Exception
                'eat the exception
            End Try
        Next

        ' language files
        sharedPath = SharedUtils.GetApplicationDirectory() + "\Language\"
        sharedCodedirPath = SharedUtils.GetApplicationDirectory() + "\App_Code\Language\"

        If System.IO.Directory.Exists(sharedPath) Then
            Dim filenames() As String = System.IO.Directory.GetFiles(sharedPath, "SetLanguage*.*", IO.SearchOption.TopDirectoryOnly)
            For Each fileName As String In filenames
                files.Add(fileName)
            Next
        End If
        If System.IO.Directory.Exists(sharedCodedirPath) Then
            Dim filenames() As String = System.IO.Directory.GetFiles(sharedCodedirPath, "SetLanguage*.*", IO.SearchOption.TopDirectoryOnly)
            For Each fileName As String In filenames
                files.Add(fileName)
            Next
        End If

        files.Add(_appPath + "\SetFocus.js")
        files.Add(_appPath + "\ApplicationWebForm.js")

        ' Deletion runs last, after the rewrites above.
        For Each fileName As String In files
            If IO.File.Exists(fileName) Then
                DeleteFile(fileName, True)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Migrates component definition files returned by GetCbfFileNames. Each file is handled
    ''' independently, and an exception in one only skips that file.
    ''' </summary>
    Private Sub MigrateCBF_7_0_0()
        Dim xfiles As New ArrayList()
        GetCbfFileNames(xfiles)

        For Each filename As String In xfiles
            If System.IO.File.Exists(filename) Then
                Dim isUpdate As Boolean = False
                Try
                    Dim componentDef As ComponentDefinition = New ComponentDefinition(filename)
                    If componentDef IsNot Nothing Then
                        ' Only definitions strictly newer than 6.1.1 are processed. For example,
                        ' 6.1.1 is skipped while 6.2.0 is migrated. A file already stamped 7.0.0
                        ' also passes this check.
                        If componentDef.GetVersion() > New Version(6, 1, 1) Then
                            isUpdate = True
                        End If
                        If isUpdate Then
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(filename, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(filename)
                                End If
                            Else
                                Dim layoutdef As LayoutDefinition
                                ' The layout is parsed into objects, given its component entries,
                                ' serialized back into the definition, stamped 7.0.0 and saved.
                                ' That order makes the saved file carry both the new compositors
                                ' and the new version.
                                Dim layout As String = componentDef.GetLayoutDefinition()
                                layoutdef = LayoutDefinition.GetLayoutFromString(layout)
                                InsertComponentForPanel_7_0_0(componentDef, layoutdef)
                                componentDef.SetLayoutDefinition(layoutdef.GetXMLstring(), False)
                                componentDef.SetVersion(New Version(7, 0, 0))
                                componentDef.PrintToFile(filename)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' ignore the error
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops the NewPageOptions group from the current application settings.
    ''' </summary>
    Private Sub MigrateAppInfo_7_0_0()
        AppInfoSettings.Current.RemoveOptionGroup("NewPageOptions")
    End Sub

#End Region

#Region "Insert Components in cbf"
    ''' <summary>
    ''' Entry point of the layout walk. It visits each Record, RecordGrid and TableGridCbf layout
    ''' and sends every cell's markup to InsertComponentForControlInPanel_7_0_0. Other layout types
    ''' and layouts without rows are skipped.
    ''' </summary>
    Public Shared Sub InsertComponentForPanel_7_0_0(ByVal compDef As Cdf.ComponentDefinition, ByVal layoutDef As LayoutDefinition)
        If compDef Is Nothing Then Return
        If layoutDef Is Nothing OrElse layoutDef.Layout Is Nothing Then
            Return
        End If

        For Each item As DataLayout In layoutDef.Layout
            If item.Type = LayoutType.Record OrElse item.Type = LayoutType.RecordGrid OrElse item.Type = LayoutType.TableGridCbf Then
                If item.Row IsNot Nothing Then
                    Dim panelComp As ComponentAttributeGroup
                    ' The panel compositor is looked up by layout name only for Record and
                    ' RecordGrid layouts. That compositor's PanelStyle later decides the TreatAs
                    ' role.
                    If item.Type <> LayoutType.TableGridCbf Then
                        panelComp = compDef.GetCompositor(item.Name, True)
                    End If
                    For Each row As RowControl In item.Row
                        If row Is Nothing OrElse row.Cell Is Nothing Then
                            Continue For
                        End If

                        For Each Cell As ColumnControl In row.Cell
                            Dim inRecordGrid As String
                            ' The top-level grid flag is "" for TableGridCbf and "False"
                            ' otherwise. GetInternalTreatAs_7_0_0 can return FieldFilter only for
                            ' "False", and "" matches neither of its cases.
                            If item.Type = LayoutType.TableGridCbf Then
                                inRecordGrid = ""
                            Else
                                inRecordGrid = "False"
                            End If
                            InsertComponentForControlInPanel_7_0_0(Cell.Value, compDef, panelComp, layoutDef, False, item.PanelControlName, "", inRecordGrid)
                        Next
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses one cell's markup and handles the gen and asp tags at its top DOM level. A gen:panel
    ''' tag is expanded by finding layouts whose Name equals the tag's identifier and recursing into
    ''' their cells. Every other tag goes to InsertComponent_7_0_0 with the current context.
    ''' </summary>
    Private Shared Sub InsertComponentForControlInPanel_7_0_0(ByVal cellValue As String, ByVal compDef As Cdf.ComponentDefinition _
                                                    , ByVal panelComp As Cdf.ComponentAttributeGroup _
                                                    , ByVal layoutDef As LayoutDefinition, ByVal insideItemTemplate As Boolean _
                                                    , ByVal insideControl As String, ByVal treatAs As String, ByVal inRecordGrid As String)
        If cellValue = "" Then
            Return
        End If
        Dim parser As New Parser.ASPXParser()
        parser.Parse(cellValue)
        Dim tags As ArrayList = parser.GenAndAspInCurrentDomLevel
        For Each tag As Parser.Tag In tags
            If StringUtils.InvariantEquals(tag.Name, "gen:panel", True) Then
                ' Nesting is followed through the layout list, not the markup. Each layout
                ' matching the identifier is expanded, and a name with no matching layout adds
                ' nothing.
                For Each panel As DataLayout In layoutDef.Layout
                    If panel.Name = tag.Identifier AndAlso panel.Row IsNot Nothing Then
                        For Each row As RowControl In panel.Row
                            If row Is Nothing OrElse row.Cell Is Nothing Then
                                Continue For
                            End If
                            For Each Cell As ColumnControl In row.Cell
                                ' inRecordGrid and insideItemTemplate are raised to True only for
                                ' this cell and its deeper recursion, not for later cells or tags.
                                Dim cellInRecordGrid As String = inRecordGrid
                                Dim cellInsideItemTemplate As Boolean = insideItemTemplate
                                ' Example: a TableGrid panel nested in a Record layout makes its
                                ' cells "True", so GetInternalTreatAs_7_0_0 yields FieldValue for
                                ' controls inside it, as long as a panel compositor is present.
                                If panel.Type = LayoutType.TableGrid Then
                                    cellInRecordGrid = "True"
                                End If
                                ' Cells in a repeating-controls row, and anything nested under
                                ' them, are marked as being inside an item template.
                                If row.Type = RowSectionType.RepeatingControls Then
                                    cellInsideItemTemplate = True
                                End If
                                Dim cellTreatAs As String = GetInternalTreatAs_7_0_0(cellInsideItemTemplate, panelComp, cellInRecordGrid)
                                ' Controls found in the nested cells record the nested panel's
                                ' control name as their InsideControl, not the outer one.
                                InsertComponentForControlInPanel_7_0_0(Cell.Value, compDef, panelComp, layoutDef, cellInsideItemTemplate, panel.PanelControlName, cellTreatAs, cellInRecordGrid)
                            Next
                        Next
                    End If
                Next
            Else
                InsertComponent_7_0_0(tag, compDef, insideItemTemplate, insideControl, treatAs)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds or updates the compositor named by the tag's identifier. Tags without an identifier are
    ''' skipped because there is no compositor name to use.
    ''' </summary>
    Private Shared Sub InsertComponent_7_0_0(ByVal tag As Parser.Tag, ByVal compDef As Cdf.ComponentDefinition, ByVal insideItemTemplate As Boolean, ByVal insideControl As String, ByVal treatAs As String)
        If tag.Identifier = "" Then
            Return
        End If

        If tag.Name.StartsWith("asp:", StringComparison.InvariantCultureIgnoreCase) Then
            ' The tag prefix is removed, so "asp:TextBox" gives "TextBox". That name is tried
            ' first in System.Web.UI.WebControls, then in AjaxControlToolkit.
            Dim obj As Object = CommonUtils.CreateObject(System.Reflection.Assembly.GetAssembly(GetType(System.Web.UI.WebControls.TextBox)), "System.Web.UI.WebControls", tag.Name.Substring(4), Nothing)
            If obj Is Nothing Then
                obj = (CommonUtils.CreateObject(System.Reflection.Assembly.GetAssembly(GetType(AjaxControlToolkit.TabContainer)), "AjaxControlToolkit", tag.Name.Substring(4), Nothing))
            End If
            ' A compositor is added only when the created object is a web Control. Its full type
            ' name is stored as ControlClass.
            If obj IsNot Nothing AndAlso obj.GetType.IsSubclassOf(GetType(System.Web.UI.Control)) Then
                ' Unlike the gen branches, this branch builds a fresh "Aspx" group and passes it
                ' to AddCompositor without checking for an existing entry.
                Dim compo As New Cdf.ComponentAttributeGroup(tag.Identifier, "Aspx")
                compo.CreateOrUpdateAttribute("ControlClass", obj.GetType.FullName)
                If insideControl <> "" Then
                    compo.CreateOrUpdateAttribute("InsideControl", insideControl)
                End If
                If treatAs <> "" Then
                    compo.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", treatAs)
                    ' List controls that get a TreatAs role are also flagged to apply neither a
                    ' query nor a static list.
                    If StringUtils.InvariantEquals(tag.Name, "asp:dropdownlist", True) OrElse StringUtils.InvariantEquals(tag.Name, "asp:listbox", True) _
                        OrElse StringUtils.InvariantEquals(tag.Name, "asp:radiobuttonlist", True) Then
                        compo.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyQuery", "False")
                        compo.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyStaticList", "False")
                    End If
                End If
                ' The flag is stored as text, "True" or "False", as Boolean.ToString produces.
                compo.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
                compDef.AddCompositor(compo.Name, compo)
            End If
        ElseIf tag.Name.StartsWith("gen:textbox", StringComparison.InvariantCultureIgnoreCase) Then
            ' gen:textbox, gen:literal and gen:label follow the same pattern. The compositor of
            ' that type is created only when missing, then fetched and updated, so one already
            ' present keeps its other attributes.
            If Not compDef.IsCompositorExisting(tag.Identifier) Then
                Dim compo As New Cdf.ComponentAttributeGroup(tag.Identifier, "TextBox")
                compDef.AddCompositor(compo.Name, compo)
            End If
            Dim compo1 As Cdf.ComponentAttributeGroup = compDef.GetCompositor(tag.Identifier, False)
            If insideControl <> "" Then
                compo1.CreateOrUpdateAttribute("InsideControl", insideControl)
            End If
            If treatAs <> "" Then
                compo1.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", treatAs)
            End If
            compo1.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())

        ElseIf tag.Name.StartsWith("gen:literal", StringComparison.InvariantCultureIgnoreCase) Then
            If Not compDef.IsCompositorExisting(tag.Identifier) Then
                Dim compo As New Cdf.ComponentAttributeGroup(tag.Identifier, "Literal")
                compDef.AddCompositor(compo.Name, compo)
            End If
            Dim compo1 As Cdf.ComponentAttributeGroup = compDef.GetCompositor(tag.Identifier, False)
            If insideControl <> "" Then
                compo1.CreateOrUpdateAttribute("InsideControl", insideControl)
            End If
            If treatAs <> "" Then
                compo1.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", treatAs)
            End If
            compo1.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())

        ElseIf tag.Name.StartsWith("gen:label", StringComparison.InvariantCultureIgnoreCase) Then
            If Not compDef.IsCompositorExisting(tag.Identifier) Then
                Dim compo As New Cdf.ComponentAttributeGroup(tag.Identifier, "Label")
                compDef.AddCompositor(compo.Name, compo)
            End If
            Dim compo1 As Cdf.ComponentAttributeGroup = compDef.GetCompositor(tag.Identifier, False)
            If insideControl <> "" Then
                compo1.CreateOrUpdateAttribute("InsideControl", insideControl)
            End If
            If treatAs <> "" Then
                compo1.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", treatAs)
            End If
            compo1.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Chooses the TreatAs role for controls in a nested panel. The grid flag "true" gives
    ''' FieldValue. The flag "false" gives FieldFilter when the prototype for the outer panel's
    ''' PanelStyle is a workflow or table panel. Every other case returns "", which callers treat as
    ''' no role.
    ''' </summary>
    Private Shared Function GetInternalTreatAs_7_0_0(ByVal insideItemTemplate As Boolean, ByVal panelComp As Cdf.ComponentAttributeGroup, ByVal inRecordGrid As String) As String
        ' No panel compositor means no role, even inside a grid.
        If panelComp Is Nothing Then
            Return ""
        End If
        Dim panelProTo As PanelControl = PageUtils.GetPanelProtoTypeForStyle(panelComp.GetAttribute("PanelStyle", ""))
        If StringUtils.InvariantEquals(inRecordGrid, "true", True) Then
            Return "FieldValue"
        ElseIf StringUtils.InvariantEquals(inRecordGrid, "false", True) AndAlso panelProTo IsNot Nothing Then
            If PanelTemplateManager.IsWorkFlowPanel(panelProTo.PanelDataSourceType) OrElse PanelTemplateManager.IsTablePanel(panelProTo.PanelType) Then
                Return "FieldFilter"
            End If
        End If
        Return ""
    End Function

#End Region
#End Region

End Class
End Namespace
