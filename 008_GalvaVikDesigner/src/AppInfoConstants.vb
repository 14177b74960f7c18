''' <summary>
''' Defines the string keys and slash-separated paths that name settings in the application's XML
''' option documents, so other code can refer to a setting by constant instead of by literal text.
''' Members prefixed o_ are single element names. Members prefixed p_ are section paths that the
''' compiler builds by joining other constants with "/"; for example, p_PageHeaderSection becomes
''' "GeneralAppOptions/WebPageOptions/PageHeader". Several o_ names hold the same text, so the
''' section path is the only thing that separates them. Each member is a Public Const, so its text
''' is copied into every consuming assembly at compile time, and a changed value only reaches code
''' that is rebuilt against this class.
''' </summary>
Public Class AppInfoConstants

    ' Dry off the XPaths below, we need not know the specific section name
    ' when accessing AppInfo's GetValue, SetValue and IsPresent methods

    Public Const o_AppName As String = "Name"
    ''' <summary>
    ''' These general names carry no section path. XML element names match exactly and
    ''' case-sensitively, so the stored text must be spelled as it is here, not as the identifier is
    ''' spelled.
    ''' </summary>
    Public Const o_Directory As String = "Directory"
    Public Const o_Namespace As String = "Namespace"
    Public Const o_OriginalVersion As String = "OriginalVersion"
    ''' <summary>
    ''' The stored text contains an underscore ("Short_Name") that the identifier lacks, so a search
    ''' by element name has to use the value.
    ''' </summary>
    Public Const o_ShortName As String = "Short_Name"
    Public Const o_Version As String = "Version"
    Public Const o_VirtualDirectory As String = "VirtualDirectory"

    Public Const o_Theme As String = "Theme"
    Public Const o_CodeLanguage As String = "CodeLanguage"
    Public Const o_FrameworkVersion As String = "FrameworkVersion"
    Public Const o_CompilerValue As String = "CompilerValue"
    Public Const o_SolutionFileValue As String = "SolutionFileValue"
    Public Const o_GenerateStoredProcedures As String = "GenerateStoredProcedures"
    Public Const o_GenerateEntityFramework As String = "GenerateEntityFramework"
    Public Const o_ConnectionStringFromAD As String = "ConnectionStringFromAD"
    Public Const o_RolesTable As String = "RolesTable"
    Public Const o_AlwaysBuildAndRun As String = "AlwaysBuildAndRun"
    Public Const o_RegenerateAll As String = "RegenerateAll"
    Public Const o_RegenerateFilesOlderThan As String = "RegenerateFilesOlderThan"
    Public Const o_DefaultMenuLocation As String = "DefaultMenuLocation"
    Public Const o_DefaultMobileMenuLocation As String = "DefaultMobileMenuLocation"
    Public Const o_DefaultMenuStyle As String = "DefaultMenuStyle"
    Public Const o_DefaultMobileMenuStyle As String = "DefaultMobileMenuStyle"
    Public Const o_DefaultMasterPage As String = "DefaultMasterPage"
    Public Const o_DefaultMobileMasterPage As String = "DefaultMobileMasterPage"
    Public Const o_DefaultMenuType As String = "DefaultMenuType"
    Public Const o_GenerateMSIInstaller As String = "GenerateMSIInstaller"
    Public Const o_PublishToLocalServer As String = "PublishToLocalServer"
    Public Const o_SharePointInstaller As String = "SharePointInstaller"
    Public Const o_PublishToCloud As String = "PublishToCloud"
    Public Const o_DefaultDeploymentFolder As String = "DefaultDeploymentFolder"
    Public Const o_DefaultLocalServer As String = "DefaultLocalServer"
    Public Const o_FTPServerPath As String = "FTPServerPath"
    Public Const o_FTPUser As String = "FTPUser"
    Public Const o_LayoutFileLocation As String = "LayoutFileLocation"
    Public Const o_EventHandlersLocation As String = "EventHandlersLocation"
    Public Const o_GenerateSearchForCode As String = "GenerateSearchForCode"

    'Native applications properties
    Public Const o_GenerateAndroidApplication As String = "GenerateAndroidApplication"
    Public Const o_AndroidURL As String = "AndroidURL"

    ''' <summary>
    ''' This path goes three levels deep, and its prefix repeats the text of p_AndroidAppProperties
    ''' as a literal instead of referencing it. The same is true of p_AndroidAppIconProperties and
    ''' p_AndroidLogoProperties. Renaming the Android section therefore means editing all four
    ''' strings by hand.
    ''' </summary>
    Public Const p_AndroidKeyGenerationOptions As String = "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions"

    'Android app options
    Public Const o_AndroidAppProperties As String = "AndroidAppProperties"
    ''' <summary>
    ''' This value contains spaces, so it is not a valid XML element name and cannot be used as a
    ''' step in any of the paths in this class, unlike the o_AndroidAppProperties name below it.
    ''' </summary>
    Public Const o_AndroidAppPropertiesDisplayName As String = "Android Application Properties"
    Public Const o_AndroidSDK As String = "AndroidSDK"

    ' Native Apps Options
    Public Const o_AndroidAppName As String = "AndroidAppName"
    ''' <summary>
    ''' Evaluates to "GeneralAppOptions/AndroidAppProperties", which is p_GeneralAppOptions followed
    ''' by the o_AndroidAppProperties text, though it is written out literally here.
    ''' </summary>
    Public Const p_AndroidAppProperties As String = "GeneralAppOptions/AndroidAppProperties"

    ' Native Apps Icons And Logo
    Public Const p_AndroidAppIconProperties As String = "GeneralAppOptions/AndroidAppProperties/AndroidAppIcon"

    ''' <summary>
    ''' "MessageNoInternet" is also the value of o_iOSMessageNoInternet. The two names cannot be
    ''' told apart by their text alone; only the section they are read from separates them.
    ''' </summary>
    Public Const o_AndroidMessageNoInternet As String = "MessageNoInternet"
    ''' <summary>
    ''' o_AndroidUserLocation, o_AndroidRequiresUserLoc and o_iOSRequiresUserLoc all hold
    ''' "UserLocation", so any of them matches the same element. Changing one of them alone makes it
    ''' stop matching the others.
    ''' </summary>
    Public Const o_AndroidUserLocation As String = "UserLocation"

    Public Const o_AndroidRequiresUserLoc As String = "UserLocation"
    ''' <summary>
    ''' "VersionName" is shared with o_iOSVersionName, so the platform is distinguished only by the
    ''' section path.
    ''' </summary>
    Public Const o_AndroidVersionName As String = "VersionName"
    Public Const o_AndroidVersionCode As String = "VersionCode"
    Public Const o_AndroidTargetSDKVersion As String = "TargetSDKVersion"

    Public Const p_AndroidLogoProperties As String = "GeneralAppOptions/AndroidAppProperties/AndroidLogo"
    ''' <summary>
    ''' Holds the same text as o_BackgroundColor in the charts group further down, so both constants
    ''' match the same element name.
    ''' </summary>
    Public Const o_AndroidBackgroundColor As String = "BackgroundColor"

    ''' <summary>
    ''' The four logo names and the four icon names below differ only by the density word in their
    ''' text. Each one is a separate key, and all eight must match the stored element names exactly.
    ''' </summary>
    Public Const o_AndroidLogoM As String = "AppLogoMedium"
    Public Const o_AndroidLogoHD As String = "AppLogoHighDensity"
    Public Const o_AndroidLogoEHD As String = "AppLogoExtraHighDensity"
    Public Const o_AndroidLogoEEHD As String = "AppLogoExtraExtraHighDensity"

    Public Const o_AndroidIconM As String = "AppIconMedium"
    Public Const o_AndroidIconHD As String = "AppIconHighDensity"
    Public Const o_AndroidIconEHD As String = "AppIconExtraHighDensity"
    Public Const o_AndroidIconEEHD As String = "AppIconExtraExtraHighDensity"

    Public Const p_AndroidURL As String = ""
    Public Const p_AndroidSDK As String = ""

    'AndroidKeyGenerations
    Public Const o_AndroidKeyPassword As String = "Password"
    Public Const o_AndroidKeyAlias As String = "KeyAlias"
    Public Const o_AndroidCommonName As String = "CommonName"
    Public Const o_AndroidOrgUnit As String = "OrganizationUnit"
    Public Const o_AndroidOrganizationName As String = "OrganizationName"
    Public Const o_AndroidLocalityName As String = "LocalityName"
    Public Const o_AndroidStateName As String = "StateName"
    Public Const o_AndroidCountryCode As String = "CountryCode"

    'iOS applications properties
    Public Const o_GenerateiOSApplication As String = "GenerateiOSApplication"

    'iOS app options
    Public Const p_iOSAppProperties As String = "GeneralAppOptions/iOSAppProperties"
    ''' <summary>
    ''' A bare name with no section path, parallel to o_AndroidURL.
    ''' </summary>
    Public Const o_iOSURL As String = "iOSURL"

    Public Const p_iOSURL As String = ""

    ''' <summary>
    ''' Like the Android display name, this value contains spaces, so it cannot serve as an XML
    ''' element name or path step.
    ''' </summary>
    Public Const o_iOSAppPropertiesDisplayName As String = "iOS Application Properties"
    Public Const o_iOSAppProperties As String = "iOSAppProperties"
    Public Const o_iOSAppName As String = "iOSAppName"

    Public Const o_iOSMessageNoInternet As String = "MessageNoInternet"
    Public Const o_iOSRequiresUserLoc As String = "UserLocation"

    Public Const o_iOSVersionName As String = "VersionName"

    ''' <summary>
    ''' These three iOS image sections repeat the "GeneralAppOptions/iOSAppProperties" prefix as
    ''' literal text. The logo path ends in "iOSLaunchImage", which differs from its identifier, so
    ''' code that matches elements must use the value.
    ''' </summary>
    Public Const p_iOSLogoProperties As String = "GeneralAppOptions/iOSAppProperties/iOSLaunchImage"
    Public Const p_iOSIconProperties As String = "GeneralAppOptions/iOSAppProperties/iOSAppIcon"
    Public Const p_iOSSpotlightIconProperties As String = "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons"

    ''' <summary>
    ''' Each launch image name encodes its pixel size. Pairs such as 768x1024 and 1024x768 are
    ''' distinct keys, so a portrait size and its landscape counterpart are stored separately.
    ''' </summary>
    Public Const o_iOSLaunchImage320x480 As String = "LaunchImage320x480"
    Public Const o_iOSLaunchImage640x960 As String = "LaunchImage640x960"
    Public Const o_iOSLaunchImage640x1136 As String = "LaunchImage640x1136"
    Public Const o_iOSLaunchImage768x1024 As String = "LaunchImage768x1024"
    Public Const o_iOSLaunchImage1536x2048 As String = "LaunchImage1536x2048"
    Public Const o_iOSLaunchImage1024x768 As String = "LaunchImage1024x768"
    Public Const o_iOSLaunchImage2048x1536 As String = "LaunchImage2048x1536"

    ''' <summary>
    ''' Seven app icon sizes, each with its own key. Adding a size means adding a constant here with
    ''' a name that matches the stored element.
    ''' </summary>
    Public Const o_iOSAppIcon57x57 As String = "AppIcon57x57"
    Public Const o_iOSAppIcon114x114 As String = "AppIcon114x114"
    Public Const o_iOSAppIcon120x120 As String = "AppIcon120x120"
    Public Const o_iOSAppIcon72x72 As String = "AppIcon72x72"
    Public Const o_iOSAppIcon144x144 As String = "AppIcon144x144"
    Public Const o_iOSAppIcon76x76 As String = "AppIcon76x76"
    Public Const o_iOSAppIcon152x152 As String = "AppIcon152x152"

    ''' <summary>
    ''' Six spotlight icon sizes follow the same pattern as the app icons: one key per pixel size,
    ''' matched exactly.
    ''' </summary>
    Public Const o_iOSAppSpotlightIcon29x29 As String = "SpotlightIcon29x29"
    Public Const o_iOSAppSpotlightIcon58x58 As String = "SpotlightIcon58x58"
    Public Const o_iOSAppSpotlightIcon80x80 As String = "SpotlightIcon80x80"
    Public Const o_iOSAppSpotlightIcon50x50 As String = "SpotlightIcon50x50"
    Public Const o_iOSAppSpotlightIcon100x100 As String = "SpotlightIcon100x100"
    Public Const o_iOSAppSpotlightIcon40x40 As String = "SpotlightIcon40x40"

    ''' <summary>
    ''' These root names are reused as path steps throughout the class. For example,
    ''' p_GeneralAppOptions &amp; "/" &amp; p_WebPageOptions gives p_GenAppOptionSection,
    ''' "GeneralAppOptions/WebPageOptions", and the same web and mobile names also appear under the
    ''' NewPageOptions root.
    ''' </summary>
    Public Const p_NewPageOptions As String = "NewPageOptions"
    Public Const p_GeneralAppOptions As String = "GeneralAppOptions"
    Public Const p_WebPageOptions As String = "WebPageOptions"
    Public Const p_MobilePageOptions As String = "MobilePageOptions"

    Public Const p_PagesToCreate As String = "PagesToCreate"

    'App Options xml Section
    Public Const p_PageOptionsSection As String = "PageOptions"

    'Page Options xml Section
    Public Const p_FieldToExcluded As String = p_NewPageOptions & "/PageCommonOptions/" & "FieldsToExclude"
    ''' <summary>
    ''' This line refers to o_ModernLabelsInRepeaters, which is declared further down in the tablet
    ''' block. Visual Basic resolves constants regardless of declaration order as long as there is
    ''' no cycle, so the value is "NewPageOptions/PageCommonOptions/ModernLabelsInRepeaters".
    ''' </summary>
    Public Const p_ModernLabelsInRepeaters As String = p_NewPageOptions & "/PageCommonOptions/" & o_ModernLabelsInRepeaters
    Public Const p_ModernMaxSorts As String = p_NewPageOptions & "/PageCommonOptions"
    ''' <summary>
    ''' Built from o_MaxNameWidth at the end of the class, giving
    ''' "NewPageOptions/PageCommonOptions/MaxNameWidth". Changing that constant's text changes this
    ''' path as well.
    ''' </summary>
    Public Const p_MaxNameWidth As String = p_NewPageOptions & "/PageCommonOptions/" & o_MaxNameWidth
    ''' <summary>
    ''' Evaluates to "NewPageOptions/WebPageOptions/PagesToCreate". The mobile and tablet versions
    ''' swap only the middle step, for example "NewPageOptions/MobilePageOptions/PagesToCreate".
    ''' </summary>
    Public Const p_PagesToCreateSection As String = p_NewPageOptions & "/" & p_WebPageOptions & "/" & p_PagesToCreate
    Public Const p_MobilePagesToCreateSection As String = p_NewPageOptions & "/" & p_MobilePageOptions & "/" & p_PagesToCreate
    ''' <summary>
    ''' This path is rooted at p_NewAppOptions, which is declared further down, and not at
    ''' p_NewPageOptions. It gives "NewAppOptions/MobilePageControls/Formatting", which sits under
    ''' the same prefix as p_MobileMenuSection.
    ''' </summary>
    Public Const p_MobilePagesFormattingSection As String = p_NewAppOptions & "/" & "MobilePageControls" & "/" & "Formatting"
    ''' <summary>
    ''' Both this path and p_SharePointMasterPagesSection evaluate to "NewPageOptions/MasterPages",
    ''' so they address the same section.
    ''' </summary>
    Public Const p_MasterPageSection As String = p_NewPageOptions & "/" & o_MasterPages
    ''' <summary>
    ''' This name has no root prefix, unlike the sections around it, so it is a single step rather
    ''' than a full path.
    ''' </summary>
    Public Const p_SharePointSpecificSection As String = "SharePointSpecificOptions"
    Public Const p_SharePointMasterPagesSection As String = p_NewPageOptions & "/" & o_MasterPages

    ''' <summary>
    ''' Gives "NewPageOptions/Table/ShowTable/Parent". The Filters and TableButtons paths below
    ''' append to it, so changing it moves all of them together.
    ''' </summary>
    Public Const p_PageShowParent As String = p_NewPageOptions & "/Table/ShowTable/Parent"
    Public Const p_PageEditParent As String = p_NewPageOptions & "/Table/EditTable/Parent"
    Public Const p_PageShowFilters As String = p_PageShowParent & "/Filters"

    'page view and edit filters
    Public Const p_PageViewAndEditFilters As String = p_NewPageOptions & "/" & p_WebPageOptions & "/" & o_DataEntryForms & "/" & "AddRecord" & "/" & o_ShowManyToMany_Child & "/Filters"
    Public Const p_PageViewAndEdit As String = p_NewPageOptions & "//" & p_WebPageOptions & "/" & o_DataEntryForms & "/AddRecord/" & o_ShowManyToMany_Child

    ''' <summary>
    ''' Mirrors the show-side path: "NewPageOptions/Table/EditTable/Parent/Filters".
    ''' </summary>
    Public Const p_PageEditFilters As String = p_PageEditParent & "/Filters"
    Public Const p_PageShowButtons As String = p_PageShowParent & "/TableButtons"
    Public Const p_PageEditButtons As String = p_PageEditParent & "/TableButtons"

    ''' <summary>
    ''' The web and mobile general sections are the bases for the header, controls, rich-text and
    ''' toolbar paths that follow. For example, p_MobilePageHeaderSection becomes
    ''' "GeneralAppOptions/MobilePageOptions/PageHeader".
    ''' </summary>
    Public Const p_GenAppOptionSection As String = p_GeneralAppOptions & "/" & p_WebPageOptions
    Public Const p_MobileGenAppOptionSection As String = p_GeneralAppOptions & "/" & p_MobilePageOptions
    Public Const p_PageHeaderSection As String = p_GenAppOptionSection & "/PageHeader"
    Public Const p_MobilePageHeaderSection As String = p_MobileGenAppOptionSection & "/PageHeader"
    Public Const p_PageControlsSection As String = p_GenAppOptionSection & "/PageControls"
    Public Const p_MobilePageControlsSection As String = p_MobileGenAppOptionSection & "/PageControls"
    ''' <summary>
    ''' The large list selector and popup image sections exist only under the web section in this
    ''' class, with no mobile counterpart.
    ''' </summary>
    Public Const p_LLSSection As String = p_GenAppOptionSection & "/LargeListSelectorControls"
    Public Const p_PopupImageControlsSection As String = p_GenAppOptionSection & "/PopupImageControls"
    ''' <summary>
    ''' Evaluates to exactly the same text as p_MobilePageControlsSection,
    ''' "GeneralAppOptions/MobilePageOptions/PageControls", so both constants name one section.
    ''' </summary>
    Public Const p_ImagePercentSize As String = p_MobileGenAppOptionSection & "/PageControls"

    'TextControls
    Public Const p_TextControlsSection As String = p_GeneralAppOptions & "/TextControls"
    ''' <summary>
    ''' The mobile text controls section sits directly under GeneralAppOptions as
    ''' "GeneralAppOptions/MobileTextControls", not under MobilePageOptions. Mobile rich-text
    ''' controls, by contrast, are placed under MobilePageOptions.
    ''' </summary>
    Public Const p_MobileTextControlsSection As String = p_GeneralAppOptions & "/MobileTextControls"
    ''' <summary>
    ''' The popup text controls section hangs under the web section, giving
    ''' "GeneralAppOptions/WebPageOptions/PopupTextControls".
    ''' </summary>
    Public Const p_PopupTextControlsSection As String = p_GenAppOptionSection & "/PopupTextControls"
    Public Const p_SearchControlsSection As String = p_GeneralAppOptions & "/SearchControls"
    Public Const p_SecuritySection As String = p_GeneralAppOptions & "/Security"
    Public Const p_ROICalculation As String = p_GeneralAppOptions & "/ROICalculation"
    Public Const p_Geolocation As String = p_GeneralAppOptions & "/Geolocation"
    Public Const p_RTEControlsSection As String = p_GenAppOptionSection & "/RichTextEditorControls"
    Public Const p_MobileRTEControlsSection As String = p_MobileGenAppOptionSection & "/RichTextEditorControls"
    Public Const p_SignInPageSection As String = p_GeneralAppOptions & "/SignInPage"
    ''' <summary>
    ''' Gives "GeneralAppOptions/WebPageOptions/ExportThreshold".
    ''' </summary>
    Public Const p_ExportThreshold As String = p_GenAppOptionSection & "/ExportThreshold"

    'Charts
    Public Const p_ChartsGeneralAppOptionSection As String = p_GeneralAppOptions & "/ChartsConfiguration"
    ''' <summary>
    ''' These chart paths spell "/WebPageOptions/" as literal text instead of using
    ''' p_WebPageOptions. The resulting text is identical, but renaming that constant would not
    ''' update these five paths.
    ''' </summary>
    Public Const p_ChartsNewPageOptionSection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration"
    Public Const p_ChartsTitleSection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration/Title"
    Public Const p_ChartsDisplaySection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration/Display"
    Public Const p_ChartsLabelSection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration/Label"
    Public Const p_ChartsInsideRepeaterSection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration/InsideRepeater"
    Public Const p_ChartsOutsideRepeaterSection As String = p_NewPageOptions & "/WebPageOptions/ChartsConfiguration/OutsideRepeater"
    ''' <summary>
    ''' The fonts section is rooted under GeneralAppOptions, while the title, display, label and
    ''' repeater chart sections are rooted under NewPageOptions.
    ''' </summary>
    Public Const p_ChartsFontsSection As String = p_GeneralAppOptions & "/ChartsConfiguration/Fonts"

    ''' <summary>
    ''' Gives "GeneralAppOptions/MobilePageOptions/PageControls/MaximumImageSize". The web version
    ''' below differs only in its second step.
    ''' </summary>
    Public Const p_MaximumMobileImageSize As String = p_MobileGenAppOptionSection & "/PageControls/MaximumImageSize"
    Public Const p_MaximumWebImageSize As String = p_GenAppOptionSection & "/PageControls/MaximumImageSize"
    ''' <summary>
    ''' These three bare names carry no path. "InsideRepeater" and "OutsideRepeater" are also the
    ''' final steps of the chart repeater sections above.
    ''' </summary>
    Public Const p_ImageWidthInsideRepeaterSection As String = "InsideRepeater"
    Public Const p_ImageWidthOutsideRepeaterSection As String = "OutsideRepeater"
    Public Const p_ImageWidthInsideGalleryRepeaterSection As String = "InsideGalleryRepeater"

    'Menu xml section
    Public Const p_NewAppOptions As String = "NewAppOptions"
    ''' <summary>
    ''' Gives "NewAppOptions/WebPageControls". The mobile version ends in "MobilePageControls",
    ''' which is also the middle step of p_MobilePagesFormattingSection.
    ''' </summary>
    Public Const p_MenuSection As String = p_NewAppOptions & "/WebPageControls"
    Public Const p_MobileMenuSection As String = p_NewAppOptions & "/MobilePageControls"

    ''' <summary>
    ''' These are single-step names. "Parent" is the same text as the last step of p_PageShowParent
    ''' and p_PageEditParent.
    ''' </summary>
    Public Const p_Parent As String = "Parent"
    Public Const p_Child As String = "Child"
    Public Const p_Parent1 As String = "Parent1"
    Public Const p_Grandparent As String = "Grandparent"

    ''' <summary>
    ''' "TableButtons" and "Filters" are the same text as the last steps of p_PageShowButtons and
    ''' p_PageShowFilters, and of their edit-side counterparts.
    ''' </summary>
    Public Const p_TableRowButtons As String = "TableRowButtons"
    Public Const p_TableButtons As String = "TableButtons"
    Public Const p_Filters As String = "Filters"
    Public Const p_PageButtons As String = "PageButtons"

    Public Const p_PageLinks As String = "PageLinks"

    ''' <summary>
    ''' These are single-step category names with no root.
    ''' </summary>
    Public Const p_DataDisplayPages As String = "DataDisplayPages"
    Public Const p_DataEntryPages As String = "DataEntryPages"
    Public Const p_ReportPages As String = "ReportPages"

    Public Const o_ApplicationType As String = "ApplicationType"
    Public Const o_SharePointType As String = "SharePointType"

    Public Const o_PageFooter As String = "PageFooter"
    Public Const o_PageHeader As String = "PageHeader"

    Public Const o_AddRecordDropDown As String = "AddRecordDropDown"
    Public Const o_ColumnHeadings As String = "ColumnHeadings"

    Public Const o_PanelHeading As String = "PanelHeading"

    Public Const o_PaginationControl As String = "PaginationControl"

    Public Const o_PanelStyle As String = "PanelStyle"

    Public Const o_InitialRowDisplayStyle As String = "InitialRowDisplayStyle"
    Public Const o_RowDisplayAction As String = "RowDisplayAction"

    ''' <summary>
    ''' Hyphens are allowed in XML element names, so these values work as path steps. Note the exact
    ''' casing "Labelon", which must match the stored element names.
    ''' </summary>
    Public Const o_ShowRecordLabelOnSide As String = "ShowRecord-LabelonSide"
    Public Const o_ShowRecordLabelOnTop As String = "ShowRecord-LabelonTop"
    Public Const o_ShowTable As String = "ShowTable"
    Public Const o_ShowTableScrolling As String = "ShowTable-Scrolling"
    ''' <summary>
    ''' The values end in "Record" ("ShowSelectRecord", "ShowSearchRecord") even though the
    ''' identifiers end in Page. The edit-side pair below follows the same pattern.
    ''' </summary>
    Public Const o_ShowSelectPage As String = "ShowSelectRecord"
    Public Const o_ShowSearchPage As String = "ShowSearchRecord"
    Public Const o_TableInsideTable As String = "TableInsideTable"
    Public Const o_AddRecordLabelOnSide As String = "AddRecord-LabelonSide"
    Public Const o_AddRecordLabelOnTop As String = "AddRecord-LabelonTop"
    Public Const o_EditRecordLabelOnSide As String = "EditRecord-LabelonSide"
    Public Const o_EditRecordLabelOnTop As String = "EditRecord-LabelonTop"
    ''' <summary>
    ''' "EditTable" and "ShowTable" are the same text as the steps used inside p_PageEditParent and
    ''' p_PageShowParent, which write those steps as literals.
    ''' </summary>
    Public Const o_EditTable As String = "EditTable"
    Public Const o_EditTableScrolling As String = "EditTable-Scrolling"
    Public Const o_EditSelectPage As String = "EditSelectRecord"
    Public Const o_EditSearchPage As String = "EditSearchRecord"

    Public Const o_NewButton As String = "NewButton"
    Public Const o_AddButton As String = "AddButton"
    Public Const o_EditButton As String = "EditButton"
    Public Const o_CopyButton As String = "CopyButton"
    Public Const o_RowExpandCollapseRowButton As String = "RowExpandCollapseRowButton"
    ''' <summary>
    ''' The stored text is "RowUpdatePanelsButton", and o_PDFReport below stores "PDFButton", so
    ''' search the stored element names by value, not by identifier.
    ''' </summary>
    Public Const o_UpdatePanelsButton As String = "RowUpdatePanelsButton"
    Public Const o_DeleteButton As String = "DeleteButton"
    Public Const o_PDFReport As String = "PDFButton"
    Public Const o_WordButton As String = "WordButton"
    Public Const o_ExportExcelButton As String = "ExportExcelButton"
    Public Const o_ExportButton As String = "ExportButton"
    Public Const o_RefreshButton As String = "RefreshButton"
    Public Const o_ResetButton As String = "ResetButton"
    Public Const o_SaveButton As String = "SaveButton"

    Public Const o_RowViewButton As String = "RowViewButton"
    Public Const o_RowEditButton As String = "RowEditButton"
    Public Const o_RowCopyButton As String = "RowCopyButton"
    Public Const o_RowDeleteButton As String = "RowDeleteButton"
    Public Const o_RowSelectionCheckbox As String = "RowSelectionCheckbox"
    Public Const o_ImportButton As String = "ImportButton"

    Public Const o_FieldFilters As String = "FieldFilters"
    Public Const o_FieldFilterType As String = "FieldFilterType"
    Public Const o_ColumnSorting As String = "ColumnSorting"
    ''' <summary>
    ''' The identifier contains an extra letter, but the stored text is "PanelsLocation".
    ''' </summary>
    Public Const o_PanelslLocation As String = "PanelsLocation"

    Public Const o_RelationshipType As String = "RelationshipType"
    Public Const o_PageSize As String = "PageSize"
    Public Const o_NumberOfColumns As String = "NumberOfColumns"
    Public Const o_NumberOfColumnsForGallerywithOverlaidText As String = "NumberOfColumnsForGallerywithOverlaidText"
    Public Const o_SearchControl As String = "SearchControl"
    Public Const o_NumberOfDetailTables As String = "NumberOfDetailTables"
    Public Const o_ChildPanelLayout As String = "ChildPanelLayout"
    Public Const o_LinkForeignKey As String = "LinkForeignKey"
    Public Const o_LinkShowRecord As String = "LinkShowRecord"
    Public Const o_ExpandCollapse As String = "ExpandCollapse"
    Public Const o_ShowRecordEditButton As String = "ShowRecordEditButton"
    Public Const o_ShowRecordDeleteButton As String = "ShowRecordDeleteButton"
    Public Const o_SaveAndNewButton As String = "SaveAndNewButton"
    Public Const o_HideDataUntilSearched As String = "HideDataUntilSearched"
    Public Const o_ShowFilterType As String = "ShowFilterType"

    Public Const o_ImageFieldPopup As String = "ImageFieldPopup"
    Public Const o_MaximumImageSize As String = "MaximumImageSize"
    Public Const o_ThumbnailSize As String = "ThumbnailSize"
    Public Const o_DisplayPopupForStringField As String = "DisplayPopupForStringField"
    Public Const o_DisplayPopupThreshold As String = "DisplayPopupThreshold"

    Public Const o_EncryptURL As String = "EncryptURL"

    Public Const o_TableFieldsLayout As String = "TableFieldsLayout"
    Public Const o_FieldsLayout As String = "FieldsLayout"
    ''' <summary>
    ''' The stored text carries a "Panel" prefix ("PanelFieldOrder", "PanelFieldDirection") that the
    ''' identifiers lack.
    ''' </summary>
    Public Const o_FieldOrder As String = "PanelFieldOrder"
    Public Const o_FieldDirection As String = "PanelFieldDirection"
    Public Const o_ContentPlaceHolderID As String = "ContentPlaceHolderID"

    Public Const o_ThresholdValue As String = "ThresholdValue"
    Public Const o_UsePalette As String = "UsePalette"
    Public Const o_CustomProperties As String = "CustomProperties"

    Public Const o_ShowTitle As String = "ShowTitle"
    Public Const o_ShowXAxisTitle As String = "ShowXAxisTitle"
    Public Const o_ShowYAxisTitle As String = "ShowYAxisTitle"
    Public Const o_DisplayDataValuesOnChart As String = "DisplayDataValuesOnChart"
    Public Const o_IncludeRemainder As String = "IncludeRemainder"
    Public Const o_ShowValuesAs As String = "ShowValuesAs"
    Public Const o_SortValues As String = "SortValues"
    Public Const o_XAxisLabelOrientation As String = "XAxisLabelOrientation"
    Public Const o_IndexLabelLocation As String = "IndexLabelLocation"
    Public Const o_ShowInsideChart As String = "ShowInsideChart"
    Public Const o_InsideRepeaterHeight As String = "InsideRepeaterHeight"
    Public Const o_InsideRepeaterWidth As String = "InsideRepeaterWidth"
    Public Const o_OutsideRepeaterHeight As String = "OutsideRepeaterHeight"
    Public Const o_OutsideRepeaterWidth As String = "OutsideRepeaterWidth"
    Public Const o_Color As String = "Color"
    ''' <summary>
    ''' The stored text is "GridColor", and o_ForeColor below stores "FontColor". Element matching
    ''' always uses the value.
    ''' </summary>
    Public Const o_GrigColor As String = "GridColor"
    Public Const o_BackgroundColor As String = "BackgroundColor"
    Public Const o_FontType As String = "FontType"
    Public Const o_ForeColor As String = "FontColor"
    Public Const o_ColorPalette As String = "ColorPalette"
    Public Const o_DetailPanelType As String = "DetailPanelType"

    ''' <summary>
    ''' Several of these names also appear as path steps. o_DataEntryForms and
    ''' o_ShowManyToMany_Child feed p_PageViewAndEditFilters, and o_MasterPages feeds
    ''' p_MasterPageSection, so changing their text moves those paths too.
    ''' </summary>
    Public Const o_ChartsConfiguration As String = "ChartsConfiguration"
    Public Const o_DataEntryForms As String = "DataEntryForms"
    Public Const o_Reports As String = "Reports"
    Public Const o_ShowManyToMany_Child As String = "ShowManyToMany_Child"
    Public Const o_PageCommonOptions As String = "PageCommonOptions"
    Public Const o_MasterPages As String = "MasterPages"

    ''' <summary>
    ''' These two have no o_ or p_ prefix.
    ''' </summary>
    Public Const ManyToMany As String = "ManyToMany"
    Public Const OneToMany As String = "OneToMany"

    '************************* Tablet *******************************
    Public Const o_DefaultTabletMenuLocation As String = "DefaultTabletMenuLocation"
    ''' <summary>
    ''' The tablet block mirrors the mobile one. Its paths swap in "TabletPageOptions" or
    ''' "TabletPageControls" as the middle step, and some of its leaf names are shared with the web
    ''' and mobile constants.
    ''' </summary>
    Public Const o_DefaultTabletMenuStyle As String = "DefaultTabletMenuStyle"
    Public Const o_DefaultTabletMasterPage As String = "DefaultTabletMasterPage"
    ''' <summary>
    ''' p_ModernLabelsInRepeaters, near the top of the class, is built from this constant even
    ''' though this declaration comes later.
    ''' </summary>
    Public Const o_ModernLabelsInRepeaters As String = "ModernLabelsInRepeaters"
    'App Options xml Section
    Public Const p_TabletPageOptions As String = "TabletPageOptions"

    'Page Options xml Section
    Public Const p_TabletPagesToCreateSection As String = p_NewPageOptions & "/" & p_TabletPageOptions & "/" & p_PagesToCreate
    ''' <summary>
    ''' Gives "NewAppOptions/TabletPageControls/Formatting", which sits under the same prefix as
    ''' p_TabletMenuSection.
    ''' </summary>
    Public Const p_TabletPagesFormattingSection As String = p_NewAppOptions & "/" & "TabletPageControls" & "/" & "Formatting"

    'App Options xml Section
    Public Const p_TabletGenAppOptionSection As String = p_GeneralAppOptions & "/" & p_TabletPageOptions
    ''' <summary>
    ''' Gives "GeneralAppOptions/TabletPageOptions/PageHeader". The controls path below uses the
    ''' same base.
    ''' </summary>
    Public Const p_TabletPageHeaderSection As String = p_TabletGenAppOptionSection & "/PageHeader"
    Public Const p_TabletPageControlsSection As String = p_TabletGenAppOptionSection & "/PageControls"
    ''' <summary>
    ''' Evaluates to exactly the same text as p_TabletPageControlsSection, so both constants name
    ''' one section.
    ''' </summary>
    Public Const p_TabletImagePercentSize As String = p_TabletGenAppOptionSection & "/PageControls"

    'TextControls
    Public Const p_TabletTextControlsSection As String = p_GeneralAppOptions & "/TabletTextControls"
    ''' <summary>
    ''' Gives "GeneralAppOptions/TabletPageOptions/RichTextEditorControls".
    ''' </summary>
    Public Const p_TabletRTEControlsSection As String = p_TabletGenAppOptionSection & "/RichTextEditorControls"

    ''' <summary>
    ''' Gives "GeneralAppOptions/TabletPageOptions/PageControls/MaximumImageSize".
    ''' </summary>
    Public Const p_MaximumTabletImageSize As String = p_TabletGenAppOptionSection & "/PageControls/MaximumImageSize"

    'Menu xml section
    Public Const p_TabletMenuSection As String = p_NewAppOptions & "/TabletPageControls"

    'Top level MasterPegaes
    Public Const o_DefaultTopMasterPageTablet As String = "DefaultTopLevelMasterPageTablet"
    ''' <summary>
    ''' "LimitTextOnPage" is also the value of o_LimitTextOnPage and o_LimitTextOnPageMobile. The
    ''' three can only be told apart by the section they are read from.
    ''' </summary>
    Public Const o_LimitTextOnPageTablet As String = "LimitTextOnPage"

    ''' <summary>
    ''' Traced, this gives "GeneralAppOptions/TabletPageOptions/PageHeader/UpperToolBar", the tablet
    ''' counterpart of p_UpperToolBarSection.
    ''' </summary>
    Public Const p_TabletUpperToolBarSection As String = p_TabletGenAppOptionSection & "/PageHeader/UpperToolBar"

    ''' <summary>
    ''' These menu names carry no section path.
    ''' </summary>
    Public Const o_MenuItemNumber As String = "MenuItemNumber"
    Public Const o_MenuMoreHorizontal As String = "MenuMoreHorizontal"
    Public Const o_MenuMoreVertical As String = "MenuMoreVertical"
    Public Const o_MenuMoreVerticalMaximum As String = "MenuMoreVerticalMaximum"

    Public Const o_MenuStyle As String = "MenuStyle"
    Public Const o_MenuType As String = "MenuType"
    Public Const o_MenuControl As String = "MenuControl"

    '************************* Sharepoint *******************************
    Public Const o_UseSharePointDefaultMasterPage As String = "UseSharePointDefaultMasterPage"
    ''' <summary>
    ''' The stored text uses "TopLevel". The mobile variant appends "Mobile", and
    ''' o_DefaultTopMasterPageTablet appends "Tablet", so each is a distinct key.
    ''' </summary>
    Public Const o_DefaultTopMasterPage As String = "DefaultTopLevelMasterPage"
    Public Const o_DefaultTopMasterPageMobile As String = "DefaultTopLevelMasterPageMobile"

    '************************* PlaceHolder IDs **************************
    Public Const o_ContentPlaceHolderID_PlaceHolderPageTitle As String = "ContentPlaceHolderId_PlaceHolderPageTitle"
    ''' <summary>
    ''' The values spell "ContentPlaceHolderId" with a lowercase d, while the identifiers use ID.
    ''' XML names are case-sensitive, so the value is what must match. The format detection key
    ''' stores only "FormatDetection".
    ''' </summary>
    Public Const o_ContentPlaceHolderID_PlaceHolderMain As String = "ContentPlaceHolderId_PlaceHolderMain"
    Public Const o_ContentPlaceHolderID_PlaceHolderFormatDetection As String = "FormatDetection"
    Public Const o_AddScriptManager As String = "AddScriptManager"

    '****************************** Page Controls *******************************
    Public Const p_CommonPageControlSection As String = "PageControls"

    ''' <summary>
    ''' These page control names carry no path. p_CommonPageControlSection, the bare "PageControls",
    ''' is also the last step of the web, mobile and tablet controls sections.
    ''' </summary>
    Public Const o_MaximumListBoxSize As String = "MaximumListBoxSize"
    Public Const o_SmoothPanelUpdate As String = "SmoothPanelUpdate"
    Public Const o_IncrementDecrementButton As String = "IncrementDecrementButton"
    Public Const o_CalendarControl As String = "CalendarControl"

    ''' <summary>
    ''' "DisplayLargeListSelector" and "LargeListSelectorThreshold" are separate keys.
    ''' </summary>
    Public Const o_DisplayLargeListSelector As String = "DisplayLargeListSelector"
    Public Const o_LargeListSelectorThreshold As String = "LargeListSelectorThreshold"

    'Search controls
    Public Const o_AutoTypeahead As String = "AutoTypeahead"
    ''' <summary>
    ''' These search option names carry no path. p_SearchControlsSection,
    ''' "GeneralAppOptions/SearchControls", is the only search section defined here.
    ''' </summary>
    Public Const o_SearchFor As String = "SearchFor"
    Public Const o_DisplayMatchedText As String = "DisplayMatchedText"
    Public Const o_TypeaheadDelay As String = "TypeaheadDelay"
    Public Const o_MinimumCharacter As String = "MinimumCharacter"
    Public Const o_SuggestionListSize As String = "SuggestionListSize"
    Public Const o_WordSeparationCharacters As String = "WordSeparationCharacters"


    'RTE options
    Public Const o_RichTextEditorThreshold As String = "RichTextEditorThreshold"
    ''' <summary>
    ''' o_RichTextEditorThreshold and o_RichTextThreshold, just below, hold different text, so they
    ''' are two separate keys despite their similar identifiers.
    ''' </summary>
    Public Const o_RichTextEditor As String = "RichTextEditor"
    ''' <summary>
    ''' Record, table and labels-in-repeater rich-text sections all extend
    ''' "GeneralAppOptions/WebPageOptions/RichTextEditorControls". For example, the last gives
    ''' "GeneralAppOptions/WebPageOptions/RichTextEditorControls/RTETableControlsLabelsInRepeater".
    ''' </summary>
    Public Const p_RTERecordControlsSection As String = p_GenAppOptionSection & "/RichTextEditorControls/RTERecordControls"
    Public Const p_RTETableControlsSection As String = p_GenAppOptionSection & "/RichTextEditorControls/RTETableControls"
    Public Const p_RTETableControlsSectionLabelsInRepeater As String = p_GenAppOptionSection & "/RichTextEditorControls/RTETableControlsLabelsInRepeater"
    ''' <summary>
    ''' "Height" and "Width" are generic, so they only name a specific setting when read relative to
    ''' a section.
    ''' </summary>
    Public Const o_Height As String = "Height"
    Public Const o_Width As String = "Width"
    Public Const o_RichTextMenuToolbar As String = "RichTextMenuToolbar"
    Public Const o_RichTextEditorControls As String = "RichTextEditorControls"
    Public Const o_DisplayTextAs As String = "DisplayTextAs"
    Public Const o_RichTextThreshold As String = "RichTextThreshold"
    ''' <summary>
    ''' o_LimitTextOnPage and o_LimitTextOnPageMobile hold identical text, so they match the same
    ''' element.
    ''' </summary>
    Public Const o_LimitTextOnPage As String = "LimitTextOnPage"
    Public Const o_LimitTextOnPageMobile As String = "LimitTextOnPage"
    ''' <summary>
    ''' The stored text is "SkipNavigationLink".
    ''' </summary>
    Public Const o_SkipNavigLink As String = "SkipNavigationLink"

    'Page Header
    Public Const p_UpperToolBarSection As String = p_GenAppOptionSection & "/PageHeader/UpperToolBar"
    ''' <summary>
    ''' Gives "GeneralAppOptions/MobilePageOptions/PageHeader/UpperToolBar".
    ''' </summary>
    Public Const p_MobileUpperToolBarSection As String = p_MobileGenAppOptionSection & "/PageHeader/UpperToolBar"

    'UpperToolBar
    Public Const o_ShowSignInStatus As String = "ShowSignInStatus"
    ''' <summary>
    ''' These toolbar button names carry no path and are shared by the web, mobile and tablet
    ''' toolbar sections.
    ''' </summary>
    Public Const o_SetLanguageButton As String = "SetLanguageButton"
    Public Const o_SignInButton As String = "SignInButton"
    Public Const o_PrintPageButton As String = "PrintPageButton"
    Public Const o_SelectTheme As String = "SelectTheme"

    'Common Page Header
    Public Const p_CommonUpperToolBarSection As String = "PageHeader/UpperToolBar"
    ''' <summary>
    ''' These two common sections have no root. Prefixing them adds the missing part: for example,
    ''' p_GenAppOptionSection &amp; "/" &amp; p_CommonUpperToolBarSection yields the same text as
    ''' p_UpperToolBarSection.
    ''' </summary>
    Public Const p_CommonPageHeaderSection As String = "PageHeader"

    'Security elements
    Public Const o_ROIHourlyRate As String = "ROIHourlyRate"
    Public Const o_ROICodePageHours As String = "ROICodePageHours"
    Public Const o_ROIAspxPageHours As String = "ROIAspxPageHours"

    ''' <summary>
    ''' A bare name with no section path.
    ''' </summary>
    Public Const o_BrowserLocation As String = "BrowserLocation"

    ''' <summary>
    ''' These sign-in option names carry no path. p_SignInPageSection,
    ''' "GeneralAppOptions/SignInPage", is the sign-in section defined in this class.
    ''' </summary>
    Public Const o_RememberUserCheckbox As String = "RememberUserCheckbox"
    Public Const o_RememberPasswordCheckbox As String = "RememberPasswordCheckbox"
    Public Const o_SignInCheckBox As String = "SignInCheckBox"

    'Name Changes
    Public Const o_ModernMaxSorts As String = "ModernMaxSorts"
    ''' <summary>
    ''' p_MaxNameWidth, near the top of the class, is built from this constant, so editing its text
    ''' also changes that path.
    ''' </summary>
    Public Const o_MaxNameWidth As String = "MaxNameWidth"

End Class
