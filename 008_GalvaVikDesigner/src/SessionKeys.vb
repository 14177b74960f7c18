''' <summary>
''' String constants used as keys for named values: application details, component and named-query
''' state, designer paths and messages, and designer tracing and environment details. Writers and
''' readers of a value share one spelling through these constants, so changing a constant's text
''' changes the key itself.
''' </summary>
Public Class SessionKeys
Public Const AppShortName As String = "AppShortName"
Public Const AppCodeLanguage As String = "AppCodeLanguage"
Public Const AppDirectory As String = "AppDirectory"
Public Const AppVirtualDirectory As String = "AppVirtualDirectory"
Public Const AppNamespace As String = "AppNamespace"
''' <summary>
''' Key text does not always match the constant name; ComponentTable, for example, uses upper-case
''' text with underscores.
''' </summary>
Public Const ComponentTable As String = "COMPONENT_TABLE"

Public Const CdfComponentDef As String = "CDF_COMPONENT_DEF"
Public Const CdfFullName As String = "CDF_FULLNAME"

Public Const CurrentNamedQuery As String = "CURRENT_NAMED_QUERY"
Public Const NamedQueryUniqueID As String = "NamedQueryUniqueID"

Public Const DesignerLastDirectory As String = "DESIGNER_LAST_DIRECTORY"

Public Const VDirUserName As String = "VDIR_USER_NAME"
Public Const ImportVersionMismatchMessage As String = "IMPORT_VERSION_MSG"
Public Const SchemaManager As String = "SCHEMA_MANAGER"

'Designer Tracing Settings
Public Const DesignerTracingEnabled As String = "DesignerTracingEnabled"
''' <summary>
''' Most of these tracing and environment keys use the constant's own name as their text, but
''' CultureSettingsChanged does not.
''' </summary>
Public Const DesignerTracingURL As String = "DesignerTracingURL"
Public Const DesignerIPAddress As String = "DesignerIPAddress"
Public Const DesignerVersion As String = "DesignerVersion"
Public Const DesignerSubVersion As String = "DesignerSubVersion"
Public Const DesignerMachineName As String = "DesignerMachineName"
Public Const DesignerMAC As String = "DesignerMAC"
Public Const DesignerOS As String = "DesignerOS"
Public Const DesignerFramework As String = "DesignerFramework"
Public Const DesignerAccessVersion As String = "DesignerAccessVersion"
Public Const Designer As String = "Designer"
Public Const DesignerUICulture As String = "DesignerUICulture"
Public Const CultureSettingsChanged As String = "CULTURE_SETTINGS_CHANGED"
End Class
