' Carries a generated application forward through the 8.0.0, 8.0.1, 8.0.2, 9.0.0 and 9.0.1 steps
' of MigrationUtils. Each Migrate_x_y_z entry compares the shared _appVersion with its own version
' and returns unless the application is older. When it runs, it calls its helpers in a fixed
' order: stamping the component definition files that GetCbfFileNames lists, passing listed
' generated files to DeleteFile, and editing project files, Web.Config and the app wizard options.
' TestMode, ReadOnlyFiles, _appPath, codeLang and the folder fields are shared with the rest of
' the class, and in TestMode the definition passes write nothing and only collect paths that
' cannot be written. The two Friend Shared MigrateCBFOrProforma methods change a single definition
' in memory and leave saving to their caller.
#Region "Imports statements"

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Web.UI
Imports System.Xml
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports SharedUtils
Imports SharedUI.ReportUtils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI.TitleBarUtils
Imports System.Reflection

Imports GalvaVik.Media.WebControls.HtmlControlFactory
Imports GalvaVik.DesignerUI.ExceptionHelper
Imports System.String
Imports GalvaVik.DesignerUI.DataUtils
Imports GalvaVik.Media.WebControls.HtmlControls
Imports System.Xml.XPath
Imports System.Text.RegularExpressions
Imports GalvaVik.ApplicationEntries

#End Region

Namespace Designer
Partial Friend Class MigrationUtils

#Region "Utils"

#End Region

#Region "8.0.0 Migration"

    ''' <summary>
    ''' Runs only when the application is older than 8.0.0. With _appVersion 7.2 the test 7.2 &lt;
    ''' 8.0.0 holds and the project files are updated, while with 8.0.0 or later the step returns at
    ''' once. Only project references change in this step; definition files are not touched.
    ''' </summary>
    Private Sub Migrate_8_0_0()
        Dim targetVersion As Version = New Version(8, 0, 0)
        If Not (_appVersion < targetVersion) Then
            Return
        End If
        MigrateProjFile_8_0_0()
    End Sub

    ''' <summary>
    ''' The 8.0.0 step changes the project files only (MigrateProjFile_8_0_0), not the content of a
    ''' definition, so a definition older than 8.0.0 is only stamped 8.0.0. Saving is left to the
    ''' caller.
    ''' </summary>
    Friend Shared Sub MigrateCBFOrProforma_8_0_0(ByVal cbf As ComponentDefinition)
        ' A definition already at 8.0.0 or newer keeps its version, so this never lowers a stamp.
        If cbf.GetVersion() < New Version(8, 0, 0) Then
            cbf.SetVersion(New Version(8, 0, 0))
        End If
    End Sub

    ''' <summary>
    ''' Adds the Ciloci.Flee reference to the business-layer project and, for the 3.5 and 4.0
    ''' frameworks, the DataVisualization references to the main project file. Both paths are
    ''' relative and built from the application name and codeLang. For an application named Shop
    ''' with a codeLang of ".vb", projFilePath is "Business Layer\Shop.Business.vbproj" and
    ''' projFileName is "Shop.vbproj".
    ''' </summary>
    Private Sub MigrateProjFile_8_0_0()

        Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Dim appName As String = ApplicationFunctions.GetApplicationName()
        Dim projFilePath As String = "Business Layer\" & appName & ".Business" & codeLang & "proj"
        Dim projFileName As String = appName & codeLang & "proj"

        'add Flee.dll project reference
        Dim fleeFilePath As String = "..\Bin\Ciloci.Flee.dll"
        Dim fleeAssyName As String = "Ciloci.Flee"
        ' The business project gets this reference whatever the framework; only the references
        ' added below depend on it.
        AddToProjectFileAndSave(projFilePath, fleeAssyName, fleeFilePath, False)

        '9.0.0
        'the project is deleted by the .NET developer, so add the file reference in fsproj file back
        If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5 Then
            ' For 3.5 the references carry a HintPath into the application's Bin folder, so the
            ' project resolves both DLLs from there.
            Dim sdvRef As String = "<Reference Include=""System.Web.DataVisualization""><HintPath>Bin\System.Web.DataVisualization.dll</HintPath></Reference>"
            Dim sdvDesignRef As String = "<Reference Include=""System.Web.DataVisualization.Design""><HintPath>Bin\System.Web.DataVisualization.Design.dll</HintPath></Reference>"
            AddToFileReferenceAndSave(projFileName, sdvRef)
            AddToFileReferenceAndSave(projFileName, sdvDesignRef)
        ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            ' For 4.0 the references are full strong names with no HintPath. Any other framework
            ' value, such as v2_0, falls through both branches and gets neither pair.
            Dim sdvRef4 As String = "<Reference Include=""System.Web.DataVisualization, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL"" />"
            Dim sdvDesignRef4 As String = "<Reference Include=""System.Web.DataVisualization.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35, processorArchitecture=MSIL"" />"
            AddToFileReferenceAndSave(projFileName, sdvRef4)
            AddToFileReferenceAndSave(projFileName, sdvDesignRef4)
        End If

    End Sub

#End Region

#Region "8.0.1 Migration"

    ''' <summary>
    ''' Stamps definition files 8.0.1 when the application predates 8.0.1; nothing else changes for
    ''' this version.
    ''' </summary>
    Private Sub Migrate_8_0_1()

        Dim toVersion As New Version(8, 0, 1)
        If Not (_appVersion < toVersion) Then
            Return
        End If

        MigrateCBF_8_0_1()

    End Sub

    ''' <summary>
    ''' Walks every path GetCbfFileNames fills in and skips paths that no longer exist. A definition
    ''' whose version is above 6.1.1 gets version 8.0.1 and is written back in place, whatever
    ''' version above 6.1.1 it carried. One at 6.1.1 or below is left as it is: 6.1.1 fails the
    ''' strict &gt; test, while 6.1.2 passes. In TestMode the file is not changed; it is only
    ''' checked with IsWriteAllowed and, if that returns False, added to ReadOnlyFiles.
    ''' </summary>
    Private Sub MigrateCBF_8_0_1()

        Dim cbfPath As String, cbfs As New ArrayList
        GetCbfFileNames(cbfs)

        For Each cbfPath In cbfs
            If File.Exists(cbfPath) Then
                Dim isUpgrade As Boolean = False
                Dim currentCBF As ComponentDefinition
                ' A failure while loading, converting or saving one definition is caught and
                ' dropped, as is the failure for each other .xml file GetCbfFileNames lists. The
                ' loop then moves on to the next file.
                Try
                    currentCBF = New ComponentDefinition(cbfPath)
                    If currentCBF IsNot Nothing Then
                        If currentCBF.GetVersion > New Version(6, 1, 1) Then
                            isUpgrade = True
                        End If
                        If isUpgrade Then
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfPath, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfPath)
                                End If
                            Else
                                currentCBF.SetVersion(New Version(8, 0, 1))
                                currentCBF.PrintToFile(cbfPath)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

#End Region

#Region "8.0.2 Migration"

    ''' <summary>
    ''' Two steps in order: definitions are stamped 8.0.2, then the listed generated files are
    ''' passed to DeleteFile.
    ''' </summary>
    Private Sub Migrate_8_0_2()

        Dim toVersion As Version = New Version(8, 0, 2)
        If Not (_appVersion < toVersion) Then
            Return
        End If

        MigrateCBF_8_0_2()
        MigrateFiles_8_0_2()

    End Sub

    ''' <summary>
    ''' Same pass as MigrateCBF_8_0_1, with 8.0.2 as the stamp. Versions above 6.1.1 are restamped
    ''' and rewritten, TestMode only records unwritable paths, and a failure on one file is dropped
    ''' so the loop goes on.
    ''' </summary>
    Private Sub MigrateCBF_8_0_2()

        Dim cbfPath As String, cbfs As New ArrayList
        GetCbfFileNames(cbfs)

        For Each cbfPath In cbfs
            If File.Exists(cbfPath) Then
                Dim isUpgrade As Boolean = False
                Dim currentCBF As ComponentDefinition
                Try
                    currentCBF = New ComponentDefinition(cbfPath)
                    If currentCBF IsNot Nothing Then
                        If currentCBF.GetVersion > New Version(6, 1, 1) Then
                            isUpgrade = True
                        End If
                        If isUpgrade Then
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfPath, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfPath)
                                End If
                            Else
                                currentCBF.SetVersion(New Version(8, 0, 2))
                                currentCBF.PrintToFile(cbfPath)
                            End If

                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Passes the ExportData and ImportDataItems code files from appCodeSharedFolder to DeleteFile,
    ''' with True as the second argument. A path that does not exist on disk is skipped rather than
    ''' passed on. appCodeSharedFolder is joined straight to the file name, so it must already end
    ''' in a path separator.
    ''' </summary>
    Private Sub MigrateFiles_8_0_2()

        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        Dim fileList As New ArrayList

        'REMOVE LASTSESSIONID AND REVERT TRIGGER EXPORT FILES
        fileList.Add(appCodeSharedFolder & "ExportData" & codeLang)
        fileList.Add(appCodeSharedFolder & "ImportDataItems" & codeLang)

        For Each filePath As String In fileList
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)
            End If
        Next

    End Sub

#End Region

#Region "9.0.0 Migration"

    ''' <summary>
    ''' Runs seven helpers in a fixed order: definitions first, then generated files, the project
    ''' file, Web.Config tags, the global where clause element, the theme file and sign-in/out. An
    ''' exception that propagates out of any helper stops the helpers after it. MigrateCBF_9_0_0
    ''' catches failures per file, so a bad definition does not stop the step.
    ''' </summary>
    Private Sub Migrate_9_0_0()

        Dim toVersion As Version = New Version(9, 0, 0)
        If Not (_appVersion < toVersion) Then
            Return
        End If

        MigrateCBF_9_0_0()
        MigrateFiles_9_0_0()
        MigrateProjectFile_9_0_0()
        MigrateWebConfig_9_0_0()
        MigrateGlobalWhereClause_9_0_0()
        ReplaceThemeFile()
        MigrateSignInAndOut()
    End Sub

    ''' <summary>
    ''' Unlike the earlier stamping passes, this one also rewrites the layout. The stored layout
    ''' string is parsed into a LayoutDefinition, changed by MigrateCBFOrProforma_9_0_0, serialised
    ''' back with GetXMLstring and stored with SetLayoutDefinition; only then are the version set
    ''' and the file printed. The 6.1.1 gate and the TestMode behavior are the same as in the
    ''' earlier passes.
    ''' </summary>
    Private Sub MigrateCBF_9_0_0()

        Dim cbfPath As String, cbfs As New ArrayList
        GetCbfFileNames(cbfs)

        For Each cbfPath In cbfs
            If File.Exists(cbfPath) Then
                Dim isUpgrade As Boolean = False
                Dim currentCBF As ComponentDefinition
                Try
                    currentCBF = New ComponentDefinition(cbfPath)
                    If currentCBF IsNot Nothing Then
                        If currentCBF.GetVersion > New Version(6, 1, 1) Then
                            isUpgrade = True
                        End If
                        If isUpgrade Then
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfPath, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfPath)
                                End If
                            Else
                                Dim layoutDefStr As String = currentCBF.GetLayoutDefinition
                                Dim cbfLayoutDefinition As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutDefStr)

                                MigrateCBFOrProforma_9_0_0(currentCBF, cbfLayoutDefinition)

                                ' This write-back has to come before PrintToFile. The row-layout
                                ' changes live in cbfLayoutDefinition, not in the definition's
                                ' stored string, so without it they would not reach the saved
                                ' file.
                                currentCBF.SetLayoutDefinition(cbfLayoutDefinition.GetXMLstring(), False)
                                currentCBF.SetVersion(New Version(9, 0, 0))
                                currentCBF.PrintToFile(cbfPath)
                            End If

                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the 9.0.0 content changes to one definition in memory, for callers that stamp and
    ''' save on their own. Row layouts lose their Prolog and Epilog. Every compositor whose
    ''' ControlClass equals the full chart type name gets two passthrough attributes set to
    ''' Boolean.FalseString, the text "False". The layout changes land in layoutDef, not in cbf, so
    ''' a caller must store layoutDef back into the definition as MigrateCBF_9_0_0 does.
    ''' </summary>
    Friend Shared Sub MigrateCBFOrProforma_9_0_0(ByVal cbf As ComponentDefinition, ByVal layoutDef As LayoutDefinition)

        ' remove shortcut menu events on rows
        For Each rowLayout As DataLayout In layoutDef.Layout
            ' Only RowLayout entries are cleared; other layout types keep their Prolog and Epilog.
            If rowLayout.Type = LayoutType.RowLayout Then
                rowLayout.Prolog = Nothing
                rowLayout.Epilog = Nothing
            End If
        Next

        ' set passthrough attrs to False for Charts, hide FlashDrillDownURL and FlashDataPointURL prop in 9.0
        For Each comp As ComponentAttributeGroup In cbf.GetCompositors("")
            ' The match is an exact, case-sensitive string comparison, so a ControlClass written
            ' in any other form is not treated as a chart.
            If comp.GetAttribute("ControlClass", "") = "System.Web.UI.DataVisualization.Charting.Chart" Then
                comp.CreateOrUpdatePassthroughAttribute("Formula:ApplyLegendURL", Boolean.FalseString)
                comp.CreateOrUpdatePassthroughAttribute("Formula:ApplyDataPointURL", Boolean.FalseString)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds a list of generated pages, scripts, XML templates, shared code files and compile
    ''' response files under _appPath and the shared folders. Each listed path that exists is passed
    ''' to DeleteFile, and the same is then done for every file directly inside the Troubleshooting
    ''' folder. Entries absent from disk are skipped.
    ''' </summary>
    Private Sub MigrateFiles_9_0_0()

        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        Dim fileList As New ArrayList

        ' _appPath is joined with an explicit backslash. sharedFolder, dataSharedFolder and
        ' appCodeSharedFolder are joined directly, so they are expected to end in a separator.
        fileList.Add(_appPath & "\ApplicationWebForm.js")
        fileList.Add(_appPath & "\Global.asax" & codeLang)
        fileList.Add(_appPath & "\Global.asax")
        fileList.Add(_appPath & "\default.aspx")
        fileList.Add(_appPath & "\ApplicationWebForm.js")
        fileList.Add(_appPath & "\ApplicationWebForm.js")
        fileList.Add(_appPath & "\ApplicationWebForm.js")
        fileList.Add(_appPath & "\" & ApplicationFunctions.GetApplicationName() & ".xml") 'Pagination
        fileList.Add(sharedFolder & "ConfigureAddRecord.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "ConfigureCollapseExpandRowBtn.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "ConfigureEditRecord.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "ConfigureSpecialEditRecord.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "ConfigureSpecialViewRecord.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "ConfigureViewRecord.aspx") 'remove smallPopupMode
        fileList.Add(sharedFolder & "Default.aspx") 'add appTitle in web page title
        fileList.Add(sharedFolder & "Forbidden.aspx") ' add smallPopupMode
        fileList.Add(sharedFolder & "ImportData.aspx") ' remove smallPopupMode
        fileList.Add(sharedFolder & "ImportData.aspx" & codeLang) ' add support for ImportCSV and ImportXML support
        fileList.Add(sharedFolder & "LargeListSelector.aspx") 'LLS page clones
        fileList.Add(sharedFolder & "SelectFileToImport.aspx") ' remove smallPopupMode
        fileList.Add(sharedFolder & "Show_Error.aspx") 'updated error page
        fileList.Add(sharedFolder & "PreviewPage.html") 'updated error page
        fileList.Add(sharedFolder & "ThemeButton.xml") 'theme buttons
        fileList.Add(sharedFolder & "IncludeComponent.xml") 'IncludeComponent splitter
        fileList.Add(sharedFolder & "Menu_Item.xml") 'MenuControl
        fileList.Add(sharedFolder & "Menu_Item_Highlighted.xml") 'MenuControl
        fileList.Add(sharedFolder & "Menu_Item_HighlightedVertical.xml") 'MenuControl
        fileList.Add(sharedFolder & "Menu_ItemVertical.xml") 'MenuControl
        fileList.Add(sharedFolder & "Pagination.xml") 'remove smallPopupMode
        fileList.Add(sharedFolder & "LargeListSelector.aspx") 'remove excess prop from LLSList
        fileList.Add(sharedFolder & "LargeListSelector.aspx" & codeLang) 'remove code to create undifined subform

        fileList.Add(dataSharedFolder & "BaseFormulaUtils" & codeLang)
        fileList.Add(dataSharedFolder & "BaseFormulaEvaluator" & codeLang)
        fileList.Add(dataSharedFolder & "DatabaseObjects" & codeLang)
        fileList.Add(dataSharedFolder & "Crypto" & codeLang)
        fileList.Add(_appPath & "\Data Access Layer\CompileApplication.rsp") 'Remove compilation constants from rsp files
        fileList.Add(_appPath & "\Business Layer\CompileApplication.rsp")
        fileList.Add(_appPath & "\CompileApplication.rsp")
        fileList.Add(_appPath & "\App_Code\Global.asax" & codeLang)
        fileList.Add(appCodeSharedFolder & "ExportData" & codeLang)
        fileList.Add(appCodeSharedFolder & "BaseApplicationPage" & codeLang)
        fileList.Add(appCodeSharedFolder & "BaseApplicationRecordControl" & codeLang)
        fileList.Add(appCodeSharedFolder & "LargeListSelector.Controls" & codeLang)
        fileList.Add(appCodeSharedFolder & "ImportDataItems" & codeLang) ' add support for ImportCSV and ImportXML support

        For Each filePath As String In fileList
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)
            End If
        Next
        'Removes dynDefFile (Dynamic definition file) from Troubleshooting folder
        If System.IO.Directory.Exists(_appPath & "\Troubleshooting") = True Then
            ' Directory.GetFiles with no pattern returns only the files at the top of
            ' Troubleshooting. Subfolders and their contents are not touched, and the folder
            ' itself is kept.
            Dim dynDefFiles() As String = System.IO.Directory.GetFiles(_appPath & "\Troubleshooting")
            For Each dynDefFile As String In dynDefFiles
                If File.Exists(dynDefFile) Then
                    DeleteFile(dynDefFile, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Edits the project file only outside TestMode and only for application types other than
    ''' WebSite. In TestMode nothing here runs and no read-only paths are collected. Otherwise the
    ''' solution is closed first and the NPOI and Recaptcha DLL references are added, followed by
    ''' four file entries. Last, image references are updated on a new VS2005ProjectFile, which is
    ''' then saved.
    ''' </summary>
    Private Sub MigrateProjectFile_9_0_0()

        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        If TestMode = False Then
            If appType = SharedUtils.ApplicationProjectType.WebSite Then
                Return
            End If
            'add NPOI and Recaptcha along with other dlls
            VS2005SolutionFile.CloseSolution(False)
            AddDLLReferencesInProjectFile("NPOI", "", False, "", False)
            AddDLLReferencesInProjectFile("Recaptcha", "", False, "", False)
            'add ForbiddenMobile.aspx code behind to the project file

            Dim filePath As String = "Shared\ForbiddenMobile.aspx" & codeLang
            ' The double quotes are part of the value, so the build action passed is "Compile"
            ' with its quotes. The subType below is quoted the same way, while the dependentUpon
            ' value is not.
            Dim buildAction As String = """Compile"""
            Dim tempList As Dictionary(Of String, String)
            tempList = New Dictionary(Of String, String)
            ' The code-behind entry gets dependentUpon and subType metadata naming
            ' ForbiddenMobile.aspx. The three entries after it get an empty dictionary and so no
            ' extra metadata.
            tempList.Add("dependentUpon", "ForbiddenMobile.aspx")
            tempList.Add("subType", """ASPXCodeBehind""")
            AddFileReferencesInProjectFile(filePath, buildAction, tempList)

            'add ForbiddenMobile.aspx to the project file
            filePath = "Shared\ForbiddenMobile.aspx"
            buildAction = """Content"""
            tempList = New Dictionary(Of String, String)
            AddFileReferencesInProjectFile(filePath, buildAction, tempList)

            'add the CustomEditor code file to the project file
            filePath = "Shared\CustomEditor" & codeLang
            buildAction = """Compile"""
            tempList = New Dictionary(Of String, String)
            AddFileReferencesInProjectFile(filePath, buildAction, tempList)

            'add the HTMLEditor code file to the project file
            filePath = "Shared\HTMLEditor" & codeLang
            buildAction = """Compile"""
            tempList = New Dictionary(Of String, String)
            AddFileReferencesInProjectFile(filePath, buildAction, tempList)

            ' 9.0.0 - replace divider.gif with right order in existing apps in project file
            Dim projFile As New VS2005ProjectFile
            projFile.UpdateImageReferences()
            projFile.Save(True, False)

        End If


    End Sub

    ''' <summary>
    ''' Brings the saved app wizard options in AppInfo.xml up to the 9.0.0 grouping, for
    ''' applications older than 9.0.0 and only outside TestMode. It loads two option trees: the
    ''' saved one from AppInfo.xml and the one GetFromXML returns with no argument. Both are
    ''' flattened into path tables, and options the saved tree lacks are copied in. Groups and
    ''' options are then moved into their new parents before the result is saved and the settings
    ''' are created again from AppInfo.xml.
    ''' </summary>
    Private Sub MigrateAppWizardOptionsForBefore_9_0_0()

        Dim toVersion As Version = New Version(9, 0, 0)
        If Not (_appVersion < toVersion) Then
            Return
        End If
        If TestMode = False Then
            ' Current settings are saved first, so the AppInfo.xml read on the next lines includes
            ' them.
            AppInfoSettings.Current.SaveAppSettings()
            Dim appInfoPath As String = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
            Dim savedAppwizardOptions As AppwizardOptions = AppwizardOptions.GetFromXML(New FileInfo(appInfoPath))
            Dim newAppwizardOptions As AppwizardOptions = AppwizardOptions.GetFromXML()
            ' Get the complete table below, before any moves. We need the OLD table so we can get the correct options into the correct groups.
            Dim savedOptionGroupPathTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(savedAppwizardOptions)
            Dim newOptionGroupPathTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(newAppwizardOptions)
            ' savedOptionPathTable is built once, before any move, and is never rebuilt, so its
            ' keys stay the pre-move option paths. That is why the menu and rich text lookups
            ' below still use the old NewAppOptions\MenuControls and
            ' GeneralAppOptions\RichTextEditorControls paths.
            Dim savedOptionPathTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(savedAppwizardOptions)
            ' Select/ShowRecord from NewPageOptions\Workflow to NewPageOptions\WebPageOptions\Workflow
            ' There are two places it could be - in the save and new
            If savedOptionGroupPathTable.ContainsKey("NewPageOptions") AndAlso savedOptionGroupPathTable.ContainsKey("NewPageOptions\Workflow\SelectandShowRecord") AndAlso savedOptionGroupPathTable.ContainsKey("NewPageOptions\WebPageOptions\Workflow\SelectandShowRecord") Then
                ' All three paths must be present: once the nested SelectandShowRecord under
                ' WebPageOptions exists, its parent NewPageOptions\WebPageOptions\Workflow is
                ' known to be in the table. The group that is moved is the one still under
                ' NewPageOptions\Workflow.
                Dim dummyOptionGroup As OptionGroup = savedOptionGroupPathTable("NewPageOptions\Workflow\SelectandShowRecord")
                OptionGroup.MoveOptionGroup(savedOptionGroupPathTable("NewPageOptions\Workflow"), savedOptionGroupPathTable("NewPageOptions\WebPageOptions\Workflow"), dummyOptionGroup)
            End If

            ' Get the complete table below, before any moves. We need the OLD table so we can get the correct options into the correct groups.
            savedOptionGroupPathTable = GetOptionGroupPathTable(savedAppwizardOptions)
            ' The group table is rebuilt after the move so its keys match the tree as it now
            ' stands. The option table for the new tree is built here for the first time.
            newOptionGroupPathTable = GetOptionGroupPathTable(newAppwizardOptions)
            Dim newOptionPathTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(newAppwizardOptions)


            ' Each option path in the new tree that the saved tree lacks gets a clone added to the
            ' saved group with the same parent path. The parent path is everything before the last
            ' backslash: "NewAppOptions\WebPageControls\MenuStyle" gives
            ' "NewAppOptions\WebPageControls". That parent must already be a key in
            ' savedOptionGroupPathTable, or the lookup throws KeyNotFoundException. Options are
            ' visited in the table's sorted key order.
            For Each kvpOption As KeyValuePair(Of String, [Option]) In newOptionPathTable
                ' if the option isn't in the new saved options file
                If Not savedOptionPathTable.ContainsKey(kvpOption.Key) Then
                    Dim currentOptionPath As String = kvpOption.Key
                    Dim currGroupPath As String = currentOptionPath.Substring(0, currentOptionPath.LastIndexOf("\"))
                    [Option].MoveOption(Nothing, savedOptionGroupPathTable(currGroupPath), kvpOption.Value.Clone())
                End If
            Next
            ' ThemeOptions are moved into WebPageOptions "NewAppOptions\MenuControls\MenuStyle"
            If savedOptionGroupPathTable.ContainsKey("NewAppOptions\MenuControls") Then
                If savedOptionPathTable.ContainsKey("NewAppOptions\MenuControls\MenuStyle") Then
                    [Option].MoveOption(savedOptionGroupPathTable("NewAppOptions\MenuControls"), savedOptionGroupPathTable("NewAppOptions\WebPageControls"), savedOptionPathTable("NewAppOptions\MenuControls\MenuStyle"))
                End If

                If savedOptionPathTable.ContainsKey("NewAppOptions\MenuControls\MenuType") Then
                    [Option].MoveOption(savedOptionGroupPathTable("NewAppOptions\MenuControls"), savedOptionGroupPathTable("NewAppOptions\WebPageControls"), savedOptionPathTable("NewAppOptions\MenuControls\MenuType"))
                End If

                'NewAppOptions\MenuControls\MenuItemNumber
                If savedOptionPathTable.ContainsKey("NewAppOptions\MenuControls\MenuItemNumber") Then
                    [Option].MoveOption(savedOptionGroupPathTable("NewAppOptions\MenuControls"), savedOptionGroupPathTable("NewAppOptions\WebPageControls"), savedOptionPathTable("NewAppOptions\MenuControls\MenuItemNumber"))
                End If

                OptionGroup.MoveOptionGroup(savedOptionGroupPathTable("NewAppOptions"), Nothing, savedOptionGroupPathTable("NewAppOptions\MenuControls"))

            End If

            ' NewPageOptions\WebPageOptions and NewPageOptions are read without a ContainsKey
            ' check, so once NewPageOptions exists, its WebPageOptions group must exist too.
            ' General is passed with Nothing as the target, and each other listed child group that
            ' is present moves from NewPageOptions into WebPageOptions. The table is not rebuilt
            ' between these moves, so every lookup uses the path a group had before this block.
            If savedOptionGroupPathTable.ContainsKey("NewPageOptions") Then
                Dim pageWebPageOptions As OptionGroup = savedOptionGroupPathTable("NewPageOptions\WebPageOptions")
                Dim pageNewPageOptionOptions As OptionGroup = savedOptionGroupPathTable("NewPageOptions")
                ' "NewPageOptions\General" to "NewPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\General") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, Nothing, savedOptionGroupPathTable("NewPageOptions\General"))
                End If
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\PagesToCreate") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\PagesToCreate"))
                End If
                ' DataEntryForms from "NewPageOptions\DataEntryForms" to "NewPageOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\DataEntryForms") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\DataEntryForms"))
                End If
                ' Reports from "NewPageOptions\Reports" to "NewPageOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\Reports") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\Reports"))
                End If
                ' Workflow from "NewPageOptions\Workflow" to "NewPageOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\Workflow") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\Workflow"))
                End If
                ' ChartsConfiguration from "NewPageOptions\ChartsConfiguration" to "NewPageOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\ChartsConfiguration") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\ChartsConfiguration"))
                End If
                ' SharePointSpecificOp. from "NewPageOptions\SharePointSpecificOptions" to "NewPageOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\SharePointSpecificOptions") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\SharePointSpecificOptions"))
                End If
                If savedOptionGroupPathTable.ContainsKey("NewPageOptions\SharePointSpecificOptions") Then
                    OptionGroup.MoveOptionGroup(pageNewPageOptionOptions, pageWebPageOptions, savedOptionGroupPathTable("NewPageOptions\SharePointSpecificOptions"))
                End If
            End If

            ' Same pattern for GeneralAppOptions, where GeneralAppOptions\WebPageOptions is
            ' required once GeneralAppOptions is present. Each child group that is present among
            ' PageHeader, PageControls, LargeListSelectorControls, PopupTextControls,
            ' PopupImageControls and RichTextEditorControls is moved into it.
            If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions") Then
                Dim generalAppWebPageOptions As OptionGroup = savedOptionGroupPathTable("GeneralAppOptions\WebPageOptions")
                Dim generalAppOptions As OptionGroup = savedOptionGroupPathTable("GeneralAppOptions")
                ' "GeneralAppOptions\PageHeader" to "GeneralAppOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\PageHeader") Then
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\PageHeader"))
                End If
                ' "GeneralAppOptions\PageControls" to "GeneralAppOptions\WebPageOptions\PageControls"
                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\PageControls") Then
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\PageControls"))
                End If
                ' "GeneralAppOptions\LargeListSelectorControls" to "GeneralAppOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\LargeListSelectorControls") Then
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\LargeListSelectorControls"))
                End If
                ' "GeneralAppOptions\PopupTextControls" to "GeneralAppOptions\WebPageOptions\PopupTextControls"
                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\PopupTextControls") Then
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\PopupTextControls"))
                End If
                ' "GeneralAppOptions\PopupImageControls" to "GeneralAppOptions\WebPageOptions"
                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\PopupImageControls") Then
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\PopupImageControls"))
                End If

                ' RichTextEditorControls to GeneralAppOptions/WebPageOptions

                ' Rich Text Editor - Deprecate beta passthrough attributes and replace with some new ones

                If savedOptionGroupPathTable.ContainsKey("GeneralAppOptions\RichTextEditorControls") Then

                    ' Deprecation notice and change the feature attribute so it doesn't show in apps text
                    ' RTERecordControls - RichTextMenuToolbar (IsRichTextMenuToolbar)
                    savedOptionPathTable("GeneralAppOptions\RichTextEditorControls\RTERecordControls\RichTextMenuToolbar").description = "Displays the FCK Editor menu toolbar. Use the RichTextEditorShowToolbar pass-through attribute in the Properties dialog to set individual controls."
                    ' Both RichTextMenuToolbar options, the record variant and the table variant,
                    ' get a new description and an empty feature. Both option paths must be in the
                    ' pre-move option table whenever RichTextEditorControls is in the group table,
                    ' or the indexer throws.
                    savedOptionPathTable("GeneralAppOptions\RichTextEditorControls\RTERecordControls\RichTextMenuToolbar").feature = ""

                    ' Deprecation notice and change the feature attribute so it doesn't show in apps text
                    ' RTETableControls - RichTextMenuToolbar (IsRichTextMenuToolbar)
                    savedOptionPathTable("GeneralAppOptions\RichTextEditorControls\RTETableControls\RichTextMenuToolbar").description = "Displays the FCK Editor menu toolbar. Use the RichTextEditorShowToolbar pass-through attribute in the Properties dialog to set individual controls."
                    savedOptionPathTable("GeneralAppOptions\RichTextEditorControls\RTETableControls\RichTextMenuToolbar").feature = ""

                    ' The group moves only after its two options are changed, and those options
                    ' are reached through the option table, not through the group.
                    OptionGroup.MoveOptionGroup(generalAppOptions, generalAppWebPageOptions, savedOptionGroupPathTable("GeneralAppOptions\RichTextEditorControls"))
                End If

            End If

            'SAVE APPINFO FILE WITH Current dynamic def file
            Dim tempApplicationSettings As AppInfoSettings = AppInfoSettings.GetApplicationSettings(savedAppwizardOptions)
            ' The edited saved tree becomes a new AppInfoSettings that is written under _appPath.
            ' Reset is called before CreateApplicationSettings reads settings again from
            ' appInfoPath.
            tempApplicationSettings.SaveAppSettings(_appPath)
            AppInfoSettings.Reset()
            AppInfoSettings.CreateApplicationSettings(appInfoPath, True)
        End If

    End Sub

    ''' <summary>
    ''' Does nothing in TestMode, so no read-only check is made for Web.Config here. A v2_0
    ''' application is moved to the 3.5 framework through MigrateFramework instead of the tag edits.
    ''' Any other framework gets three tag paths passed to MigrateWebConfig in one array.
    ''' </summary>
    Private Sub MigrateWebConfig_9_0_0()

        If TestMode = True Then
            Return
        End If

        Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

        ' if a pre 9.0 - framework is 2.0, then upgrade to 3.5
        If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then

            ' upgrade to 3.5 - note that the DynamicTagsManager class reads from the Web."NewFramework.config" file (aka template) - so you need the new template ready to go
            MigrateFramework(DesignerSettings.WhichFrameworkVersion.v3_5)

        Else

            Dim oldTags As WebConfigTags, newTags As WebConfigTags

            '' GLOBAL WHERE CLAUSE changes
            Dim globalWhereClauseTags As New WebConfigTags()
            ' Each WebConfigTags lists elements from the root downward. This path runs
            ' configuration, configSections, section, with connectionStrings given on the
            ' configSections entry and DataAccessLayerWhereClause on the section entry.
            globalWhereClauseTags.Add("configuration", "", "", "")
            globalWhereClauseTags.Add("configSections", "", "connectionStrings", "")
            globalWhereClauseTags.Add("section", "DataAccessLayerWhereClause", "", "")


            ' oldTags names configuration, system.web, compilation and buildProviders, and newTags
            ' names the top-level DataAccessLayerWhereClause element. The array at the call holds
            ' the section path first, then newTags, then oldTags.
            oldTags = New WebConfigTags()
            oldTags.Add("configuration", "", "", "")
            oldTags.Add("system.web", "", "", "")
            oldTags.Add("compilation", "", "", "")
            oldTags.Add("buildProviders", "", "", "")

            newTags = New WebConfigTags()
            newTags.Add("configuration", "", "", "")
            newTags.Add("DataAccessLayerWhereClause", "", "", "")

            MigrateWebConfig(New WebConfigTags() {globalWhereClauseTags, newTags, oldTags})

        End If

    End Sub

    ''' <summary>
    ''' Copies the DataAccessLayerWhereClause element from the project template's Web.Config into a
    ''' WebConfigSettings built with False, and saves it outside TestMode. In TestMode its FilePath
    ''' is only checked and, if not writable, added to ReadOnlyFiles. ShowMigrationMessage is called
    ''' with the application's Web.Config path in both modes.
    ''' </summary>
    Private Sub MigrateGlobalWhereClause_9_0_0()

        Dim newWebConfigPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Web.Config"
        Dim newWebConfigTxt As String = CommonUtils.ReadTextFile(newWebConfigPath)

        Dim existingWebConfigPath As String = _appPath & "\Web.Config"
        Dim existingWebConfigTxt As String = CommonUtils.ReadTextFile(existingWebConfigPath)

        Dim templateWebConfig As New WebConfigSettings(newWebConfigTxt)
        Dim whereClauseNode As XmlNode = templateWebConfig.GetConfigurationElement("DataAccessLayerWhereClause")

        Dim customWebConfig As New WebConfigSettings(False)
        customWebConfig.SetConfigurationElement("DataAccessLayerWhereClause", whereClauseNode)

        If TestMode Then
            If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(customWebConfig.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(customWebConfig.FilePath)
            End If
        Else
            customWebConfig.Save(False)
        End If

        ShowMigrationMessage(existingWebConfigPath)

    End Sub

    ''' <summary>
    ''' Flattens an option tree into a table keyed by option path, so options in two trees can be
    ''' matched by path. Each top-level group starts a path with its own name. SortedDictionary.Add
    ''' throws ArgumentException on a repeated key, so two options with the same path in one tree
    ''' stop the migration.
    ''' </summary>
    Private Function GetOptionPathTable(ByVal appwizardOptions As AppwizardOptions) As SortedDictionary(Of String, [Option])
        Dim result As New SortedDictionary(Of String, [Option])
        For Each currOptionGroup As OptionGroup In appwizardOptions.optiongroup
            Dim subOptionPathTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(currOptionGroup, currOptionGroup.name)
            For Each kvpOption As KeyValuePair(Of String, [Option]) In subOptionPathTable
                ' Add these options to the result
                result.Add(kvpOption.Key, kvpOption.Value)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Recursive step: child groups are walked first, each extending the path with "\" and its
    ''' name, and then this group's own options are added under currGroupPath. For group
    ''' NewAppOptions holding group MenuControls holding option MenuStyle, the key is
    ''' "NewAppOptions\MenuControls\MenuStyle". A Nothing optiongroup or option collection is
    ''' treated as empty.
    ''' </summary>
    Private Function GetOptionPathTable(ByVal currGroup As OptionGroup, ByVal currGroupPath As String) As SortedDictionary(Of String, [Option])
        Dim result As New SortedDictionary(Of String, [Option])
        ' If there are any option groups, get the table for each, and add that to the result
        If currGroup.optiongroup IsNot Nothing Then
            For Each group As OptionGroup In currGroup.optiongroup
                Dim groupPath As String = currGroupPath & "\" & group.name
                Dim subPathTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(group, groupPath)
                For Each kvpOption As KeyValuePair(Of String, [Option]) In subPathTable
                    result.Add(kvpOption.Key, kvpOption.Value)
                Next
            Next
        End If
        ' If there are any options, add them to the result
        If currGroup.option IsNot Nothing Then
            For Each currOption As [Option] In currGroup.option
                result.Add(currGroupPath & "\" & currOption.name, currOption)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same flattening for groups: every group at every depth, top-level ones included, is keyed by
    ''' its path, so "NewAppOptions" and "NewAppOptions\MenuControls" both appear. A repeated path
    ''' makes Add throw ArgumentException.
    ''' </summary>
    Private Function GetOptionGroupPathTable(ByVal appwizardOptions As AppwizardOptions) As SortedDictionary(Of String, OptionGroup)
        Dim result As New SortedDictionary(Of String, OptionGroup)
        For Each currOptionGroup As OptionGroup In appwizardOptions.optiongroup
            Dim subOptionGroupPathTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(currOptionGroup, currOptionGroup.name)
            For Each kvpOptionGroup As KeyValuePair(Of String, OptionGroup) In subOptionGroupPathTable
                ' Add these option groups to the result
                result.Add(kvpOptionGroup.Key, kvpOptionGroup.Value)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Children are added before the group itself. The group is keyed by currGroupPath as passed
    ''' in, so the top-level call keys it by its bare name.
    ''' </summary>
    Private Function GetOptionGroupPathTable(ByVal currGroup As OptionGroup, ByVal currGroupPath As String) As SortedDictionary(Of String, OptionGroup)
        Dim result As New SortedDictionary(Of String, OptionGroup)
        ' If there are any option groups, get the table for each, and add that to the result
        If currGroup.optiongroup IsNot Nothing Then
            For Each group As OptionGroup In currGroup.optiongroup
                Dim groupPath As String = currGroupPath & "\" & group.name
                Dim subPathTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(group, groupPath)
                For Each kvpOption As KeyValuePair(Of String, OptionGroup) In subPathTable
                    result.Add(kvpOption.Key, kvpOption.Value)
                Next
            Next
        End If
        ' Add this group itself to the result
        result.Add(currGroupPath, currGroup)

        Return result
    End Function

#End Region

#Region "9.0.1 Migration"

    ''' <summary>
    ''' Two steps for 9.0.1: definitions above 6.1.1 are stamped 9.0.1, then BaseApplicationPage in
    ''' appCodeSharedFolder is passed to DeleteFile if it exists.
    ''' </summary>
    Private Sub Migrate_9_0_1()

        Dim toVersion As Version = New Version(9, 0, 1)
        If Not (_appVersion < toVersion) Then
            Return
        End If

        MigrateCBF_9_0_1()
        MigrateFiles_9_0_1()
    End Sub

    ''' <summary>
    ''' Same pass as the earlier stamping loops, with 9.0.1 as the stamp. Versions above 6.1.1 are
    ''' restamped and rewritten, TestMode only collects unwritable paths, and an exception on one
    ''' file is dropped so the rest are still processed.
    ''' </summary>
    Private Sub MigrateCBF_9_0_1()

        Dim cbfPath As String, cbfs As New ArrayList
        GetCbfFileNames(cbfs)

        For Each cbfPath In cbfs
            If File.Exists(cbfPath) Then
                Dim isUpgrade As Boolean = False
                Dim currentCBF As ComponentDefinition
                Try
                    currentCBF = New ComponentDefinition(cbfPath)
                    If currentCBF IsNot Nothing Then
                        If currentCBF.GetVersion > New Version(6, 1, 1) Then
                            isUpgrade = True
                        End If
                        If isUpgrade Then
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfPath, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfPath)
                                End If
                            Else
                                currentCBF.SetVersion(New Version(9, 0, 1))
                                currentCBF.PrintToFile(cbfPath)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    Private Sub MigrateFiles_9_0_1()

        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        Dim fileList As New ArrayList

        fileList.Add(appCodeSharedFolder & "BaseApplicationPage" & codeLang) 'i18n
        For Each filePath As String In fileList
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)
            End If
        Next

    End Sub

#End Region

End Class
End Namespace
