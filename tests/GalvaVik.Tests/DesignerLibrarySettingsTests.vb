' Tests the designer library's settings classes against real files in temporary folders. Each
' AppInfo test writes the AppInfo constant to a new folder and opens it through OpenApplication.
' It then reads, edits or saves the settings, directly or through a PropertyGridControl, and
' reopens the folder to check what reached disk. Every open calls AppInfoSettings.Reset first, and
' the first test checks that the opened object becomes AppInfoSettings.Current, so these tests
' share static state. Further tests cover the web.config appSettings editor and PropertyTable
' round trips on small nested classes. The last one checks Designer.config and the install-path
' helpers inside a separate AppDomain whose base is a copied Bin folder.
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml
Imports GalvaVik.Designer

' Common support (008): an application's settings (AppInfo.xml) read, changed in the property
' grid and saved; the web.config appSettings editor. Needs DISPLAY and MONO_IOMAP=all (.ci/run):
' the library writes Windows paths.
<Collection("WinForms")>
Public Class DesignerLibrarySettingsTests

    ''' <summary>
    ''' A small AppInfo document with top-level Name, FrameworkVersion, CodeLanguage and Version
    ''' options. Under GeneralAppOptions/WebPageOptions it holds a free-text PageSize and a
    ''' CalendarControl whose optionlist maps stored values (jq, ajax) to display names. It also has
    ''' a ShowTable style, and a NewPageOptions/WebPageOptions/DataEntryForms group whose panelstyle
    ''' element names that style. The assertions below depend on these exact names, values and
    ''' nesting.
    ''' </summary>
    Private Const AppInfo As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><AppwizardOptions>" &
        "<style name=""ShowTable""><option name=""ModernLabelsInRepeaters""><value>Modern Fixed Width</value></option></style>" &
        "<option name=""Name""><value>Orders</value></option>" &
        "<option name=""FrameworkVersion""><value>v4_5</value></option>" &
        "<option name=""CodeLanguage""><value>VB</value></option>" &
        "<option name=""Version""><value>10.2.1</value></option>" &
        "<optiongroup name=""GeneralAppOptions""><displayname>General</displayname><optiongroup name=""WebPageOptions"">" &
        "<option name=""PageSize""><value>10</value><datatype>System.String</datatype><defaultvalue>10</defaultvalue><displayname>Page size</displayname></option>" &
        "<option name=""CalendarControl""><value>jq</value><defaultvalue>jq</defaultvalue><displayname>Calendar</displayname><valuedescriptor><optionlist>" &
        "<optionitem value=""jq""><displayname>jQuery calendar</displayname></optionitem>" &
        "<optionitem value=""ajax""><displayname>Ajax calendar</displayname></optionitem></optionlist></valuedescriptor></option>" &
        "</optiongroup></optiongroup>" &
        "<optiongroup name=""NewPageOptions""><optiongroup name=""WebPageOptions""><optiongroup name=""DataEntryForms""><panelstyle stylename=""ShowTable"" /></optiongroup></optiongroup></optiongroup>" &
        "</AppwizardOptions>"

    ' A temporary file or folder, written as the library writes paths.
    Private Shared Function WindowsTempPath(name As String) As String
        ' Separators at the end of the temp folder are trimmed, so exactly one backslash joins it
        ' to the name; e.g. /tmp/ and "x-" give /tmp\x- followed by 32 hex digits. The result is a
        ' prefix a caller may extend, as the web.config test does with .config.
        Return Path.GetTempPath().TrimEnd("/"c, "\"c) & "\" & name & Guid.NewGuid().ToString("N")
    End Function

    ''' <summary>
    ''' Every call makes a new folder holding only AppInfo.xml, so each test edits and saves its own
    ''' copy.
    ''' </summary>
    Private Shared Function NewApplication() As String
        Dim dir As String = WindowsTempPath("galvavik-appinfo-")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "AppInfo.xml"), AppInfo)
        Return dir
    End Function

    ''' <summary>
    ''' Reset runs before every GetApplicationSettings call, so the rereads after SaveAppSettings
    ''' start from a reset state and their asserts reflect the saved file.
    ''' </summary>
    Private Shared Function OpenApplication(dir As String) As AppInfoSettings
        AppInfoSettings.Reset()
        Return AppInfoSettings.GetApplicationSettings(dir, False)
    End Function

    ''' <summary>
    ''' Depth-first search returning the first item whose label matches exactly, or Nothing when no
    ''' item in the subtree has it. It looks into the children of every item, so option groups
    ''' nested at any depth are searched.
    ''' </summary>
    Private Shared Function FindItem(items As GridItemCollection, label As String) As GridItem
        For Each item As GridItem In items
            If item.Label = label Then Return item
            Dim inner As GridItem = FindItem(item.GridItems, label)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AnOptionChangedInThePropertyGridIsSavedToAppInfo()
        Dim dir As String = NewApplication()
        Dim settings As AppInfoSettings = OpenApplication(dir)
        Assert.Same(settings, AppInfoSettings.Current)

        ' The grid is put on a shown form before SelectedObject is set. The root is then reached
        ' by walking Parent up from SelectedGridItem, so FindItem can search every category.
        Using form As New Form(), grid As New PropertyGridControl()
            form.Controls.Add(grid)
            form.Show()
            grid.SelectedObject = settings.PropertyTable
            grid.ExpandAllGridItems()
            Dim root As GridItem = grid.SelectedGridItem
            While root.Parent IsNot Nothing
                root = root.Parent
            End While

            ' Grid items carry the option's displayname, not its name: "Page size" is the PageSize
            ' option. The value is set through the property descriptor on the selected object, the
            ' same path a grid edit takes.
            Dim pageSize As GridItem = FindItem(root.GridItems, "Page size")
            Assert.Equal("10", pageSize.Value)
            pageSize.PropertyDescriptor.SetValue(grid.SelectedObject, "25")

            Dim calendar As GridItem = FindItem(root.GridItems, "Calendar")
            ' The calendar shows the display name of the selected optionitem (jq shows as jQuery
            ' calendar). The converter's standard values list the optionitems in document order,
            ' with the grid item itself passed as the context.
            Assert.Equal("jQuery calendar", calendar.Value)
            Dim choices As TypeConverter.StandardValuesCollection = calendar.PropertyDescriptor.Converter.GetStandardValues(CType(calendar, ITypeDescriptorContext))
            Assert.Equal({"jQuery calendar", "Ajax calendar"}, choices.Cast(Of String)().ToArray())
            ' The value is set by display name, yet the reread below finds the stored value ajax,
            ' so the mapping works in both directions.
            calendar.PropertyDescriptor.SetValue(grid.SelectedObject, "Ajax calendar")
            form.Close()
        End Using
        ' Saving comes after the form is closed and disposed, so the edits are held by the
        ' settings object rather than by the grid.
        Assert.True(settings.SaveAppSettings())

        Dim reread As AppInfoSettings = OpenApplication(dir)
        ' PageSize is stored as the text 25 (its datatype is System.String) and is read back as an
        ' integer, with 0 passed as the default.
        Assert.Equal(25, reread.GetOptionInteger("PageSize", "GeneralAppOptions/WebPageOptions", 0))
        Assert.Equal("ajax", reread.GetOptionString("CalendarControl", "GeneralAppOptions/WebPageOptions"))
        ' The style group joined into the page groups on reading is not written back there.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(File.ReadAllText(Path.Combine(dir, "AppInfo.xml")), "ModernLabelsInRepeaters").Count)
    End Sub

    <Fact>
    Public Sub OptionsAreReadByNameAndPathAndTyped()
        Dim settings As AppInfoSettings = OpenApplication(NewApplication())

        Assert.Equal("Orders", settings.GetOptionString("Name"))
        ' With a Nothing path, PageSize is found in its nested group. The NewPageOptions path,
        ' which holds no PageSize, gives Nothing instead of a value from another group.
        Assert.Equal("10", settings.GetOptionValue("PageSize", Nothing))
        Assert.Null(settings.GetOptionValue("PageSize", "NewPageOptions"))
        ' Theme and GenerateEntityFramework are absent from the document, so the supplied defaults
        ' come back.
        Assert.Equal("none", settings.GetOptionString("Theme", Nothing, "none"))
        Assert.True(settings.GetOptionBoolean("GenerateEntityFramework", Nothing, True))
        ' FrameworkVersion v4_5 maps to the enum member of the same name, and to v4.5 in the form
        ' used for project files.
        Assert.Equal(DesignerSettings.WhichFrameworkVersion.v4_5, settings.GetFrameworkFromString())
        Assert.Equal("v4.5", settings.GetFrameworkFromStringForProjectFile())
        Assert.Equal(Management.CodeLanguage.VB, settings.GetCodeLanguageFromString())
        Assert.Equal(New Version(10, 2, 1), settings.GetOriginalVersionAsVersion())
        ' No option in the document names a project type, and GetAppType reports WebSite.
        Assert.Equal(SharedUtils.ApplicationProjectType.WebSite, settings.GetAppType())
        ' IsOptionItemPresent checks the optionitem values, not their display names: ajax is
        ' listed, a value outside the optionlist is not.
        Assert.True(settings.IsOptionItemPresent("CalendarControl", "ajax", "GeneralAppOptions/WebPageOptions"))
        Assert.False(settings.IsOptionItemPresent("CalendarControl", "FCKEditor", "GeneralAppOptions/WebPageOptions"))

        ' The path is that of the group whose panelstyle names ShowTable, below NewPageOptions,
        ' with the style name appended. With NewPageOptions/ in front, it reads the style's
        ' ModernLabelsInRepeaters option.
        Dim stylePath As String = settings.GetPanelOptionPath("ShowTable")
        Assert.Equal("WebPageOptions/DataEntryForms/ShowTable", stylePath)
        Assert.Equal("Modern Fixed Width", settings.GetOptionString("ModernLabelsInRepeaters", "NewPageOptions/" & stylePath))
        Assert.Null(settings.GetPanelOptionPath("NoSuchStyle"))
        ' Backslashes become slashes and NewPageOptions/ is prefixed: Table\ShowTable/Parent gives
        ' NewPageOptions/Table/ShowTable/Parent.
        Assert.Equal("NewPageOptions/Table/ShowTable/Parent", settings.GetPageOptionPath("Table\ShowTable/Parent"))
        ' GetOptionGroup gives a collection indexed by option name, or Nothing for a group that
        ' does not exist.
        Assert.Equal("10", settings.GetOptionGroup("GeneralAppOptions/WebPageOptions")("PageSize").Value)
        Assert.Null(settings.GetOptionGroup("GeneralAppOptions/NoSuchGroup"))
    End Sub

    <Fact>
    Public Sub ADateFilterHasItsCalendarWhenNoCalendarOptionIsSet()
        ' The settings are replaced with ones built from an empty AppwizardOptions, so no
        ' CalendarControl option exists at all.
        AppInfoSettings.ReplaceWith(AppInfoSettings.CreateApplicationSettings(New AppwizardOptions()))
        Dim definition As New Cdf.ComponentDefinition()
        definition.AddCompositor("OrderDateFilter", New Cdf.ComponentAttributeGroup("OrderDateFilter", "DateFilter"))
        Dim tag As GalvaVik.Parser.Tag = New GalvaVik.Parser.ASPXParser().ConvertToTag("<GEN:FIELDFILTER NAME=""OrderDateFilter""/>")
        ' The cast throws if the factory builds any filter class other than
        ' ImlDateFieldValueFilter for a compositor of type DateFilter.
        Dim filter = CType(CodeGenerator.ImlComponentFactory.GetImlNonPanelComponent(tag, definition), CodeGenerator.ImlDateFieldValueFilter)
        Assert.True(filter.IsRendersWithDateSelectorLink())
    End Sub

    <Fact>
    Public Sub OptionsAreSetAddedCopiedAndRemoved()
        Dim dir As String = NewApplication()
        Dim settings As AppInfoSettings = OpenApplication(dir)
        ' The date is stored as its ToBinary Int64, which keeps ticks and kind, so the reread is
        ' compared with the exact Date.Now.
        Dim now As Date = Date.Now

        Assert.True(settings.SetOptionValue("RegenerateFilesOlderThan", now.ToBinary(), Nothing))
        ' AndroidAppProperties does not exist in the document, and setting an option in it still
        ' succeeds; an empty option name is refused with False.
        Assert.True(settings.SetOptionValue("VersionCode", "1", "GeneralAppOptions/AndroidAppProperties"))
        Assert.False(settings.SetOptionValue("", "x"))
        ' Every option of the source group is copied to the new group, and the names come back in
        ' document order; an unknown source group gives Nothing.
        Dim copied As ArrayList = settings.CopyOptionsToNewPath("GeneralAppOptions/WebPageOptions", "GeneralAppOptions/MobilePageOptions")
        Assert.Equal({"PageSize", "CalendarControl"}, copied.Cast(Of String)().ToArray())
        Assert.Null(settings.CopyOptionsToNewPath("NoSuchGroup", "GeneralAppOptions/MobilePageOptions"))
        ' Removing NewPageOptions also removes the panelstyle reference, so after saving,
        ' GetPanelOptionPath no longer finds ShowTable.
        settings.RemoveOptionGroup("NewPageOptions")
        settings.SaveAppSettings()

        Dim reread As AppInfoSettings = OpenApplication(dir)
        Assert.Equal(now, reread.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue))
        Assert.True(reread.HasOption("VersionCode", "GeneralAppOptions/AndroidAppProperties"))
        Assert.Equal("10", reread.GetOptionString("PageSize", "GeneralAppOptions/MobilePageOptions"))
        Assert.Null(reread.GetPanelOptionPath("ShowTable"))
        ' Name holds Orders, which does not parse as a date, so GetOptionDate returns the given
        ' default.
        Assert.Equal(Date.MinValue, reread.GetOptionDate("Name", Nothing, Date.MinValue))
    End Sub

    <Fact>
    Public Sub TheAppSettingsEditorAddsAndChangesKeysInAWebConfig()
        Dim webConfig As String = WindowsTempPath("galvavik-web-") & ".config"
        File.WriteAllText(webConfig, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings><add key=""Theme"" value=""Classic"" /></appSettings><system.web><compilation debug=""true"" /></system.web></configuration>")

        ' Item returns the existing Theme entry for an in-place edit. Add returns the new entry,
        ' or Nothing when the key is already there, and in that case PageSize keeps 25.
        Dim editor As New AppSettingsEditor(webConfig)
        editor.Item("Theme").Value = "Modern"
        Assert.NotNull(editor.Add("PageSize", "25"))
        Assert.Null(editor.Add("PageSize", "50"))
        editor.Save()

        Dim doc As New XmlDocument()
        doc.Load(webConfig)
        Assert.Equal("Modern", doc.SelectSingleNode("/configuration/appSettings/add[@key='Theme']/@value").Value)
        Assert.Equal("25", doc.SelectSingleNode("/configuration/appSettings/add[@key='PageSize']/@value").Value)
        ' Two add elements mean the refused Add wrote nothing, and system.web is still present
        ' after Save.
        Assert.Equal(2, doc.SelectNodes("/configuration/appSettings/add").Count)
        Assert.NotNull(doc.SelectSingleNode("/configuration/system.web/compilation"))
        ' A fresh editor on the saved file reads PageSize back.
        Assert.Equal("25", New AppSettingsEditor(webConfig).Item("PageSize").Value)
    End Sub

    ''' <summary>
    ''' Area is a Size, a structure, and Title is a string; the PropertyTable tests below rely on
    ''' the structure being a value type.
    ''' </summary>
    Public Class Frame
        Public Property Area As System.Drawing.Size = New System.Drawing.Size(10, 20)
        Public Property Title As String = "t"
    End Class

    <Fact>
    Public Sub ANameFilteredFromTheHierarchyIsRemoved()
        Dim table As New PropertyTable(New Frame())
        ' Names listed in the filter are removed from the table; names not listed remain.
        table.FilterEntireHierarchy(New ArrayList({"Area"}))
        Assert.Null(table("Area"))
        Assert.NotNull(table("Title"))
    End Sub

    Public Class Shape
        Public Property Label As String
    End Class
    Public Class Circle
        Inherits Shape
    End Class
    Public Class Square
        Inherits Shape
    End Class
    ''' <summary>
    ''' The array is typed as the base class but holds elements of two derived types.
    ''' </summary>
    Public Class Sketch
        Public Property Shapes As Shape() = New Shape() {New Circle With {.Label = "c"}, New Square With {.Label = "s"}}
    End Class

    <Fact>
    Public Sub AnArrayOfMixedTypesIsWrittenBack()
        Dim obj As New Sketch()
        Dim table As New PropertyTable(obj)
        ' Edits go through nested PropertyTables: the array property's value is a table of its
        ' elements, and each element's value is a table of its properties. UpdateReflectObject
        ' then carries the edited values back into the object.
        CType(CType(table("Shapes").Value, PropertyTable)("Circle[1]").Value, PropertyTable)("Label").Value = "t"
        table.UpdateReflectObject(obj)
        Assert.Equal("t", obj.Shapes(1).Label)
    End Sub

    <Fact>
    Public Sub AStructPropertyEditedInTheTableIsWrittenBack()
        Dim obj As New Frame()
        Dim table As New PropertyTable(obj)
        ' Size is a structure, so editing Width in the nested table reaches obj.Area only when
        ' UpdateReflectObject assigns a whole Size back; Height keeps 20.
        CType(table("Area").Value, PropertyTable)("Width").Value = 30
        table.UpdateReflectObject(obj)
        Assert.Equal(New System.Drawing.Size(30, 20), obj.Area)
    End Sub

    <Fact>
    Public Sub AnOptionReadFromXmlHasItsValueNotItsDefault()
        Dim doc As New XmlDocument()
        ' With both value 25 and defaultvalue 10 present, the entry built from the option element
        ' shows 25.
        doc.LoadXml("<options><option name=""PageSize""><value>25</value><defaultvalue>10</defaultvalue></option></options>")
        Dim table As New PropertyTable(doc)
        Assert.Equal("25", table("PageSize").Value)
    End Sub

End Class

' The designer's own settings (Designer.config) and install paths, in an install folder laid out as
' SharedUtils.GetCodePath expects it (<install>\<studio>\Bin), loaded into an AppDomain of its own.
Public Class DesignerLibraryInstallTests

    ''' <summary>
    ''' As a MarshalByRefObject, the probe is reached from the test domain through a proxy, and its
    ''' methods run in the install domain whose ApplicationBase is the copied Bin folder. Only
    ''' strings cross between the domains.
    ''' </summary>
    Public Class InstallFolderProbe
        Inherits MarshalByRefObject

        Public Function CombinedPath(mainDirectory As String, subDirectory As String, fileName As String) As String
            Return SharedUtils.GetCombinedPath(mainDirectory, subDirectory, fileName)
        End Function

        ''' <summary>
        ''' The enum values arrive as names and are parsed here. The returned pair is read after
        ''' ReInitialize(Nothing), and the test then finds the saved values in Designer.config.
        ''' </summary>
        Public Function SaveAndReadBack(framework As String, compiler As String) As String
            DesignerSettings.Current.FrameworkVersion = CType([Enum].Parse(GetType(DesignerSettings.WhichFrameworkVersion), framework), DesignerSettings.WhichFrameworkVersion)
            DesignerSettings.Current.CompilerValue = CType([Enum].Parse(GetType(DesignerSettings.WhichCompilerValue), compiler), DesignerSettings.WhichCompilerValue)
            DesignerSettings.ReInitialize(Nothing)
            Return DesignerSettings.Current.FrameworkVersion.ToString() & " " & DesignerSettings.Current.CompilerValue.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Builds a temp install folder with Studio\Bin holding copies of every DLL beside the tests,
    ''' plus an empty Designer folder. It then creates an AppDomain based on that Bin folder and
    ''' instantiates the probe from the copied test assembly. The probe is returned through ByRef
    ''' and the install root as the result.
    ''' </summary>
    Private Shared Function InstallFolder(ByRef probe As InstallFolderProbe) As String
        Dim install As String = Path.Combine(Path.GetTempPath(), "galvavik-install-" & Guid.NewGuid().ToString("N"))
        Dim bin As String = Path.Combine(install, "Studio", "Bin")
        Directory.CreateDirectory(bin)
        Directory.CreateDirectory(Path.Combine(install, "Designer"))
        For Each dll As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            File.Copy(dll, Path.Combine(bin, Path.GetFileName(dll)))
        Next
        Dim domain As AppDomain = AppDomain.CreateDomain("install", Nothing, New AppDomainSetup With {.ApplicationBase = bin})
        probe = CType(domain.CreateInstanceFromAndUnwrap(Path.Combine(bin, "GalvaVik.Tests.dll"), GetType(InstallFolderProbe).FullName), InstallFolderProbe)
        Return install
    End Function

    <Fact>
    Public Sub DesignerSettingsAreSavedAndReadBackUnderTheInstallFolder()
        Dim probe As InstallFolderProbe = Nothing
        Dim install As String = InstallFolder(probe)

        ' The separators around \Themes\ are dropped and the parts are joined under the install
        ' root, the parent of Studio. A Nothing subdirectory with an empty file name gives the
        ' folder itself.
        Assert.Equal(Path.Combine(install, "Designer", "Themes", "Theme.xml"), probe.CombinedPath("Designer", "\Themes\", "Theme.xml"))
        Assert.Equal(Path.Combine(install, "Designer"), probe.CombinedPath("Designer", Nothing, ""))

        Assert.Equal("v4_5 Framework", probe.SaveAndReadBack("v4_5", "Framework"))
        Dim config As String = File.ReadAllText(Path.Combine(install, "Designer", "Designer.config"))
        Assert.Contains("key=""FrameworkVersion"" value=""v4_5""", config)
        ' A second save with different values shows the first result was read from the saved
        ' settings and not left over.
        Assert.Equal("v2_0 DEVENV", probe.SaveAndReadBack("v2_0", "DEVENV"))
    End Sub

End Class
