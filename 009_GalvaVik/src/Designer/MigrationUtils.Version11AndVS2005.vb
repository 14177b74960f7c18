' Upgrades an application's settings file and component definition files through versions 11.0.0,
' 11.0.1 and 11.1.0, and converts a VS2003 application to VS2005. Each versioned entry point
' compares _appVersion with its target and does its work only when the application is older.
' Settings steps load AppInfo.xml into an AppwizardOptions tree, edit it, save it through
' AppInfoSettings, and then call Reset and CreateApplicationSettings to rebuild the settings from
' the saved file. Definition-file steps loop over the names from GetCbfFileNames, parse each file,
' change it, stamp a version and write it back to the same path, skipping any file that throws.
' Several steps check TestMode and, instead of writing, record files that cannot be written in
' ReadOnlyFiles.
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Web.Configuration
Imports System.Drawing.Imaging


Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.XmlGeneration
Imports GalvaVik.Designer.Cdf

Namespace Designer
Partial Friend Class MigrationUtils

#Region "Private variables"

#End Region

#Region "Migration Options from 10.2.x to 11.0"
    ''' <summary>
    ''' Gate for the 11.0.0 option defaults: an application at 10.2.1 passes, while one at 11.0.0 or
    ''' later returns at once. Neither this method nor MigrateOptions_11_0_0 checks TestMode, so
    ''' AppInfo.xml is written in every mode.
    ''' </summary>
    Private Sub Migrate_11_0_0()
        Dim targetVersion As Version = New Version(11, 0, 0)
        If Not (_appVersion < targetVersion) Then
            Return
        End If
        MigrateOptions_11_0_0()
    End Sub

    ''' <summary>
    ''' Seeds the Android and iOS option groups from the application's Short_Name, loading
    ''' AppInfo.xml from disk, editing it through the AppInfoSettings wrapper, and saving it back
    ''' before the settings are rebuilt.
    ''' </summary>
    Private Sub MigrateOptions_11_0_0()
        Dim appInfoFilename As String = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
        Dim listOfAppWizardOptions As AppwizardOptions = AppwizardOptions.GetFromXML(New FileInfo(appInfoFilename))
        Dim shortName As String
        Dim optionValue As Object

        Dim appSettings = AppInfoSettings.GetApplicationSettings(listOfAppWizardOptions)

        ' Short_Name is read once and reused for AndroidAppName, KeyAlias and iOSAppName, and as
        ' the seed for the key password.
        shortName = appSettings.GetOptionString("Short_Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        'android
        appSettings.SetOptionValue("AndroidAppName", shortName, "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
        ' VersionCode, VersionName, TargetSDKVersion and AndroidURL get fixed literals, not values
        ' derived from the existing settings.
        appSettings.SetOptionValue("VersionCode", "1", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
        appSettings.SetOptionValue("VersionName", "1.0", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
        appSettings.SetOptionValue("TargetSDKVersion", "19", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)


        appSettings.SetOptionValue("AndroidURL", "", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)

        'android
        Dim index As Integer
        ' The password starts from the short name, or from "MyApp" when it is null or empty, and
        ' is padded with counting digits to at least six characters: "Inv" becomes "Inv123", and
        ' an empty name becomes "MyApp1".
        Dim sb As New System.Text.StringBuilder
        sb.Append(shortName)
        index = 1
        If String.IsNullOrEmpty(shortName) Then
            sb.Append("MyApp")
        End If
        ' optionValue is an Object, so the comparison and the addition in the loop are late-bound.
        ' It mirrors sb.Length because each appended index is a single digit: the shortest start
        ' is one character, which appends 1 through 5.
        optionValue = sb.Length
        Try
            While optionValue < 6  'min length is 6
                sb.Append(index)
                index += 1
                optionValue = optionValue + 1
            End While
        Catch ex As Exception
            ' If anything in the padding loop throws, "MyApp1" is appended to whatever sb already
            ' holds, so the password is never left shorter than that fallback.
            sb.Append("MyApp1")
        End Try
        ' The password and the key alias go into the nested AndroidKeyGenerationOptions group
        ' under AndroidAppProperties.
        appSettings.SetOptionValue("Password", sb.ToString(), "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", Cdf.Constants.DeviceSizeEnum.Large)
        appSettings.SetOptionValue("KeyAlias", shortName, "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", Cdf.Constants.DeviceSizeEnum.Large)

        appSettings.SetOptionValue("iOSAppName", shortName, "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
        ' The save goes to _appPath, and Reset and CreateApplicationSettings then rebuild the
        ' settings from the AppInfo.xml just written, so later steps start from the migrated
        ' values.
        appSettings.SaveAppSettings(_appPath)
        AppInfoSettings.Reset()
        AppInfoSettings.CreateApplicationSettings(appInfoFilename, True)
    End Sub

#End Region


#Region "11.0.0"
    ''' <summary>
    ''' For applications older than 11.0.0, reorganizes page options in AppInfo.xml. It renames
    ''' label-layout choices, moves options and subgroups into new groups, and adds any option that
    ''' the parameterless GetFromXML tree has but the application's file lacks. TestMode returns
    ''' before anything is read or written.
    ''' </summary>
    Private Sub MigrateAppWizardOptionsForBefore_11_0_0()
        If Not (_appVersion < New Version(11, 0, 0)) Then
            Return
        End If
        If TestMode Then
            Return
        End If
        ' Saving the current settings first makes the AppInfo.xml read next match the in-memory
        ' settings.
        AppInfoSettings.Current.SaveAppSettings()
        Dim appInfoFilename As String = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
        Dim currentAppWizOptions As AppwizardOptions = AppwizardOptions.GetFromXML(New FileInfo(appInfoFilename))
        ' The parameterless GetFromXML tree is only a source: its options are cloned in at the
        ' end, and it is never saved.
        Dim newAppWizOptions As AppwizardOptions = AppwizardOptions.GetFromXML()
        Dim curOptionGroupTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(currentAppWizOptions)
        Dim curOptionTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(currentAppWizOptions)

        ' optionGroupTable is built from the application's own tree, so every move below edits
        ' currentAppWizOptions. Keys are backslash-joined group names, and the indexer throws
        ' KeyNotFoundException for any absent path, which ends the method before the save.
        Dim optionGroupTable As SortedDictionary(Of String, OptionGroup) = GetOptionGroupPathTable(currentAppWizOptions)
        Dim optionTable As SortedDictionary(Of String, [Option]) = GetOptionPathTable(newAppWizOptions)
        ' Move the ModernOptions thing

        If curOptionTable.ContainsKey("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters") Then
            ' Migrate old option name values
            Dim curOption As [Option] = curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters")
            ' The CType throws if the option's value descriptor is not a ValueList. Old choice
            ' names are rewritten to "Modern Fixed Width" and "Classic Columnar Grid", and display
            ' names are matched separately, where the old name is "Inside Table Rows".
            For Each curOptionValue As OptnListItem In CType(curOption.valuedescriptor.Item, ValueList).optionitem
                If curOptionValue.value = "Inside Repeater" Then curOptionValue.value = "Modern Fixed Width"
                If curOptionValue.value = "Above Column" Then curOptionValue.value = "Classic Columnar Grid"
                If curOptionValue.displayname = "Inside Table Rows" Then curOptionValue.displayname = "Modern Fixed Width"
                If curOptionValue.displayname = "Above Column" Then curOptionValue.displayname = "Classic Columnar Grid"
            Next
            ' The selected value and the default use the same mapping, so they still match one of
            ' the renamed list items.
            If curOption.value = "Inside Repeater" Then curOption.value = "Modern Fixed Width"
            If curOption.value = "Above Column" Then curOption.value = "Classic Columnar Grid"
            If curOption.defaultvalue = "Inside Repeater" Then curOption.defaultvalue = "Modern Fixed Width"
            If curOption.defaultvalue = "Above Column" Then curOption.defaultvalue = "Classic Columnar Grid"

            ' The same option object is passed with PageCommonOptions as its source group and each
            ' data-entry group in turn as its target.
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\AddRecord\AddRec_DTB_Child"), curOption)
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\EditRecord\EditRec_DTB_Child"), curOption)
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\EditRecord\ShowManyToMany_EditRecord"), curOption)
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\EditTable\EditTable"), curOption)
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), curOption)
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\AddRecord\AddRec_DTB_Child"), curOption)
        End If


        ' curOptionTable was filled before any move, so this check still succeeds after the block
        ' above and continues the same distribution into the report groups.
        If curOptionTable.ContainsKey("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters") Then
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\EnhancedwithDetailbelow\ShowManyToMany_EnhancedWithDetailBelow"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\EnhancedwithDetailbelow\ShowTable_DTB_Parent"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\EnhancedwithDetailbelow\ShowTable_DTB_Child"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Record\ShowManyToMany_Record"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Record\ShowRec_DTB_Child"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Emailable-PrintableRecord\EmailRec_Child"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Emailable-Printable\EmailTable"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\SearchandShow\SearchShowTable"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Basic\ShowTable"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\GroupBy\TableTable_DSepRow_Parent"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\GroupBy\TableTable_DSepRow_Child"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
            [Option].MoveOption(optionGroupTable("NewPageOptions\PageCommonOptions"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\GroupBy\ShowManyToMany_GroupBy"), curOptionTable("NewPageOptions\PageCommonOptions\ModernLabelsInRepeaters"))
        End If


        ' Each SharePoint master page option is moved to NewPageOptions\MasterPages only if the
        ' application has it. Both group paths are then looked up without a check.
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\ContentPlaceHolderId_PlaceHolderPageTitle") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\ContentPlaceHolderId_PlaceHolderPageTitle"))
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\ContentPlaceHolderId_PlaceHolderMain") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\ContentPlaceHolderId_PlaceHolderMain"))
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\UseSharePointDefaultMasterPage") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\UseSharePointDefaultMasterPage"))
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\DefaultTopLevelMasterPage") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\DefaultTopLevelMasterPage"))
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\DefaultTopLevelMasterPageMobile") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\DefaultTopLevelMasterPageMobile"))
        If curOptionTable.ContainsKey("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\AddScriptManager") Then [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages"), optionGroupTable("NewPageOptions\MasterPages"), curOptionTable("NewPageOptions\WebPageOptions\SharePointSpecificOptions\MasterPages\AddScriptManager"))

        ' Only the source group's presence is checked. Each of the fourteen option names and three
        ' subgroup names must also exist beneath it, or a lookup throws and stops the method.
        If optionGroupTable.ContainsKey("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child") Then
            Dim optionsToMove() As String = New String() {"ModernLabelsInRepeaters", "TableFieldsLayout", "PanelFieldOrder", "PanelHeading", "ExpandCollapse", "ColumnHeadings", "PaginationControl", "PageSize", "PanelStyle", "ColumnSorting", "LinkForeignKey", "HideDataUntilSearched", "InitialRowDisplayStyle", "RowDisplayAction"}
            For Each optionName As String In optionsToMove


                ' Every option goes to the four many-to-many groups, and the final call names the
                ' source group itself as the target.
                [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\EditRecord\ShowManyToMany_EditRecord"), curOptionTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & optionName))
                [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\EnhancedwithDetailbelow\ShowManyToMany_EnhancedWithDetailBelow"), curOptionTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & optionName))
                [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\GroupBy\ShowManyToMany_GroupBy"), curOptionTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & optionName))
                [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Record\ShowManyToMany_Record"), curOptionTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & optionName))
                [Option].MoveOption(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), curOptionTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & optionName))
            Next
            Dim optionGroupsToMove() As String = New String() {"Filters", "TableButtons", "TableRowButtons"}
            For Each groupName As String In optionGroupsToMove


                ' The Filters, TableButtons and TableRowButtons subgroups are handed to
                ' MoveOptionGroup with the same source and the same five targets as the options.
                OptionGroup.MoveOptionGroup(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\EditRecord\ShowManyToMany_EditRecord"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & groupName))
                OptionGroup.MoveOptionGroup(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\EnhancedwithDetailbelow\ShowManyToMany_EnhancedWithDetailBelow"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & groupName))
                OptionGroup.MoveOptionGroup(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\GroupBy\ShowManyToMany_GroupBy"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & groupName))
                OptionGroup.MoveOptionGroup(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\Reports\Record\ShowManyToMany_Record"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & groupName))
                OptionGroup.MoveOptionGroup(optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child"), optionGroupTable("NewPageOptions\WebPageOptions\DataEntryForms\ShowManyToMany_Child\ShowManyToMany_Child\" & groupName))
            Next


        End If
        ' Adds options that exist only in the parameterless GetFromXML tree.
        For Each optionPath As String In optionTable.Keys
            If Not curOptionTable.ContainsKey(optionPath) Then 'new option
                ' The parent path is everything before the last backslash:
                ' "NewPageOptions\MasterPages\AddScriptManager" gives
                ' "NewPageOptions\MasterPages". A key with no backslash makes Substring throw,
                ' because LastIndexOf returns -1.
                Dim parentGroupPath As String = optionPath.Substring(0, optionPath.LastIndexOf("\"))
                ' Nothing as the source group means the option is only added. The clone keeps the
                ' template tree's own option objects out of the application tree.
                [Option].MoveOption(Nothing, optionGroupTable(parentGroupPath), optionTable(optionPath).Clone())
            End If
        Next
        ' The edited application tree is wrapped, saved to _appPath, and the settings are rebuilt
        ' from the file, as in MigrateOptions_11_0_0.
        Dim appSettings = AppInfoSettings.GetApplicationSettings(currentAppWizOptions)
        appSettings.SaveAppSettings(_appPath)
        AppInfoSettings.Reset()
        AppInfoSettings.CreateApplicationSettings(appInfoFilename, True)
    End Sub
    ''' <summary>
    ''' The 11.0.0 step for one definition file. 11.0.0 moved page options in AppInfo.xml only
    ''' (MigrateAppWizardOptionsForBefore_11_0_0), so the definition is only stamped 11.0.0. Test
    ''' mode writes nothing.
    ''' </summary>
    Private Sub MigrateCBFOne_11_0_0(ByVal cbfFile As String)
        If TestMode Then
            Return
        End If
        Dim componentDef As New Cdf.ComponentDefinition(cbfFile)
        componentDef.SetVersion(New Version(11, 0, 0))
        componentDef.PrintToFile(cbfFile)
    End Sub
#End Region

#Region "11.0.1"

    ''' <summary>
    ''' For applications older than 11.0.1, definition files are migrated before the obsolete shared
    ''' file is deleted.
    ''' </summary>
    Private Sub Migrate_11_0_1()
        Dim targetVersion As Version = New Version(11, 0, 1)
        If Not (_appVersion < targetVersion) Then
            Return
        End If
        MigrateCBF_11_0_1()
        MigrateFiles_11_0_1()
    End Sub

    ''' <summary>
    ''' Adds the PageSizeButton-Consumers passthrough attribute to Pagination compositors and stamps
    ''' 11.0.1. Definitions still at 10.2.1 are first taken through the 11.0.0 stamp.
    ''' </summary>
    Private Sub MigrateCBF_11_0_1()
        Dim cbfFiles As New ArrayList
        GetCbfFileNames(cbfFiles)
        For Each cbfFile As String In cbfFiles
            ' Names from GetCbfFileNames that no longer exist on disk are skipped.
            If System.IO.File.Exists(cbfFile) = False Then
                Continue For
            End If
            Dim migrateCBF As Boolean = False
            Dim componentDef As Cdf.ComponentDefinition
            Try
                componentDef = New Cdf.ComponentDefinition(cbfFile)
                If componentDef Is Nothing Then
                    Continue For
                End If
                Try
                    ' A 10.2.1 file is stamped 11.0.0 and re-parsed, so the checks below see the
                    ' rewritten version. Any exception here is ignored, and componentDef keeps the
                    ' last definition that parsed successfully.
                    If componentDef.GetVersion = New Version(10, 2, 1) Then
                        MigrateCBFOne_11_0_0(cbfFile)
                        componentDef = New Cdf.ComponentDefinition(cbfFile)
                    End If
                Catch
                End Try

                ' The only version filter is greater than 6.1.1: 6.1.1 is skipped, 6.2 is
                ' migrated, and there is no upper bound, so a file already at 11.0.1 is processed
                ' again.
                If componentDef.GetVersion > New Version(6, 1, 1) Then
                    migrateCBF = True
                End If

                If migrateCBF = False Then
                    Continue For
                End If

                ' In TestMode nothing is changed. A file that fails the write check is added to
                ' ReadOnlyFiles, and the next file is taken.
                If TestMode = True Then
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFile, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(cbfFile)
                        Continue For
                    End If
                Else
                    Dim isSharePoint As Boolean = False
                    'copy the compositors
                    For Each compositor As Cdf.ComponentAttributeGroup In componentDef.GetCompositors("")
                        ' Pagination compositors receive the passthrough attribute with their own
                        ' InsideControl value. Other compositor types are left unchanged.
                        If compositor.Type = "Pagination" Then
                            compositor.CreateOrUpdatePassthroughAttribute("PageSizeButton-Consumers", compositor.InsideControl)
                        End If
                    Next
                    ' The new version is stamped before the definition is written back over the
                    ' same file.
                    componentDef.SetVersion(New Version(11, 0, 1))
                    componentDef.PrintToFile(cbfFile)
                End If
            Catch ex As Exception
                ' A failure on one file skips only that file, so the loop continues with the rest.
                Continue For
            End Try
        Next 'cbffilename
    End Sub

    ''' <summary>
    ''' Deletes BaseFormulaEvaluator from the data shared folder, using the name joined with
    ''' codeLang. A missing file is skipped, and TestMode is not consulted.
    ''' </summary>
    Private Sub MigrateFiles_11_0_1()
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        Dim deleteFiles As New ArrayList
        deleteFiles.Add(Me.dataSharedFolder & "BaseFormulaEvaluator" & Me.codeLang)
        For Each fileToDelete As String In deleteFiles
            If System.IO.File.Exists(fileToDelete) = False Then
                Continue For
            End If

            DeleteFile(fileToDelete, True)
        Next

    End Sub
#End Region

#Region "11.1"

    ''' <summary>
    ''' For applications older than 11.1.0, definition files are migrated before the obsolete files
    ''' are deleted.
    ''' </summary>
    Private Sub Migrate_11_1_0()
        Dim targetVersion As Version = New Version(11, 1, 0)
        If Not (_appVersion < targetVersion) Then
            Return
        End If
        MigrateCBF_11_1_0()
        MigrateFiles_11_1_0()
    End Sub

    ''' <summary>
    ''' For every application type except WebApplicationForSharePoint, appends the avoidTabFocused
    ''' script to the Special layout items of non-Small master definitions, and stamps every
    ''' processed definition 11.1.0.
    ''' </summary>
    Private Sub MigrateCBF_11_1_0()
        Dim cbfFiles As New ArrayList
        GetCbfFileNames(cbfFiles)
        For Each cbfFile As String In cbfFiles
            If File.Exists(cbfFile) = False Then
                Continue For
            End If
            Dim migrateCBF As Boolean = False
            Dim componentDef As Cdf.ComponentDefinition
            Try
                componentDef = New Cdf.ComponentDefinition(cbfFile)
                If componentDef Is Nothing Then
                    Continue For
                End If
                If componentDef.GetVersion > New Version(6, 1, 1) Then
                    migrateCBF = True
                End If

                If migrateCBF = False Then
                    Continue For
                End If

                If TestMode = True Then
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFile, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(cbfFile)
                        Continue For
                    End If
                Else
                    ' For SharePoint applications nothing is written, so their definitions are
                    ' neither changed nor stamped by this step.
                    Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
                    If appType <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                        'here is code want to do, we move the <script language="JavaScript" type="text/javascript">avoidTabFocused();</script> from page to master
                        If componentDef.GetSelfAttribute("Type", "") = "Master" Then
                            ' Only master definitions whose DeviceSize is not "Small" get the
                            ' script. Other definitions still receive the version stamp below.
                            If componentDef.GetSelfAttribute("DeviceSize", "") <> "Small" Then
                                ' The layout is parsed from its string form, and only items of
                                ' type Special have the script tag appended to their Prolog.
                                Dim layoutString As String = componentDef.GetLayoutDefinition()
                                Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutString)
                                For Each layoutItem As DataLayout In layout.Layout
                                    If layoutItem.Type = LayoutType.Special Then
                                        layoutItem.Prolog.Value = layoutItem.Prolog.Value + "<script language=""JavaScript"" type=""text/javascript"">avoidTabFocused();</script>"
                                    End If
                                    ' This runs once per layout item, so each call stores the
                                    ' layout as edited so far, and the last call carries every
                                    ' edit. An empty layout list means it is never called.
                                    componentDef.SetLayoutDefinition(layout.GetXMLstring(), False)
                                Next
                            End If
                        End If
                        ' Every non-SharePoint definition that passed the version filter is
                        ' stamped and rewritten, whether or not its layout changed.
                        componentDef.SetVersion(New Version(11, 1, 0))
                        componentDef.PrintToFile(cbfFile)
                    End If

                End If
            Catch ex As Exception
                Continue For
            End Try
        Next 'cbffilename
    End Sub

    ''' <summary>
    ''' Deletes the Flee assembly from bin, ApplicationWebForm.js from the application root, and
    ''' BaseApplicationPage from the App_Code shared folder. Missing files are skipped.
    ''' </summary>
    Private Sub MigrateFiles_11_1_0()
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()

        Dim deleteFiles As New ArrayList
        deleteFiles.Add(_appPath & "\bin\Ciloci.Flee.dll")
        deleteFiles.Add(_appPath & "\ApplicationWebForm.js")
        deleteFiles.Add(Me.appCodeSharedFolder & "BaseApplicationPage" & Me.codeLang)
        For Each fileToDelete As String In deleteFiles
            If File.Exists(fileToDelete) = False Then
                Continue For
            End If

            DeleteFile(fileToDelete, True)
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Converts a VS2003 application to VS2005 with no version gate of its own. It migrates pages,
    ''' layout and data-access classes, and the application structure, switches the compiler and
    ''' framework options, removes obsolete files and references, copies culture and theme defaults,
    ''' and updates Web.config.
    ''' </summary>
    Friend Sub MigrateVS2003ToVS2005()
        Dim language, framework As String
        'Deal with all aspx.html pages
        Dim pageList As FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(New DirectoryInfo(_appPath), "*.html", True)

        ' Both page migrations receive the same list of .html files, found once under _appPath.
        MigrateHTMLFilesToVS2005(pageList)
        MigrateLayoutClassFiles(pageList)

        'Deal with Class files.

        Dim tablesToUse As List(Of XmlTableDefinition) = ApplicationFunctions.GetDeployableTables()
        ' Data-access classes are migrated only for the tables returned by GetDeployableTables.
        MigrateDataAccessClassFiles(tablesToUse)
        MigrateApplicationStructureFrom2003To2005()

#Region "Language, Framework change"

        ' Both strings come from DesignerSettings and are stored below in the CompilerValue and
        ' FrameworkVersion options, with no group path.
        language = DesignerSettings.GetCompilerString(DesignerSettings.WhichCompilerValue.Framework) 'Language change from .Net2003 to .Net2005

        framework = DesignerSettings.GetFrameworkString(DesignerSettings.WhichFrameworkVersion.v2_0) ' Framework change from .Net2003 to .Net2005

        AppInfoSettings.Current.SetOptionValue("CompilerValue", language, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("FrameworkVersion", framework, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

#End Region

#Region "Common Files"

        Me.MigrateCommonApplicationFiles()

#Region "Delete files"

        ' The extension from GetFileExtension is appended to .aspx names, so both
        ' ExportFieldValue.aspx and ShowCrystalReport.aspx lose their code files as well.
        Dim fileNameExtension As String = GetFileExtension()
        ' These deletions run without a TestMode check, unlike the .rsp edit below.
        DeleteFile(_appPath & "\ApplicationWebForm.js", True)
        DeleteFile(_appPath & "\Shared\ExportFieldValue.aspx" & fileNameExtension, True)
        'Delete ShowCrystalReport.aspx(Converted from .vb to .aspx.cs file)
        DeleteFile(_appPath & "\Shared\ShowCrystalReport.aspx", True)
        DeleteFile(_appPath & "\Shared\ShowCrystalReport.aspx" & fileNameExtension, True)
        'Delete Ajaxpro.dll and Microsoft.Web.Atlas.dll from BIN folder
        DeleteFile(_appPath & "\Bin\Ajaxpro.dll", True)
        DeleteFile(_appPath & "\Bin\Microsoft.Web.Atlas.dll", True)

        If TestMode Then
            ' In TestMode the response file is only checked for writability and recorded in
            ' ReadOnlyFiles. Otherwise the Ajaxpro.dll reference is removed from it.
            If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp", False, False, "saved", False) Then
                ReadOnlyFiles.Add(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp")
            End If
        Else
            'Remove the AjaxPro Reference
            ProjectUtils.RemoveFromRspFile("Ajaxpro.dll")
        End If
#End Region
#End Region

#Region "Copy the defaults, jquery widgets to app folder"

        ' Culture report defaults are copied for each selected language, and any paths the call
        ' returns are added to ReadOnlyFiles. Here TestMode is the second argument.
        For Each selectedRObj As Globalization.ResourceObj In GalvaVik.Designer.Globalization.ResxManager.Instance.SelectedLanguages
            Dim modifiedCultureFilesList As List(Of String) = AppWizardUtils.CopyCulturalReportDefaultsFiles(selectedRObj.Culture.Name, TestMode, False)
            If Not modifiedCultureFilesList Is Nothing AndAlso modifiedCultureFilesList.Count > 0 Then
                ReadOnlyFiles.AddRange(modifiedCultureFilesList)
            End If
        Next

#End Region

#Region "Web.config changes"
        ' Runs after the compiler and framework options above have been set.
        MigrateWebConfigForFWChange()
#End Region

#Region "Theme "
        ' The theme defaults go to the directory held in SessionState("AppDirectory"), and in this
        ' call TestMode is the last argument.
        Dim themeName As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
        Dim modifiedFiles As List(Of String) = AppWizardUtils.CopyThemeReportDefaultsFile(CType(SessionState.Item("AppDirectory"), String), themeName, False, TestMode)
        If Not modifiedFiles Is Nothing AndAlso modifiedFiles.Count > 0 Then
            ReadOnlyFiles.AddRange(modifiedFiles)
        End If
#End Region

        ' Date.MinValue.ToBinary() stores the earliest representable date in binary form as
        ' RegenerateFilesOlderThan.
        AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", Date.MinValue.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
    End Sub

End Class
End Namespace
