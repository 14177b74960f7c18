' Holds the designer's user preferences as a single shared DesignerSettings instance backed by
' Designer.config, an appSettings-style XML file read and written through AppSettingsEditor. The
' private constructor reads the stored keys into typed backing fields, usually keeping a field's
' declared default when a key is missing or does not parse, and ReInitialize swaps in a freshly
' loaded instance. After loading, getters read only the fields, and most setters push their new
' value through UpdateSetting, which writes the file at once and creates it first when it is
' absent. The editor and the file path are shared fields, so every instance reads and writes the
' same file, and many string getters fill in their defaults lazily on first read. Setting
' LastOpenApplication also reorders the five-entry recent-applications list and saves it.
Imports System.Configuration
Imports System.IO
Imports System.Management

''' <summary>
''' Singleton holder for the designer's preferences. Only the private constructor creates instances,
''' either through the shared Current initializer or through ReInitialize.
''' </summary>
Public Class DesignerSettings

    ''' <summary>
    ''' Shared by all instances. It is Nothing while Designer.config is absent or after a load
    ''' failure, and in that state the Get*Setting helpers return their fallbacks. UpdateSetting and
    ''' DeleteSetting create it on demand once the file exists.
    ''' </summary>
    Private Shared _appSettingsEditor As AppSettingsEditor = Nothing

    ' Names of the application options (AppInfo.xml) the designer's settings correspond to.
    Public Const OptionFrameworkVersion As String = AppInfoConstants.o_FrameworkVersion
    Public Const OptionSolutionFileValue As String = AppInfoConstants.o_SolutionFileValue
    Public Const OptionSharePointType As String = AppInfoConstants.o_SharePointType
    Public Const OptionCodeLanguage As String = AppInfoConstants.o_CodeLanguage
    Public Const OptionApplicationType As String = AppInfoConstants.o_ApplicationType
    Public Const OptionEncryptURL As String = AppInfoConstants.o_EncryptURL
    Public Const OptionCompilerValue As String = AppInfoConstants.o_CompilerValue
    Public Const OptionGenerateStoredProcedures As String = AppInfoConstants.o_GenerateStoredProcedures
    Public Const OptionGenerateEntityFramework As String = AppInfoConstants.o_GenerateEntityFramework
    Public Const SectionGeneralAppOptions As String = AppInfoConstants.p_GeneralAppOptions
    ''' <summary>
    ''' Full path of Designer.config, recomputed by each constructor from
    ''' SharedUtils.GetDesignerPath. Because the field is shared, UpdateSetting and DeleteSetting on
    ''' any instance target the same file.
    ''' </summary>
    Private Shared _filePath As String

    '----------------------------------------------------
    '   SINGLETON instance
    Public Shared ReadOnly Property Current() As DesignerSettings
        Get
            Return _Current
        End Get
    End Property
    ''' <summary>
    ''' Built by the shared initializer the first time the class is used, so Designer.config is read
    ''' before any property value is returned.
    ''' </summary>
    Private Shared _Current As DesignerSettings = New DesignerSettings()

    ''' <summary>
    ''' Replaces the singleton with a new instance that re-reads Designer.config from disk. Because
    ''' the editor is shared, the new constructor replaces it whenever the file exists. The
    ''' consecutive save-failure counter starts again at zero on the new instance.
    ''' </summary>
    Public Shared Sub ReInitialize(o As Object)
        _Current = New DesignerSettings()
    End Sub

    ''' <summary>
    ''' Loads the settings the designer restores at start-up. Instance field initializers run before
    ''' this body, so the field values passed as fallbacks to GetBooleanSetting and
    ''' GetIntegerSetting are the declared defaults. With no file, only FrameworkVersion is set. If
    ''' anything inside the Try throws, the editor is dropped: fields read before the failure keep
    ''' their loaded values, and the rest keep their declared defaults.
    ''' </summary>
    Private Sub New()
        ' Recomputed on every construction, so ReInitialize picks up a changed designer path.
        _filePath = SharedUtils.GetDesignerPath("", "Designer.config")
        If File.Exists(_filePath) Then
            Try
                ' The file is parsed here. If parsing fails, control jumps to the Catch that
                ' clears the editor, and every field keeps its declared default.
                _appSettingsEditor = New AppSettingsEditor(_filePath)

                ' A missing key gives Nothing here. The CameleonSelectedColor getter treats
                ' Nothing or an empty string as the signal to pick a color from the themes folder.
                _CameleonSelectedColor = GetSetting(ConfigurationKey.CameleonSelectedColor)

                _ActivateURL = GetSetting(ConfigurationKey.ActivateURL)
                ' ConnectionType is one of the few string settings read with an explicit fallback,
                ' so a missing key keeps "1" rather than Nothing.
                _connectionType = GetSetting(ConfigurationKey.ConnectionType, _connectionType)
                ' ConnectionState stays True unless the file holds text that Boolean.Parse
                ' accepts.
                _ConnectionState = GetBooleanSetting(ConfigurationKey.ConnectionState, _ConnectionState)
                _ActivateOfflineURL = GetSetting(ConfigurationKey.ActivateOfflineURL)
                _ActivateTrialURL = GetSetting(ConfigurationKey.ActivateTrialURL)
                _ShowCategoryFilter = GetBooleanSetting(ConfigurationKey.ShowCategoryFilter, _ShowCategoryFilter)
                _EditCategoryFilter = GetBooleanSetting(ConfigurationKey.EditCategoryFilter, _EditCategoryFilter)
                ' The two-argument Enum.Parse matches member names case-sensitively. A stored "VB"
                ' selects CodeLanguage.VB, while "vb" throws and the CSharp default stays. Empty
                ' text is skipped before parsing.
                If Not IsNothing(GetSetting(ConfigurationKey.CodeLanguage)) Then
                    If GetSetting(ConfigurationKey.CodeLanguage).Length > 0 Then
                        Try
                            ' Enum.Parse returns an Object, which is converted to CodeLanguage on
                            ' assignment. It also accepts numeric text, so a stored "1" selects
                            ' whichever member has the value 1.
                            _CodeLanguage = [Enum].Parse(GetType(CodeLanguage), GetSetting(ConfigurationKey.CodeLanguage))
                        Catch
                            'Invalid enum value
                        End Try
                    End If
                End If

                ' Empty or missing text, and text that GetAppTypeNum rejects with an exception,
                ' all resolve to WebSite.
                If Not IsNothing(GetSetting(ConfigurationKey.ApplicationType)) AndAlso 0 < GetSetting(ConfigurationKey.ApplicationType).Length Then
                    Try
                        ' GetAppTypeNum turns the text written by GetAppTypeString in the
                        ' ApplicationType setter back into the enum.
                        _ApplicationType = SharedUtils.GetAppTypeNum(GetSetting(ConfigurationKey.ApplicationType))
                    Catch ex As Exception
                        _ApplicationType = SharedUtils.ApplicationProjectType.WebSite
                    End Try
                Else
                    _ApplicationType = SharedUtils.ApplicationProjectType.WebSite
                End If

                ' Same pattern as ApplicationType: empty, missing or rejected text resolves to
                ' SP2007 through GetSPTypeNum.
                If Not IsNothing(GetSetting(ConfigurationKey.SharePointType)) AndAlso 0 < GetSetting(ConfigurationKey.SharePointType).Length Then
                    Try
                        _SharePointType = SharedUtils.GetSPTypeNum(GetSetting(ConfigurationKey.SharePointType))
                    Catch ex As Exception
                        _SharePointType = SharedUtils.SharePointType.SP2007
                    End Try
                Else
                    _SharePointType = SharedUtils.SharePointType.SP2007
                End If

                _CreateStdPagesOnLink = GetBooleanSetting(ConfigurationKey.CreateStdPagesOnLink, _CreateStdPagesOnLink)

                ' Only the exact text "MSAccess" selects Access; any other stored text maps to
                ' MSSQLServer.
                If Not IsNothing(GetSetting(ConfigurationKey.DatabaseType)) Then
                    Try
                        If GetSetting(ConfigurationKey.DatabaseType) = WhichDatabaseTypeValue.MSAccess.ToString Then
                            _DatabaseType = WhichDatabaseTypeValue.MSAccess
                        Else
                            _DatabaseType = WhichDatabaseTypeValue.MSSQLServer
                        End If
                    Catch
                    End Try
                Else
                    ' With no stored key, the field is set to MSAccess and DeleteSetting saves the
                    ' file. Any error from that write is swallowed, so loading continues.
                    Try
                        _DatabaseType = WhichDatabaseTypeValue.MSAccess
                        DeleteSetting(ConfigurationKey.DatabaseType.ToString)
                    Catch
                    End Try
                End If

                ' Boolean.TryParse writes False into the field when it fails, so the explicit True
                ' restores the declared default. For example, a stored "yes" ends as True and a
                ' stored "false" ends as False.
                If Not IsNothing(GetSetting(ConfigurationKey.AutoPopulateADConnectionStrings)) Then
                    Try
                        Dim strValue As String = GetSetting(ConfigurationKey.AutoPopulateADConnectionStrings)
                        If Not Boolean.TryParse(strValue, _AutoPopulateADConnectionStrings) Then
                            _AutoPopulateADConnectionStrings = True
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' A missing key keeps the declared 588. Text that is present but not numeric makes
                ' TryParse zero the field, which is then replaced by 575.
                If Not IsNothing(GetSetting(ConfigurationKey.AppWizardHeight)) Then
                    Try
                        Dim strValue As String = GetSetting(ConfigurationKey.AppWizardHeight)
                        If Not Integer.TryParse(strValue, _AppWizardHeight) Then
                            _AppWizardHeight = 575
                        End If
                    Catch ex As Exception
                    End Try
                End If


                ' A missing key keeps the declared 1120. Text that is present but not numeric ends
                ' as 950 after TryParse zeroes the field.
                If Not IsNothing(GetSetting(ConfigurationKey.AppWizardWidth)) Then
                    Try
                        Dim strValue As String = GetSetting(ConfigurationKey.AppWizardWidth)
                        If Not Integer.TryParse(strValue, _AppWizardWidth) Then
                            _AppWizardWidth = 950
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' On a first run with no stored version, "v3_5" is written to the file at once, so
                ' the Select below reads that value back.
                If IsNothing(GetSetting(ConfigurationKey.FrameworkVersion)) Then
                    UpdateSetting(ConfigurationKey.FrameworkVersion, WhichFrameworkVersion.v3_5.ToString)
                    _FrameworkVersion = WhichFrameworkVersion.v3_5
                End If

                ' Stored text is matched against the enum member names. Unrecognised text leaves
                ' the field unchanged, which is v1_0, the enum's zero value, unless the block
                ' above set it.
                Select Case (GetSetting(ConfigurationKey.FrameworkVersion))
                    Case WhichFrameworkVersion.v4_5.ToString
                        _FrameworkVersion = WhichFrameworkVersion.v4_5
                    Case WhichFrameworkVersion.v4_0.ToString
                        _FrameworkVersion = WhichFrameworkVersion.v4_0
                    Case WhichFrameworkVersion.v3_5.ToString
                        _FrameworkVersion = WhichFrameworkVersion.v3_5
                    Case WhichFrameworkVersion.v2_0.ToString
                        _FrameworkVersion = WhichFrameworkVersion.v2_0
                    ' Both legacy names collapse to v1_1, so a file holding "v1_0" loads as v1_1.
                    Case WhichFrameworkVersion.v1_1.ToString, WhichFrameworkVersion.v1_0.ToString
                        _FrameworkVersion = WhichFrameworkVersion.v1_1
                    Case Else
                End Select

                ' ChartType is only replaced when the key exists, so a missing key keeps "Column".
                If Not IsNothing(GetSetting(ConfigurationKey.ChartType)) Then
                    _ChartType = GetSetting(ConfigurationKey.ChartType)
                End If

                ' TryParse writes straight into the field. A missing key skips the call and keeps
                ' 5, but present non-numeric text such as "ten" sets the field to 0.
                If Not IsNothing(GetSetting(ConfigurationKey.TopRowsForChart)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.TopRowsForChart), _TopRowsForChart)
                End If

                ' Same direct TryParse as above: non-numeric stored text gives a thickness of 0
                ' instead of 7.
                If Not IsNothing(GetSetting(ConfigurationKey.ChartBarThickness)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.ChartBarThickness), _ChartBarThickness)
                End If

                ' The four chart size reads follow the same rule: missing keys keep 1000 or 200,
                ' and unparsable text becomes 0.
                If Not IsNothing(GetSetting(ConfigurationKey.ChartXSizeOnPage)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.ChartXSizeOnPage), _ChartXSizeOnPage)
                End If
                If Not IsNothing(GetSetting(ConfigurationKey.ChartXSizeInRepeater)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.ChartXSizeInRepeater), _ChartXSizeInRepeater)
                End If
                If Not IsNothing(GetSetting(ConfigurationKey.ChartYSizeOnPage)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.ChartYSizeOnPage), _ChartYSizeOnPage)
                End If
                If Not IsNothing(GetSetting(ConfigurationKey.ChartYSizeInRepeater)) Then
                    Integer.TryParse(GetSetting(ConfigurationKey.ChartYSizeInRepeater), _ChartYSizeInRepeater)
                End If
                ' Boolean.Parse ignores case and surrounding spaces, so " true " reads as True.
                ' Any other text keeps the field's declared default.
                _ShowAsPercentage = GetBooleanSetting(ConfigurationKey.ShowAsPercentage, _ShowAsPercentage)
                _IncludeOthers = GetBooleanSetting(ConfigurationKey.IncludeOthers, _IncludeOthers)
                _ChartsShowTitle = GetBooleanSetting(ConfigurationKey.ChartShowTitle, _ChartsShowTitle)
                _ChartShowYAxisTitle = GetBooleanSetting(ConfigurationKey.ChartShowYAxisTitle, _ChartShowYAxisTitle)
                _ChartShowXAxisTitle = GetBooleanSetting(ConfigurationKey.ChartShowXAxisTitle, _ChartShowXAxisTitle)

                ' Only the exact member names "DEVENV" and "Framework" change the compiler; any
                ' other text keeps DEVENV.
                If Not IsNothing(GetSetting(ConfigurationKey.CompilerValue)) Then
                    Dim strCompilerType As String = GetSetting(ConfigurationKey.CompilerValue)
                    If strCompilerType = WhichCompilerValue.DEVENV.ToString Then
                        _CompilerValue = WhichCompilerValue.DEVENV
                    ElseIf strCompilerType = WhichCompilerValue.Framework.ToString Then
                        _CompilerValue = WhichCompilerValue.Framework
                    End If
                End If

                ' Plain string settings are copied exactly as stored, and are Nothing when absent.
                ' Their getters substitute a default on first read; for example, ImagePercentSize
                ' then returns "20".
                _ImagePercentSize = GetSetting(ConfigurationKey.ImagePercentSize)
                _FieldMaxLength = GetSetting(ConfigurationKey.FieldMaxLength)
                _PopupThreshold = GetSetting(ConfigurationKey.PopupThreshold)
                _DefaultDirectory = GetSetting(ConfigurationKey.DefaultDirectory)
                _GenerateIncrementDecrementButtons = GetBooleanSetting(ConfigurationKey.GenerateIncrementDecrementButtons, _GenerateIncrementDecrementButtons)
                _DefaultSearchAndOneToMany = GetBooleanSetting(ConfigurationKey.DefaultSearchAndOneToMany, _DefaultSearchAndOneToMany)
                _DocumentationLevel = GetSetting(ConfigurationKey.DocumentationLevel)
                _EnablePopupForStringFields = GetBooleanSetting(ConfigurationKey.EnablePopupForStringFields, _EnablePopupForStringFields)
                _EnablePopupForImageFields = GetBooleanSetting(ConfigurationKey.EnablePopupForImageFields, _EnablePopupForImageFields)
                _SmoothPanelUpdate = GetBooleanSetting(ConfigurationKey.SmoothPanelUpdate, _SmoothPanelUpdate)
                ' Drop-down filter positions are read as raw text; their getters default them to
                ' "AboveTable".
                _ShowDropDownFilter = GetSetting(ConfigurationKey.ShowDropDownFilter)
                _EditDropDownFilter = GetSetting(ConfigurationKey.EditDropDownFilter)

                _GenerateDateSelector = GetBooleanSetting(ConfigurationKey.GenerateDateSelector, _GenerateDateSelector)
                _ShowSignInStatus = GetBooleanSetting(ConfigurationKey.ShowSignInStatus, _ShowSignInStatus)
                _GenerateLargeListSelector = GetBooleanSetting(ConfigurationKey.GenerateLargeListSelector, _GenerateLargeListSelector)
                _GenerateOnCreate = GetBooleanSetting(ConfigurationKey.GenerateOnCreate, _GenerateOnCreate)
                _GenerateOnRun = GetBooleanSetting(ConfigurationKey.GenerateOnRun, _GenerateOnRun)
                _RunAfterBuild = GetBooleanSetting(ConfigurationKey.RunAfterBuild, _RunAfterBuild)
                _OverrideReadOnly = GetBooleanSetting(ConfigurationKey.OverrideReadOnly, _OverrideReadOnly)
                _BuildDialogAutoClose = GetBooleanSetting(ConfigurationKey.BuildDialogAutoClose, _BuildDialogAutoClose)
                _UsePreCompilation = GetBooleanSetting(ConfigurationKey.UsePreCompilation, _UsePreCompilation)
                _RunUsingIIS = GetBooleanSetting(ConfigurationKey.RunUsingIIS, _RunUsingIIS)
                _DevelopmentServerPort = GetSetting(ConfigurationKey.DevelopmentServerPort)
                _GenerateStoredProcedures = GetBooleanSetting(ConfigurationKey.GenerateStoredProcedures, _GenerateStoredProcedures)
                _GenerateEntityFramework = GetBooleanSetting(ConfigurationKey.GenerateEntityFramework, _GenerateEntityFramework)

                ' Assigned to the field directly rather than through the LastOpenApplication
                ' setter, so loading neither reorders nor rewrites the recent-applications list.
                _LastOpenApplication = GetSetting(ConfigurationKey.LastOpenApplication)

                _SharePointServerAndDatabases = GetSetting(ConfigurationKey.SharePointServerAndDatabases)
                _LayoutFileLocation = GetSetting(ConfigurationKey.LayoutFileLocation)
                _ShowLineNumbers = GetBooleanSetting(ConfigurationKey.ShowLineNumbers, _ShowLineNumbers)
                ' Machine key text is kept exactly as stored. Its getter turns Nothing into an
                ' empty string.
                _MachineKey = GetSetting(ConfigurationKey.MachineKey)

                ' FirstApplication has no declared initializer, so the fallback passed here is
                ' False.
                _firstApplication = GetBooleanSetting(ConfigurationKey.FirstApplication, _firstApplication)

                ' Recent entries load as stored, in slot order. UpdateRecentApplications
                ' reshuffles them later, when LastOpenApplication is set.
                _RecentApplication1 = GetSetting(ConfigurationKey.RecentApplication1)
                _RecentApplication2 = GetSetting(ConfigurationKey.RecentApplication2)
                _RecentApplication3 = GetSetting(ConfigurationKey.RecentApplication3)
                _RecentApplication4 = GetSetting(ConfigurationKey.RecentApplication4)
                _RecentApplication5 = GetSetting(ConfigurationKey.RecentApplication5)

                _ShowTableSearchable = GetBooleanSetting(ConfigurationKey.ShowTableSearchable, _ShowTableSearchable)
                _EditTableSearchable = GetBooleanSetting(ConfigurationKey.EditTableSearchable, _EditTableSearchable)
                _EnableColumnSortEdit = GetBooleanSetting(ConfigurationKey.EnableColumnSortEdit, _EnableColumnSortEdit)
                _EnableColumnSortShow = GetBooleanSetting(ConfigurationKey.EnableColumnSortShow, _EnableColumnSortShow)
                _StdPages = GetSetting(ConfigurationKey.StdPages)
                _StoredProcedurePrefix = GetSetting(ConfigurationKey.StoredProcedurePrefix)
                _TraceEnabled = GetBooleanSetting(ConfigurationKey.TraceEnabled, _TraceEnabled)
                _TraceGenerations = GetSetting(ConfigurationKey.TraceGenerations)

                ' Window geometry is not parsed here, so whatever text the file holds reaches the
                ' getters unchanged.
                _WindowState = GetSetting(ConfigurationKey.WindowState)
                _WindowWidth = GetSetting(ConfigurationKey.WindowWidth)
                _WindowHeight = GetSetting(ConfigurationKey.WindowHeight)
                _WindowLocationX = GetSetting(ConfigurationKey.WindowLocationX)
                _WindowLocationY = GetSetting(ConfigurationKey.WindowLocationY)

                _TraceURL = GetSetting(ConfigurationKey.TraceURL)
                _TrialVersion = GetSetting(ConfigurationKey.TrialVersion)

                _ViewAppExplorer = GetBooleanSetting(ConfigurationKey.ViewAppExplorer, _ViewAppExplorer)
                _ViewBuildDialog = GetBooleanSetting(ConfigurationKey.ViewBuildDialog, _ViewBuildDialog)
                _ViewLivePreview = GetBooleanSetting(ConfigurationKey.ViewLivePreview, _ViewLivePreview)
                ' ViewTablesAndFields is read from the Databases key, the same key its setter
                ' writes.
                _ViewTablesAndFields = GetBooleanSetting(ConfigurationKey.Databases, _ViewTablesAndFields)
                _SortFieldsAlphabetically = GetBooleanSetting(ConfigurationKey.SortFieldsAlphabetically, _SortFieldsAlphabetically)
                _WebServicesForSPSelected = GetBooleanSetting(ConfigurationKey.WebServicesForSPSelected, _WebServicesForSPSelected)
                ' Loaded directly, so the integer check in the SecurityRolesQty setter does not
                ' apply to values already in the file.
                _SecurityRolesQty = GetSetting(ConfigurationKey.SecurityRolesQty)
                _SecurityRolesSearchPattern = GetSetting(ConfigurationKey.SecurityRolesSearchPattern)
                _SecuritySelectedRolesOnly = GetBooleanSetting(ConfigurationKey.SecuritySelectedRolesOnly, _SecuritySelectedRolesOnly)
                _ViewLayoutSource = GetBooleanSetting(ConfigurationKey.ViewLayoutSource, _ViewLayoutSource)
                _ViewSeeAlso = GetBooleanSetting(ConfigurationKey.ViewSeeAlso, _ViewSeeAlso)
                _ViewToolbox = GetBooleanSetting(ConfigurationKey.ViewToolbox, _ViewToolbox)
                _ViewProperty = GetBooleanSetting(ConfigurationKey.ViewProperty, _ViewProperty)
                _AlwaysUseDotNETCompiler = GetBooleanSetting(ConfigurationKey.AlwaysUseDotNETCompiler, _AlwaysUseDotNETCompiler)
                _QAMode = GetBooleanSetting(ConfigurationKey.QAMode, QAMode)
                _IncludeAllAncestorTables = GetBooleanSetting(ConfigurationKey.IncludeAllAncestorTables, _IncludeAllAncestorTables)
                ' GetIntegerSetting falls back to the declared 100 and 50 when the text does not
                ' parse. The property getters additionally replace anything below 1.
                _MaxColsOnParentPanel = GetIntegerSetting(ConfigurationKey.MaxColsOnParentPanel, _MaxColsOnParentPanel)
                _MaxColsOnChildPanel = GetIntegerSetting(ConfigurationKey.MaxColsOnChildPanel, _MaxColsOnChildPanel)
                _ViewConfigurator = GetBooleanSetting(ConfigurationKey.ViewConfigurator, _ViewConfigurator)
                ' The fallback is the literal False, which matches the field's declared default.
                _GenerateMSIInstaller = GetBooleanSetting(ConfigurationKey.GenerateMSIInstaller, False)

                _AutoTypeAhead = GetBooleanSetting(ConfigurationKey.AutoTypeAhead, _AutoTypeAhead)
                ' Type-ahead tuning values stay as text; defaults such as "2" and "700" come from
                ' their getters.
                _AutoTypeAheadMinChars = GetSetting(ConfigurationKey.AutoTypeAheadMinChars)
                _AutoTypeAheadDelay = GetSetting(ConfigurationKey.AutoTypeAheadDelay)
                _AutoTypeAheadListSize = GetSetting(ConfigurationKey.AutoTypeAheadListSize)
                _AutoTypeAheadSearch = GetSetting(ConfigurationKey.AutoTypeAheadSearch)
                _AutoTypeAheadDisplayFoundText = GetSetting(ConfigurationKey.AutoTypeAheadDisplayFoundText)
                ' Rich text editor settings likewise stay as raw text, with defaults supplied by
                ' their getters.
                _RTEHTMLEncode = GetSetting(ConfigurationKey.RTEHTMLEncode)
                _RTERecordHeight = GetSetting(ConfigurationKey.RTERecordHeight)
                _RTERecordWidth = GetSetting(ConfigurationKey.RTERecordWidth)
                _RTETableHeight = GetSetting(ConfigurationKey.RTETableHeight)
                _RTETableWidth = GetSetting(ConfigurationKey.RTETableWidth)
                _RTEThreshold = GetSetting(ConfigurationKey.RTEThreshold)
                _RTEHTMLThreshold = GetSetting(ConfigurationKey.RTEHTMLThreshold)
                _RTERecordShowToolbar = GetSetting(ConfigurationKey.RTERecordShowToolbar)
                _RTETableShowToolbar = GetSetting(ConfigurationKey.RTETableShowToolbar)

                ' Menu settings are raw text; MenuItems defaults to "50" in its getter.
                _MenuType = GetSetting(ConfigurationKey.MenuType)
                _MenuStyle = GetSetting(ConfigurationKey.MenuStyle)
                _MenuItems = GetSetting(ConfigurationKey.MenuItems)

                _EncryptURL = GetBooleanSetting(ConfigurationKey.EncryptURL, _EncryptURL)
                ' parsedValue is reused by the TryParse calls below. Each call overwrites it, so
                ' an earlier value never leaks into a failed parse.
                Dim parsedValue As Integer

                ' A missing key reaches TryParse as Nothing, which fails. So when a config file is
                ' present, a missing SplitterDistance1 or SplitterDistance2 becomes 0 rather than
                ' the declared 230 or 756. Without a file, the declared values stay.
                If Int32.TryParse(GetSetting(ConfigurationKey.SplitterDistance1), parsedValue) Then
                    _SplitterDistance1 = parsedValue
                Else
                    _SplitterDistance1 = 0
                End If
                If Int32.TryParse(GetSetting(ConfigurationKey.SplitterDistance2), parsedValue) Then
                    _SplitterDistance2 = parsedValue
                Else
                    _SplitterDistance2 = 0
                End If
                ' SplitterDistance3 falls back to 500, the same as its declared default.
                If Int32.TryParse(GetSetting(ConfigurationKey.SplitterDistance3), parsedValue) Then
                    _SplitterDistance3 = parsedValue
                Else
                    _SplitterDistance3 = 500
                End If
                ' The directives editor sizes change only on a successful parse, so missing or bad
                ' text keeps 632, 684 and 263.
                If Int32.TryParse(GetSetting(ConfigurationKey.DirectivesEditorPanelHeight), parsedValue) Then
                    _DirectivesEditorPanelHeight = parsedValue
                End If
                If Int32.TryParse(GetSetting(ConfigurationKey.DirectivesEditorPanelWidth), parsedValue) Then
                    _DirectivesEditorPanelWidth = parsedValue
                End If
                If Int32.TryParse(GetSetting(ConfigurationKey.DirectivesEditorSplitterDistance), parsedValue) Then
                    _DirectivesEditorSplitterDistance = parsedValue
                End If

                ' The Boolean flags from here on use GetBooleanSetting with the field's declared
                ' True or False as the fallback.
                _AddRecordDropDown = GetBooleanSetting(ConfigurationKey.AddRecordDropDown, _AddRecordDropDown)
                _SkipNavigationLink = GetBooleanSetting(ConfigurationKey.SkipNavigationLink, _SkipNavigationLink)
                _EditTablePanelStyle = GetSetting(ConfigurationKey.EditTablePanelStyle)
                _EditTableSize = GetSetting(ConfigurationKey.EditTableSize)
                _AddRecord = GetBooleanSetting(ConfigurationKey.AddRecord, _AddRecord)
                _EditEditRecord = GetBooleanSetting(ConfigurationKey.EditEditRecord, _EditEditRecord)
                _EditDeleteRecord = GetBooleanSetting(ConfigurationKey.EditDeleteRecord, _EditDeleteRecord)
                ' SaveRecord is read from the SaveButton key, which is also the key its setter
                ' writes.
                _SaveRecord = GetBooleanSetting(ConfigurationKey.SaveButton, _SaveRecord)
                _EditRefreshRecord = GetBooleanSetting(ConfigurationKey.EditRefreshRecord, _EditRefreshRecord)
                _EditResetFilters = GetBooleanSetting(ConfigurationKey.EditPanelResetFilters, _EditResetFilters)
                _EditRecordRowShow = GetBooleanSetting(ConfigurationKey.ShowRecordRowShow, _ShowRecordRowShow)
                _EditRecordRowEdit = GetBooleanSetting(ConfigurationKey.ShowRecordRowEdit, _ShowRecordRowEdit)
                _EditRecordRowDelete = GetBooleanSetting(ConfigurationKey.ShowRecordRowDelete, _ShowRecordRowDelete)
                _ShowTablePanelStyle = GetSetting(ConfigurationKey.ShowTablePanelStyle)
                _ShowTableSize = GetSetting(ConfigurationKey.ShowTableSize)
                _ForeignKeyLinks = GetSetting(ConfigurationKey.ForeignKeyLinks)
                _NewRecord = GetBooleanSetting(ConfigurationKey.NewRecord, _NewRecord)
                _ShowEditRecord = GetBooleanSetting(ConfigurationKey.ShowEditRecord, _ShowEditRecord)
                _CopyRecord = GetBooleanSetting(ConfigurationKey.CopyRecord, _CopyRecord)
                _ShowDeleteRecord = GetBooleanSetting(ConfigurationKey.ShowDeleteRecord, _ShowDeleteRecord)
                _ExportToPDF = GetBooleanSetting(ConfigurationKey.ExportToPDF, _ExportToPDF)
                _ExportToWord = GetBooleanSetting(ConfigurationKey.ExportToWord, _ExportToWord)
                _ExportToExcel = GetBooleanSetting(ConfigurationKey.ExportToExcel, _ExportToExcel)
                _ExportToCSV = GetBooleanSetting(ConfigurationKey.ExportToCSV, _ExportToCSV)
                _Import = GetBooleanSetting(ConfigurationKey.Import, _Import)
                _ShowRefreshRecord = GetBooleanSetting(ConfigurationKey.ShowRefreshRecord, _ShowRefreshRecord)
                _ResetFilters = GetBooleanSetting(ConfigurationKey.ResetFilters, _ResetFilters)
                _ShowRecordRowShow = GetBooleanSetting(ConfigurationKey.ShowRecordRowShow, _ShowRecordRowShow)
                _ShowRecordRowEdit = GetBooleanSetting(ConfigurationKey.ShowRecordRowEdit, _ShowRecordRowEdit)
                _ShowRecordRowCopy = GetBooleanSetting(ConfigurationKey.ShowRecordRowCopy, _ShowRecordRowCopy)
                _ShowRecordRowDelete = GetBooleanSetting(ConfigurationKey.ShowRecordRowDelete, _ShowRecordRowDelete)
                _AddRecordPanelStyle = GetSetting(ConfigurationKey.AddRecordPanelStyle)
                _AddRecordDetailTablesNum = GetSetting(ConfigurationKey.AddRecordDetailTablesNum)
                _AddRecordSaveNNewButton = GetBooleanSetting(ConfigurationKey.AddRecordSaveNNewButton, _AddRecordSaveNNewButton)
                _EditRecordPanelStyle = GetSetting(ConfigurationKey.EditRecordPanelStyle)
                _EditRecordDetailTablesNum = GetSetting(ConfigurationKey.EditRecordDetailTablesNum)
                _ShowRecordPanelStyle = GetSetting(ConfigurationKey.ShowRecordPanelStyle)
                _ShowRecordDetailTablesNum = GetSetting(ConfigurationKey.ShowRecordDetailTablesNum)
                _ShowRecordEditButton = GetBooleanSetting(ConfigurationKey.ShowRecordEditButton, _ShowRecordEditButton)
                _ShowRecordForeignKeyLinks = GetSetting(ConfigurationKey.ShowRecordForeignKeyLinks)
                _SetLanguageButton = GetBooleanSetting(ConfigurationKey.SetLanguageButton, _SetLanguageButton)
                _SelectTheme = GetBooleanSetting(ConfigurationKey.SelectTheme, _SelectTheme)
                _PrintButton = GetBooleanSetting(ConfigurationKey.PrintButton, _PrintButton)
                ' MaxGenItem is raw text that its getter defaults to "100".
                _MaxGenItem = GetSetting(ConfigurationKey.MaxGenItem)

                _AutoTypeAheadWordSeparators = GetSetting(ConfigurationKey.AutoTypeAheadWordSeparators)
                _MinListItems = GetSetting(ConfigurationKey.MinListItems)
                _ShowRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.ShowRecordLabelOnSide, _ShowRecordLabelOnSide)
                _ShowRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.ShowRecordLabelOnTop, _ShowRecordLabelOnTop)
                _ShowSelectRecord = GetBooleanSetting(ConfigurationKey.ShowSelectRecord, _ShowSelectRecord)
                _ShowSearchPage = GetBooleanSetting(ConfigurationKey.ShowSearchPage, _ShowSearchPage)
                _ShowTable = GetBooleanSetting(ConfigurationKey.ShowTable, _ShowTable)
                _ShowTableScrolling = GetBooleanSetting(ConfigurationKey.ShowTableScrolling, _ShowTableScrolling)
                _TableInsideTable = GetBooleanSetting(ConfigurationKey.TableInsideTable, _TableInsideTable)
                _AddRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.AddRecordLabelOnSide, _AddRecordLabelOnSide)
                _AddRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.AddRecordLabelOnTop, _AddRecordLabelOnTop)
                _EditRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.EditRecordLabelOnSide, _EditRecordLabelOnSide)
                _EditRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.EditRecordLabelOnTop, _EditRecordLabelOnTop)
                _EditSelectRecord = GetBooleanSetting(ConfigurationKey.EditSelectRecord, _EditSelectRecord)
                _EditSearchPage = GetBooleanSetting(ConfigurationKey.EditSearchPage, _EditSearchPage)
                _EditTableScrolling = GetBooleanSetting(ConfigurationKey.EditTableScrolling, _EditTableScrolling)
                _EditTable = GetBooleanSetting(ConfigurationKey.EditTable, _EditTable)
                _WebReport = GetBooleanSetting(ConfigurationKey.WebReport, _WebReport)
                _ShowTablePanelHeading = GetBooleanSetting(ConfigurationKey.ShowTablePanelHeading, _ShowTablePanelHeading)
                _ShowTableColumnHeadings = GetBooleanSetting(ConfigurationKey.ShowTableColumnHeadings, _ShowTableColumnHeadings)
                _ShowTablePaginationControl = GetBooleanSetting(ConfigurationKey.ShowTablePaginationControl, _ShowTablePaginationControl)
                _EditTablePanelHeading = GetBooleanSetting(ConfigurationKey.EditTablePanelHeading, _EditTablePanelHeading)
                _EditTableColumnHeadings = GetBooleanSetting(ConfigurationKey.EditTableColumnHeadings, _EditTableColumnHeadings)
                _EditTablePaginationControl = GetBooleanSetting(ConfigurationKey.EditTablePaginationControl, _EditTablePaginationControl)
                _EditTableRowSelectionCheckbox = GetBooleanSetting(ConfigurationKey.EditTableRowSelectionCheckBox, _EditTableRowSelectionCheckbox)
                _ShowTableRowSelectionCheckbox = GetBooleanSetting(ConfigurationKey.ShowTableRowSelectionCheckBox, _ShowTableRowSelectionCheckbox)
                _pageHeader = GetBooleanSetting(ConfigurationKey.PageHeader, _pageHeader)
                _pageFooter = GetBooleanSetting(ConfigurationKey.PageFooter, _pageFooter)
                _MenuControl = GetBooleanSetting(ConfigurationKey.MenuControl, _MenuControl)
                ' Read with GetIntegerSetting, so a missing or non-numeric value keeps 200.
                _VS2010InstallThreshold = GetIntegerSetting(ConfigurationKey.VS2010InstallThreshold, _VS2010InstallThreshold)

                _ViewFormulaEditor = GetBooleanSetting(ConfigurationKey.ViewFormulaEditor, _ViewFormulaEditor)
                ' Passing the field as the fallback keeps "" when the key is missing.
                _FormulaEditorSelectedTab = GetSetting(ConfigurationKey.FormulaEditorSelectedTab, _FormulaEditorSelectedTab)
                ' A missing or non-numeric height keeps 0.
                _FormulaEditorHeight = GetIntegerSetting(ConfigurationKey.FormulaEditorHeight, _FormulaEditorHeight)

            Catch
                ' A read or parse failure anywhere above drops the editor, so later reads fall
                ' back to defaults and the next UpdateSetting tries to build the editor again from
                ' the file.
                _appSettingsEditor = Nothing
            End Try
        Else
            ' No config file: only the framework version is set, and every other field keeps its
            ' declared default until a setter creates the file.
            _FrameworkVersion = WhichFrameworkVersion.v3_5
        End If

    End Sub

    '-----------------------------------------------------
    '   Serialization to and from XML
    <Serializable()> _
    Public Enum ConfigurationKey
        ''' <summary>
        ''' Each member's name, obtained through ToString, is the exact key text in Designer.config.
        ''' Renaming a member therefore orphans any value stored under the old name.
        ''' </summary>
        ActivateURL
        ActivateOfflineURL
        ActivateTrialURL
        AllowRemoteBrowsers
        ApplicationType
        SharePointType
        AutoTypeAhead
        AutoTypeAheadMinChars
        AutoTypeAheadDelay
        AutoTypeAheadListSize
        AutoTypeAheadSearch
        AutoTypeAheadDisplayFoundText
        AutoTypeAheadWordSeparators
        ShowCategoryFilter
        EditCategoryFilter
        CodeLanguage
        CompilerValue
        CreateStdPagesOnLink
        DatabaseType
        DefaultDeploymentFolder
        DefaultDirectory
        ImagePercentSize
        DefaultImageWidth
        DefaultMenuLocation
        PopupThreshold
        FieldMaxLength
        DefaultSearchAndOneToMany
        DocumentationLevel
        EnablePopupForImageFields
        EnablePopupForStringFields
        SmoothPanelUpdate
        ShowDropDownFilter
        EditDropDownFilter
        FrameworkVersion
        GenerateDateSelector
        GenerateMSIInstaller
        GenerateLargeListSelector
        GenerateOnCreate
        GenerateOnRun
        RunAfterBuild
        OverrideReadOnly
        GenerateStoredProcedures
        GenerateEntityFramework
        GenerateIncrementDecrementButtons
        LastOpenApplication
        LastTabIndex       'no longer used
        LastTreeNode       'no longer used
        SQLServerSPCompatibility
        LayoutFileLocation
        MachineKey
        MaxGenItem
        MinListItems
        MenuType
        MenuStyle
        MenuItems
        AddRecordDropDown
        AddRecord
        EditEditRecord
        ShowEditRecord
        NewRecord
        CopyRecord
        ResetFilters
        EditPanelResetFilters
        EditDeleteRecord
        ShowDeleteRecord
        SaveRecord
        SaveButton
        EditRefreshRecord
        ShowRefreshRecord
        ExportToPDF
        ExportToWord
        ExportToExcel
        ExportToCSV
        EditRecordRowEdit
        ShowRecordRowEdit
        EditRecordRowShow
        ShowRecordRowShow
        EditRecordRowDelete
        ShowRecordRowDelete
        ShowRecordRowCopy
        ForeignKeyLinks
        ShowRecordForeignKeyLinks
        ShowRecordEditButton
        AddRecordSaveNNewButton
        SkipNavigationLink
        SetLanguageButton
        SelectTheme
        SelectedTheme   'no longer used
        PrintButton
        MultiLingual
        ProjectFileFormat
        PropertyChanged
        FirstApplication
        RecentApplication1
        RecentApplication2
        RecentApplication3
        RecentApplication4
        RecentApplication5
        RegenerateAll
        RegenerateFilesOlderThan
        RolesTable
        ShowTableSearchable
        EditTableSearchable
        ShowLineNumbers
        EnableColumnSortEdit
        EnableColumnSortShow
        StdPages
        StoredProcedurePrefix
        Theme
        TraceEnabled
        TraceGenerations
        TraceURL
        TrialVersion
        ShowTableSize
        EditTableSize
        ShowTablePanelStyle
        EditTablePanelStyle
        AddRecordDetailTablesNum
        EditRecordDetailTablesNum
        ShowRecordDetailTablesNum
        AddRecordPanelStyle
        EditRecordPanelStyle
        ShowRecordPanelStyle
        ViewAppExplorer
        ViewLayoutSource
        ViewSeeAlso
        ViewToolbox
        ViewProperty
        IncludeAllAncestorTables
        AlwaysUseDotNETCompiler
        QAMode
        MaxColsOnParentPanel
        MaxColsOnChildPanel
        LinkAllTables
        ViewConfigurator
        ViewLivePreview
        SortFieldsAlphabetically
        WebServicesForSPSelected
        ViewBuildDialog
        WindowState
        WindowWidth
        WindowHeight
        WindowLocationX
        WindowLocationY
        UsePreCompilation
        RunUsingIIS
        DevelopmentServerPort
        RTEThreshold
        RTEHTMLThreshold
        EncryptURL
        RTEType
        RTEHTMLEncode
        RTERecordWidth
        RTERecordHeight
        RTETableWidth
        RTETableHeight
        RTERecordShowToolbar
        RTETableShowToolbar
        ConnectionStringFromAD
        ShowSignInStatus
        ShowAutoSignInCheckBox
        ShowRememberUserCheckBox
        ShowRememberPasswordCheckBox
        ShowRecordLabelOnSide
        ShowRecordLabelOnTop
        ShowSelectRecord
        ShowTable
        ShowTableScrolling
        TableInsideTable
        AddRecordLabelOnSide
        AddRecordLabelOnTop
        EditRecordLabelOnSide
        EditRecordLabelOnTop
        EditTableScrolling
        EditTable
        BlankPage
        PageWithHeaderAndMenu
        ScrollingContentPage
        WebReport
        Import
        ShowTableRowSelectionCheckBox
        EditTableRowSelectionCheckBox
        ShowTablePanelHeading
        ShowTableColumnHeadings
        ShowTablePaginationControl
        EditTablePanelHeading
        EditTableColumnHeadings
        EditTablePaginationControl
        PageHeader
        PageFooter
        MenuControl
        EditSelectRecord
        ShowSearchPage
        EditSearchPage
        SplitterDistance1
        SplitterDistance2
        SplitterDistance3
        DirectivesEditorSplitterDistance
        DirectivesEditorPanelHeight
        DirectivesEditorPanelWidth
        SecurityRolesSearchPattern
        SecurityRolesQty
        SecuritySelectedRolesOnly
        AppWizardHeight
        AppWizardWidth
        AutoPopulateADConnectionStrings
        BuildDialogAutoClose
        SharePointServerAndDatabases
        CameleonSelectedColor
        ChartType
        TopRowsForChart
        ShowAsPercentage
        IncludeOthers
        ChartXSizeOnPage
        ChartXSizeInRepeater
        ChartYSizeOnPage
        ChartYSizeInRepeater
        ChartBarThickness
        ChartShowXAxisTitle
        ChartShowYAxisTitle
        ChartShowTitle
        ConnectionType
        ConnectionState
        ShowRecordDeleteButton
        VS2010InstallThreshold
        ViewFormulaEditor
        FormulaEditorSelectedTab
        FormulaEditorHeight
        ''' <summary>
        ''' Key under which the ViewTablesAndFields property is stored and loaded.
        ''' </summary>
        Databases
        CodeTabsFloatTableWizardWidth
        CodeTabsFloatTableWizardHeight
        CodeTabsFloatWizardLocationX
        CodeTabsFloatWizardLocationY
        CellEditorDialogTableWizardWidth
        CellEditorDialogTableWizardHeight
        CellEditorDialogWizardLocationX
        CellEditorDialogWizardLocationY
        PropertyDialogTableWizardWidth
        PropertyDialogTableWizardHeight
        PropertyDialogWizardLocationX
        PropertyDialogWizardLocationY
    End Enum

    ''' <summary>
    ''' Database kinds persisted by the DatabaseType setter as member names. On load, the
    ''' constructor distinguishes only MSAccess from everything else.
    ''' </summary>
    Public Enum WhichDatabaseTypeValue
        MSAccess
        MSSQLServer
        Oracle
        MySQL
        MSSQLAzure
        MSSQLServerCE
    End Enum

    ''' <summary>
    ''' Compiler choice, persisted by member name through ToString and read back by exact name
    ''' comparison in the constructor.
    ''' </summary>
    Public Enum WhichCompilerValue
        Framework
        DEVENV
    End Enum

    ''' <summary>
    ''' Reports whether the key is present in the loaded file, whatever its value. It returns False
    ''' when no editor exists, for example before Designer.config is first written. The lookup goes
    ''' through GetItem with the enum, unlike the string-keyed Item lookups below.
    ''' </summary>
    Public Function HasSetting(ByVal key As ConfigurationKey) As Boolean
        If IsNothing(_appSettingsEditor) Then
            Return False
        End If
        Dim settingItem As AppSettingsItem = _appSettingsEditor.GetItem(key)
        If IsNothing(settingItem) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Enum overload: converts the key to its member name and reuses the shared string lookup.
    ''' </summary>
    Private Function GetSetting(ByVal key As ConfigurationKey, Optional ByVal defaultVal As String = Nothing) As String
        Return GetSetting(key.ToString(), defaultVal)
    End Function
    ''' <summary>
    ''' Shared, so other code can read a raw value by key name without an instance. It returns
    ''' defaultVal when there is no editor or the key is absent; otherwise it returns the stored
    ''' text unchanged, even when that text is empty.
    ''' </summary>
    Public Shared Function GetSetting(ByVal key As String, Optional ByVal defaultVal As String = Nothing) As String
        If IsNothing(_appSettingsEditor) Then Return defaultVal
        Dim settingItem As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(settingItem) Then Return settingItem.Value
        Return defaultVal
    End Function

    ''' <summary>
    ''' Converts the enum key to its member name and delegates to the string overload.
    ''' </summary>
    Private Function GetBooleanSetting(ByVal key As ConfigurationKey, ByVal defaultVal As Boolean) As Boolean
        Return GetBooleanSetting(key.ToString(), defaultVal)
    End Function
    ''' <summary>
    ''' Returns the stored value when Boolean.Parse accepts it. A missing key, or text such as "1"
    ''' or "yes" that Parse rejects, yields defaultVal.
    ''' </summary>
    Private Function GetBooleanSetting(ByVal key As String, ByVal defaultVal As Boolean) As Boolean
        If IsNothing(_appSettingsEditor) Then Return False
        Dim settingItem As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(settingItem) Then
            Try
                Return Boolean.Parse(settingItem.Value)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Converts the enum key to its member name and delegates to the string overload.
    ''' </summary>
    Private Function GetIntegerSetting(ByVal key As ConfigurationKey, ByVal defaultVal As Integer) As Integer
        Return GetIntegerSetting(key.ToString(), defaultVal)
    End Function
    ''' <summary>
    ''' Integer.Parse rejects decimals and blanks, so "12" gives 12 while "12.5" or "" yields
    ''' defaultVal.
    ''' </summary>
    Private Function GetIntegerSetting(ByVal key As String, ByVal defaultVal As Integer) As Integer
        If IsNothing(_appSettingsEditor) Then Return Nothing
        Dim settingItem As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(settingItem) Then
            Try
                Return Integer.Parse(settingItem.Value)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Counts consecutive failed saves within this instance. It is reset by any successful save and
    ''' when the error is finally raised.
    ''' </summary>
    Dim _failedToSaveCount As Integer = 0

    ''' <summary>
    ''' Writes one key and saves the whole file at once. It creates a minimal appSettings skeleton
    ''' if the file is missing, and creates the shared editor on demand. Save failures are tolerated
    ''' four times in a row; the fifth raises an error. Any exception surfaces wrapped in the
    ''' general system-error message.
    ''' </summary>
    Private Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As String)
        ' Writing an empty configuration/appSettings skeleton lets the editor open a file that has
        ' never existed, as on a first run.
        If Not File.Exists(_filePath) Then
            Try
                SharedUtils.WriteTextFile(_filePath, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings></appSettings></configuration>", False, True, "UTF8")
            Catch ex As Exception
                Throw New Exception("Unable to update Designer setting.  Could not create file: " & _filePath, ex)
            End Try
        End If

        ' The editor can be Nothing here because the constructor found no file or its load failed.
        If File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If

        Try
            ' Removing any existing item before adding keeps a single entry per key, so a repeated
            ' set replaces the earlier value.
            Dim settingItem As AppSettingsItem = _appSettingsEditor.Item(key.ToString())
            If Not IsNothing(settingItem) Then
                _appSettingsEditor.Remove(settingItem)
            End If
            _appSettingsEditor.Add(key.ToString(), value)
            Try
                ' The file is rewritten on every setter call. After a failed save, the new value
                ' stays in the editor, so the next successful save writes it too.
                _appSettingsEditor.Save()
                _failedToSaveCount = 0
            Catch ex As Exception
                _failedToSaveCount += 1
                ' Worked count: failures one to four are swallowed, and the fifth resets the
                ' counter and throws. This throw sits inside the outer Try, so it is caught below
                ' and wrapped again; the caller sees the general message followed by the
                ' file-specific text.
                If _failedToSaveCount > 4 Then
                    _failedToSaveCount = 0
                    Dim str As String = "failed to save the file " & _appSettingsEditor.FilePath & ControlChars.CrLf
                    Throw New Exception(str & ex.Message)
                End If
            End Try
        Catch ex As Exception
            Dim str As String = "GalvaVik Designer has encountered a system error while trying to"
            str &= " update a value in the Designer.config file."
            str &= " The message reported by the system is: "
            Throw New Exception(str & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a key if it is present and then saves the file, even when nothing was removed. The
    ''' editor is created on demand, as in UpdateSetting.
    ''' </summary>
    Private Sub DeleteSetting(ByVal key As String)
        If File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If
        Dim settingItem As AppSettingsItem = _appSettingsEditor.Item(key.ToString())
        If Not IsNothing(settingItem) Then
            _appSettingsEditor.Remove(settingItem)
        End If
        _appSettingsEditor.Save()
    End Sub

#Region " Recent Applications "

    ''' <summary>
    ''' Keeps a most-recent-first list of five application folders, with LastOpenApplication at the
    ''' top. Comparisons ignore case, folders no longer on disk are dropped, and nothing changes
    ''' when the application is already first. Example: slots A,B,C,D,E and opening C give
    ''' C,A,B,D,E; opening a new F gives F,A,B,C,D, dropping E.
    ''' </summary>
    Private Sub UpdateRecentApplications()
        ' Guards: an empty path, or a folder that no longer exists, leaves both the list and the
        ' file untouched.
        If IsNothing(_LastOpenApplication) Then Return
        If _LastOpenApplication.Length = 0 Then Return
        If Not Directory.Exists(_LastOpenApplication) Then Return
        Dim lastOpenApp As String = _LastOpenApplication.ToUpperInvariant()
        ' A Nothing first slot always triggers a rebuild. A first slot equal to the new path,
        ' ignoring case, means the list is already in order and no write happens.
        If IsNothing(_RecentApplication1) OrElse lastOpenApp <> _RecentApplication1.ToUpperInvariant Then
            ' Collects the surviving old entries in their previous order, skipping the new top
            ' entry, Nothing slots and missing folders. Up to five can be collected, but only four
            ' fit below the new entry.
            Dim list As New ArrayList()
            If Not IsNothing(_RecentApplication1) AndAlso _RecentApplication1.ToUpperInvariant <> lastOpenApp _
                AndAlso Directory.Exists(_RecentApplication1) Then list.Add(_RecentApplication1)
            If Not IsNothing(_RecentApplication2) AndAlso _RecentApplication2.ToUpperInvariant <> lastOpenApp _
                AndAlso Directory.Exists(_RecentApplication2) Then list.Add(_RecentApplication2)
            If Not IsNothing(_RecentApplication3) AndAlso _RecentApplication3.ToUpperInvariant <> lastOpenApp _
                AndAlso Directory.Exists(_RecentApplication3) Then list.Add(_RecentApplication3)
            If Not IsNothing(_RecentApplication4) AndAlso _RecentApplication4.ToUpperInvariant <> lastOpenApp _
                AndAlso Directory.Exists(_RecentApplication4) Then list.Add(_RecentApplication4)
            If Not IsNothing(_RecentApplication5) AndAlso _RecentApplication5.ToUpperInvariant <> lastOpenApp _
                AndAlso Directory.Exists(_RecentApplication5) Then list.Add(_RecentApplication5)
            ' Slots are blanked first, so that when fewer than four survivors exist the trailing
            ' slots are saved as empty strings instead of keeping stale paths.
            _RecentApplication1 = ""
            _RecentApplication2 = ""
            _RecentApplication3 = ""
            _RecentApplication4 = ""
            _RecentApplication5 = ""
            _RecentApplication1 = _LastOpenApplication
            If list.Count > 0 Then _RecentApplication2 = list.Item(0)
            If list.Count > 1 Then _RecentApplication3 = list.Item(1)
            If list.Count > 2 Then _RecentApplication4 = list.Item(2)
            If list.Count > 3 Then _RecentApplication5 = list.Item(3)

            ' Every slot is written through its own UpdateSetting call, so the file is saved five
            ' times in a row.
            UpdateSetting(ConfigurationKey.RecentApplication1, _RecentApplication1)
            UpdateSetting(ConfigurationKey.RecentApplication2, _RecentApplication2)
            UpdateSetting(ConfigurationKey.RecentApplication3, _RecentApplication3)
            UpdateSetting(ConfigurationKey.RecentApplication4, _RecentApplication4)
            UpdateSetting(ConfigurationKey.RecentApplication5, _RecentApplication5)
        End If
    End Sub

#End Region
    ' preperty section

    Private _ActivateURL As String

    ''' <summary>
    ''' ActivateURL has no getter default, so a file without the key returns Nothing; the setter
    ''' saves the new text at once.
    ''' </summary>
    Public Property ActivateURL() As String
        Get
            Return _ActivateURL
        End Get
        Set(ByVal Value As String)
            _ActivateURL = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ActivateURL, Value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as text from SharedUtils.GetAppTypeString and read back with GetAppTypeNum, so those
    ''' two helpers must remain inverses of each other.
    ''' </summary>
    Private _ApplicationType As SharedUtils.ApplicationProjectType = SharedUtils.ApplicationProjectType.WebSite

    Public Property ApplicationType() As SharedUtils.ApplicationProjectType
        Get
            Return _ApplicationType
        End Get
        Set(ByVal Value As SharedUtils.ApplicationProjectType)
            _ApplicationType = Value
            Dim strAppType As String = SharedUtils.GetAppTypeString(Value)
            UpdateSetting(DesignerSettings.ConfigurationKey.ApplicationType, strAppType)
        End Set
    End Property

    ''' <summary>
    ''' Stored through GetSPTypeString and read back through GetSPTypeNum, so those two helpers must
    ''' stay in step. Missing or rejected text loads as SP2007.
    ''' </summary>
    Private _SharePointType As SharedUtils.SharePointType = SharedUtils.SharePointType.SP2007

    Public Property SharePointType() As SharedUtils.SharePointType
        Get
            Return _SharePointType
        End Get
        Set(ByVal Value As SharedUtils.SharePointType)
            _SharePointType = Value
            Dim strSPType As String = SharedUtils.GetSPTypeString(Value)
            UpdateSetting(DesignerSettings.ConfigurationKey.SharePointType, strSPType)
        End Set
    End Property

    Private _ActivateOfflineURL As String

    Public Property ActivateOfflineURL() As String
        Get
            Return _ActivateOfflineURL
        End Get
        Set(ByVal Value As String)
            _ActivateOfflineURL = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ActivateOfflineURL, Value)
        End Set
    End Property

    ''' <summary>
    ''' The declared "1" also serves as the constructor's fallback for a missing key.
    ''' </summary>
    Private _connectionType As String = "1"
    Public Property ConnectionType() As String
        Get
            Return _connectionType
        End Get
        Set(ByVal Value As String)
            ' An unchanged value returns early, so setting the same value again does not rewrite
            ' the file.
            If _connectionType = Value Then Return

            _connectionType = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ConnectionType, Value)
        End Set
    End Property

    ''' <summary>
    ''' Like ConnectionType, the setter skips the write when the value is unchanged.
    ''' </summary>
    Private _ConnectionState As Boolean = True
    Public Property ConnectionState() As Boolean
        Get
            Return _ConnectionState
        End Get
        Set(ByVal Value As Boolean)
            If _ConnectionState = Value Then Return
            _ConnectionState = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ConnectionState, _ConnectionState.ToString)
        End Set
    End Property

    Private _ActivateTrialURL As String

    Public Property ActivateTrialURL() As String
        Get
            Return _ActivateTrialURL
        End Get
        Set(ByVal Value As String)
            _ActivateTrialURL = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ActivateTrialURL, Value)
        End Set
    End Property

    ''' <summary>
    ''' False by default. A set writes "True" or "False", the same text that GetBooleanSetting reads
    ''' back.
    ''' </summary>
    Private _ShowCategoryFilter As Boolean = False

    Public Property ShowCategoryFilter() As Boolean
        Get
            Return _ShowCategoryFilter
        End Get
        Set(ByVal Value As Boolean)
            _ShowCategoryFilter = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowCategoryFilter, Value.ToString)
        End Set
    End Property

    Private _EditCategoryFilter As Boolean = False

    Public Property EditCategoryFilter() As Boolean
        Get
            Return _EditCategoryFilter
        End Get
        Set(ByVal Value As Boolean)
            _EditCategoryFilter = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditCategoryFilter, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' CSharp is kept when the stored name is missing, empty or not an exact member name.
    ''' </summary>
    Private _CodeLanguage As CodeLanguage = CodeLanguage.CSharp

    Public Property CodeLanguage() As CodeLanguage
        Get
            Return _CodeLanguage
        End Get
        Set(ByVal Value As CodeLanguage)
            _CodeLanguage = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CodeLanguage, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True unless the file holds text that Boolean.Parse reads as False.
    ''' </summary>
    Private _CreateStdPagesOnLink As Boolean = True

    Public Property CreateStdPagesOnLink() As Boolean
        Get
            Return _CreateStdPagesOnLink
        End Get
        Set(ByVal Value As Boolean)
            _CreateStdPagesOnLink = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CreateStdPagesOnLink, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' MSAccess is also what the constructor assigns when the key is missing.
    ''' </summary>
    Private _DatabaseType As WhichDatabaseTypeValue = DesignerSettings.WhichDatabaseTypeValue.MSAccess

    Public Property DatabaseType() As WhichDatabaseTypeValue
        Get
            If IsNothing(_DatabaseType) Then _DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSAccess
            Return _DatabaseType
        End Get
        Set(ByVal Value As WhichDatabaseTypeValue)
            _DatabaseType = Value
            ' Stores the member name, for example "MSSQLServer". On reload, only "MSAccess" is
            ' distinguished from other names.
            UpdateSetting(DesignerSettings.ConfigurationKey.DatabaseType, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True stays when the key is missing or unparsable, because the constructor reassigns it after
    ''' a failed TryParse.
    ''' </summary>
    Private _AutoPopulateADConnectionStrings As Boolean = True

    Public Property AutoPopulateADConnectionStrings() As Boolean
        Get
            Return _AutoPopulateADConnectionStrings
        End Get
        Set(ByVal value As Boolean)
            _AutoPopulateADConnectionStrings = value
            UpdateSetting(ConfigurationKey.AutoPopulateADConnectionStrings, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The declared 588 survives only a missing key; unparsable stored text ends as 575.
    ''' </summary>
    Private _AppWizardHeight As Integer = 588

    Public Property AppWizardHeight() As Integer
        Get
            Return _AppWizardHeight
        End Get
        Set(ByVal value As Integer)
            _AppWizardHeight = value
            UpdateSetting(ConfigurationKey.AppWizardHeight, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' An empty string means no color has been chosen yet, which makes the getter search the themes
    ''' folder.
    ''' </summary>
    Private _CameleonSelectedColor As String = ""

    Public Property CameleonSelectedColor() As String
        Get
            ' When no color is stored, this scans each top-level theme folder for exactly one
            ' Variations subfolder and takes the name of the first color folder inside it, as
            ' listed by Directory.GetDirectories. The choice is cached in the field but not
            ' written to the file. If nothing qualifies, the result stays empty and the scan
            ' repeats on the next read.
            If String.IsNullOrEmpty(_CameleonSelectedColor) Then
                Dim themesPath As String = SharedUtils.GetDesignThemesPath("", "")
                If Directory.Exists(themesPath) Then
                    For Each themeDir As String In Directory.GetDirectories(themesPath, "*", SearchOption.TopDirectoryOnly)
                        Dim variationDirs As String() = Directory.GetDirectories(themeDir, "Variations", SearchOption.TopDirectoryOnly)
                        ' Themes with no Variations folder, or with several matches, are skipped.
                        If (Not IsNothing(variationDirs) AndAlso variationDirs.Length = 1) Then
                            Dim variationColorDirs As String() = Directory.GetDirectories(variationDirs(0), "*", SearchOption.TopDirectoryOnly)
                            If (Not IsNothing(variationColorDirs) AndAlso variationColorDirs.Length > 0) Then
                                Dim dirInfo As New DirectoryInfo(variationColorDirs(0))
                                If (Not IsNothing(dirInfo) AndAlso Not String.IsNullOrEmpty(dirInfo.Name)) Then
                                    _CameleonSelectedColor = dirInfo.Name
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return _CameleonSelectedColor
        End Get
        Set(ByVal value As String)
            _CameleonSelectedColor = value
            UpdateSetting(ConfigurationKey.CameleonSelectedColor, value)
        End Set
    End Property

    ''' <summary>
    ''' The declared 1120 survives only a missing key; unparsable stored text ends as 950.
    ''' </summary>
    Private _AppWizardWidth As Integer = 1120

    Public Property AppWizardWidth() As Integer
        Get
            Return _AppWizardWidth
        End Get
        Set(ByVal value As Integer)
            _AppWizardWidth = value
            UpdateSetting(ConfigurationKey.AppWizardWidth, value.ToString)
        End Set
    End Property

    Private _DefaultDirectory As String

    Public Property Defaultdirectory() As String
        Get
            ' The C:\ fallback is held in memory only and is not written back, so the file keeps
            ' lacking the key until the setter runs.
            If IsNothing(_DefaultDirectory) Then _DefaultDirectory = "C:\"
            Return _DefaultDirectory
        End Get
        Set(ByVal Value As String)
            _DefaultDirectory = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DefaultDirectory, Value)
        End Set
    End Property

    Private _DefaultSearchAndOneToMany As Boolean = True

    ''' <summary>
    ''' True unless the file holds text that Boolean.Parse reads as False.
    ''' </summary>
    Public Property DefaultSearchAndOneToMany() As Boolean
        Get
            Return _DefaultSearchAndOneToMany
        End Get
        Set(ByVal Value As Boolean)
            _DefaultSearchAndOneToMany = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DefaultSearchAndOneToMany, Value.ToString)
        End Set
    End Property

    Private _DocumentationLevel As String

    Public Property DocumentationLevel() As String
        Get
            ' An empty string is substituted when nothing was stored. Like the other lazy
            ' fallbacks, it changes the field but never calls UpdateSetting.
            If IsNothing(_DocumentationLevel) Then _DocumentationLevel = ""
            Return _DocumentationLevel
        End Get
        Set(ByVal Value As String)
            _DocumentationLevel = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DocumentationLevel, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True by default; only a parseable False in the file turns the sign-in status off.
    ''' </summary>
    Private _ShowSignInStatus As Boolean = True

    Public Property ShowSignInStatus() As Boolean
        Get
            Return _ShowSignInStatus
        End Get
        Set(ByVal Value As Boolean)
            _ShowSignInStatus = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowSignInStatus, Value.ToString)
        End Set
    End Property

    Private _GenerateDateSelector As Boolean = True

    Public Property GenerateDateSelector() As Boolean
        Get
            Return _GenerateDateSelector
        End Get
        Set(ByVal Value As Boolean)
            _GenerateDateSelector = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateDateSelector, Value.ToString)
        End Set
    End Property

    Private _GenerateLargeListSelector As Boolean = True

    Public Property GenerateLargeListSelector() As Boolean
        Get
            Return _GenerateLargeListSelector
        End Get
        Set(ByVal Value As Boolean)
            _GenerateLargeListSelector = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateLargeListSelector, Value.ToString)
        End Set
    End Property

    Private _GenerateOnCreate As Boolean = True

    Public Property GenerateOnCreate() As Boolean
        Get
            Return _GenerateOnCreate
        End Get
        Set(ByVal Value As Boolean)
            _GenerateOnCreate = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateOnCreate, Value.ToString)
        End Set
    End Property

    Private _GenerateOnRun As Boolean = True

    Public Property GenerateOnRun() As Boolean
        Get
            Return _GenerateOnRun
        End Get
        Set(ByVal Value As Boolean)
            _GenerateOnRun = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateOnRun, Value.ToString)
        End Set
    End Property

    Private _RunAfterBuild As Boolean = True

    Public Property RunAfterBuild() As Boolean
        Get
            Return _RunAfterBuild
        End Get
        Set(ByVal Value As Boolean)
            _RunAfterBuild = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RunAfterBuild, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' False by default; only a parseable True in the file turns it on.
    ''' </summary>
    Private _OverrideReadOnly As Boolean = False

    Public Property OverrideReadOnly() As Boolean
        Get
            Return _OverrideReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _OverrideReadOnly = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.OverrideReadOnly, Value.ToString)
        End Set
    End Property

    Private _BuildDialogAutoClose As Boolean = False

    Public Property BuildDialogAutoClose() As Boolean
        Get
            Return _BuildDialogAutoClose
        End Get
        Set(ByVal Value As Boolean)
            _BuildDialogAutoClose = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.BuildDialogAutoClose, Value.ToString)
        End Set
    End Property

    Private _UsePreCompilation As Boolean = False

    Public Property UsePreCompilation() As Boolean
        Get
            Return _UsePreCompilation
        End Get
        Set(ByVal Value As Boolean)
            _UsePreCompilation = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.UsePreCompilation, Value.ToString)
        End Set
    End Property

    Private _RunUsingIIS As Boolean = False

    Public Property RunUsingIIS() As Boolean
        Get
            Return _RunUsingIIS
        End Get
        Set(ByVal Value As Boolean)
            _RunUsingIIS = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RunUsingIIS, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The declared "-1" holds only when no config file exists. With a file present, the
    ''' constructor reads this key without a fallback, so a missing key leaves the field Nothing.
    ''' </summary>
    Private _DevelopmentServerPort As String = "-1"

    Public Property DevelopmentServerPort() As String
        Get
            Return _DevelopmentServerPort
        End Get
        Set(ByVal Value As String)
            _DevelopmentServerPort = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DevelopmentServerPort, Value)
        End Set
    End Property

    ''' <summary>
    ''' Member order matters: v1_0 is the zero value, which _FrameworkVersion holds before loading
    ''' and after an unrecognised stored name. Persisted names are the member names, for example
    ''' "v4_0".
    ''' </summary>
    Public Enum WhichFrameworkVersion
        v1_0
        v1_1
        v2_0
        v3_5
        v4_0
        v4_5
    End Enum

    ''' <summary>
    ''' Maps the exact, case-sensitive names produced by GetCompilerString back to the enum.
    ''' </summary>
    Public Shared Function GetCompilerCode(ByVal cl As String) As WhichCompilerValue
        Select Case cl
            Case "DEVENV"
                Return WhichCompilerValue.DEVENV
            Case "Framework"
                Return WhichCompilerValue.Framework
        End Select
    End Function
    ''' <summary>
    ''' Returns the member name for the two compiler values, and an empty string for any other
    ''' number cast to the enum.
    ''' </summary>
    Public Shared Function GetCompilerString(ByVal cl As WhichCompilerValue) As String
        Select Case cl
            Case WhichCompilerValue.DEVENV
                Return "DEVENV"
            Case WhichCompilerValue.Framework
                Return "Framework"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns "VB" or "CSharp", the same text that CodeLanguage.ToString gives and that Enum.Parse
    ''' accepts in the constructor. Other values give an empty string.
    ''' </summary>
    Public Shared Function GetCodeLanguageString(ByVal cl As CodeLanguage) As String
        Select Case cl
            Case CodeLanguage.VB
                Return "VB"
            Case CodeLanguage.CSharp
                Return "CSharp"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Each result equals the member name, so it round-trips through the constructor's Select.
    ''' Undefined values give "".
    ''' </summary>
    Public Shared Function GetFrameworkString(ByVal fw As WhichFrameworkVersion) As String
        Select Case fw
            Case WhichFrameworkVersion.v1_0
                Return "v1_0"
            Case WhichFrameworkVersion.v1_1
                Return "v1_1"
            Case WhichFrameworkVersion.v2_0
                Return "v2_0"
            Case WhichFrameworkVersion.v3_5
                Return "v3_5"
            Case WhichFrameworkVersion.v4_0
                Return "v4_0"
            Case WhichFrameworkVersion.v4_5
                Return "v4_5"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' No initializer: it holds v1_0 until the constructor sets it, and keeps that value when the
    ''' stored name is unrecognised.
    ''' </summary>
    Private _FrameworkVersion As WhichFrameworkVersion

    Public Property FrameworkVersion() As WhichFrameworkVersion
        Get
            Return _FrameworkVersion
        End Get
        Set(ByVal Value As WhichFrameworkVersion)
            ' A real change clears AspnetRegistrationChecked; setting the same version again
            ' leaves that flag as it is. The value is written to the file either way.
            If _FrameworkVersion <> Value Then
                _AspnetRegistrationChecked = False
            End If
            _FrameworkVersion = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.FrameworkVersion, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' DEVENV unless the file holds exactly "Framework".
    ''' </summary>
    Private _CompilerValue As WhichCompilerValue = WhichCompilerValue.DEVENV

    Public Property CompilerValue() As WhichCompilerValue
        Get
            Return _CompilerValue
        End Get
        Set(ByVal Value As WhichCompilerValue)
            _CompilerValue = Value
            ' Stored as the member name, which the constructor compares exactly.
            UpdateSetting(DesignerSettings.ConfigurationKey.CompilerValue, Value.ToString)
        End Set
    End Property


    ''' <summary>
    ''' Kept only when the key is missing. Stored non-numeric text becomes 0 through the
    ''' constructor's direct TryParse.
    ''' </summary>
    Private _TopRowsForChart As Integer = 5

    Public Property TopRowsForChart() As Integer
        Get
            Return _TopRowsForChart
        End Get
        Set(ByVal value As Integer)
            _TopRowsForChart = value
            UpdateSetting(ConfigurationKey.TopRowsForChart, value.ToString)
        End Set
    End Property

    Private _ShowAsPercentage As Boolean = False

    Public Property ShowAsPercentage() As Boolean
        Get
            Return _ShowAsPercentage
        End Get
        Set(ByVal value As Boolean)
            _ShowAsPercentage = value
            UpdateSetting(ConfigurationKey.ShowAsPercentage, value.ToString)
        End Set
    End Property

    Private _ChartShowXAxisTitle As Boolean = True

    Public Property ChartShowXAxisTitle() As Boolean
        Get
            Return _ChartShowXAxisTitle
        End Get
        Set(ByVal value As Boolean)
            _ChartShowXAxisTitle = value
            UpdateSetting(ConfigurationKey.ChartShowXAxisTitle, value.ToString)
        End Set
    End Property

    Private _ChartShowYAxisTitle As Boolean = True

    Public Property ChartShowYAxisTitle() As Boolean
        Get
            Return _ChartShowYAxisTitle
        End Get
        Set(ByVal value As Boolean)
            _ChartShowYAxisTitle = value
            UpdateSetting(ConfigurationKey.ChartShowYAxisTitle, value.ToString)
        End Set
    End Property

    Private _ChartsShowTitle As Boolean = True

    Public Property ChartShowTitle() As Boolean
        Get
            Return _ChartsShowTitle
        End Get
        Set(ByVal value As Boolean)
            _ChartsShowTitle = value
            UpdateSetting(ConfigurationKey.ChartShowTitle, value.ToString)
        End Set
    End Property

    Private _IncludeOthers As Boolean = True

    Public Property IncludeOthers() As Boolean
        Get
            Return _IncludeOthers
        End Get
        Set(ByVal value As Boolean)
            _IncludeOthers = value
            UpdateSetting(ConfigurationKey.IncludeOthers, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Same loading rule as TopRowsForChart: a missing key keeps 1000, and non-numeric text gives
    ''' 0.
    ''' </summary>
    Private _ChartXSizeOnPage As Integer = 1000

    Public Property ChartXSizeOnPage() As Integer
        Get
            Return _ChartXSizeOnPage
        End Get
        Set(ByVal value As Integer)
            _ChartXSizeOnPage = value
            UpdateSetting(ConfigurationKey.ChartXSizeOnPage, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' A missing key keeps 200; non-numeric stored text loads as 0.
    ''' </summary>
    Private _ChartXSizeInRepeater As Integer = 200

    Public Property ChartXSizeInRepeater() As Integer
        Get
            Return _ChartXSizeInRepeater
        End Get
        Set(ByVal value As Integer)
            _ChartXSizeInRepeater = value
            UpdateSetting(ConfigurationKey.ChartXSizeInRepeater, value.ToString)
        End Set
    End Property

    Private _ChartYSizeOnPage As Integer = 1000

    Public Property ChartYSizeOnPage() As Integer
        Get
            Return _ChartYSizeOnPage
        End Get
        Set(ByVal value As Integer)
            _ChartYSizeOnPage = value
            UpdateSetting(ConfigurationKey.ChartYSizeOnPage, value.ToString)
        End Set
    End Property

    Private _ChartBarThickness As Integer = 7

    Public Property ChartBarThickness() As Integer
        Get
            Return _ChartBarThickness
        End Get
        Set(ByVal value As Integer)
            _ChartBarThickness = value
            UpdateSetting(ConfigurationKey.ChartBarThickness, value.ToString)
        End Set
    End Property

    Private _ChartYSizeInRepeater As Integer = 200

    Public Property ChartYSizeInRepeater() As Integer
        Get
            Return _ChartYSizeInRepeater
        End Get
        Set(ByVal value As Integer)
            _ChartYSizeInRepeater = value
            UpdateSetting(ConfigurationKey.ChartYSizeInRepeater, value.ToString)
        End Set
    End Property


    ''' <summary>
    ''' Stored text is taken as is, with no check against any list of chart kinds.
    ''' </summary>
    Private _ChartType As String = "Column"

    Public Property ChartType() As String
        Get
            Return _ChartType
        End Get
        Set(ByVal value As String)
            _ChartType = value
            UpdateSetting(ConfigurationKey.ChartType, value)
        End Set
    End Property

    ''' <summary>
    ''' 230 applies only when no config file exists. With a file, a missing or non-numeric value
    ''' loads as 0.
    ''' </summary>
    Private _SplitterDistance1 As Integer = 230

    Public Property SplitterDistance1() As Integer
        Get
            Return _SplitterDistance1
        End Get
        Set(ByVal Value As Integer)
            _SplitterDistance1 = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SplitterDistance1, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 756 applies only without a config file; otherwise a missing or non-numeric value loads as 0.
    ''' </summary>
    Private _SplitterDistance2 As Integer = 756

    Public Property SplitterDistance2() As Integer
        Get
            Return _SplitterDistance2
        End Get
        Set(ByVal Value As Integer)
            _SplitterDistance2 = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SplitterDistance2, Value.ToString)
        End Set
    End Property


    ''' <summary>
    ''' Loaded through GetIntegerSetting, so non-numeric stored text keeps 200.
    ''' </summary>
    Private _VS2010InstallThreshold As Integer = 200

    Public Property VS2010InstallThreshold() As Integer
        Get
            Return _VS2010InstallThreshold
        End Get
        Set(ByVal Value As Integer)
            _VS2010InstallThreshold = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.VS2010InstallThreshold, Value.ToString)
        End Set
    End Property


    ''' <summary>
    ''' Kept when the stored value is missing or non-numeric, because the constructor assigns only
    ''' after a successful parse.
    ''' </summary>
    Private _DirectivesEditorSplitterDistance As Integer = 263

    Public Property DirectivesEditorSplitterDistance() As Integer
        Get
            Return _DirectivesEditorSplitterDistance
        End Get
        Set(ByVal Value As Integer)
            _DirectivesEditorSplitterDistance = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DirectivesEditorSplitterDistance, Value.ToString)
        End Set
    End Property

    Private _DirectivesEditorPanelHeight As Integer = 632

    Public Property DirectivesEditorPanelHeight() As Integer
        Get
            Return _DirectivesEditorPanelHeight
        End Get
        Set(ByVal Value As Integer)
            _DirectivesEditorPanelHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DirectivesEditorPanelHeight, Value.ToString)
        End Set
    End Property

    Private _DirectivesEditorPanelWidth As Integer = 684

    Public Property DirectivesEditorPanelWidth() As Integer
        Get
            Return _DirectivesEditorPanelWidth
        End Get
        Set(ByVal Value As Integer)
            _DirectivesEditorPanelWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DirectivesEditorPanelWidth, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 500 is both the declared value and the constructor's fallback, so this splitter ends at 500
    ''' whenever nothing parseable is stored.
    ''' </summary>
    Private _SplitterDistance3 As Integer = 500

    Public Property SplitterDistance3() As Integer
        Get
            Return _SplitterDistance3
        End Get
        Set(ByVal Value As Integer)
            _SplitterDistance3 = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SplitterDistance3, Value.ToString)
        End Set
    End Property

    Private _GenerateStoredProcedures As Boolean = False

    Public Property GenerateStoredProcedures() As Boolean
        Get
            Return _GenerateStoredProcedures
        End Get
        Set(ByVal Value As Boolean)
            _GenerateStoredProcedures = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateStoredProcedures, Value.ToString)
        End Set
    End Property

    Private _GenerateEntityFramework As Boolean = True

    Public Property GenerateEntityFramework() As Boolean
        Get
            Return _GenerateEntityFramework
        End Get
        Set(ByVal value As Boolean)
            _GenerateEntityFramework = value
            UpdateSetting(ConfigurationKey.GenerateEntityFramework, value.ToString)
        End Set
    End Property

    Private _SharePointServerAndDatabases As String

    ''' <summary>
    ''' An empty string when never stored; the text is saved exactly as given.
    ''' </summary>
    Public Property SharePointServerAndDatabases() As String
        Get
            If IsNothing(_SharePointServerAndDatabases) Then _SharePointServerAndDatabases = ""
            Return _SharePointServerAndDatabases
        End Get
        Set(ByVal Value As String)
            _SharePointServerAndDatabases = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SharePointServerAndDatabases, Value)
        End Set
    End Property

    ''' <summary>
    ''' Set through the property, a new value is saved and then pushed to the top of the recent
    ''' list. The constructor writes the field directly to avoid that.
    ''' </summary>
    Private _LastOpenApplication As String

    Public Property LastOpenApplication() As String
        Get
            If IsNothing(_LastOpenApplication) Then _LastOpenApplication = ""
            Return _LastOpenApplication
        End Get
        Set(ByVal Value As String)
            _LastOpenApplication = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.LastOpenApplication, Value)
            ' Order matters: the field must already hold the new path when
            ' UpdateRecentApplications reads it.
            UpdateRecentApplications()
        End Set
    End Property

    ''' <summary>
    ''' Floating-window geometry is kept as text. An empty string means no saved value, and is what
    ''' the getter returns when the key was never written.
    ''' </summary>
    Private _CodeTabsFloatTableWizardWidth As String

    Public Property CodeTabsFloatTableWizardWidth() As String
        Get
            If IsNothing(_CodeTabsFloatTableWizardWidth) Then _CodeTabsFloatTableWizardWidth = ""
            Return _CodeTabsFloatTableWizardWidth
        End Get
        Set(ByVal Value As String)
            _CodeTabsFloatTableWizardWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CodeTabsFloatTableWizardWidth, Value)
        End Set
    End Property

    Private _CodeTabsFloatTableWizardHeight As String

    Public Property CodeTabsFloatTableWizardHeight() As String
        Get
            If IsNothing(_CodeTabsFloatTableWizardHeight) Then _CodeTabsFloatTableWizardHeight = ""
            Return _CodeTabsFloatTableWizardHeight
        End Get
        Set(ByVal Value As String)
            _CodeTabsFloatTableWizardHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CodeTabsFloatTableWizardHeight, Value)
        End Set
    End Property

    Private _CodeTabsFloatWizardLocationX As String

    Public Property CodeTabsFloatWizardLocationX() As String
        Get
            If IsNothing(_CodeTabsFloatWizardLocationX) Then _CodeTabsFloatWizardLocationX = ""
            Return _CodeTabsFloatWizardLocationX
        End Get
        Set(ByVal Value As String)
            _CodeTabsFloatWizardLocationX = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CodeTabsFloatWizardLocationX, Value)
        End Set
    End Property

    Private _CodeTabsFloatWizardLocationY As String

    Public Property CodeTabsFloatWizardLocationY() As String
        Get
            If IsNothing(_CodeTabsFloatWizardLocationY) Then _CodeTabsFloatWizardLocationY = ""
            Return _CodeTabsFloatWizardLocationY
        End Get
        Set(ByVal Value As String)
            _CodeTabsFloatWizardLocationY = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CodeTabsFloatWizardLocationY, Value)
        End Set
    End Property

    ''' <summary>
    ''' Cell editor dialog geometry follows the same convention: text values, with an empty string
    ''' meaning nothing saved.
    ''' </summary>
    Private _CellEditorDialogTableWizardWidth As String

    Public Property CellEditorDialogTableWizardWidth() As String
        Get
            If IsNothing(_CellEditorDialogTableWizardWidth) Then _CellEditorDialogTableWizardWidth = ""
            Return _CellEditorDialogTableWizardWidth
        End Get
        Set(ByVal Value As String)
            _CellEditorDialogTableWizardWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CellEditorDialogTableWizardWidth, Value)
        End Set
    End Property

    Private _CellEditorDialogTableWizardHeight As String

    Public Property CellEditorDialogTableWizardHeight() As String
        Get
            If IsNothing(_CellEditorDialogTableWizardHeight) Then _CellEditorDialogTableWizardHeight = ""
            Return _CellEditorDialogTableWizardHeight
        End Get
        Set(ByVal Value As String)
            _CellEditorDialogTableWizardHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CellEditorDialogTableWizardHeight, Value)
        End Set
    End Property

    Private _CellEditorDialogWizardLocationX As String

    Public Property CellEditorDialogWizardLocationX() As String
        Get
            If IsNothing(_CellEditorDialogWizardLocationX) Then _CellEditorDialogWizardLocationX = ""
            Return _CellEditorDialogWizardLocationX
        End Get
        Set(ByVal Value As String)
            _CellEditorDialogWizardLocationX = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CellEditorDialogWizardLocationX, Value)
        End Set
    End Property

    Private _CellEditorDialogWizardLocationY As String

    Public Property CellEditorDialogWizardLocationY() As String
        Get
            If IsNothing(_CellEditorDialogWizardLocationY) Then _CellEditorDialogWizardLocationY = ""
            Return _CellEditorDialogWizardLocationY
        End Get
        Set(ByVal Value As String)
            _CellEditorDialogWizardLocationY = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CellEditorDialogWizardLocationY, Value)
        End Set
    End Property

    ''' <summary>
    ''' Property dialog geometry follows the same convention: text values, with an empty string
    ''' meaning nothing saved.
    ''' </summary>
    Private _PropertyDialogTableWizardWidth As String

    Public Property PropertyDialogTableWizardWidth() As String
        Get
            If IsNothing(_PropertyDialogTableWizardWidth) Then _PropertyDialogTableWizardWidth = ""
            Return _PropertyDialogTableWizardWidth
        End Get
        Set(ByVal Value As String)
            _PropertyDialogTableWizardWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PropertyDialogTableWizardWidth, Value)
        End Set
    End Property

    Private _PropertyDialogTableWizardHeight As String

    Public Property PropertyDialogTableWizardHeight() As String
        Get
            If IsNothing(_PropertyDialogTableWizardHeight) Then _PropertyDialogTableWizardHeight = ""
            Return _PropertyDialogTableWizardHeight
        End Get
        Set(ByVal Value As String)
            _PropertyDialogTableWizardHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PropertyDialogTableWizardHeight, Value)
        End Set
    End Property

    Private _PropertyDialogWizardLocationX As String

    Public Property PropertyDialogWizardLocationX() As String
        Get
            If IsNothing(_PropertyDialogWizardLocationX) Then _PropertyDialogWizardLocationX = ""
            Return _PropertyDialogWizardLocationX
        End Get
        Set(ByVal Value As String)
            _PropertyDialogWizardLocationX = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PropertyDialogWizardLocationX, Value)
        End Set
    End Property

    Private _PropertyDialogWizardLocationY As String

    Public Property PropertyDialogWizardLocationY() As String
        Get
            If IsNothing(_PropertyDialogWizardLocationY) Then _PropertyDialogWizardLocationY = ""
            Return _PropertyDialogWizardLocationY
        End Get
        Set(ByVal Value As String)
            _PropertyDialogWizardLocationY = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PropertyDialogWizardLocationY, Value)
        End Set
    End Property

    Private _LayoutFileLocation As String

    Public Property LayoutFileLocation() As String
        Get
            If IsNothing(_LayoutFileLocation) Then _LayoutFileLocation = ""
            Return _LayoutFileLocation
        End Get
        Set(ByVal Value As String)
            ' The placeholder text "<Table Name>" is treated as no location and is stored as an
            ' empty string.
            If Value = "<Table Name>" Then Value = ""
            _LayoutFileLocation = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.LayoutFileLocation, Value)
        End Set
    End Property

    Private _ShowLineNumbers As Boolean = False

    Public Property ShowLineNumbers() As Boolean
        Get
            Return _ShowLineNumbers
        End Get
        Set(ByVal Value As Boolean)
            _ShowLineNumbers = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowLineNumbers, Value.ToString)
        End Set
    End Property

    Private _MachineKey As String

    ''' <summary>
    ''' An empty string when absent; stored verbatim, with no format check.
    ''' </summary>
    Public Property MachineKey() As String
        Get
            If IsNothing(_MachineKey) Then _MachineKey = ""
            Return _MachineKey
        End Get
        Set(ByVal Value As String)
            _MachineKey = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MachineKey, Value)
        End Set
    End Property

    ''' <summary>
    ''' False unless the file holds a parseable FirstApplication value.
    ''' </summary>
    Private _firstApplication As Boolean

    Public Property FirstApplication() As Boolean
        Get
            Return _firstApplication
        End Get
        Set(ByVal Value As Boolean)
            _firstApplication = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.FirstApplication, _firstApplication.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The RecentApplication setters change only memory. The file is updated solely by
    ''' UpdateRecentApplications, when LastOpenApplication is set.
    ''' </summary>
    Private _RecentApplication1 As String

    Public Property RecentApplication1() As String
        Get
            Return _RecentApplication1
        End Get
        Set(ByVal Value As String)
            _RecentApplication1 = Value
        End Set
    End Property

    Private _RecentApplication2 As String

    Public Property RecentApplication2() As String
        Get
            Return _RecentApplication2
        End Get
        Set(ByVal Value As String)
            _RecentApplication2 = Value
        End Set
    End Property

    Private _RecentApplication3 As String

    Public Property RecentApplication3() As String
        Get
            Return _RecentApplication3
        End Get
        Set(ByVal Value As String)
            _RecentApplication3 = Value
        End Set
    End Property

    Private _RecentApplication4 As String

    Public Property RecentApplication4() As String
        Get
            Return _RecentApplication4
        End Get
        Set(ByVal Value As String)
            _RecentApplication4 = Value
        End Set
    End Property

    Private _RecentApplication5 As String

    Public Property RecentApplication5() As String
        Get
            Return _RecentApplication5
        End Get
        Set(ByVal Value As String)
            _RecentApplication5 = Value
        End Set
    End Property

    Private _ShowTableSearchable As Boolean = True

    Public Property ShowTableSearchable() As Boolean
        Get
            Return _ShowTableSearchable
        End Get
        Set(ByVal Value As Boolean)
            _ShowTableSearchable = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTableSearchable, Value.ToString)
        End Set
    End Property

    Private _EditTableSearchable As Boolean = True

    Public Property EditTableSearchable() As Boolean
        Get
            Return _EditTableSearchable
        End Get
        Set(ByVal Value As Boolean)
            _EditTableSearchable = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTableSearchable, Value.ToString)
        End Set
    End Property

    Private _EnableColumnSortEdit As Boolean = True

    Public Property EnableColumnSortEdit() As Boolean
        Get
            Return _EnableColumnSortEdit
        End Get
        Set(ByVal Value As Boolean)
            _EnableColumnSortEdit = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EnableColumnSortEdit, Value.ToString)
        End Set
    End Property

    Private _EnableColumnSortShow As Boolean = True

    Public Property EnableColumnSortShow() As Boolean
        Get
            Return _EnableColumnSortShow
        End Get
        Set(ByVal Value As Boolean)
            _EnableColumnSortShow = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EnableColumnSortShow, Value.ToString)
        End Set
    End Property

    Private _StdPages As String

    Public Property StdPages() As String
        Get
            ' This default page list applies when the key was never stored. The comma-separated
            ' codes are passed on unchanged.
            If IsNothing(_StdPages) Then _StdPages = "AR,ET,ER,VR,VT"
            Return _StdPages
        End Get
        Set(ByVal Value As String)

            _StdPages = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.StdPages, Value)
        End Set
    End Property

    Private _StoredProcedurePrefix As String

    Public Property StoredProcedurePrefix() As String
        Get
            ' Defaults to "p" when no prefix was stored. An explicitly stored empty string stays
            ' empty, because only Nothing triggers the default.
            If IsNothing(_StoredProcedurePrefix) Then _StoredProcedurePrefix = "p"
            Return _StoredProcedurePrefix
        End Get
        Set(ByVal Value As String)
            _StoredProcedurePrefix = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.StoredProcedurePrefix, Value)
        End Set
    End Property

    Private _Theme As String

    Public Property Theme() As String
        Get
            If IsNothing(_Theme) Then _Theme = ""
            Return _Theme
        End Get
        Set(ByVal Value As String)
            _Theme = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.Theme, Value)
        End Set
    End Property

    ''' <summary>
    ''' Public field, held in memory only: the property setter does not persist it, and the
    ''' constructor does not load it.
    ''' </summary>
    Public _SelectedTheme As String
    Public Property SelectedTheme() As String
        Get
            If IsNothing(_SelectedTheme) Then _SelectedTheme = ""
            Return _SelectedTheme
        End Get
        Set(ByVal Value As String)
            _SelectedTheme = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag held in memory only; the setter never writes to the file.
    ''' </summary>
    Public Property PropertyChanged() As Boolean
        Get
            If IsNothing(_PropertyChanged) Then _PropertyChanged = False
            Return _PropertyChanged
        End Get
        Set(ByVal Value As Boolean)
            _PropertyChanged = Value
        End Set
    End Property

    Public _PropertyChanged As Boolean

    Private _TraceEnabled As Boolean = False

    Public Property TraceEnabled() As Boolean
        Get
            Return _TraceEnabled
        End Get
        Set(ByVal Value As Boolean)
            _TraceEnabled = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.TraceEnabled, Value.ToString)
        End Set
    End Property

    Private _TraceGenerations As String

    Public Property TraceGenerations() As String
        Get
            ' "0" is used when no value was stored.
            If IsNothing(_TraceGenerations) Then _TraceGenerations = "0"
            Return _TraceGenerations
        End Get
        Set(ByVal Value As String)
            _TraceGenerations = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.TraceGenerations, Value)
        End Set
    End Property

    Private _ViewAppExplorer As Boolean = True

    Public Property ViewAppExplorer() As Boolean
        Get
            Return _ViewAppExplorer
        End Get
        Set(ByVal Value As Boolean)
            _ViewAppExplorer = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewAppExplorer, Value.ToString)
        End Set
    End Property

    Private _ViewBuildDialog As Boolean = False

    Public Property ViewBuildDialog() As Boolean
        Get
            Return _ViewBuildDialog
        End Get
        Set(ByVal Value As Boolean)
            _ViewBuildDialog = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewBuildDialog, Value.ToString)
        End Set
    End Property

    Private _ViewLivePreview As Boolean = True

    Public Property ViewLivePreview() As Boolean
        Get
            Return _ViewLivePreview
        End Get
        Set(ByVal Value As Boolean)
            _ViewLivePreview = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewLivePreview, Value.ToString)
        End Set
    End Property

    Private _ViewTablesAndFields As Boolean = False

    ''' <summary>
    ''' Persisted under the Databases key rather than a key matching the property name, so renaming
    ''' that enum member would lose stored values.
    ''' </summary>
    Public Property ViewTablesAndFields() As Boolean
        Get
            Return _ViewTablesAndFields
        End Get
        Set(ByVal Value As Boolean)
            _ViewTablesAndFields = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.Databases, Value.ToString)
        End Set
    End Property

    Private _SortFieldsAlphabetically As Boolean = True

    Public Property SortFieldsAlphabetically() As Boolean
        Get
            Return _SortFieldsAlphabetically
        End Get
        Set(ByVal Value As Boolean)
            _SortFieldsAlphabetically = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SortFieldsAlphabetically, Value.ToString)
        End Set
    End Property

    Private _WebServicesForSPSelected As Boolean = True

    Public Property WebServicesForSPSelected() As Boolean
        Get
            Return _WebServicesForSPSelected
        End Get
        Set(ByVal Value As Boolean)
            _WebServicesForSPSelected = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WebServicesForSPSelected, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Search pattern text is stored without validation.
    ''' </summary>
    Private _SecurityRolesSearchPattern As String = ""

    Public Property SecurityRolesSearchPattern() As String
        Get
            Return _SecurityRolesSearchPattern
        End Get
        Set(ByVal Value As String)
            _SecurityRolesSearchPattern = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SecurityRolesSearchPattern, Value)
        End Set
    End Property

    Private _SecuritySelectedRolesOnly As Boolean = True

    Public Property SecuritySelectedRolesOnly() As Boolean
        Get
            Return _SecuritySelectedRolesOnly
        End Get
        Set(ByVal Value As Boolean)
            _SecuritySelectedRolesOnly = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SecuritySelectedRolesOnly, Value.ToString)
        End Set
    End Property

    Private _SecurityRolesQty As String = ""

    Public Property SecurityRolesQty() As String
        Get
            Return _SecurityRolesQty
        End Get
        Set(ByVal Value As String)
            ' Only integer text is accepted and saved. "25" is stored, while "abc" or "" is
            ' ignored without error and the old value stays.
            Dim i As Integer
            If Integer.TryParse(Value, i) Then
                _SecurityRolesQty = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.SecurityRolesQty, Value)
            End If
        End Set
    End Property

    Private _ViewLayoutSource As Boolean = False

    Public Property ViewLayoutSource() As Boolean
        Get
            Return _ViewLayoutSource
        End Get
        Set(ByVal Value As Boolean)
            _ViewLayoutSource = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewLayoutSource, Value.ToString)
        End Set
    End Property

    Private _ViewSeeAlso As Boolean = False

    Public Property ViewSeeAlso() As Boolean
        Get
            Return _ViewSeeAlso
        End Get
        Set(ByVal Value As Boolean)
            _ViewSeeAlso = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewSeeAlso, Value.ToString)
        End Set
    End Property

    Private _ViewToolbox As Boolean = False

    Public Property ViewToolbox() As Boolean
        Get
            Return _ViewToolbox
        End Get
        Set(ByVal Value As Boolean)
            _ViewToolbox = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewToolbox, Value.ToString)
        End Set
    End Property

    Private _ViewProperty As Boolean = False

    Public Property ViewProperty() As Boolean
        Get
            Return _ViewProperty
        End Get
        Set(ByVal Value As Boolean)
            _ViewProperty = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewProperty, Value.ToString)
        End Set
    End Property


    Private _ViewFormulaEditor As Boolean = False


    Public Property ViewFormulaEditor() As Boolean
        Get
            Return _ViewFormulaEditor
        End Get
        Set(ByVal Value As Boolean)
            _ViewFormulaEditor = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewFormulaEditor, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' An empty string is also the constructor's fallback, so a missing key never turns this into
    ''' Nothing.
    ''' </summary>
    Private _FormulaEditorSelectedTab As String = ""

    Public Property FormulaEditorSelectedTab() As String
        Get
            Return _FormulaEditorSelectedTab
        End Get
        Set(ByVal Value As String)
            _FormulaEditorSelectedTab = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.FormulaEditorSelectedTab, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 0 is both the declared value and the load fallback.
    ''' </summary>
    Private _FormulaEditorHeight As Integer = 0

    Public Property FormulaEditorHeight() As Integer
        Get
            Return _FormulaEditorHeight
        End Get
        Set(ByVal Value As Integer)
            _FormulaEditorHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.FormulaEditorHeight, Value.ToString)
        End Set
    End Property


    Private _IncludeAllAncestorTables As Boolean = True

    Public Property IncludeAllAncestorTables() As Boolean
        Get
            Return _IncludeAllAncestorTables
        End Get
        Set(ByVal Value As Boolean)
            _IncludeAllAncestorTables = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.IncludeAllAncestorTables, Value.ToString)
        End Set
    End Property

    Private _AlwaysUseDotNETCompiler As Boolean = False

    Public Property AlwaysUseDotNETCompiler() As Boolean
        Get
            Return _AlwaysUseDotNETCompiler
        End Get
        Set(ByVal Value As Boolean)
            _AlwaysUseDotNETCompiler = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AlwaysUseDotNETCompiler, Value.ToString)
        End Set
    End Property

    Private _QAMode As Boolean = False

    Public Property QAMode() As Boolean
        Get
            Return _QAMode
        End Get
        Set(ByVal Value As Boolean)
            _QAMode = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.QAMode, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 100 is the declared value, the load fallback and the getter's replacement for values below
    ''' 1.
    ''' </summary>
    Private _MaxColsOnParentPanel As Integer = 100

    Public Property MaxColsOnParentPanel() As Integer
        Get
            ' A stored 0 or negative number reports 100, while the field and the file keep the
            ' stored number.
            If _MaxColsOnParentPanel < 1 Then Return 100
            Return _MaxColsOnParentPanel
        End Get
        Set(ByVal Value As Integer)
            _MaxColsOnParentPanel = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MaxColsOnParentPanel, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 50 serves the same three roles for child panels.
    ''' </summary>
    Private _MaxColsOnChildPanel As Integer = 50

    Public Property MaxColsOnChildPanel() As Integer
        Get
            ' A stored 0 or negative number reports 50 without changing the field.
            If _MaxColsOnChildPanel < 1 Then Return 50
            Return _MaxColsOnChildPanel
        End Get
        Set(ByVal Value As Integer)
            _MaxColsOnChildPanel = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MaxColsOnChildPanel, Value.ToString)
        End Set
    End Property

    Private _ViewConfigurator As Boolean = True

    Public Property ViewConfigurator() As Boolean
        Get
            Return _ViewConfigurator
        End Get
        Set(ByVal Value As Boolean)
            _ViewConfigurator = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ViewConfigurator, Value.ToString)
        End Set
    End Property

    Private _WindowState As String

    Public Property WindowState() As String
        Get
            ' "maximized" is used when no window state was saved; other values are stored as
            ' given.
            If IsNothing(_WindowState) Then _WindowState = "maximized"
            Return _WindowState
        End Get
        Set(ByVal Value As String)
            _WindowState = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WindowState, Value)
        End Set
    End Property

    Private _WindowWidth As String

    Public Property WindowWidth() As String
        Get
            ' An empty string means no saved width.
            If IsNothing(_WindowWidth) Then _WindowWidth = ""
            Return _WindowWidth
        End Get
        Set(ByVal Value As String)
            _WindowWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WindowWidth, Value)
        End Set
    End Property

    Private _WindowHeight As String

    Public Property WindowHeight() As String
        Get
            If IsNothing(_WindowHeight) Then _WindowHeight = ""
            Return _WindowHeight
        End Get
        Set(ByVal Value As String)
            _WindowHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WindowHeight, Value)
        End Set
    End Property

    Private _WindowLocationX As String

    Public Property WindowLocationX() As String
        Get
            If IsNothing(_WindowLocationX) Then _WindowLocationX = ""
            Return _WindowLocationX
        End Get
        Set(ByVal Value As String)
            _WindowLocationX = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WindowLocationX, Value)
        End Set
    End Property

    Private _WindowLocationY As String

    Public Property WindowLocationY() As String
        Get
            If IsNothing(_WindowLocationY) Then _WindowLocationY = ""
            Return _WindowLocationY
        End Get
        Set(ByVal Value As String)
            _WindowLocationY = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WindowLocationY, Value)
        End Set
    End Property

    Private _TraceURL As String

    Public Property TraceURL() As String
        Get
            ' Falls back to a built-in address when none was stored, without writing it to the
            ' file.
            If IsNothing(_TraceURL) Then _TraceURL = "http://www.galvavik.example/mktg/Reg/AddLogEntry.aspx"
            Return _TraceURL
        End Get
        Set(ByVal Value As String)
            _TraceURL = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.TraceURL, Value)
        End Set
    End Property

    Private _TrialVersion As String

    Public Property TrialVersion() As String
        Get
            ' Falls back to "Enterprise" when no value was stored.
            If IsNothing(_TrialVersion) Then _TrialVersion = "Enterprise"
            Return _TrialVersion
        End Get
        Set(ByVal Value As String)
            _TrialVersion = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.TrialVersion, Value)
        End Set
    End Property

    Private _DefaultDeploymentFolder As String = ""

    Public Property DefaultDeploymentFolder() As String
        Get
            Return _DefaultDeploymentFolder
        End Get
        Set(ByVal Value As String)
            _DefaultDeploymentFolder = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.DefaultDeploymentFolder, Value)
        End Set
    End Property

    ''' <summary>
    ''' Loaded with a literal False fallback, so it stays False unless the file holds a parseable
    ''' True.
    ''' </summary>
    Private _GenerateMSIInstaller As Boolean = False

    Public Property GenerateMSIInstaller() As Boolean
        Get
            Return _GenerateMSIInstaller
        End Get
        Set(ByVal Value As Boolean)
            _GenerateMSIInstaller = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateMSIInstaller, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' In-memory flag, cleared by the FrameworkVersion setter when the version changes; it is never
    ''' loaded from or saved to the file.
    ''' </summary>
    Private _AspnetRegistrationChecked As Boolean = False
    Public Property AspnetRegistrationChecked() As Boolean
        Get
            Return _AspnetRegistrationChecked
        End Get
        Set(ByVal value As Boolean)
            _AspnetRegistrationChecked = value
        End Set
    End Property

    Private _EnablePopupForStringFields As Boolean = True

    Public Property EnablePopupForStringFields() As Boolean
        Get
            Return _EnablePopupForStringFields
        End Get
        Set(ByVal Value As Boolean)
            _EnablePopupForStringFields = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EnablePopupForStringFields, Value.ToString)
        End Set
    End Property

    Private _GenerateIncrementDecrementButtons As Boolean = True

    Public Property GenerateIncrementDecrementButtons() As Boolean
        Get
            Return _GenerateIncrementDecrementButtons
        End Get
        Set(ByVal Value As Boolean)
            _GenerateIncrementDecrementButtons = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.GenerateIncrementDecrementButtons, Value.ToString)
        End Set
    End Property

    Private _EnablePopupForImageFields As Boolean = True

    Public Property EnablePopupForImageFields() As Boolean
        Get
            Return _EnablePopupForImageFields
        End Get
        Set(ByVal Value As Boolean)
            _EnablePopupForImageFields = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EnablePopupForImageFields, Value.ToString)
        End Set
    End Property

    Private _PopupThreshold As String

    Public Property PopupThreshold() As String
        Get
            ' "100" when the key was never stored; the value is kept as text and not checked for
            ' being numeric.
            If IsNothing(_PopupThreshold) Then _PopupThreshold = "100"
            Return _PopupThreshold
        End Get
        Set(ByVal Value As String)
            _PopupThreshold = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PopupThreshold, Value)
        End Set
    End Property

    Private _FieldMaxLength As String

    Public Property FieldMaxLength() As String
        Get
            ' "100" when not stored; kept as text.
            If IsNothing(_FieldMaxLength) Then _FieldMaxLength = "100"
            Return _FieldMaxLength
        End Get
        Set(ByVal Value As String)
            _FieldMaxLength = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.FieldMaxLength, Value)
        End Set
    End Property

    Private _ImagePercentSize As String

    Public Property ImagePercentSize() As String
        Get
            ' "20" when not stored; kept as text.
            If IsNothing(_ImagePercentSize) Then _ImagePercentSize = "20"
            Return _ImagePercentSize
        End Get
        Set(ByVal Value As String)
            _ImagePercentSize = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ImagePercentSize, Value)
        End Set
    End Property

    Private _MaxGenItem As String

    Public Property MaxGenItem() As String
        Get
            If IsNothing(_MaxGenItem) Then _MaxGenItem = "100"
            Return _MaxGenItem
        End Get
        Set(ByVal Value As String)
            _MaxGenItem = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MaxGenItem, Value)
        End Set
    End Property

    Private _ShowTableSize As String

    Public Property ShowTableSize() As String
        Get
            ' "10" rows when no size was stored; kept as text.
            If IsNothing(_ShowTableSize) Then _ShowTableSize = "10"
            Return _ShowTableSize
        End Get
        Set(ByVal Value As String)
            _ShowTableSize = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTableSize, Value)
        End Set
    End Property

    Private _EditTableSize As String

    Public Property EditTableSize() As String
        Get
            ' "10" rows for edit tables when no size was stored.
            If IsNothing(_EditTableSize) Then _EditTableSize = "10"
            Return _EditTableSize
        End Get
        Set(ByVal Value As String)
            _EditTableSize = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTableSize, Value)
        End Set
    End Property

    Private _ShowDropDownFilter As String

    Public Property ShowDropDownFilter() As String
        Get
            ' "AboveTable" when no position was stored.
            If IsNothing(_ShowDropDownFilter) Then _ShowDropDownFilter = "AboveTable"
            Return _ShowDropDownFilter
        End Get
        Set(ByVal Value As String)
            _ShowDropDownFilter = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowDropDownFilter, Value.ToString)
        End Set
    End Property

    Private _EditDropDownFilter As String

    Public Property EditDropDownFilter() As String
        Get
            If IsNothing(_EditDropDownFilter) Then _EditDropDownFilter = "AboveTable"
            Return _EditDropDownFilter
        End Get
        Set(ByVal Value As String)
            _EditDropDownFilter = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditDropDownFilter, Value.ToString)
        End Set
    End Property

    Private _ShowTablePanelStyle As String

    Public Property ShowTablePanelStyle() As String
        Get
            ' "DefaultToTheme" when no style was stored. The other panel-style getters and
            ' MenuStyle use the same fallback.
            If IsNothing(_ShowTablePanelStyle) Then _ShowTablePanelStyle = "DefaultToTheme"
            Return _ShowTablePanelStyle
        End Get
        Set(ByVal Value As String)
            _ShowTablePanelStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTablePanelStyle, Value)
        End Set
    End Property

    Private _EditTablePanelStyle As String

    Public Property EditTablePanelStyle() As String
        Get
            If IsNothing(_EditTablePanelStyle) Then _EditTablePanelStyle = "DefaultToTheme"
            Return _EditTablePanelStyle
        End Get
        Set(ByVal Value As String)
            _EditTablePanelStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTablePanelStyle, Value)
        End Set
    End Property

    Private _AddRecordDetailTablesNum As String

    Public Property AddRecordDetailTablesNum() As String
        Get
            ' Stored as a word such as "Two" rather than as a number. "Two" is also the fallback
            ' for the edit-record and show-record counts.
            If IsNothing(_AddRecordDetailTablesNum) Then _AddRecordDetailTablesNum = "Two"
            Return _AddRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _AddRecordDetailTablesNum = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordDetailTablesNum, Value)
        End Set
    End Property

    Private _EditRecordDetailTablesNum As String

    Public Property EditRecordDetailTablesNum() As String
        Get
            If IsNothing(_EditRecordDetailTablesNum) Then _EditRecordDetailTablesNum = "Two"
            Return _EditRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _EditRecordDetailTablesNum = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordDetailTablesNum, Value)
        End Set
    End Property

    Private _ShowRecordDetailTablesNum As String

    Public Property ShowRecordDetailTablesNum() As String
        Get
            If IsNothing(_ShowRecordDetailTablesNum) Then _ShowRecordDetailTablesNum = "Two"
            Return _ShowRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _ShowRecordDetailTablesNum = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordDetailTablesNum, Value)
        End Set
    End Property

    Private _AddRecordPanelStyle As String

    Public Property AddRecordPanelStyle() As String
        Get
            If IsNothing(_AddRecordPanelStyle) Then _AddRecordPanelStyle = "DefaultToTheme"
            Return _AddRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _AddRecordPanelStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordPanelStyle, Value)
        End Set
    End Property

    Private _EditRecordPanelStyle As String

    Public Property EditRecordPanelStyle() As String
        Get
            If IsNothing(_EditRecordPanelStyle) Then _EditRecordPanelStyle = "DefaultToTheme"
            Return _EditRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _EditRecordPanelStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordPanelStyle, Value)
        End Set
    End Property

    Private _ShowRecordPanelStyle As String

    Public Property ShowRecordPanelStyle() As String
        Get
            If IsNothing(_ShowRecordPanelStyle) Then _ShowRecordPanelStyle = "DefaultToTheme"
            Return _ShowRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _ShowRecordPanelStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordPanelStyle, Value)
        End Set
    End Property

    Private _MenuType As String

    Public Property MenuType() As String
        Get
            ' "Multi-level" when not stored.
            If IsNothing(_MenuType) Then _MenuType = "Multi-level"
            Return _MenuType
        End Get
        Set(ByVal Value As String)
            _MenuType = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MenuType, Value.ToString)
        End Set
    End Property

    Private _MenuStyle As String

    Public Property MenuStyle() As String
        Get
            If IsNothing(_MenuStyle) Then _MenuStyle = "DefaultToTheme"
            Return _MenuStyle
        End Get
        Set(ByVal Value As String)
            _MenuStyle = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MenuStyle, Value)
        End Set
    End Property

    Private _MenuItems As String

    Public Property MenuItems() As String
        Get
            ' "50" when not stored; the count is kept as text.
            If IsNothing(_MenuItems) Then _MenuItems = "50"
            Return _MenuItems
        End Get
        Set(ByVal Value As String)
            _MenuItems = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MenuItems, Value)
        End Set
    End Property

    Private _AddRecordDropDown As Boolean = True

    Public Property AddRecordDropDown() As Boolean
        Get
            Return _AddRecordDropDown
        End Get
        Set(ByVal Value As Boolean)
            _AddRecordDropDown = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordDropDown, Value.ToString)
        End Set
    End Property

    Private _ForeignKeyLinks As String

    Public Property ForeignKeyLinks() As String
        Get
            ' "ShowRecordPage" when not stored; ShowRecordForeignKeyLinks uses the same fallback.
            If IsNothing(_ForeignKeyLinks) Then _ForeignKeyLinks = "ShowRecordPage"
            Return _ForeignKeyLinks
        End Get
        Set(ByVal Value As String)
            _ForeignKeyLinks = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ForeignKeyLinks, Value)
        End Set
    End Property

    Private _ShowRecordForeignKeyLinks As String

    Public Property ShowRecordForeignKeyLinks() As String
        Get
            If IsNothing(_ShowRecordForeignKeyLinks) Then _ShowRecordForeignKeyLinks = "ShowRecordPage"
            Return _ShowRecordForeignKeyLinks
        End Get
        Set(ByVal Value As String)
            _ShowRecordForeignKeyLinks = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordForeignKeyLinks, Value)
        End Set
    End Property

    Private _SkipNavigationLink As Boolean = False

    Public Property SkipNavigationLink() As Boolean
        Get
            Return _SkipNavigationLink
        End Get
        Set(ByVal Value As Boolean)
            _SkipNavigationLink = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SkipNavigationLink, Value.ToString)
        End Set
    End Property


    Private _PrintButton As Boolean = True

    Public Property PrintButton() As Boolean
        Get
            Return _PrintButton
        End Get
        Set(ByVal Value As Boolean)
            _PrintButton = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PrintButton, Value.ToString)
        End Set
    End Property


    Private _SelectTheme As Boolean = True

    Public Property SelectTheme() As Boolean
        Get
            Return _SelectTheme
        End Get
        Set(ByVal Value As Boolean)
            _SelectTheme = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SelectTheme, Value.ToString)
        End Set
    End Property

    Private _SetLanguageButton As Boolean = True

    Public Property SetLanguageButton() As Boolean
        Get
            Return _SetLanguageButton
        End Get
        Set(ByVal Value As Boolean)
            _SetLanguageButton = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SetLanguageButton, Value.ToString)
        End Set
    End Property

    Private _ShowRecordEditButton As Boolean = True

    Public Property ShowRecordEditButton() As Boolean
        Get
            Return _ShowRecordEditButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordEditButton = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordEditButton, Value.ToString)
        End Set
    End Property

    Private _AddRecordSaveNNewButton As Boolean = True

    Public Property AddRecordSaveNNewButton() As Boolean
        Get
            Return _AddRecordSaveNNewButton
        End Get
        Set(ByVal Value As Boolean)
            _AddRecordSaveNNewButton = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordSaveNNewButton, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' "100" when not stored.
    ''' </summary>
    Private _MinListItems As String

    Public Property MinListItems() As String
        Get
            If IsNothing(_MinListItems) Then _MinListItems = "100"
            Return _MinListItems
        End Get
        Set(ByVal Value As String)
            _MinListItems = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.MinListItems, Value)
        End Set
    End Property


    Private _SmoothPanelUpdate As Boolean = True

    Public Property SmoothPanelUpdate() As Boolean
        Get
            Return _SmoothPanelUpdate
        End Get
        Set(ByVal Value As Boolean)
            _SmoothPanelUpdate = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SmoothPanelUpdate, Value.ToString)
        End Set
    End Property


    Private _AddRecord As Boolean = True

    Public Property AddRecord() As Boolean
        Get
            Return _AddRecord
        End Get
        Set(ByVal Value As Boolean)
            _AddRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecord, Value.ToString)
        End Set
    End Property

    Private _NewRecord As Boolean = True

    Public Property NewRecord() As Boolean
        Get
            Return _NewRecord
        End Get
        Set(ByVal Value As Boolean)
            _NewRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.NewRecord, Value.ToString)
        End Set
    End Property

    Private _CopyRecord As Boolean = True

    Public Property CopyRecord() As Boolean
        Get
            Return _CopyRecord
        End Get
        Set(ByVal Value As Boolean)
            _CopyRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.CopyRecord, Value.ToString)
        End Set
    End Property

    Private _ResetFilters As Boolean = True

    Public Property ResetFilters() As Boolean
        Get
            Return _ResetFilters
        End Get
        Set(ByVal Value As Boolean)
            _ResetFilters = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ResetFilters, Value.ToString)
        End Set
    End Property

    Private _EditResetFilters As Boolean = True

    Public Property EditPanelResetFilters() As Boolean
        Get
            Return _EditResetFilters
        End Get
        Set(ByVal Value As Boolean)
            _EditResetFilters = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditPanelResetFilters, Value.ToString)
        End Set
    End Property

    Private _EditEditRecord As Boolean = True

    Public Property EditEditRecord() As Boolean
        Get
            Return _EditEditRecord
        End Get
        Set(ByVal Value As Boolean)
            _EditEditRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditEditRecord, Value.ToString)
        End Set
    End Property

    Private _ShowEditRecord As Boolean = True

    Public Property ShowEditRecord() As Boolean
        Get
            Return _ShowEditRecord
        End Get
        Set(ByVal Value As Boolean)
            _ShowEditRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowEditRecord, Value.ToString)
        End Set
    End Property

    Private _EditDeleteRecord As Boolean = True

    Public Property EditDeleteRecord() As Boolean
        Get
            Return _EditDeleteRecord
        End Get
        Set(ByVal Value As Boolean)
            _EditDeleteRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditDeleteRecord, Value.ToString)
        End Set
    End Property

    Private _ShowDeleteRecord As Boolean = True

    Public Property ShowDeleteRecord() As Boolean
        Get
            Return _ShowDeleteRecord
        End Get
        Set(ByVal Value As Boolean)
            _ShowDeleteRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowDeleteRecord, Value.ToString)
        End Set
    End Property

    Private _SaveRecord As Boolean = True

    Public Property SaveRecord() As Boolean
        Get
            Return _SaveRecord
        End Get
        Set(ByVal Value As Boolean)
            _SaveRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.SaveButton, Value.ToString)
        End Set
    End Property

    Private _EditRefreshRecord As Boolean = True

    Public Property EditRefreshRecord() As Boolean
        Get
            Return _EditRefreshRecord
        End Get
        Set(ByVal Value As Boolean)
            _EditRefreshRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRefreshRecord, Value.ToString)
        End Set
    End Property

    Private _ShowRefreshRecord As Boolean = True

    Public Property ShowRefreshRecord() As Boolean
        Get
            Return _ShowRefreshRecord
        End Get
        Set(ByVal Value As Boolean)
            _ShowRefreshRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRefreshRecord, Value.ToString)
        End Set
    End Property

    Private _ExportToPDF As Boolean = True

    Public Property ExportToPDF() As Boolean
        Get
            Return _ExportToPDF
        End Get
        Set(ByVal Value As Boolean)
            _ExportToPDF = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ExportToPDF, Value.ToString)
        End Set
    End Property

    Private _ExportToWord As Boolean = True

    Public Property ExportToWord() As Boolean
        Get
            Return _ExportToWord
        End Get
        Set(ByVal Value As Boolean)
            _ExportToWord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ExportToWord, Value.ToString)
        End Set
    End Property

    Private _ExportToExcel As Boolean = True

    Public Property ExportToExcel() As Boolean
        Get
            Return _ExportToExcel
        End Get
        Set(ByVal Value As Boolean)
            _ExportToExcel = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ExportToExcel, Value.ToString)
        End Set
    End Property

    Private _ExportToCSV As Boolean = True

    Public Property ExportToCSV() As Boolean
        Get
            Return _ExportToCSV
        End Get
        Set(ByVal Value As Boolean)
            _ExportToCSV = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ExportToCSV, Value.ToString)
        End Set
    End Property

    Private _Import As Boolean = True

    Public Property Import() As Boolean
        Get
            Return _Import
        End Get
        Set(ByVal Value As Boolean)
            _Import = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.Import, Value.ToString)
        End Set
    End Property


    Private _AutoTypeAhead As Boolean = True

    Public Property AutoTypeAhead() As Boolean
        Get
            Return _AutoTypeAhead
        End Get
        Set(ByVal Value As Boolean)
            _AutoTypeAhead = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAhead, Value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadMinChars As String

    Public Property AutoTypeAheadMinChars() As String
        Get
            ' "2" when not stored.
            If IsNothing(_AutoTypeAheadMinChars) Then _AutoTypeAheadMinChars = "2"
            Return _AutoTypeAheadMinChars
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadMinChars = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadMinChars, Value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadDelay As String

    Public Property AutoTypeAheadDelay() As String
        Get
            ' "700" when not stored.
            If IsNothing(_AutoTypeAheadDelay) Then _AutoTypeAheadDelay = "700"
            Return _AutoTypeAheadDelay
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadDelay = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadDelay, Value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadListSize As String

    Public Property AutoTypeAheadListSize() As String
        Get
            ' "10" when not stored.
            If IsNothing(_AutoTypeAheadListSize) Then _AutoTypeAheadListSize = "10"
            Return _AutoTypeAheadListSize
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadListSize = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadListSize, Value)
        End Set
    End Property


    Private _RTEHTMLThreshold As String

    Public Property RTEHTMLThreshold() As String
        Get
            ' "500" when not stored; the RTEThreshold getter uses the same fallback.
            If IsNothing(_RTEHTMLThreshold) Then _RTEHTMLThreshold = "500"
            Return _RTEHTMLThreshold
        End Get
        Set(ByVal Value As String)
            _RTEHTMLThreshold = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTEHTMLThreshold, Value)
        End Set
    End Property

    Private _RTEThreshold As String

    Public Property RTEThreshold() As String
        Get
            If IsNothing(_RTEThreshold) Then _RTEThreshold = "500"
            Return _RTEThreshold
        End Get
        Set(ByVal Value As String)
            _RTEThreshold = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTEThreshold, Value)
        End Set
    End Property

    Private _RTERecordShowToolbar As String

    Public Property RTERecordShowToolbar() As String
        Get
            ' The toolbar flags are the text "Yes" or "No" rather than Boolean strings, so they
            ' are read with GetSetting, not GetBooleanSetting. The record default is "Yes" and the
            ' table default is "No".
            If IsNothing(_RTERecordShowToolbar) Then _RTERecordShowToolbar = "Yes"
            Return _RTERecordShowToolbar
        End Get
        Set(ByVal Value As String)
            _RTERecordShowToolbar = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTERecordShowToolbar, Value)
        End Set
    End Property

    Private _RTETableShowToolbar As String

    Public Property RTETableShowToolbar() As String
        Get
            If IsNothing(_RTETableShowToolbar) Then _RTETableShowToolbar = "No"
            Return _RTETableShowToolbar
        End Get
        Set(ByVal Value As String)
            _RTETableShowToolbar = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTETableShowToolbar, Value)
        End Set
    End Property


    Private _RTEHTMLEncode As String

    Public Property RTEHTMLEncode() As String
        Get
            ' "Rich text" when not stored.
            If IsNothing(_RTEHTMLEncode) Then _RTEHTMLEncode = "Rich text"
            Return _RTEHTMLEncode
        End Get
        Set(ByVal Value As String)
            _RTEHTMLEncode = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTEHTMLEncode, Value)
        End Set
    End Property


    Private _RTERecordWidth As String

    Public Property RTERecordWidth() As String
        Get
            ' The rich text editor size defaults are 640 by 350 for record pages and 355 by 200
            ' for table pages, all kept as text.
            If IsNothing(_RTERecordWidth) Then _RTERecordWidth = "640"
            Return _RTERecordWidth
        End Get
        Set(ByVal Value As String)
            _RTERecordWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTERecordWidth, Value)
        End Set
    End Property


    Private _RTERecordHeight As String

    Public Property RTERecordHeight() As String
        Get
            If IsNothing(_RTERecordHeight) Then _RTERecordHeight = "350"
            Return _RTERecordHeight
        End Get
        Set(ByVal Value As String)
            _RTERecordHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTERecordHeight, Value)
        End Set
    End Property


    Private _RTETableWidth As String

    Public Property RTETableWidth() As String
        Get
            If IsNothing(_RTETableWidth) Then _RTETableWidth = "355"
            Return _RTETableWidth
        End Get
        Set(ByVal Value As String)
            _RTETableWidth = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTETableWidth, Value)
        End Set
    End Property


    Private _RTETableHeight As String

    Public Property RTETableHeight() As String
        Get
            If IsNothing(_RTETableHeight) Then _RTETableHeight = "200"
            Return _RTETableHeight
        End Get
        Set(ByVal Value As String)
            _RTETableHeight = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.RTETableHeight, Value)
        End Set
    End Property


    Private _AutoTypeAheadSearch As String

    Public Property AutoTypeAheadSearch() As String
        Get
            ' "WordsStartingWithSearchString" when not stored; the text is not checked against any
            ' list of modes.
            If IsNothing(_AutoTypeAheadSearch) Then _AutoTypeAheadSearch = "WordsStartingWithSearchString"
            Return _AutoTypeAheadSearch
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadSearch = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadSearch, Value)
        End Set
    End Property

    Private _AutoTypeAheadDisplayFoundText As String

    Public Property AutoTypeAheadDisplayFoundText() As String
        Get
            ' "AtBeginningOfMatchedString" when not stored, likewise unchecked.
            If IsNothing(_AutoTypeAheadDisplayFoundText) Then _AutoTypeAheadDisplayFoundText = "AtBeginningOfMatchedString"
            Return _AutoTypeAheadDisplayFoundText
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadDisplayFoundText = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadDisplayFoundText, Value)
        End Set
    End Property

    Private _AutoTypeAheadWordSeparators As String

    Public Property AutoTypeAheadWordSeparators() As String
        Get
            ' The default is a regular-expression character class that matches any character other
            ' than an ASCII letter or digit.
            If IsNothing(_AutoTypeAheadWordSeparators) Then _AutoTypeAheadWordSeparators = "[^a-zA-Z0-9]"
            Return _AutoTypeAheadWordSeparators
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadWordSeparators = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AutoTypeAheadWordSeparators, Value)
        End Set
    End Property

    Private _EditRecordRowEdit As Boolean = True

    Public Property EditRecordRowEdit() As Boolean
        Get
            Return _EditRecordRowEdit
        End Get
        Set(ByVal Value As Boolean)
            _EditRecordRowEdit = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordRowEdit, Value.ToString)
        End Set
    End Property

    Private _ShowRecordRowEdit As Boolean = True

    Public Property ShowRecordRowEdit() As Boolean
        Get
            Return _ShowRecordRowEdit
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordRowEdit = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordRowEdit, Value.ToString)
        End Set
    End Property

    Private _EditRecordRowShow As Boolean = True

    Public Property EditRecordRowShow() As Boolean
        Get
            Return _EditRecordRowShow
        End Get
        Set(ByVal Value As Boolean)
            _EditRecordRowShow = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordRowShow, Value.ToString)
        End Set
    End Property

    Private _ShowRecordRowShow As Boolean = True

    Public Property ShowRecordRowShow() As Boolean
        Get
            Return _ShowRecordRowShow
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordRowShow = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordRowShow, Value.ToString)
        End Set
    End Property

    Private _EditRecordRowDelete As Boolean = True

    Public Property EditRecordRowDelete() As Boolean
        Get
            Return _EditRecordRowDelete
        End Get
        Set(ByVal Value As Boolean)
            _EditRecordRowDelete = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordRowDelete, Value.ToString)
        End Set
    End Property

    Private _ShowRecordRowDelete As Boolean = True

    Public Property ShowRecordRowDelete() As Boolean
        Get
            Return _ShowRecordRowDelete
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordRowDelete = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordRowDelete, Value.ToString)
        End Set
    End Property

    Private _ShowRecordRowCopy As Boolean = True

    Public Property ShowRecordRowCopy() As Boolean
        Get
            Return _ShowRecordRowCopy
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordRowCopy = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordRowCopy, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' False unless the file holds a parseable True.
    ''' </summary>
    Private _EncryptURL As Boolean = False

    Public Property EncryptURL() As Boolean
        Get
            Return _EncryptURL
        End Get
        Set(ByVal Value As Boolean)
            _EncryptURL = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EncryptURL, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Side placement defaults to True and top placement to False. The two flags are stored
    ''' independently, and nothing here keeps them mutually exclusive.
    ''' </summary>
    Private _ShowRecordLabelOnSide As Boolean = True

    Public Property ShowRecordLabelOnSide() As Boolean
        Get
            Return _ShowRecordLabelOnSide
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordLabelOnSide = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordLabelOnSide, Value.ToString)
        End Set
    End Property

    Private _ShowRecordLabelOnTop As Boolean = False

    Public Property ShowRecordLabelOnTop() As Boolean
        Get
            Return _ShowRecordLabelOnTop
        End Get
        Set(ByVal Value As Boolean)
            _ShowRecordLabelOnTop = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowRecordLabelOnTop, Value.ToString)
        End Set
    End Property

    Private _ShowSelectRecord As Boolean = True

    Public Property ShowSelectRecord() As Boolean
        Get
            Return _ShowSelectRecord
        End Get
        Set(ByVal Value As Boolean)
            _ShowSelectRecord = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowSelectRecord, Value.ToString)
        End Set
    End Property

    Private _ShowTable As Boolean = True

    Public Property ShowTable() As Boolean
        Get
            Return _ShowTable
        End Get
        Set(ByVal Value As Boolean)
            _ShowTable = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTable, Value.ToString)
        End Set
    End Property

    Private _ShowTableScrolling As Boolean = False

    Public Property ShowTableScrolling() As Boolean
        Get
            Return _ShowTableScrolling
        End Get
        Set(ByVal Value As Boolean)
            _ShowTableScrolling = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTableScrolling, Value.ToString)
        End Set
    End Property

    Private _TableInsideTable As Boolean = True

    Public Property TableInsideTable() As Boolean
        Get
            Return _TableInsideTable
        End Get
        Set(ByVal Value As Boolean)
            _TableInsideTable = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.TableInsideTable, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Add-record labels follow the same defaults, side True and top False, stored independently.
    ''' </summary>
    Private _AddRecordLabelOnSide As Boolean = True

    Public Property AddRecordLabelOnSide() As Boolean
        Get
            Return _AddRecordLabelOnSide
        End Get
        Set(ByVal Value As Boolean)
            _AddRecordLabelOnSide = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordLabelOnSide, Value.ToString)
        End Set
    End Property

    Private _AddRecordLabelOnTop As Boolean = False

    Public Property AddRecordLabelOnTop() As Boolean
        Get
            Return _AddRecordLabelOnTop
        End Get
        Set(ByVal Value As Boolean)
            _AddRecordLabelOnTop = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.AddRecordLabelOnTop, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Edit-record labels follow the same defaults, side True and top False, stored independently.
    ''' </summary>
    Private _EditRecordLabelOnSide As Boolean = True

    Public Property EditRecordLabelOnSide() As Boolean
        Get
            Return _EditRecordLabelOnSide
        End Get
        Set(ByVal Value As Boolean)
            _EditRecordLabelOnSide = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordLabelOnSide, Value.ToString)
        End Set
    End Property

    Private _EditRecordLabelOnTop As Boolean = False

    Public Property EditRecordLabelOnTop() As Boolean
        Get
            Return _EditRecordLabelOnTop
        End Get
        Set(ByVal Value As Boolean)
            _EditRecordLabelOnTop = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditRecordLabelOnTop, Value.ToString)
        End Set
    End Property

    Private _EditTableScrolling As Boolean = False

    Public Property EditTableScrolling() As Boolean
        Get
            Return _EditTableScrolling
        End Get
        Set(ByVal Value As Boolean)
            _EditTableScrolling = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTableScrolling, Value.ToString)
        End Set
    End Property

    Private _EditTable As Boolean = True

    Public Property EditTable() As Boolean
        Get
            Return _EditTable
        End Get
        Set(ByVal Value As Boolean)
            _EditTable = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTable, Value.ToString)
        End Set
    End Property

    Private _BlankPage As Boolean = False

    Public Property BlankPage() As Boolean
        Get
            Return _BlankPage
        End Get
        Set(ByVal Value As Boolean)
            _BlankPage = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.BlankPage, Value.ToString)
        End Set
    End Property

    Private _PageWithHeaderAndMenu As Boolean = False

    Public Property PageWithHeaderAndMenu() As Boolean
        Get
            Return _PageWithHeaderAndMenu
        End Get
        Set(ByVal Value As Boolean)
            _PageWithHeaderAndMenu = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.PageWithHeaderAndMenu, Value.ToString)
        End Set
    End Property

    Private _ScrollingContentPage As Boolean = False

    Public Property ScrollingContentPage() As Boolean
        Get
            Return _ScrollingContentPage
        End Get
        Set(ByVal Value As Boolean)
            _ScrollingContentPage = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ScrollingContentPage, Value.ToString)
        End Set
    End Property

    Private _WebReport As Boolean = True

    Public Property WebReport() As Boolean
        Get
            Return _WebReport
        End Get
        Set(ByVal Value As Boolean)
            _WebReport = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.WebReport, Value.ToString)
        End Set
    End Property

    Private _ShowTablePanelHeading As Boolean = True

    Public Property ShowTablePanelHeading() As Boolean
        Get
            Return _ShowTablePanelHeading
        End Get
        Set(ByVal Value As Boolean)
            _ShowTablePanelHeading = True
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTablePanelHeading, Value.ToString)
        End Set
    End Property

    Private _ShowTableColumnHeadings As Boolean = True

    Public Property ShowTableColumnHeadings() As Boolean
        Get
            Return _ShowTableColumnHeadings
        End Get
        Set(ByVal Value As Boolean)
            _ShowTableColumnHeadings = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTableColumnHeadings, Value.ToString)
        End Set
    End Property

    Private _ShowTablePaginationControl As Boolean = True

    Public Property ShowTablePaginationControl() As Boolean
        Get
            Return _ShowTablePaginationControl
        End Get
        Set(ByVal Value As Boolean)
            _ShowTablePaginationControl = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTablePaginationControl, Value.ToString)
        End Set
    End Property

    Private _EditTablePanelHeading As Boolean = True

    Public Property EditTablePanelHeading() As Boolean
        Get
            Return _EditTablePanelHeading
        End Get
        Set(ByVal Value As Boolean)
            _EditTablePanelHeading = True
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTablePanelHeading, Value.ToString)
        End Set
    End Property

    Private _EditTableColumnHeadings As Boolean = True

    Public Property EditTableColumnHeadings() As Boolean
        Get
            Return _EditTableColumnHeadings
        End Get
        Set(ByVal Value As Boolean)
            _EditTableColumnHeadings = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTableColumnHeadings, Value.ToString)
        End Set
    End Property

    Private _EditTablePaginationControl As Boolean = True

    Public Property EditTablePaginationControl() As Boolean
        Get
            Return _EditTablePaginationControl
        End Get
        Set(ByVal Value As Boolean)
            _EditTablePaginationControl = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTablePaginationControl, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' PageFooter's setter changes memory only. The constructor reads the PageFooter key, so a
    ''' change lasts only until the singleton is rebuilt from the file.
    ''' </summary>
    Private _pageFooter As Boolean = True

    Public Property PageFooter() As Boolean
        Get
            Return _pageFooter
        End Get
        Set(ByVal Value As Boolean)
            _pageFooter = Value
        End Set
    End Property

    ''' <summary>
    ''' Like PageFooter, this setter changes memory only, while the constructor still loads the
    ''' PageHeader key.
    ''' </summary>
    Private _pageHeader As Boolean = True

    Public Property PageHeader() As Boolean
        Get
            Return _pageHeader
        End Get
        Set(ByVal Value As Boolean)
            _pageHeader = Value
        End Set
    End Property

    Private _EditTableRowSelectionCheckbox As Boolean = True

    Public Property EditTableRowSelectionCheckbox() As Boolean
        Get
            Return _EditTableRowSelectionCheckbox
        End Get
        Set(ByVal Value As Boolean)
            _EditTableRowSelectionCheckbox = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.EditTableRowSelectionCheckBox, Value.ToString)
        End Set
    End Property

    Private _ShowTableRowSelectionCheckbox As Boolean = True

    Public Property ShowTableRowSelectionCheckbox() As Boolean
        Get
            Return _ShowTableRowSelectionCheckbox
        End Get
        Set(ByVal Value As Boolean)
            _ShowTableRowSelectionCheckbox = Value
            UpdateSetting(DesignerSettings.ConfigurationKey.ShowTableRowSelectionCheckBox, Value.ToString)
        End Set

    End Property

    ''' <summary>
    ''' The setter changes memory only; the MenuControl key is still read on load.
    ''' </summary>
    Private _MenuControl As Boolean = True

    Public Property MenuControl() As Boolean
        Get
            Return _MenuControl
        End Get
        Set(ByVal Value As Boolean)
            _MenuControl = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes memory only; the EditSelectRecord key is still read on load.
    ''' </summary>
    Private _EditSelectRecord As Boolean = True

    Public Property EditSelectRecord() As Boolean
        Get
            Return _EditSelectRecord
        End Get
        Set(ByVal Value As Boolean)
            _EditSelectRecord = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes memory only; the ShowSearchPage key is still read on load.
    ''' </summary>
    Private _ShowSearchPage As Boolean = True

    Public Property ShowSearchPage() As Boolean
        Get
            Return _ShowSearchPage
        End Get
        Set(ByVal Value As Boolean)
            _ShowSearchPage = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes memory only; the EditSearchPage key is still read on load.
    ''' </summary>
    Private _EditSearchPage As Boolean = True

    Public Property EditSearchPage() As Boolean
        Get
            Return _EditSearchPage
        End Get
        Set(ByVal Value As Boolean)
            _EditSearchPage = Value
        End Set
    End Property

End Class
