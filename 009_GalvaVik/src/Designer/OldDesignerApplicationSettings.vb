' Holds the designer's preferences for the old project types in one shared instance, Current. The
' values are first copied from DesignerSettings.Current and then overridden by entries in a config
' file named after the application. ReInitialize does this loading through the private GetSetting,
' GetBooleanSetting and GetDateTimeSetting readers. Most property setters write straight back
' through UpdateSetting, which creates the file if needed, replaces the entry and saves. Entries
' that are missing or can't be parsed leave the copied value in place.
Imports GalvaVik.Shared
Imports System.Management
Imports System.Globalization

Namespace Designer

    ' This module is required to support the old DotNetProjects & Scripted project types.
    Friend Class OldDesignerApplicationSettings

        ''' <summary>
        ''' Runs once before the class is first used. VB runs the shared field initializers,
        ''' including the one that creates _Current, before this body, so ReInitialize already has
        ''' an instance to fill.
        ''' </summary>
        Shared Sub New()
            ReInitialize()
        End Sub

        ''' <summary>
        ''' Editor over the config file that was found. It is set to Nothing when the file is
        ''' missing, and UpdateSetting opens it later once it has created the file.
        ''' </summary>
        Private Shared _appSettingsEditor As AppSettingsEditor
        ''' <summary>
        ''' Assigned only when the application name is non-empty; UpdateSetting creates, opens and
        ''' saves this path.
        ''' </summary>
        Private Shared _filePath As String 'the full path to the config file
        ''' <summary>
        ''' The single instance that ReInitialize fills and that callers read and change.
        ''' </summary>
        Friend Shared ReadOnly Property Current() As OldDesignerApplicationSettings
            Get
                Return _Current
            End Get
        End Property


        Private Shared _Current As New OldDesignerApplicationSettings


        ''' <summary>
        ''' Works in two phases. First it copies the defaults from DesignerSettings.Current and
        ''' resets the tab, tree node, SP-compatibility and menu fields. Then, if the config file
        ''' exists, it overlays the file's values. It writes the backing fields directly, so loading
        ''' never triggers UpdateSetting or a save. Calling it again reloads everything.
        ''' </summary>
        Friend Shared Sub ReInitialize()
            Current._CodeLanguage = DesignerSettings.Current.CodeLanguage
            Current._CreateStdPagesOnLink = DesignerSettings.Current.CreateStdPagesOnLink
            Current._DatabaseType = DesignerSettings.Current.DatabaseType
            Current._DefaultSearchAndOneToMany = DesignerSettings.Current.DefaultSearchAndOneToMany
            Current._GenerateDateSelector = DesignerSettings.Current.GenerateDateSelector
            Current._GenerateLargeListSelector = DesignerSettings.Current.GenerateLargeListSelector
            Current._LastTabIndex = 0
            Current._LastTreeNode = Nothing
            Current._SQLServerSPCompatibility = Nothing
            Current._LayoutFileLocation = DesignerSettings.Current.LayoutFileLocation
            Current._StdPages = DesignerSettings.Current.StdPages
            Current._Theme = DesignerSettings.Current.Theme
            Current._DefaultMenuLocation = ""
            Current._GenerateStoredProcedures = DesignerSettings.Current.GenerateStoredProcedures
            Current._GenerateMSIInstaller = DesignerSettings.Current.GenerateMSIInstaller
            Current._FrameworkVersion = DesignerSettings.Current.FrameworkVersion
            Current._CompilerValue = DesignerSettings.Current.CompilerValue

            ' Looks in the "Source" location first and falls back to the root location. For an
            ' application named Shop, both lookups search for "Shop.config". With no application
            ' name, nothing is loaded and _filePath is left unchanged.
            Dim appName As String = ApplicationFunctions.GetApplicationName
            If Not IsNothing(appName) AndAlso appName.Length > 0 Then
                _filePath = GetApplicationPath("Source", ApplicationFunctions.GetApplicationName & ".config", "")
                If Not System.IO.File.Exists(_filePath) Then
                    _filePath = GetApplicationPath("", ApplicationFunctions.GetApplicationName & ".config", "")
                End If
                If System.IO.File.Exists(_filePath) Then
                    _appSettingsEditor = New AppSettingsEditor(_filePath)

                    ' The enum is parsed by name. An empty value skips the parse, and an unknown
                    ' name throws, which is swallowed, so the copied default stays. Only a
                    ' successful parse is pushed back into DesignerSettings.Current, which keeps
                    ' both holders on the same language.
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.CodeLanguage)) AndAlso GetSetting(DesignerSettings.ConfigurationKey.CodeLanguage).Length > 0 Then
                        Try
                            Current._CodeLanguage = CType([Enum].Parse(GetType(CodeLanguage), GetSetting(DesignerSettings.ConfigurationKey.CodeLanguage)), CodeLanguage)
                            DesignerSettings.Current.CodeLanguage = Current.CodeLanguage
                        Catch
                        End Try
                    End If
                    ' Each flag passes its current value as the default, so a missing or
                    ' unparsable entry keeps the DesignerSettings value.
                    ' GenerateIncrementDecrementButtons and RegenerateAll aren't copied in the
                    ' first phase, so they fall back to their field initializers or to the value
                    ' from the previous load.
                    Current._CreateStdPagesOnLink = GetBooleanSetting(DesignerSettings.ConfigurationKey.CreateStdPagesOnLink, Current._CreateStdPagesOnLink)
                    Current._DefaultSearchAndOneToMany = GetBooleanSetting(DesignerSettings.ConfigurationKey.DefaultSearchAndOneToMany, Current._DefaultSearchAndOneToMany)
                    Current._GenerateDateSelector = GetBooleanSetting(DesignerSettings.ConfigurationKey.GenerateDateSelector, Current._GenerateDateSelector)
                    Current._GenerateLargeListSelector = GetBooleanSetting(DesignerSettings.ConfigurationKey.GenerateLargeListSelector, Current._GenerateLargeListSelector)
                    Current._GenerateIncrementDecrementButtons = GetBooleanSetting(DesignerSettings.ConfigurationKey.GenerateIncrementDecrementButtons, Current._GenerateIncrementDecrementButtons)
                    ' CType turns the text into an Integer, so "3" gives 3. Text that isn't
                    ' numeric throws here and is not caught inside ReInitialize.
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.LastTabIndex)) Then
                        Current._LastTabIndex = CType(GetSetting(DesignerSettings.ConfigurationKey.LastTabIndex), Integer)
                    End If
                    ' These string settings override only when the key exists. An empty value
                    ' still overrides, because only Nothing is tested.
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.LastTreeNode)) Then
                        Current._LastTreeNode = GetSetting(DesignerSettings.ConfigurationKey.LastTreeNode)
                    End If
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.SQLServerSPCompatibility)) Then
                        Current._SQLServerSPCompatibility = GetSetting(DesignerSettings.ConfigurationKey.SQLServerSPCompatibility)
                    End If
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.LayoutFileLocation)) Then
                        Current._LayoutFileLocation = GetSetting(DesignerSettings.ConfigurationKey.LayoutFileLocation)
                    End If
                    Current._RegenerateAll = GetBooleanSetting(DesignerSettings.ConfigurationKey.RegenerateAll, Current._RegenerateAll)
                    ' The key name is passed as a string. The value must match the "u" pattern
                    ' yyyy-MM-dd HH:mm:ssZ, or the previous value stays.
                    Current._RegenerateFilesOlderThan = GetDateTimeSetting(DesignerSettings.ConfigurationKey.RegenerateFilesOlderThan.ToString, Current._RegenerateFilesOlderThan)
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.StdPages)) Then
                        Current._StdPages = GetSetting(DesignerSettings.ConfigurationKey.StdPages)
                    End If
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.Theme)) Then
                        Current._Theme = GetSetting(DesignerSettings.ConfigurationKey.Theme)
                    End If
                    ' These are assigned without a presence check, so a missing key sets them to
                    ' Nothing. RolesTable's getter maps that to an empty string, but
                    ' DefaultMenuLocation's getter returns it as is.
                    Current._rolesTable = GetSetting(DesignerSettings.ConfigurationKey.RolesTable)
                    Current._DefaultMenuLocation = GetSetting(DesignerSettings.ConfigurationKey.DefaultMenuLocation)

                    ' Parsed by name like CodeLanguage, and failures are swallowed. An empty
                    ' string reaches Parse here and throws, which keeps the default. Unlike
                    ' CodeLanguage, the result is not copied back to DesignerSettings.Current.
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.CompilerValue)) Then
                        Try
                            Current._CompilerValue = CType([Enum].Parse(GetType(DesignerSettings.WhichCompilerValue), GetSetting(DesignerSettings.ConfigurationKey.CompilerValue)), DesignerSettings.WhichCompilerValue)
                        Catch
                        End Try
                    End If
                    If Not IsNothing(GetSetting(DesignerSettings.ConfigurationKey.FrameworkVersion)) Then
                        Try
                            Current._FrameworkVersion = CType([Enum].Parse(GetType(DesignerSettings.WhichFrameworkVersion), GetSetting(DesignerSettings.ConfigurationKey.FrameworkVersion)), DesignerSettings.WhichFrameworkVersion)
                        Catch
                        End Try
                    End If
                    Current._GenerateStoredProcedures = GetBooleanSetting(DesignerSettings.ConfigurationKey.GenerateStoredProcedures, Current._GenerateStoredProcedures)
                    Current._GenerateMSIInstaller = GetBooleanSetting(DesignerSettings.ConfigurationKey.GenerateMSIInstaller, Current._GenerateMSIInstaller)
                    Current._DefaultDeploymentFolder = GetSetting(DesignerSettings.ConfigurationKey.DefaultDeploymentFolder)
                Else
                    ' With no file, the values copied from DesignerSettings stay in effect.
                    _appSettingsEditor = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' The enum member's name is the key in the config file.
        ''' </summary>
        Private Shared Function GetSetting(ByVal key As DesignerSettings.ConfigurationKey) As String
            Return GetSetting(key.ToString)
        End Function

        ''' <summary>
        ''' Returns the entry's raw value, or Nothing when the key is absent. It needs
        ''' _appSettingsEditor to be set, which ReInitialize guarantees before it calls this.
        ''' </summary>
        Private Shared Function GetSetting(ByVal key As String) As String
            Dim appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)
            If Not IsNothing(appSettingsItem) Then
                Return appSettingsItem.Value
            End If
            Return Nothing
        End Function

        Private Shared Function GetBooleanSetting(ByVal key As DesignerSettings.ConfigurationKey, ByVal defaultVal As Boolean) As Boolean
            Return GetBooleanSetting(key.ToString, defaultVal)
        End Function

        ''' <summary>
        ''' Boolean.Parse accepts only "True" or "False", case-insensitively and with surrounding
        ''' spaces allowed. Values such as "1" or "yes" throw and return defaultVal.
        ''' </summary>
        Private Shared Function GetBooleanSetting(ByVal key As String, ByVal defaultVal As Boolean) As Boolean
            Dim appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)
            If Not IsNothing(appSettingsItem) Then
                Try
                    Dim value As Boolean = Boolean.Parse(appSettingsItem.Value)
                    Return value
                Catch
                End Try
            End If
            Return defaultVal
        End Function

        ''' <summary>
        ''' Reads the exact "u" pattern with the invariant culture, matching how the Date overload
        ''' of UpdateSetting writes it. Any other layout returns defaultVal.
        ''' </summary>
        Private Shared Function GetDateTimeSetting(ByVal key As String, ByVal defaultVal As Date) As DateTime
            Dim appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)
            If Not IsNothing(appSettingsItem) Then
                Try
                    Dim value As DateTime = DateTime.ParseExact(appSettingsItem.Value, "u", CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None)
                    Return value
                Catch
                End Try
            End If
            Return defaultVal
        End Function

        ''' <summary>
        ''' If the file is missing, it first writes a minimal UTF-8 configuration with an empty
        ''' appSettings section. It then opens the editor if needed, replaces any existing entry for
        ''' the key so only one remains, and saves the whole file. Failures in creating or saving
        ''' are rethrown with the file path attached, after the caller's field has already been
        ''' changed.
        ''' </summary>
        Private Shared Sub UpdateSetting(ByVal key As DesignerSettings.ConfigurationKey, ByVal value As String)
            If Not System.IO.File.Exists(_filePath) Then
                Try
                    WriteTextFile(_filePath, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings></appSettings></configuration>", False, True, "UTF8")
                Catch e As Exception
                    Throw (New Exception("Unable to update application setting.  Could not create file: " & _filePath, e))
                End Try
            End If
            ' The editor built by ReInitialize is reused when it exists. A new one is made only
            ' after the file has just been created.
            If System.IO.File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
                _appSettingsEditor = New AppSettingsEditor(_filePath)
            End If
            Dim setting As AppSettingsItem = _appSettingsEditor.Item(key.ToString)
            If Not IsNothing(setting) Then
                _appSettingsEditor.Remove(setting)
            End If
            _appSettingsEditor.Add(key.ToString, value)
            Try
                _appSettingsEditor.Save()
            Catch e As Exception
                Throw (New Exception("Unable to update application setting. Ensure that the following file is writeable " & _filePath, e))
            End Try
        End Sub

        ''' <summary>
        ''' Writes in the same "u" invariant format that GetDateTimeSetting reads. Fractional
        ''' seconds are dropped, so the value read back is cut to whole seconds.
        ''' </summary>
        Private Shared Sub UpdateSetting(ByVal key As DesignerSettings.ConfigurationKey, ByVal value As Date)
            UpdateSetting(key, value.ToString("u", CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>
        ''' Writes "True" or "False", which GetBooleanSetting parses back.
        ''' </summary>
        Private Shared Sub UpdateSetting(ByVal key As DesignerSettings.ConfigurationKey, ByVal value As Boolean)
            UpdateSetting(key, value.ToString)
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Kept in memory only. It is never written to the file and ReInitialize doesn't reset it.
        ''' </summary>
        Friend Property Categorizable() As Boolean
            Get
                If IsNothing(_Categorizable) Then
                    _Categorizable = False
                End If
                Return _Categorizable
            End Get
            Set(ByVal Value As Boolean)
                _Categorizable = Value
            End Set
        End Property
        Private _Categorizable As Boolean

        ''' <summary>
        ''' Besides saving, the setter copies the value into DesignerSettings.Current, the same as a
        ''' successful load does.
        ''' </summary>
        Friend Property CodeLanguage As CodeLanguage
            Get
                Return _CodeLanguage
            End Get
            Set(ByVal Value As CodeLanguage)
                _CodeLanguage = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.CodeLanguage, Value.ToString)
                DesignerSettings.Current.CodeLanguage = Value
            End Set
        End Property
        Private _CodeLanguage As CodeLanguage = System.Management.CodeLanguage.VB

        ''' <summary>
        ''' Like the other persisted setters, each assignment causes one full save of the config
        ''' file.
        ''' </summary>
        Friend Property CreateStdPagesOnLink As Boolean
            Get
                Return _CreateStdPagesOnLink
            End Get
            Set(ByVal Value As Boolean)
                _CreateStdPagesOnLink = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.CreateStdPagesOnLink, Value.ToString)
            End Set
        End Property
        Private _CreateStdPagesOnLink As Boolean = True

        Friend Property DefaultSearchAndOneToMany As Boolean
            Get
                Return _DefaultSearchAndOneToMany
            End Get
            Set(ByVal Value As Boolean)
                _DefaultSearchAndOneToMany = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.DefaultSearchAndOneToMany, Value.ToString)
            End Set
        End Property
        Private _DefaultSearchAndOneToMany As Boolean = True

        ''' <summary>
        ''' Filterable, Searchable and Sortable live in memory only; they have no config key and
        ''' aren't touched by ReInitialize.
        ''' </summary>
        Friend Property Filterable As Boolean
            Get
                Return _Filterable
            End Get
            Set(ByVal Value As Boolean)
                _Filterable = Value
            End Set
        End Property
        Private _Filterable As Boolean = False

        Friend Property GenerateDateSelector As Boolean
            Get
                Return _GenerateDateSelector
            End Get
            Set(ByVal Value As Boolean)
                _GenerateDateSelector = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.GenerateDateSelector, Value.ToString)
            End Set
        End Property
        Private _GenerateDateSelector As Boolean = True

        Friend Property GenerateIncrementDecrementButtons As Boolean
            Get
                Return _GenerateIncrementDecrementButtons
            End Get
            Set(ByVal Value As Boolean)
                _GenerateIncrementDecrementButtons = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.GenerateIncrementDecrementButtons, Value.ToString)

            End Set
        End Property
        Private _GenerateIncrementDecrementButtons As Boolean = True

        Friend Property GenerateLargeListSelector As Boolean
            Get
                Return _GenerateLargeListSelector
            End Get
            Set(ByVal Value As Boolean)
                _GenerateLargeListSelector = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.GenerateLargeListSelector, Value.ToString)
            End Set
        End Property
        Private _GenerateLargeListSelector As Boolean = True

        ''' <summary>
        ''' Saved as decimal text, which ReInitialize converts back with CType.
        ''' </summary>
        Friend Property LastTabIndex As Integer
            Get
                Return _LastTabIndex
            End Get
            Set(ByVal Value As Integer)
                _LastTabIndex = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.LastTabIndex, Value.ToString)
            End Set
        End Property
        Private _LastTabIndex As Integer = 0

        Friend Property LastTreeNode As String
            Get
                Return _LastTreeNode
            End Get
            Set(ByVal Value As String)
                _LastTreeNode = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.LastTreeNode, Value)
            End Set
        End Property
        Private _LastTreeNode As String

        Friend Property SQLServerSPCompatibility As String
            Get
                Return _SQLServerSPCompatibility
            End Get
            Set(ByVal Value As String)
                _SQLServerSPCompatibility = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.SQLServerSPCompatibility, Value)
            End Set
        End Property
        Private _SQLServerSPCompatibility As String

        ''' <summary>
        ''' The getter lazily turns Nothing into an empty string. The setter stores the placeholder
        ''' "&lt;Table Name&gt;" as an empty string, so that text never reaches the file.
        ''' </summary>
        Friend Property LayoutFileLocation As String
            Get
                If IsNothing(_LayoutFileLocation) Then
                    _LayoutFileLocation = ""
                End If
                Return _LayoutFileLocation
            End Get
            Set(ByVal Value As String)
                If (Value = "<Table Name>") Then
                    Value = ""
                End If
                _LayoutFileLocation = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.LayoutFileLocation, Value)
            End Set
        End Property
        Private _LayoutFileLocation As String

        ''' <summary>
        ''' Never stores True. Setting True stamps RegenerateFilesOlderThan with the current time,
        ''' causing one save, and then stores False, causing a second save. For example, setting
        ''' True at 14:05:30 leaves RegenerateFilesOlderThan at that time and RegenerateAll False.
        ''' Setting False just saves False.
        ''' </summary>
        Friend Property RegenerateAll As Boolean
            Get
                Return _RegenerateAll
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    RegenerateFilesOlderThan = DateTime.Now
                    Value = False
                End If
                _RegenerateAll = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.RegenerateAll, Value)
            End Set
        End Property
        Private _RegenerateAll As Boolean = False

        Friend Property RegenerateFilesOlderThan As Date
            Get
                Return _RegenerateFilesOlderThan
            End Get
            Set(ByVal Value As Date)
                ' Skips the save when the value is unchanged. The comparison uses the full
                ' in-memory precision, while the file keeps only whole seconds.
                If _RegenerateFilesOlderThan = Value Then Exit Property
                _RegenerateFilesOlderThan = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.RegenerateFilesOlderThan, Value)
            End Set
        End Property
        Private _RegenerateFilesOlderThan As Date = DateTime.MinValue

        Friend Property Searchable As Boolean
            Get
                Return _Searchable
            End Get
            Set(ByVal Value As Boolean)
                _Searchable = Value
            End Set
        End Property
        Private _Searchable As Boolean = False

        Friend Property Sortable As Boolean
            Get
                Return _Sortable
            End Get
            Set(ByVal Value As Boolean)
                _Sortable = Value
            End Set
        End Property
        Private _Sortable As Boolean = True

        ''' <summary>
        ''' StdPages, Theme and RolesTable all turn Nothing into an empty string on first read, so
        ''' callers never get Nothing from them.
        ''' </summary>
        Friend Property StdPages As String
            Get
                If IsNothing(_StdPages) Then
                    _StdPages = ""
                End If
                Return _StdPages
            End Get
            Set(ByVal Value As String)
                _StdPages = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.StdPages, Value)
            End Set
        End Property
        Private _StdPages As String

        Friend Property Theme As String
            Get
                If IsNothing(_Theme) Then
                    _Theme = ""
                End If
                Return _Theme
            End Get
            Set(ByVal Value As String)
                _Theme = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.Theme, Value)
            End Set
        End Property
        Private _Theme As String

        Friend Property RolesTable As String
            Get
                If IsNothing(_rolesTable) Then
                    _rolesTable = ""
                End If
                Return _rolesTable
            End Get
            Set(ByVal Value As String)
                _rolesTable = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.RolesTable, Value)
            End Set
        End Property
        Private _rolesTable As String

#Region "Embeddable Properties"

        ''' <summary>
        ''' Seeded only from DesignerSettings. ReInitialize never reads this key from the file, even
        ''' though the setter writes it.
        ''' </summary>
        Friend Property DatabaseType As DesignerSettings.WhichDatabaseTypeValue
            Get
                Return _DatabaseType
            End Get
            Set(ByVal value As DesignerSettings.WhichDatabaseTypeValue)
                _DatabaseType = value
                UpdateSetting(DesignerSettings.ConfigurationKey.DatabaseType, value.ToString)
            End Set
        End Property
        Private _DatabaseType As DesignerSettings.WhichDatabaseTypeValue = DesignerSettings.WhichDatabaseTypeValue.MSSQLServer

        ''' <summary>
        ''' Can return Nothing after a load in which the key was absent, because there is no
        ''' empty-string fallback here.
        ''' </summary>
        Friend Property DefaultMenuLocation As String
            Get
                Return _DefaultMenuLocation
            End Get
            Set(ByVal value As String)
                _DefaultMenuLocation = value
                UpdateSetting(DesignerSettings.ConfigurationKey.DefaultMenuLocation, value)
            End Set
        End Property
        Private _DefaultMenuLocation As String = ""

        ''' <summary>
        ''' Written by enum name, which ReInitialize parses back with Enum.Parse.
        ''' </summary>
        Friend Property FrameworkVersion As DesignerSettings.WhichFrameworkVersion
            Get
                Return _FrameworkVersion
            End Get
            Set(ByVal value As DesignerSettings.WhichFrameworkVersion)
                _FrameworkVersion = value
                UpdateSetting(DesignerSettings.ConfigurationKey.FrameworkVersion, value.ToString())
            End Set
        End Property
        Private _FrameworkVersion As DesignerSettings.WhichFrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0

        Friend Property CompilerValue As DesignerSettings.WhichCompilerValue
            Get
                Return _CompilerValue
            End Get
            Set(ByVal value As DesignerSettings.WhichCompilerValue)
                _CompilerValue = value
                UpdateSetting(DesignerSettings.ConfigurationKey.CompilerValue, value.ToString)
            End Set
        End Property
        Private _CompilerValue As DesignerSettings.WhichCompilerValue = DesignerSettings.WhichCompilerValue.Framework

        Friend Property GenerateStoredProcedures As Boolean
            Get
                Return _GenerateStoredProcedures
            End Get
            Set(ByVal Value As Boolean)
                _GenerateStoredProcedures = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.GenerateStoredProcedures, Value.ToString)
            End Set
        End Property
        Private _GenerateStoredProcedures As Boolean = True

        Friend Property GenerateMSIInstaller As Boolean
            Get
                Return _GenerateMSIInstaller
            End Get
            Set(ByVal Value As Boolean)
                _GenerateMSIInstaller = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.GenerateMSIInstaller, Value.ToString)
            End Set
        End Property
        Private _GenerateMSIInstaller As Boolean = False

        ''' <summary>
        ''' Set to Nothing by ReInitialize when the config file exists but the key is absent.
        ''' </summary>
        Friend Property DefaultDeploymentFolder As String
            Get
                Return _DefaultDeploymentFolder
            End Get
            Set(ByVal Value As String)
                _DefaultDeploymentFolder = Value
                UpdateSetting(DesignerSettings.ConfigurationKey.DefaultDeploymentFolder, Value)
            End Set
        End Property
        Private _DefaultDeploymentFolder As String = ""

#End Region

#End Region

    End Class
End Namespace
