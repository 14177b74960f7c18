Imports System.IO
Imports System.Management
Imports GalvaVik.Designer.Cdf.Constants

''' <summary>
''' The settings of one application: the options and option groups of its AppInfo.xml (the
''' AppwizardOptions document), read by name and group path ("GeneralAppOptions/WebPageOptions"),
''' changed and saved back. Current is the open application's settings.
''' </summary>
Partial Public Class AppInfoSettings

    Private Shared _current As AppInfoSettings

    Private ReadOnly _options As AppwizardOptions
    Private _path As String
    Private _propertyTable As PropertyTable
    Private _canOverwriteReadOnlyFiles As Boolean

    ''' <summary>
    ''' Option names callers pass by name.
    ''' </summary>
    Public NotInheritable Class Options
        Public Const GenerateEntityFramework As String = AppInfoConstants.o_GenerateEntityFramework
    End Class

    Private Sub New(ByVal options As AppwizardOptions, ByVal path As String)
        _options = options
        _path = path
    End Sub

#Region "The current application's settings"

    ''' <summary>
    ''' The open application's settings; Nothing when no application is open.
    ''' </summary>
    Public Shared ReadOnly Property Current() As AppInfoSettings
        Get
            Return _current
        End Get
    End Property

    Public Shared Sub Reset()
        _current = Nothing
    End Sub

    Public Shared Sub ReplaceWith(ByVal settings As AppInfoSettings)
        _current = settings
    End Sub

    ''' <summary>
    ''' The AppInfo.xml of an application folder: the copy in Source comes before the one in the
    ''' folder itself.
    ''' </summary>
    Public Shared Function GetFilePath(ByVal appPath As String) As String
        If File.Exists(Path.Combine(appPath, "Source", "AppInfo.xml")) Then
            Return Path.Combine(appPath, "Source", "AppInfo.xml")
        End If
        Return Path.Combine(appPath, "AppInfo.xml")
    End Function

    ''' <summary>
    ''' Reads the settings of the application in appPath. They become Current when no settings are
    ''' current.
    ''' </summary>
    Public Shared Function GetApplicationSettings(ByVal appPath As String, ByVal canOverwriteReadOnlyFiles As Boolean) As AppInfoSettings
        Dim settings As AppInfoSettings = CreateApplicationSettings(GetFilePath(appPath), _current Is Nothing)
        settings.CanOverwriteReadOnlyFiles = canOverwriteReadOnlyFiles
        Return settings
    End Function

    ''' <summary>
    ''' The current settings, or else those of the application folder in the session.
    ''' </summary>
    Public Shared Function GetApplicationSettings(ByVal canOverwriteReadOnlyFiles As Boolean) As AppInfoSettings
        If _current IsNot Nothing Then
            Return _current
        End If
        Return GetApplicationSettings(SharedUtils.GetApplicationDirectory(), canOverwriteReadOnlyFiles)
    End Function

    Public Shared Function GetApplicationSettings(ByVal options As AppwizardOptions) As AppInfoSettings
        Return New AppInfoSettings(options, Nothing)
    End Function

    ''' <summary>
    ''' Settings for a new application, from the selected theme's AppwizardOptions.xml.
    ''' </summary>
    Public Shared Function CreateApplicationSettings() As AppInfoSettings
        Return New AppInfoSettings(AppwizardOptions.GetFromXML(), Nothing)
    End Function

    Public Shared Function CreateApplicationSettings(ByVal options As AppwizardOptions) As AppInfoSettings
        Return New AppInfoSettings(options, Nothing)
    End Function

    ''' <summary>
    ''' Reads the settings from an AppInfo.xml file and, with makeCurrent, makes them Current.
    ''' </summary>
    Public Shared Function CreateApplicationSettings(ByVal appInfoFileName As String, ByVal makeCurrent As Boolean) As AppInfoSettings
        Dim settings As New AppInfoSettings(AppwizardOptions.GetFromXML(New FileInfo(appInfoFileName)), appInfoFileName)
        If makeCurrent Then
            _current = settings
        End If
        Return settings
    End Function

    Public Shared Function GetClone(ByVal settings As AppInfoSettings) As AppInfoSettings
        settings.FoldPropertyTable(False)
        Dim copy As New AppInfoSettings(settings._options.Clone(), settings._path)
        copy._canOverwriteReadOnlyFiles = settings._canOverwriteReadOnlyFiles
        Return copy
    End Function

    ''' <summary>
    ''' The AppInfo.xml these settings are saved to.
    ''' </summary>
    Public Sub PropertyTablePathSet(ByVal appInfoFileName As String)
        _path = appInfoFileName
    End Sub

    Public Property CanOverwriteReadOnlyFiles() As Boolean
        Get
            Return _canOverwriteReadOnlyFiles
        End Get
        Set(ByVal value As Boolean)
            _canOverwriteReadOnlyFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the options to the AppInfo.xml they came from (unless it already holds them).
    ''' </summary>
    Public Function SaveAppSettings() As Boolean
        FoldPropertyTable(False)
        If String.IsNullOrEmpty(_path) Then
            _path = GetFilePath(SharedUtils.GetApplicationDirectory())
        End If
        Return AppwizardOptions.SaveToXML(_path, _options)
    End Function

    ''' <summary>
    ''' Writes the options to the AppInfo.xml of the application in appPath, which they then
    ''' belong to.
    ''' </summary>
    Public Function SaveAppSettings(ByVal appPath As String) As Boolean
        _path = GetFilePath(appPath)
        Return SaveAppSettings()
    End Function

#End Region

#Region "The options as a property table"

    ''' <summary>
    ''' The options as a property table, for the property grid; what is changed in it is written
    ''' back into the options before they are read, changed or saved.
    ''' </summary>
    Public ReadOnly Property PropertyTable() As PropertyTable
        Get
            If _propertyTable Is Nothing Then
                _propertyTable = _options.GetPropertyTable()
            End If
            Return _propertyTable
        End Get
    End Property

    ''' <summary>
    ''' The property table of the option group at the path, Nothing when there is no such group.
    ''' </summary>
    Public Function GetOptionGroup(ByVal path As String) As PropertyTable
        Dim table As PropertyTable = PropertyTable
        For Each part As String In PathParts(path)
            Dim spec As PropertySpec = table(part)
            If spec Is Nothing OrElse Not TypeOf spec.Value Is PropertyTable Then Return Nothing
            table = CType(spec.Value, PropertyTable)
        Next
        Return table
    End Function

    Private Sub FoldPropertyTable(ByVal drop As Boolean)
        If _propertyTable Is Nothing Then Return
        _options.UpdateAppwizardOptions(_propertyTable)
        If drop Then _propertyTable = Nothing
    End Sub

    Public Shared Function GetRealFromDisplayValue(ByVal displayValue As String, ByVal descriptor As ValueDescriptor) As String
        If descriptor IsNot Nothing AndAlso TypeOf descriptor.Item Is ValueList Then
            For Each item As OptnListItem In CType(descriptor.Item, ValueList).optionitem
                If item.displayname = displayValue Then Return item.value
            Next
        End If
        Return displayValue
    End Function

    Public Shared Function GetDisplayFromRealValue(ByVal realValue As String, ByVal descriptor As ValueDescriptor) As String
        If descriptor IsNot Nothing AndAlso TypeOf descriptor.Item Is ValueList Then
            For Each item As OptnListItem In CType(descriptor.Item, ValueList).optionitem
                If item.value = realValue Then Return item.displayname
            Next
        End If
        Return realValue
    End Function

#End Region

#Region "Options by name and path"

    Private Shared Function PathParts(ByVal path As String) As String()
        If String.IsNullOrEmpty(path) Then Return New String() {}
        Return path.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' The group at the path, made where create is set and it is missing; Nothing otherwise.
    ''' </summary>
    Private Function FindGroup(ByVal path As String, ByVal create As Boolean) As OptionGroup
        Dim group As OptionGroup = Nothing
        Dim groups As OptionGroup() = _options.optiongroup
        For Each part As String In PathParts(path)
            Dim found As OptionGroup = Nothing
            If groups IsNot Nothing Then
                found = Array.Find(groups, Function(g) String.Equals(g.name, part, StringComparison.OrdinalIgnoreCase))
            End If
            If found Is Nothing Then
                If Not create Then Return Nothing
                found = New OptionGroup With {.name = part}
                Dim list As New List(Of OptionGroup)
                If groups IsNot Nothing Then list.AddRange(groups)
                list.Add(found)
                If group Is Nothing Then
                    _options.optiongroup = list.ToArray()
                Else
                    group.optiongroup = list.ToArray()
                End If
            End If
            group = found
            groups = group.optiongroup
        Next
        Return group
    End Function

    Private Shared Function FindOptionIn(ByVal name As String, ByVal options As [Option](), ByVal groups As OptionGroup(), ByVal deep As Boolean) As [Option]
        If options IsNot Nothing Then
            Dim found As [Option] = Array.Find(options, Function(o) String.Equals(o.name, name, StringComparison.OrdinalIgnoreCase))
            If found IsNot Nothing Then Return found
        End If
        If deep AndAlso groups IsNot Nothing Then
            For Each group As OptionGroup In groups
                Dim found As [Option] = FindOptionIn(name, group.option, group.optiongroup, True)
                If found IsNot Nothing Then Return found
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The option of that name in the group at the path; with no path, the first of that name
    ''' anywhere, top-level options first.
    ''' </summary>
    Private Function FindOption(ByVal name As String, ByVal path As String) As [Option]
        FoldPropertyTable(False)
        If PathParts(path).Length = 0 Then
            Return FindOptionIn(name, _options.option, _options.optiongroup, True)
        End If
        Dim group As OptionGroup = FindGroup(path, False)
        If group Is Nothing Then Return Nothing
        Return FindOptionIn(name, group.option, Nothing, False)
    End Function

    ''' <summary>
    ''' The option's value, Nothing when there is no such option. Options are found by name and
    ''' path; the device size of the callers' form does not choose among them.
    ''' </summary>
    Public Function GetOptionValue(ByVal name As String, Optional ByVal path As String = Nothing, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Object
        Dim opt As [Option] = FindOption(name, path)
        If opt Is Nothing Then Return Nothing
        Return opt.value
    End Function

    Public Function GetOptionString(ByVal name As String, Optional ByVal path As String = Nothing, Optional ByVal defaultValue As String = "", Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As String
        Dim value As Object = GetOptionValue(name, path, deviceSize)
        If value Is Nothing Then Return defaultValue
        Return CStr(value)
    End Function

    Public Function GetOptionBoolean(ByVal name As String, ByVal path As String, ByVal defaultValue As Boolean, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Boolean
        Dim result As Boolean
        If Boolean.TryParse(GetOptionString(name, path, "", deviceSize), result) Then Return result
        Return defaultValue
    End Function

    Public Function GetOptionInteger(ByVal name As String, ByVal path As String, ByVal defaultValue As Integer, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Integer
        Dim result As Integer
        If Integer.TryParse(GetOptionString(name, path, "", deviceSize), result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' A date stored as DateTime.ToBinary (as SetOptionValue stores Now.ToBinary) or as date text.
    ''' </summary>
    Public Function GetOptionDate(ByVal name As String, ByVal path As String, ByVal defaultValue As Date, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Date
        Dim text As String = GetOptionString(name, path, "", deviceSize)
        Dim binary As Long
        If Long.TryParse(text, binary) Then Return DateTime.FromBinary(binary)
        Dim result As Date
        If Date.TryParse(text, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' Sets the option's value as text; an option that is missing is added to the group at the path
    ''' (made as needed), or with no path among the top-level options. False for an empty name.
    ''' </summary>
    Public Function SetOptionValue(ByVal name As String, ByVal value As Object, Optional ByVal path As String = Nothing, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Boolean
        If String.IsNullOrEmpty(name) Then Return False
        FoldPropertyTable(True)
        Dim opt As [Option] = FindOption(name, path)
        If opt Is Nothing Then
            opt = New [Option] With {.name = name}
            If PathParts(path).Length = 0 Then
                _options.option = Append(_options.option, opt)
            Else
                Dim group As OptionGroup = FindGroup(path, True)
                group.option = Append(group.option, opt)
            End If
        End If
        opt.value = If(value Is Nothing, Nothing, CStr(value))
        Return True
    End Function

    Private Shared Function Append(ByVal options As [Option](), ByVal opt As [Option]) As [Option]()
        Dim list As New List(Of [Option])
        If options IsNot Nothing Then list.AddRange(options)
        list.Add(opt)
        Return list.ToArray()
    End Function

    Public Function HasOption(ByVal name As String, ByVal path As String) As Boolean
        Return FindOption(name, path) IsNot Nothing
    End Function

    ''' <summary>
    ''' True when the option's list of values holds an item with that value.
    ''' </summary>
    Public Function IsOptionItemPresent(ByVal name As String, ByVal itemValue As String, ByVal path As String) As Boolean
        Dim opt As [Option] = FindOption(name, path)
        If opt Is Nothing OrElse opt.valuedescriptor Is Nothing OrElse Not TypeOf opt.valuedescriptor.Item Is ValueList Then Return False
        Dim items As OptnListItem() = CType(opt.valuedescriptor.Item, ValueList).optionitem
        Return items IsNot Nothing AndAlso Array.Exists(items, Function(i) i.value = itemValue)
    End Function

    ''' <summary>
    ''' Removes the option group at the path ("NewPageOptions" or "A/B").
    ''' </summary>
    Public Sub RemoveOptionGroup(ByVal path As String)
        FoldPropertyTable(True)
        Dim groups As OptionGroup() = _options.optiongroup
        PropertyOptions.RemoveOptionGroup(PathParts(path), groups)
        _options.optiongroup = groups
    End Sub

    ''' <summary>
    ''' Copies the options of the group at oldPath into the group at newPath (made as needed):
    ''' values of options already there are replaced, the others are added. Returns the names
    ''' added, or Nothing when there is no group at oldPath.
    ''' </summary>
    Public Function CopyOptionsToNewPath(ByVal oldPath As String, ByVal newPath As String) As ArrayList
        Dim source As OptionGroup = FindGroup(oldPath, False)
        If source Is Nothing OrElse source.option Is Nothing Then Return Nothing
        Dim added As New ArrayList
        For Each opt As [Option] In source.option
            If Not HasOption(opt.name, newPath) Then added.Add(opt.name)
            SetOptionValue(opt.name, opt.value, newPath)
        Next
        Return added
    End Function

#End Region

#Region "Settings read from the options"

    Public Function GetCodeLanguageFromString() As CodeLanguage
        Select Case GetOptionString(AppInfoConstants.o_CodeLanguage).ToUpperInvariant()
            Case "VB"
                Return CodeLanguage.VB
            Case Else
                Return CodeLanguage.CSharp
        End Select
    End Function

    ''' <summary>
    ''' The FrameworkVersion option as DesignerSettings writes it (v4_5); an application without it
    ''' counts as v3_5, the designer's own default.
    ''' </summary>
    Public Function GetFrameworkFromString() As DesignerSettings.WhichFrameworkVersion
        Dim fw As DesignerSettings.WhichFrameworkVersion
        If [Enum].TryParse(GetOptionString(AppInfoConstants.o_FrameworkVersion), True, fw) Then Return fw
        Return DesignerSettings.WhichFrameworkVersion.v3_5
    End Function

    ''' <summary>
    ''' The framework as a project file's TargetFrameworkVersion writes it: v4.5.
    ''' </summary>
    Public Function GetFrameworkFromStringForProjectFile() As String
        Return DesignerSettings.GetFrameworkString(GetFrameworkFromString()).Replace("_", ".")
    End Function

    ''' <summary>
    ''' An application without the ApplicationType option is a web site.
    ''' </summary>
    Public Function GetAppType() As SharedUtils.ApplicationProjectType
        Dim appType As String = GetOptionString(AppInfoConstants.o_ApplicationType)
        If appType = "" Then Return SharedUtils.ApplicationProjectType.WebSite
        Return SharedUtils.GetAppTypeNum(appType)
    End Function

    ''' <summary>
    ''' An application without the SharePointType option counts as the first SharePoint version.
    ''' </summary>
    Public Function GetSPType() As SharedUtils.SharePointType
        Dim spType As String = GetOptionString(AppInfoConstants.o_SharePointType)
        If spType = "" Then Return SharedUtils.SharePointType.SP2007
        Return SharedUtils.GetSPTypeNum(spType)
    End Function

    Public Function GetVSForSolutionFileSetting() As String
        Return GetOptionString(AppInfoConstants.o_SolutionFileValue)
    End Function

    ''' <summary>
    ''' The designer version that last saved the application; 0.0 when the option is missing.
    ''' </summary>
    Public Function GetVersionAsVersion() As Version
        Dim v As Version = Nothing
        If Version.TryParse(GetOptionString(AppInfoConstants.o_Version), v) Then Return v
        Return New Version(0, 0)
    End Function

    ''' <summary>
    ''' The designer version that made the application; the saving version when the option is
    ''' missing.
    ''' </summary>
    Public Function GetOriginalVersionAsVersion() As Version
        Dim v As Version = Nothing
        If Version.TryParse(GetOptionString(AppInfoConstants.o_OriginalVersion), v) Then Return v
        Return GetVersionAsVersion()
    End Function

    ''' <summary>
    ''' The option path of a page (template) path under NewPageOptions: "Table\ShowTable/Parent"
    ''' gives "NewPageOptions/Table/ShowTable/Parent".
    ''' </summary>
    Public Function GetPageOptionPath(ByVal pagePath As String) As String
        Dim path As String = If(pagePath, "").Replace("\", "/").Trim("/"c)
        If path.StartsWith(AppInfoConstants.p_NewPageOptions & "/", StringComparison.OrdinalIgnoreCase) OrElse path = AppInfoConstants.p_NewPageOptions Then
            Return path
        End If
        Return AppInfoConstants.p_NewPageOptions & "/" & path
    End Function

    Public Function GetPageOptionValue(ByVal name As String, ByVal pagePath As String, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large) As Object
        Return GetOptionValue(name, GetPageOptionPath(pagePath), deviceSize)
    End Function

    ''' <summary>
    ''' The path under NewPageOptions of the option group of a panel style (the style group joined
    ''' into the page groups that list the style), e.g. "WebPageOptions/DataEntryForms/ShowTable";
    ''' Nothing for a style no group lists.
    ''' </summary>
    Public Function GetPanelOptionPath(ByVal styleName As String) As String
        FoldPropertyTable(False)
        Dim newPageOptions As OptionGroup = FindGroup(AppInfoConstants.p_NewPageOptions, False)
        If newPageOptions Is Nothing Then Return Nothing
        Return FindStyleGroupPath(newPageOptions.optiongroup, styleName, "")
    End Function

    Private Shared Function FindStyleGroupPath(ByVal groups As OptionGroup(), ByVal styleName As String, ByVal prefix As String) As String
        If groups Is Nothing Then Return Nothing
        For Each group As OptionGroup In groups
            Dim path As String = prefix & group.name
            If group.panelstyle IsNot Nothing AndAlso Array.Exists(group.panelstyle, Function(s) s.stylename = styleName) Then
                Return path & "/" & styleName
            End If
            Dim inner As String = FindStyleGroupPath(group.optiongroup, styleName, path & "/")
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

#End Region

End Class
