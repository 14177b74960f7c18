' Holds the designer's default page, panel and menu template paths for each theme, read from that
' theme's Defaults.xml through AppSettingsEditor. ThemeSettings is used through its single shared
' Current instance, whose properties take a theme name. Each read or write first reloads the
' cached fields when the theme differs from the one last loaded. A missing entry falls back to a
' hard-coded template path. Setters write the new value straight back to the file, while
' ThemeProperties is a separate holder describing one selectable theme.
Imports System.Globalization
Imports System.Collections.Generic
Imports GalvaVik.Designer.Cdf
Imports System.Web

''' <summary>
''' Describes one theme. Only Checked and ThemeName can change after construction; the enable flag,
''' edition and modern flag are fixed by the constructor.
''' </summary>
Public Class ThemeProperties
    Private _Checked As Boolean
    Public Property [Checked]() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            _Checked = value
        End Set
    End Property
    Private _ThemeName As String
    Public Property ThemeName() As String
        Get
            Return _ThemeName
        End Get
        Set(ByVal value As String)
            _ThemeName = value
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read from the current ThemeName, so it follows any later change to
    ''' ThemeName.
    ''' </summary>
    Public ReadOnly Property ThemeImageURL() As String
        Get
            Return SharedUtils.GetThemeThumbnailPath(ThemeName)
        End Get
    End Property


    ''' <summary>
    ''' The modern flag is stored as text through CStr, so Modern returns "True" or "False" rather
    ''' than a Boolean.
    ''' </summary>
    Public Sub New(ByVal [checked] As Boolean, ByVal themeName As String, ByVal enable As Boolean, ByVal edition As String, ByVal modern As Boolean)
        Me.Checked = [checked]
        Me.ThemeName = themeName
        _Enable = enable
        _Edition = edition
        _Modern = CStr(modern)
    End Sub

    Private _Enable As Boolean
    Public ReadOnly Property ShouldEnable As Boolean
        Get
            Return _Enable
        End Get
    End Property

    Private _Edition As String
    Public ReadOnly Property Edition() As String
        Get
            Return _Edition
        End Get
    End Property
    Private _Modern As String
    Public ReadOnly Property Modern() As String
        Get
            Return _Modern
        End Get
    End Property
End Class

Public Class ThemeSettings
    ''' <summary>
    ''' The editor and file path are shared and always belong to the theme loaded most recently,
    ''' whichever instance is asking.
    ''' </summary>
    Private Shared _appSettingsEditor As AppSettingsEditor
    Private Shared _filePath As String

    ''' <summary>
    ''' Shared field initializers run before the shared constructor body, so Current already exists
    ''' when that body calls ReInitialize and fills Current's fields.
    ''' </summary>
    Private Shared _Current As New ThemeSettings
    ''' <summary>
    ''' Name last passed through ReInitialize, compared by ReInitializeIfNeeded to decide whether
    ''' Defaults.xml must be reloaded.
    ''' </summary>
    Private Shared _CurrentTheme As String
    Public Shared ReadOnly Property Current() As ThemeSettings
        Get
            Return _Current
        End Get
    End Property

    Private _Page As String
    ''' <summary>
    ''' Default property, so ThemeSettings.Current(theme) returns this value. The getter caches its
    ''' fallback in _Page without writing it to the file; the cached value lasts only until the next
    ''' reload.
    ''' </summary>
    Default Public Property Page(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_Page) Then
                _Page = "Pages\Page with Header and Menu.html"
            End If
            Return _Page
        End Get
        Set(ByVal value As String)
            ReInitializeIfNeeded(theme)
            _Page = value
            ' Persists at once; a write failure surfaces as the Exception raised by UpdateSetting,
            ' after _Page has already changed.
            UpdateSetting(ConfigurationKey.Page, value)
        End Set
    End Property
    Private _PageNoMenu As String
    Public Property PageNoMenu(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_PageNoMenu) Then
                _PageNoMenu = "Pages\Page with Header.html"
            End If
            Return _PageNoMenu
        End Get
        Set(ByVal value As String)
            ReInitializeIfNeeded(theme)
            _PageNoMenu = value
            UpdateSetting(ConfigurationKey.PageNoMenu, value)
        End Set
    End Property
    Private _AddRecord As String
    Public Property AddRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_AddRecord) Then
                _AddRecord = "Record Panels\Record Panel.html"
            End If
            Return _AddRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _AddRecord = Value
            UpdateSetting(ConfigurationKey.AddRecord, Value)
        End Set
    End Property
    Private _EditRecord As String
    Public Property EditRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_EditRecord) Then
                _EditRecord = "Record Panels\Record Panel.html"
            End If
            Return _EditRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _EditRecord = Value
            UpdateSetting(ConfigurationKey.EditRecord, Value)
        End Set
    End Property
    Private _ShowRecord As String
    Public Property ShowRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_ShowRecord) Then
                _ShowRecord = "Record Panels\Record Panel.html"
            End If
            Return _ShowRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _ShowRecord = Value
            UpdateSetting(ConfigurationKey.ShowRecord, Value)
        End Set
    End Property
    Private _EditTable As String
    Public Property EditTable(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_EditTable) Then
                _EditTable = "Tabel Panels\Table Panel.html"
            End If
            Return _EditTable
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _EditTable = Value
            UpdateSetting(ConfigurationKey.EditTable, Value)
        End Set
    End Property
    Private _ShowTable As String
    Public Property ShowTable(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_ShowTable) Then
                _ShowTable = "Tabel Panels\Table Panel.html"
            End If
            Return _ShowTable
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _ShowTable = Value
            UpdateSetting(ConfigurationKey.ShowTable, Value)
        End Set
    End Property
    Private _Menu As String = Nothing
    Private _MobileMenu As String = Nothing
    ''' <summary>
    ''' A Small device size returns the mobile menu; every other size returns _Menu. ReInitialize
    ''' never loads _MobileMenu and the setter only changes _Menu, so the mobile path is always the
    ''' hard-coded one.
    ''' </summary>
    Public Property Menu(ByVal theme As String, Optional ByVal deviceSize As Constants.DeviceSizeEnum = Constants.DeviceSizeEnum.Large) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_Menu) Then
                _Menu = "Menu Panels\Horizontal Menu.html"
            End If
            If IsNothing(_MobileMenu) Then
                _MobileMenu = "Menu Panels\VerticalMultiLevelMenuMobile.html"
            End If

            Select Case deviceSize
                Case Constants.DeviceSizeEnum.Small
                    Return _MobileMenu
            End Select

            Return _Menu
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _Menu = Value
            UpdateSetting(ConfigurationKey.Menu, Value)
        End Set
    End Property
    ''' <summary>
    ''' Alias for Menu with the default Large device size, so it never returns the mobile menu.
    ''' </summary>
    Public Property MenuStyle(ByVal theme As String) As String
        Get
            Return Me.Menu(theme)
        End Get
        Set(ByVal value As String)
            Me.Menu(theme) = value
        End Set
    End Property
    ''' <summary>
    ''' Does not reload, so it reflects whatever _Menu was last loaded or set. "Horizontal" is
    ''' tested first: a path containing both words counts as Horizontal, and a path containing
    ''' neither, or Nothing, also gives Horizontal.
    ''' </summary>
    Public ReadOnly Property MenuOrientation() As String
        Get
            If Not IsNothing(_Menu) AndAlso _Menu.Contains("Horizontal") Then
                Return "Horizontal"
            ElseIf Not IsNothing(_Menu) AndAlso _Menu.Contains("Vertical") Then
                Return "Vertical"
            End If
            Return "Horizontal"
        End Get
    End Property

    ''' <summary>
    ''' Runs on first use of the class. When the "Theme" option is empty, nothing is loaded:
    ''' _CurrentTheme stays Nothing, so the first property access with any theme triggers a load.
    ''' </summary>
    Shared Sub New()
        Dim theme As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Constants.DeviceSizeEnum.Large)
        If theme <> "" Then
            ReInitialize(theme)
        End If
    End Sub

    ''' <summary>
    ''' Maps "K2" to "Everest" and then locates that theme's Defaults.xml. A missing file throws
    ''' before any shared state changes, so the previously loaded theme stays in effect. Keys absent
    ''' from the file leave the matching field Nothing, which lets the property getters apply their
    ''' defaults.
    ''' </summary>
    Public Shared Sub ReInitialize(ByVal theme As String)
        If theme = "K2" Then
            theme = "Everest"
        End If

        Dim filePath As String = SharedUtils.GetDesignThemesPath(theme, "Defaults.xml")
        If Not System.IO.File.Exists(filePath) Then
            Throw New System.ArgumentException("The file [" & filePath & "] does not exist.")
        End If
        _filePath = filePath

        _appSettingsEditor = Nothing
        _appSettingsEditor = New AppSettingsEditor(_filePath)

        Current._Page = GetSetting(ConfigurationKey.Page)
        Current._PageNoMenu = GetSetting(ConfigurationKey.PageNoMenu)
        Current._AddRecord = GetSetting(ConfigurationKey.AddRecord)
        Current._EditRecord = GetSetting(ConfigurationKey.EditRecord)
        Current._ShowRecord = GetSetting(ConfigurationKey.ShowRecord)
        Current._EditTable = GetSetting(ConfigurationKey.EditTable)
        Current._ShowTable = GetSetting(ConfigurationKey.ShowTable)
        Current._Menu = GetSetting(ConfigurationKey.Menu)
        ' Stored after the mapping, so it holds the name whose file was actually loaded.
        _CurrentTheme = theme
    End Sub
    ''' <summary>
    ''' "MenuStyle" is turned into an orientation from the "Menu" entry. For example, "Menu
    ''' Panels\Vertical Menu.html" gives "Vertical", and a missing entry gives "Horizontal". Any
    ''' other option name returns the raw entry, or Nothing when absent.
    ''' </summary>
    Public Shared Function GetThemeValue(ByVal optionName As String, ByVal theme As String) As String
        Current.ReInitializeIfNeeded(theme)

        Dim s As String = Nothing
        Select Case optionName
            Case "MenuStyle"
                s = GetSetting("Menu")
                If IsNothing(s) Then
                    Return "Horizontal"
                ElseIf s.Contains("Horizontal") Then
                    Return "Horizontal"
                ElseIf s.Contains("Vertical") Then
                    Return "Vertical"
                End If
                Return "Horizontal"
            ' Every name other than MenuStyle falls through to the plain lookup below.
            Case Else
        End Select
        Return GetSetting(optionName)
    End Function
    ''' <summary>
    ''' The enum member's name is the key, so ConfigurationKey.EditTable reads the entry
    ''' "EditTable".
    ''' </summary>
    Private Shared Function GetSetting(ByVal key As ConfigurationKey) As String
        Return GetSetting(key.ToString)
    End Function
    ''' <summary>
    ''' Returns Nothing rather than throwing when the key has no entry, which is what the property
    ''' getters test for.
    ''' </summary>
    Private Shared Function GetSetting(ByVal key As String) As String
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(item) Then
            Return item.Value
        End If
        Return Nothing
    End Function
    Private Shared Function GetBooleanSetting(ByVal key As ConfigurationKey, ByVal defaultVal As Boolean) As Boolean
        Return GetBooleanSetting(key.ToString(), defaultVal)
    End Function
    ''' <summary>
    ''' Boolean.Parse accepts "True" or "False" in any letter case; anything else, or a missing
    ''' entry, yields defaultVal.
    ''' </summary>
    Private Shared Function GetBooleanSetting(ByVal key As String, ByVal defaultVal As Boolean) As Boolean
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(item) Then
            Try
                Return Boolean.Parse(item.Value)
            Catch
            End Try
        End If
        Return defaultVal
    End Function
    ''' <summary>
    ''' The "u" pattern is the universal sortable format, the same one the DateTime overload of
    ''' UpdateSetting writes, so stored values round-trip. An unparsable or missing entry yields
    ''' defaultVal.
    ''' </summary>
    Private Shared Function GetDateTimeSetting(ByVal key As String, ByVal defaultVal As DateTime) As DateTime
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(item) Then
            Try
                Return DateTime.ParseExact(item.Value, "u", CultureInfo.InvariantCulture, DateTimeStyles.None)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Creates a minimal configuration file when it is missing, then replaces the entry and saves.
    ''' Creation and save failures are rethrown as Exception with the path in the message and the
    ''' original as inner exception.
    ''' </summary>
    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As String)
        If Not System.IO.File.Exists(_filePath) Then
            Try
                SharedUtils.WriteTextFile(_filePath, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings></appSettings></configuration>", False, True, "UTF8")
            Catch ex As Exception
                Throw New Exception("Unable to update application setting.  Could not create file: " & _filePath, ex)
            End Try
        End If

        ' Builds an editor only when none exists, for example when no theme had been loaded yet.
        If System.IO.File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key.ToString)
        ' Removing before adding keeps a single entry per key instead of appending a duplicate.
        If Not IsNothing(item) Then
            _appSettingsEditor.Remove(item)
        End If
        _appSettingsEditor.Add(key.ToString, value)

        Try
            _appSettingsEditor.Save()
        Catch ex As Exception
            Throw New Exception("Unable to update application setting. Ensure that the following file is writeable " & _filePath, ex)
        End Try
    End Sub
    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As DateTime)
        UpdateSetting(key, value.ToString("u", CultureInfo.InvariantCulture))
    End Sub
    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As Boolean)
        UpdateSetting(key, value.ToString())
    End Sub


    ''' <summary>
    ''' Equals is called on theme itself, so theme must not be Nothing. The comparison is
    ''' case-sensitive, so "everest" and "Everest" count as different themes and trigger a reload.
    ''' </summary>
    Private Sub ReInitializeIfNeeded(ByVal theme As String)
        If Not theme.Equals(_CurrentTheme) Then
            ReInitialize(theme)
        End If
    End Sub

    ''' <summary>
    ''' Member names double as the keys in Defaults.xml, so renaming a member changes which entry is
    ''' read and written.
    ''' </summary>
    Public Enum ConfigurationKey
        Page
        PageNoMenu
        AddRecord
        EditRecord
        ShowRecord
        EditTable
        ShowTable
        Menu
    End Enum
End Class


Public Enum BoolEnum
    Yes
    No
End Enum

Public Enum DetailTablesNumEnum
    Two
    None
    All
End Enum

''' <summary>
''' Handler signature for events that carry PropertySpecEventArgs.
''' </summary>
Public Delegate Sub PropertySpecEventHandler(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
Public Enum YESNOEnum
    Yes
    No
End Enum
