' Holds the tree of designer options that the application wizard reads from and writes back to an
' options XML file, and converts it both ways between that serialized shape and the
' PropertyTable/PropertySpec trees shown in property grids. Loading deserializes the file with
' XmlSerializer and then inlines named style groups into any group that lists panel styles. Saving
' clones the object, strips those inlined groups again, and writes only when the resulting text
' differs from the file on disk. UpdateAppwizardOptions merges an edited PropertyTable back into
' the option arrays, while the GetPropertyTable family builds grid tables from them using the
' instance state SetOptionvalue and CurrentTheme, which callers set before building. The remaining
' public methods copy values between parallel PropertyTable trees by matching spec names under
' fixed paths such as NewPageOptions and GeneralAppOptions, and several of them save the current
' application settings afterwards.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports GalvaVik.Designer.PageLayout
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Windows.Forms

Imports System.Xml.Serialization

''' <summary>
''' XmlRoot with an empty namespace gives a root element named AppwizardOptions with no namespace.
''' XmlSerializer also writes every public read/write property and public field of this class, so
''' adding one changes the file format and therefore what NeedToWriteAppInfo sees as a difference.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class AppwizardOptions

    ''' <summary>
    ''' Top-level style groups. UpdateOptionGroupsForStyle looks panel style names up here by group
    ''' name and appends the matches to the groups that list them.
    ''' </summary>
    Private styleField() As OptionGroup

    ''' <summary>
    ''' Options that sit directly under the root element, outside any group.
    ''' </summary>
    Private optionField() As [Option]

    ''' <summary>
    ''' Root option groups; each may nest further option and optiongroup arrays, forming the tree
    ''' that the recursive and path-based methods walk.
    ''' </summary>
    Private optiongroupField() As OptionGroup

    Private toolboxstylesField() As ToolBoxStyle

    ''' <summary>
    ''' Public field, so XmlSerializer writes it as an element when it is not Nothing and leaves it
    ''' out of the file otherwise.
    ''' </summary>
    Public textForGalleryOverlaidText As String = Nothing


    <System.Xml.Serialization.XmlElementAttribute("style")> _
    Public Property style() As OptionGroup()
        Get
            Return Me.styleField
        End Get
        Set(ByVal value As OptionGroup())
            Me.styleField = value
        End Set
    End Property

    ''' <summary>
    ''' Each option element directly under the root becomes one entry, with no wrapper element. The
    ''' name is bracketed because Option is a Visual Basic keyword.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("option")> _
    Public Property [option]() As [Option]()
        Get
            Return Me.optionField
        End Get
        Set(ByVal value As [Option]())
            Me.optionField = value
        End Set
    End Property


    ''' <summary>
    ''' Each optiongroup element directly under the root becomes one entry. After loading, groups
    ''' that list panel styles also hold the matching style groups as children.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("optiongroup")> _
    Public Property optiongroup() As OptionGroup()
        Get
            Return Me.optiongroupField
        End Get
        Set(ByVal value As OptionGroup())
            Me.optiongroupField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayItem rather than XmlElement: the entries are written inside a wrapper element named
    ''' after the property, with one toolboxstyle child per entry.
    ''' </summary>
    <Xml.Serialization.XmlArrayItemAttribute("toolboxstyle", IsNullable:=False)> _
    Public Property toolboxstyles() As ToolBoxStyle()
        Get
            Return Me.toolboxstylesField
        End Get
        Set(ByVal value As ToolBoxStyle())
            Me.toolboxstylesField = value
        End Set
    End Property


    ''' <summary>
    ''' Resolves the options file from the selected theme and the fixed file name, loads it, and
    ''' runs the style merge a second time on the result. The merge appends only style groups whose
    ''' names are not yet children, so the repeat pass finds them present and adds nothing more.
    ''' </summary>
    Public Shared Function GetFromXML() As AppwizardOptions
        Dim xmlOptionsPath As String = SharedUtils.GetAppWzdOptionsPath(DesignerSettings.Current.SelectedTheme, "AppwizardOptions.xml")
        Dim xmfOptions As New FileInfo(xmlOptionsPath)
        Dim appOptions As AppwizardOptions = AppwizardOptions.GetFromXML(xmfOptions)
        appOptions.UpdateOptionGroupsForStyle(appOptions.optiongroup)

        Return appOptions
    End Function

    ''' <summary>
    ''' Deep copy by serializing to a string and parsing it back. Inlined style groups survive
    ''' because they are part of optiongroup and get written out; GetFromString does not merge
    ''' again. CurrentTheme and SetOptionvalue are public properties, so they are serialized and
    ''' carry over to the copy.
    ''' </summary>
    Public Function Clone() As AppwizardOptions
        Return AppwizardOptions.GetFromString(AppwizardOptions.SaveToXMLstring(Me))
    End Function

    ''' <summary>
    ''' For each group that lists panel styles, rebuilds its child groups as the existing children
    ''' plus, for every panel style not already present by name, the first top-level style group
    ''' with that stylename; names with no matching style are skipped. For example, panelstyle {A,
    ''' B}, children {A} and styles {A, B, C} give children {A, B}. Then recurses into the possibly
    ''' extended children, so style groups that list panel styles of their own are expanded too.
    ''' </summary>
    Private Sub UpdateOptionGroupsForStyle(ByVal optGroups() As OptionGroup)
        ' A group with no child array ends that branch of the recursion.
        If (optGroups Is Nothing) Then Return
        For Each grp As OptionGroup In optGroups
            If (grp.panelstyle IsNot Nothing) Then
                Dim styGroup As New ArrayList
                Dim includeStyle As Boolean

                ' Starting from the current children keeps them in place, ahead of any appended
                ' styles.
                If (grp.optiongroup IsNot Nothing) Then
                    styGroup.AddRange(grp.optiongroup)
                End If

                For Each sty As PanelStyle In grp.panelstyle
                    ' Reset for each style; True means a child with that name already exists and
                    ' nothing is appended.
                    includeStyle = False
                    For Each og As OptionGroup In styGroup
                        If (og.name = sty.stylename) Then
                            includeStyle = True
                            Exit For
                        End If
                    Next
                    If (includeStyle = False) Then
                        ' Searches the instance's top-level style array, not the group's own
                        ' children; only the first group with the matching name is appended.
                        For Each og As OptionGroup In style
                            If (og.name = sty.stylename) Then
                                styGroup.Add(og)
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' The array is replaced even when nothing was appended, which leaves the same
                ' entries in the same order.
                grp.optiongroup = CType(styGroup.ToArray(GetType(OptionGroup)), OptionGroup())
            End If

            ' Runs for every group, with or without panel styles, so nesting at any depth is
            ' covered.
            UpdateOptionGroupsForStyle(grp.optiongroup)

        Next
    End Sub

    ''' <summary>
    ''' Reverses the merge before saving: for each group listing panel styles, drops every child
    ''' group whose name equals any stylename, then recurses. Removal is by name, so a child written
    ''' in the file under a style's name is dropped as well, not only groups added by the merge.
    ''' Only clones are passed in here, so the live object keeps its inlined styles.
    ''' </summary>
    Private Sub RemoveStylesFromOption(ByVal optGroups() As OptionGroup)
        If (optGroups Is Nothing) Then Return
        For Each grp As OptionGroup In optGroups
            If (grp.panelstyle IsNot Nothing AndAlso grp.optiongroup IsNot Nothing) Then
                ' Removing from a copy lets the inner loop keep enumerating the original array
                ' while entries disappear.
                Dim styGroup As New ArrayList(grp.optiongroup)
                For Each sty As PanelStyle In grp.panelstyle
                    For Each og As OptionGroup In grp.optiongroup
                        If (og.name = sty.stylename) Then
                            ' ArrayList.Remove drops the first occurrence of this object; a name
                            ' matched by several styles is removed once and later attempts find
                            ' nothing.
                            styGroup.Remove(og)
                        End If
                    Next
                Next
                grp.optiongroup = CType(styGroup.ToArray(GetType(OptionGroup)), OptionGroup())
            End If
            ' Recurses after the removal, so only the remaining children are visited.
            RemoveStylesFromOption(grp.optiongroup)

        Next
    End Sub


    'removes the optiongroup specified by the path. path is like "panel/PanelProperties"
    Public Shared Sub RemoveOptionGroup(ByVal path() As String, ByRef currOptionGroups() As OptionGroup)

        ' Each path segment names a group at one level. The last segment's groups are removed from
        ' currOptionGroups; earlier segments descend into every group with that name. For
        ' {"panel", "PanelProperties"}, each root group named panel has all of its children named
        ' PanelProperties dropped. A Nothing array at any level ends that branch quietly.
        If currOptionGroups Is Nothing Then
            Return
        End If

        Dim optList As ArrayList
        optList = New ArrayList
        For Each currgroup As OptionGroup In currOptionGroups
            ' At the last segment every group whose name differs is kept; all groups with the
            ' matching name, duplicates included, are left out.
            If path.Length = 1 Then
                If currgroup.name <> path(0) Then
                    optList.Add(currgroup)
                End If
            ElseIf currgroup.name = path(0) Then
                'recursive descent
                Dim newpath As New ArrayList(path)
                ' Drops the first segment so the recursive call works on the rest of the path.
                newpath.RemoveAt(0)
                ' currgroup.optiongroup is a property passed to a ByRef parameter; Visual Basic
                ' copies the filtered array back into the property after the call, which is how
                ' the removal reaches the nested group.
                RemoveOptionGroup(CType(newpath.ToArray(GetType(String)), String()), currgroup.optiongroup)
            End If
        Next
        ' Only the level at the end of the path replaces its array; levels above keep theirs, and
        ' the change lives inside the descended groups.
        If path.Length = 1 Then
            currOptionGroups = CType(optList.ToArray(GetType(OptionGroup)), OptionGroup())
        End If


    End Sub

    ''' <summary>
    ''' Deserializes the file at path.FullName and runs the style merge on the result. Parse and I/O
    ''' errors propagate to the caller, and the Finally closes the reader in either case.
    ''' </summary>
    Public Shared Function GetFromXML(ByVal path As FileInfo) As AppwizardOptions
        Dim serializer As System.Xml.Serialization.XmlSerializer
        serializer = New System.Xml.Serialization.XmlSerializer(GetType(AppwizardOptions))
        Dim preview As AppwizardOptions = Nothing
        Dim xrdr As StreamReader = Nothing

        Try
            xrdr = New StreamReader(path.FullName)
            preview = CType(serializer.Deserialize(xrdr), AppwizardOptions)
            ' Merging here means every load through this overload, not only the parameterless one,
            ' gets inlined styles.
            preview.UpdateOptionGroupsForStyle(preview.optiongroup)
        Finally
            ' xrdr is still Nothing when the StreamReader constructor itself throws, so the close
            ' is guarded.
            If xrdr IsNot Nothing Then
                xrdr.Close()
            End If
            xrdr = Nothing
        End Try
        Return preview

    End Function

    ''' <summary>
    ''' Parses XML text without the style merge; Clone relies on this because its input already
    ''' contains merged groups. The reader is closed only when parsing succeeds.
    ''' </summary>
    Public Shared Function GetFromString(ByVal str As String) As AppwizardOptions
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(AppwizardOptions))
        Dim strreader As New StringReader(str)
        Dim preview As AppwizardOptions = CType(serializer.Deserialize(strreader), AppwizardOptions)
        strreader.Close()
        Return preview
    End Function

    ''' <summary>
    ''' Returns True when the file is already up to date or was written, and False only when the
    ''' user declines to overwrite a read-only file. What gets written is a clone with inlined style
    ''' groups stripped, so the file keeps style names rather than copies of the style groups.
    ''' </summary>
    Public Shared Function SaveToXML(ByVal path As String, ByVal myPage As AppwizardOptions) As Boolean

        'If the path does not exists or there is no change in the option then simply exit.
        If Not NeedToWriteAppInfo(path, myPage) Then
            ' Skips writing only when the file exists and its text matches; a missing file is
            ' written every time.
            Return True
        End If

        ' Working on a clone keeps the stripping of styles from altering myPage.
        Dim clonePage As AppwizardOptions = myPage.Clone()

        clonePage.RemoveStylesFromOption(clonePage.optiongroup)

        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(AppwizardOptions))

        ' The ReadOnly bit is masked out; zero means the flag is clear, so a missing or writable
        ' file is written straight away.
        If Not File.Exists(path) OrElse (File.GetAttributes(path) And FileAttributes.ReadOnly) <= 0 Then

            ' StreamWriter on a path replaces the whole file and writes UTF-8.
            Dim s As New StreamWriter(path)
            serializer.Serialize(s, clonePage)
            s.Close()
            Return True


        ElseIf (AppInfoSettings.Current.CanOverwriteReadOnlyFiles) Then

            ' A global setting allows read-only files to be overwritten without asking. The flag
            ' is cleared first because opening a read-only file for writing fails.
            BaseClasses.Utils.FileUtils.SetFileReadOnly(path, False)
            Dim s As New StreamWriter(path)
            serializer.Serialize(s, clonePage)
            s.Close()
            Return True

        Else

            ' Overwritten by the dialog result below; Button1, Yes, is the dialog's default
            ' button.
            Dim answer As DialogResult = System.Windows.Forms.DialogResult.Yes
            Dim msg As String = path & "  cannot be updated because the file is write-protected." & vbCrLf & vbCrLf
            msg &= "• If this file is managed by a source code control system, check out this file." & vbCrLf & vbCrLf
            msg &= "• If this file is in use by another program, close the other program." & vbCrLf & vbCrLf
            msg &= "Do you want to overwrite the file?"
            ' Blocks until the user answers; the title names AppInfo.xml whatever path was passed
            ' in.
            answer = MessageBox.Show(msg, "Unable to Update AppInfo.xml", _
                  MessageBoxButtons.YesNo, _
                  MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            If answer = DialogResult.Yes Then

                ' On Yes the file is made writable and written the same way as in the branches
                ' above.
                BaseClasses.Utils.FileUtils.SetFileReadOnly(path, False)
                Dim s As New StreamWriter(path)

                serializer.Serialize(s, clonePage)
                s.Close()
                Return True
            Else

                ' On No nothing is written, and False tells the caller the save did not happen.
                Return False
            End If

        End If


    End Function

    ''' <summary>
    ''' Returns True when path is missing or when myPage, stripped of inlined styles, serializes to
    ''' text that differs from the file. The new text goes to a scratch file and is read back with
    ''' the same SharedUtils reader as the existing file, so both sides of the comparison pass
    ''' through identical file reading. It creates the Temp folder when needed and leaves that
    ''' folder in place.
    ''' </summary>
    Public Shared Function NeedToWriteAppInfo(ByVal path As String, ByVal myPage As AppwizardOptions) As Boolean
        If File.Exists(path) Then
            ' Cloned and stripped exactly as in SaveToXML, so the comparison matches what would be
            ' written.
            Dim appClone As AppwizardOptions = myPage.Clone()

            appClone.RemoveStylesFromOption(appClone.optiongroup)
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(AppwizardOptions))
            ' The scratch folder is the file's directory plus Temp; for example, C:\Proj\AppInfo.xml uses
            ' C:\Proj\Temp\__appinfo__.xml.
            Dim tempFolderPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(path), "Temp")

            If Not Directory.Exists(tempFolderPath) Then
                Directory.CreateDirectory(tempFolderPath)
            End If
            ' Fixed file name, so every call for files in the same folder uses this one scratch
            ' file.
            Dim tempFilePath As String = IO.Path.Combine(tempFolderPath, "__appinfo__.xml")

            ' The read-only flag is cleared first because File.Delete refuses read-only files.
            If File.Exists(tempFilePath) Then
                BaseClasses.Utils.FileUtils.SetFileReadOnly(tempFilePath, False)
                File.Delete(tempFilePath)
            End If
            Dim s As New StreamWriter(tempFilePath)
            serializer.Serialize(s, appClone)
            s.Close()


            ' Read back before deleting; only the scratch file is removed, the Temp folder stays.
            Dim cloneAppInfoStringBuilder As StringBuilder = SharedUtils.GetFileStringBuilder(tempFilePath)
            File.Delete(tempFilePath)


            Dim stringBuilderOfExistingAppInfoXml As StringBuilder = SharedUtils.GetFileStringBuilder(path)

            ' Equals is called with a StringBuilder argument; any difference it reports means the
            ' file must be rewritten.
            If Not cloneAppInfoStringBuilder.Equals(stringBuilderOfExistingAppInfoXml) Then
                Return True
            Else
                Return False
            End If

        End If
        ' No file on disk yet, so the caller must write.
        Return True
    End Function

    ''' <summary>
    ''' Serializes to an in-memory string. StringWriter reports UTF-16, so the XML declaration in
    ''' the result names utf-16. Styles are not stripped here, so the text includes inlined groups.
    ''' </summary>
    Public Shared Function SaveToXMLstring(ByVal myPage As AppwizardOptions) As String
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(AppwizardOptions))
        Dim stm As New StringWriter
        serializer.Serialize(stm, myPage)
        Dim str As String = stm.ToString()
        stm.Close()
        Return str
    End Function

    ''' <summary>
    ''' Merges a property grid's table back into this object: each table-valued spec becomes or
    ''' updates a root option group and every other spec becomes or updates a root option, matched
    ''' by name. Existing entries that pt does not mention are kept, and new ones are appended.
    ''' applyAsDefaultForNewApp reaches the rich text editor handling in the merge helpers.
    ''' </summary>
    Public Sub UpdateAppwizardOptions(ByVal pt As PropertyTable, Optional ByVal applyAsDefaultForNewApp As Boolean = False)
        Dim lstOpt As ArrayList
        ' ArrayList copies allow new entries to be appended; the arrays are written back only at
        ' the end.
        If IsNothing(Me.option) Then
            lstOpt = New ArrayList
        Else
            lstOpt = New ArrayList(Me.option)
        End If
        Dim lstOpGrp As ArrayList
        If IsNothing(Me.optiongroup) Then
            lstOpGrp = New ArrayList
        Else
            lstOpGrp = New ArrayList(Me.optiongroup)
        End If

        Dim spec As PropertySpec
        ' The root level starts the helpers with an empty path.
        For Each spec In pt.Properties
            If (TypeOf spec.Value Is PropertyTable) Then
                AddOrUpdateTableToGroup(spec, lstOpGrp, "", applyAsDefaultForNewApp)
            Else
                AddOrUpdatePropertyToOption(spec, lstOpt, "", applyAsDefaultForNewApp)
            End If
        Next

        ' Written back only when non-empty, so a Nothing array with nothing to add stays Nothing.
        If (lstOpt.Count > 0) Then
            ' Visual Basic array declarations give the upper index, so lstOpt.Count - 1 yields
            ' exactly Count elements.
            Dim itmArr(lstOpt.Count - 1) As [Option]

            For i As Integer = 0 To lstOpt.Count - 1
                itmArr(i) = CType(lstOpt(i), [Option])
            Next
            Me.option = itmArr
        End If

        If (lstOpGrp.Count > 0) Then
            Dim grpArr(lstOpGrp.Count - 1) As OptionGroup

            For i As Integer = 0 To lstOpGrp.Count - 1
                grpArr(i) = CType(lstOpGrp(i), OptionGroup)
            Next
            Me.optiongroup = grpArr
        End If

    End Sub

    ''' <summary>
    ''' Linear search by name; with repeated names the first match wins, and Nothing tells the
    ''' caller to create the entry.
    ''' </summary>
    Private Function GetNamedOption(ByVal pname As String, ByVal lst As ArrayList) As [Option]
        For Each optObj As Object In lst
            Dim opt As [Option] = CType(optObj, [Option])
            If (pname = opt.name) Then
                Return opt

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search for option groups; first match wins, Nothing when absent.
    ''' </summary>
    Private Function GetNamedOptionGroup(ByVal pname As String, ByVal lst As ArrayList) As OptionGroup
        For Each optObj As Object In lst
            Dim opt As OptionGroup = CType(optObj, OptionGroup)
            If (pname = opt.name) Then
                Return opt

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds or creates the option named ps.Name in lst and copies the spec's metadata and value
    ''' onto it. Values are stored in their real form through GetRealFromDisplayValue, the inverse
    ''' of the display mapping AddOptionToTable applies when building a grid. Before the value is
    ''' overwritten, DesignerSettings.Current.PropertyChanged is raised when the stored value
    ''' differs from the incoming one.
    ''' </summary>
    Private Sub AddOrUpdatePropertyToOption(ByVal ps As PropertySpec, ByRef lst As ArrayList, ByVal optionPath As String, Optional ByVal applyAsDefaultForNewApp As Boolean = False)
        ' now add the property
        Dim opt As [Option] = GetNamedOption(ps.Name, lst)

        ' New options are appended, so they follow existing ones in the saved order.
        If IsNothing(opt) Then
            opt = New [Option]
            opt.name = ps.Name
            lst.Add(opt)
        End If
        If (optionPath <> "") Then
            optionPath += "/"
        End If
        optionPath += opt.name
        ' obtained named option item.  now update any values
        opt.converter = ps.ConverterTypeName
        Dim pnameSpace As Boolean = False
        ' For RichTextEditor while building defaults for a new application, the editor entry named
        ' in the code is removed from the option's own list items and pnameSpace is set; that flag
        ' keeps the filtered descriptor and the stored value from being overwritten further down.
        If ps.Name = "RichTextEditor" Then
            If applyAsDefaultForNewApp Then
                If ps.ValueList.Contains("FCKEditor") Then
                    Dim arr() As OptnListItem = CType(ps.ValueDescriptor.Item, ValueList).optionitem
                    Dim count As Integer = 0
                    ' Copies every item except the excluded value. For items {A, X, B} with X
                    ' excluded, count ends at 2 and the ReDim trims newArr to {A, B}; if every
                    ' item is excluded, the ReDim to -1 leaves an empty array.
                    Dim newArr(arr.Length - 1) As OptnListItem
                    For k As Integer = 0 To arr.Length - 1
                        If Not arr(k).value.Equals("FCKEditor") Then
                            newArr(count) = arr(k)
                            count += 1
                        End If
                    Next
                    ReDim Preserve newArr(count - 1)
                    ' Writes into the option's existing descriptor, whose Item is cast to
                    ' ValueList.
                    CType(opt.valuedescriptor.Item, ValueList).optionitem = newArr
                    pnameSpace = True
                End If
            End If
        End If

        ' Runs before valuedescriptor is replaced, so the stored value is compared through the
        ' descriptor it was saved with.
        If ((opt.name = ps.Name) AndAlso (opt.value IsNot Nothing) AndAlso (ps.Value IsNot Nothing)) Then
            If (opt.value.ToString <> AppInfoSettings.GetRealFromDisplayValue(ps.Value.ToString, opt.valuedescriptor)) Then
                DesignerSettings.Current.PropertyChanged = True
            End If
        End If
        ' Skipped when the list was filtered above, so ps.ValueDescriptor does not bring the
        ' removed entry back.
        If Not pnameSpace Then
            opt.valuedescriptor = ps.ValueDescriptor
        End If

        ' TypeName may hold a String or another object; anything else is stored as its ToString
        ' text.
        If (TypeOf (ps.TypeName) Is String) Then
            opt.datatype = ps.TypeName
        Else
            opt.datatype = ps.TypeName.ToString()
        End If
        ' A missing type falls back to System.String, the same default AddOptionToTable uses when
        ' reading.
        If IsNothing(opt.datatype) OrElse opt.datatype = "" Then
            opt.datatype = "System.String"
        End If
        opt.description = ps.Description
        opt.displayname = ps.DisplayName
        ' Display order and read-only are stored as text; when ps leaves them Nothing the
        ' previously stored text is kept.
        If Not IsNothing(ps.PropertyOrder) Then
            opt.displayorder = ps.PropertyOrder.ToString
        End If
        opt.feature = ps.FeatureKey
        If Not IsNothing(ps.ReadOnlyProperty) Then
            opt.readonly = ps.ReadOnlyProperty.ToString
        End If
        If Not IsNothing(ps.Value) Then
            ' With the list filtered, only a stored value equal to the removed entry is changed,
            ' to ps.DefaultValue, and any other value stays as it was. Otherwise the display value
            ' is converted back to its real form before storing.
            If pnameSpace AndAlso applyAsDefaultForNewApp = True Then
                If ("FCKEditor" = ps.Value.ToString) Then
                    opt.value = CType(ps.DefaultValue, String)
                End If
            Else
                opt.value = AppInfoSettings.GetRealFromDisplayValue(ps.Value.ToString, opt.valuedescriptor)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Group counterpart of AddOrUpdatePropertyToOption: finds or creates the group named
    ''' prop.Name, copies its metadata, and merges the nested PropertyTable in prop.Value
    ''' recursively, table-valued specs into child groups and the rest into options. The last
    ''' parameter is a flag passed by value; once set, the option named RichTextMenuToolbar is left
    ''' out of this group's rebuilt option array.
    ''' </summary>
    Private Sub AddOrUpdateTableToGroup(ByVal prop As PropertySpec, ByRef lst As ArrayList, ByVal optionPath As String, Optional ByVal applyAsDefaultForNewApp As Boolean = False, Optional ByVal isFCKPresent As Boolean = False)
        Dim optgrp As OptionGroup = GetNamedOptionGroup(prop.Name, lst)
        If IsNothing(optgrp) Then
            optgrp = New OptionGroup
            optgrp.name = prop.Name
            lst.Add(optgrp)
        End If
        If (optionPath <> "") Then
            optionPath += "/"
        End If
        optionPath += optgrp.name

        optgrp.description = prop.Description
        optgrp.displayname = prop.DisplayName
        If Not IsNothing(prop.PropertyOrder) Then
            optgrp.displayorder = prop.PropertyOrder.ToString
        End If
        optgrp.feature = prop.FeatureKey

        ' Copies of both child arrays allow appends; they are written back after the loop.
        Dim options As ArrayList
        If IsNothing(optgrp.option) Then
            options = New ArrayList
        Else
            options = New ArrayList(optgrp.option)
        End If

        Dim subgroups As ArrayList
        If IsNothing(optgrp.optiongroup) Then
            subgroups = New ArrayList
        Else
            subgroups = New ArrayList(optgrp.optiongroup)
        End If

        ' Both callers reach this method only for specs whose value they have checked to be a
        ' PropertyTable.
        Dim pt As PropertyTable = CType(prop.Value, PropertyTable)
        'Apply default settings.
        Dim ps As PropertySpec
        For Each ps In pt.Properties
            If (TypeOf ps.Value Is PropertyTable) Then
                ' Here the my FCK can be selected from RichTextEditor combo then update the option group in appinfo.xml
                AddOrUpdateTableToGroup(ps, subgroups, optionPath, applyAsDefaultForNewApp, isFCKPresent)
            Else
                AddOrUpdatePropertyToOption(ps, options, optionPath, applyAsDefaultForNewApp)
                ' Sets the flag for the rest of this loop, so subgroups merged after this point
                ' receive it while earlier ones did not; the option filter below sees the final
                ' value.
                If (ps.Name = "RichTextEditor") Then
                    If (applyAsDefaultForNewApp AndAlso ps.ValueList.Contains("FCKEditor")) Then
                        isFCKPresent = True
                    End If
                End If
            End If
        Next

        ' For options {RichTextEditor, RichTextMenuToolbar, Other} with the flag set, n ends at 2
        ' and the array becomes {RichTextEditor, Other}. The dropped option remains only in the
        ' local list, so it is gone from the group after this call.
        If (options.Count > 0) Then
            Dim itmArr(options.Count - 1) As [Option]
            Dim n As Integer = 0
            For i As Integer = 0 To options.Count - 1
                ' With the flag set, the RichTextMenuToolbar option is not copied. The array is
                ' shortened to the options that are kept.
                If isFCKPresent Then
                    If Not CType(options(i), [Option]).name.Equals("RichTextMenuToolbar") Then
                        itmArr(n) = CType(options(i), [Option])
                        n += 1
                    End If
                Else
                    itmArr(n) = CType(options(i), [Option])
                    n += 1
                End If

            Next
            ' Trims unused slots; n of 0 yields an empty array.
            ReDim Preserve itmArr(n - 1)
            optgrp.option = itmArr
        End If
        ' Child groups are copied back in list order, existing ones first and new ones after.
        If (subgroups.Count > 0) Then
            Dim grpArr(subgroups.Count - 1) As OptionGroup
            For i As Integer = 0 To subgroups.Count - 1
                grpArr(i) = CType(subgroups(i), OptionGroup)
            Next
            optgrp.optiongroup = grpArr
        End If

    End Sub


    ''' <summary>
    ''' Builds a grid table from the root options and groups. Despite its name, filterList lists
    ''' names to exclude, and Nothing excludes nothing. The list applies to root entries and,
    ''' through AddGroupToTable, to the direct children of each root group, but not deeper. This
    ''' overload does not set SetOptionvalue, so values follow whatever mode was last set on this
    ''' instance.
    ''' </summary>
    Public Function GetPropertyTable(Optional ByVal filterList As ArrayList = Nothing) As PropertyTable
        Dim pt As New PropertyTable

        If Not IsNothing(Me.option) Then
            For Each w_option As [Option] In Me.option
                ' Included when no list is given or the name is not in it.
                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(w_option.name)) OrElse IsNothing(filterList)) Then
                    AddOptionToTable(w_option, pt, "")
                End If
            Next
        End If

        'add option groups
        If Not IsNothing(Me.optiongroup) Then
            For Each w_optiongroup As OptionGroup In Me.optiongroup
                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(w_optiongroup.name)) OrElse IsNothing(filterList)) Then
                    AddGroupToTable(w_optiongroup, pt, "", filterList)
                End If
            Next
        End If
        Return pt
    End Function

    ''' <summary>
    ''' Theme that AddOptionToTable checks for the ModernLabelsInRepeaters rule when the
    ''' application's Theme option is empty.
    ''' </summary>
    Private _currentTheme As String
    Public Property CurrentTheme() As String
        Get
            Return _currentTheme
        End Get
        Set(ByVal value As String)
            _currentTheme = value
        End Set
    End Property

    ''' <summary>
    ''' "Default" makes AddOptionToTable fill grid values from option defaults, with optional
    ''' computed mobile values; any other value, including Nothing, uses stored values. Set by the
    ''' group-based GetPropertyTable overloads and by GetPropertyTableFromWizardOptions.
    ''' </summary>
    Private _setOptionvalue As String
    Public Property SetOptionvalue() As String
        Get
            Return _setOptionvalue
        End Get
        Set(ByVal value As String)
            _setOptionvalue = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a table for the single group gop, showing stored values; the empty filter list
    ''' excludes nothing. The guard checks this instance's root groups, not gop, so with none loaded
    ''' the result stays empty.
    ''' </summary>
    Public Function GetPropertyTable(ByVal gop As OptionGroup) As PropertyTable
        SetOptionvalue = "Original"
        Dim filterList As New ArrayList
        Dim pt As New PropertyTable
        If Not IsNothing(Me.optiongroup) Then
            AddGroupToTable(gop, pt, "", filterList)
        End If
        Return pt
    End Function

    ''' <summary>
    ''' Like the previous overload, but also records the theme used for the ModernLabelsInRepeaters
    ''' rule, lets setOptionValue "Default" show defaults, and passes resetMobileProperties to every
    ''' option in gop's subtree.
    ''' </summary>
    Public Function GetPropertyTable(ByVal gop As OptionGroup, ByVal currentTheme As String, Optional ByVal setOptionValue As String = "Original", Optional ByVal resetMobileProperties As Boolean = False) As PropertyTable
        Me.SetOptionvalue = setOptionValue
        Me.CurrentTheme = currentTheme
        Dim filterList As New ArrayList
        Dim pt As New PropertyTable
        If Not IsNothing(Me.optiongroup) Then
            AddGroupToTable(gop, pt, "", filterList, resetMobileProperties)
        End If
        Return pt
    End Function

    ''' <summary>
    ''' Builds the grid for an options dialog: root options without mobile resets, then root groups
    ''' through AddGroupToTableWithoutFewGroups, which hides certain nested groups. filterList
    ''' excludes names as in GetPropertyTable, and setOptionValue chooses between stored and default
    ''' values.
    ''' </summary>
    Public Function GetPropertyTableFromWizardOptions(Optional ByVal filterList As ArrayList = Nothing, Optional ByVal isFromToolOptionsMenu As Boolean = False, Optional ByVal setOptionValue As String = "Original") As PropertyTable
        Me.SetOptionvalue = setOptionValue
        Dim pt As New PropertyTable

        If Not IsNothing(Me.option) Then
            For Each w_option As [Option] In Me.option
                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(w_option.name)) OrElse IsNothing(filterList)) Then
                    AddOptionToTable(w_option, pt, "", False)
                End If
            Next
        End If

        'add option groups
        If Not IsNothing(Me.optiongroup) Then
            For Each w_optiongroup As OptionGroup In Me.optiongroup
                ' From the tool options menu the NewPageOptions and NewAppOptions roots are
                ' hidden; from anywhere else only GeneralAppOptions is.
                If isFromToolOptionsMenu Then
                    If (w_optiongroup.name <> "NewPageOptions") AndAlso w_optiongroup.name <> "NewAppOptions" Then
                        If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(w_optiongroup.name)) OrElse IsNothing(filterList)) Then
                            AddGroupToTableWithoutFewGroups(w_optiongroup, pt, "", filterList)
                        End If
                    End If
                Else
                    If w_optiongroup.name <> "GeneralAppOptions" Then
                        If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(w_optiongroup.name)) OrElse IsNothing(filterList)) Then
                            AddGroupToTableWithoutFewGroups(w_optiongroup, pt, "", filterList)
                        End If
                    End If

                End If

            Next
        End If
        Return pt
    End Function

    ''' <summary>
    ''' Converts one option into a PropertySpec and adds it to pt. The value shown is the default
    ''' when SetOptionvalue is "Default" and the stored value otherwise; options with a value
    ''' descriptor become string drop-downs whose values are shown by display name.
    ''' </summary>
    Private Sub AddOptionToTable(ByVal opt As [Option], ByRef pt As PropertyTable, ByVal optionPath As String, Optional ByVal resetMobileProperties As Boolean = False)
        If IsNothing(opt) Then
            Exit Sub
        End If

        ' Extract the attributes of this option.
        Dim name As String = opt.name
        If (optionPath <> "") Then
            optionPath += "/"
        End If
        optionPath += name

        Dim converterName As String = opt.converter
        Dim typeName As String = opt.datatype
        ' An empty type is treated as System.String, matching how AddOrUpdatePropertyToOption
        ' stores it.
        If IsNothing(typeName) OrElse typeName = "" Then
            typeName = "System.String"
        End If
        Dim defValue As Object = opt.defaultvalue
        Dim description As String = opt.description
        Dim displayname As String = opt.displayname
        Dim displayorder As String = opt.displayorder
        Dim feature As String = opt.feature

        Dim readOnly_ As String = opt.readonly

        Dim right As Object
        ' Default mode starts from the default value; with resetMobileProperties set, some mobile
        ' options, chosen by name, are then given values derived from the application's
        ' Short_Name.
        If SetOptionvalue = "Default" Then
            right = opt.defaultvalue
            If resetMobileProperties Then
                Dim app As AppInfoSettings = AppInfoSettings.GetApplicationSettings(False)
                ' Short_Name is read for DeviceSizeEnum.Large and may come back empty.
                Dim appShortName As String = app.GetOptionString("Short_Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                Dim s As New StringBuilder
                'creating passwords
                s.Append(appShortName)
                Dim passcount As Integer = 1
                ' An empty short name is replaced by MyApp so the generated text has a base.
                If String.IsNullOrEmpty(appShortName) Then
                    s.Append("MyApp")
                End If
                ' Digits 1, 2, 3 and so on are appended while i runs from the current length up to
                ' 5. For short name Ab, i goes from 2 to 5 and the text becomes Ab1234; for an
                ' empty name MyApp has length 5, so one digit gives MyApp1. A name of six or more
                ' characters gets no digits.
                Dim i As Integer = s.Length
                Try
                    For i = i To 5
                        s.Append(passcount)
                        passcount += 1
                    Next
                Catch
                    ' If appending throws, MyApp1 is appended to whatever was built so far.
                    s.Append("MyApp1")
                End Try


                ' Names are matched in lower case; any other option keeps its default value, and
                ' the two version options get the fixed values 1 and 1.0.
                Select Case name.ToLower()
                    Case "androidappname"
                        right = appShortName
                        Exit Select
                    Case "iosappname"
                        right = appShortName
                        Exit Select
                    Case "password"
                        right = s.ToString()
                        Exit Select
                    Case "keyalias"
                        right = appShortName
                        Exit Select
                    Case "versioncode"
                        right = "1"
                        Exit Select
                    Case "versionname"
                        right = "1.0"
                        Exit Select
                End Select

            End If
        Else
            ' Any mode other than Default, including Nothing, shows the stored value.
            right = opt.value
        End If
        Dim displayValueDescriptor As ValueDescriptor = opt.valuedescriptor

        ' A value descriptor turns the option into a string drop-down whatever its stored type, so
        ' the UInt32 parsing below never applies to it.
        If (Not IsNothing(displayValueDescriptor)) Then
            typeName = "System.String"
            converterName = GetType(PropertySpecDropDownListConverter).FullName
        End If

        ' Unsigned options get numeric values: Nothing becomes 0 and text such as 42 is parsed;
        ' text that is not a valid UInt32 makes Parse throw.
        If typeName.ToLower() = "system.uint32" Then
            If defValue Is Nothing Then
                defValue = 0
            Else
                defValue = UInt32.Parse(defValue.ToString())
            End If

            If right Is Nothing Then
                right = 0
            Else
                right = UInt32.Parse(right.ToString())
            End If
        End If


        ' Construct the PropertySpec from these attributes.
        Dim ps As PropertySpec

        ' Without a display order the shorter constructor is used. With one, Val converts the
        ' text, so 3 gives 3, -1 gives -1 and non-numeric text gives 0.
        If IsNothing(displayorder) OrElse displayorder = "" Then
            ps = New PropertySpec(name, typeName, "", description, defValue, right, Nothing, converterName, feature)
        Else
            Dim disOrder As Integer = CType(Val(opt.displayorder), Integer)
            ps = New PropertySpec(name, typeName, "", description, defValue, right, Nothing, converterName, disOrder, feature)
            ' A negative display order hides the property from the grid while keeping it in the
            ' table.
            If (disOrder < 0) Then
                ps.Browsable = False
            End If

        End If

        ' Values are shown by display name: first mapped through GetDisplayFromRealValue, then,
        ' for lists, replaced once more if still equal to an item's stored value.
        If (Not IsNothing(displayValueDescriptor)) Then
            'Now set the values based on the friendly display names.
            If Not IsNothing(ps.DefaultValue) Then
                ps.DefaultValue = AppInfoSettings.GetDisplayFromRealValue(ps.DefaultValue.ToString(), displayValueDescriptor)
            End If

            If Not IsNothing(ps.Value) Then
                ps.Value = AppInfoSettings.GetDisplayFromRealValue(ps.Value.ToString(), displayValueDescriptor)
            End If

            ps.ValueDescriptor = displayValueDescriptor

            'Create the corresponding ValueList to be used in the property grid
            Dim w_ValueList As New ArrayList
            If TypeOf displayValueDescriptor.Item Is ValueList Then
                Dim optList As OptnListItem() = CType(displayValueDescriptor.Item, ValueList).optionitem
                For Each optListItem As OptnListItem In optList
                    'Fix for replcing the stored values with user friendly display values for Select Panel Type drop down.
                    Dim storedValue As String = optListItem.value
                    ' Compared against ps.Value after the mapping above; a match swaps in that
                    ' item's display name.
                    If storedValue = CType(ps.Value, String) Then
                        ps.Value = optListItem.displayname
                    End If

                    description = optListItem.description
                    ' We need to show only the displayname in the property grid.
                    w_ValueList.Add(optListItem.displayname)
                Next
            Else ' valueRange
                ' A range offers no choices, so ps.ValueList ends up as an empty list.
                Dim vr As ValueRange = CType(displayValueDescriptor.Item, ValueRange)
                Dim minimum As Double = vr.min
                Dim maximum As Double = vr.max
                description = vr.description
            End If
            ' Only display names go into the list, so the grid offers display names and never
            ' stored values.
            ps.ValueList = w_ValueList
        End If

        ps.DisplayName = displayname
        ' The application's Theme option decides how ModernLabelsInRepeaters is handled: when it
        ' is empty, the CurrentTheme set by the caller is tested instead, and when both are empty
        ' the property is left as built.
        Dim desingerType As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        If (desingerType Is Nothing OrElse desingerType = "") Then
            If Not (Me.CurrentTheme Is Nothing OrElse Me.CurrentTheme = "") Then
                If Not SharedUtils.IsModernFamily(Me.CurrentTheme) Then
                    If (opt.name = "ModernLabelsInRepeaters") Then
                        ps.ReadOnlyProperty = True
                    End If
                End If
            End If
        Else
            ' With a Theme option present, the argument-less IsModernFamily is used instead of
            ' CurrentTheme.
            If Not SharedUtils.IsModernFamily() Then
                If (opt.name = "ModernLabelsInRepeaters") Then
                    ps.ReadOnlyProperty = True
                End If
            End If
        End If

        If Not IsNothing(ps) Then
            pt.Add(ps)
        End If
    End Sub


    'updates the proerty table. filters the list of options
    Private Sub AddGroupToTable(ByVal optgrp As OptionGroup, ByRef pt As PropertyTable, ByVal optionPath As String, Optional ByVal filterList As ArrayList = Nothing, Optional ByVal resetMobileProperties As Boolean = False)
        ' Adds a group as one PropertySpec of type PropertyTable with PropertyBagTypeConverter,
        ' passing a new table w_pt in the default-value position, then fills w_pt with the group's
        ' options and child groups. filterList applies only to this group's direct options and
        ' children, since nested calls get Nothing, while resetMobileProperties passes down to
        ' every level.
        If IsNothing(optgrp) Then
            Exit Sub
        End If

        Dim name As String = optgrp.name
        If (optionPath <> "") Then
            optionPath += "/"
        End If
        optionPath += name

        Dim description As String = optgrp.description
        Dim displayname As String = optgrp.displayname
        Dim displayorder As Integer = 0
        If Not IsNothing(optgrp.displayorder) Then
            ' Val turns the order text into a number; non-numeric text gives 0 and a missing order
            ' stays 0.
            displayorder = CType(Val(optgrp.displayorder), Integer)
        End If
        Dim feature As String = optgrp.feature

        ' And finally, make the propertyspec and add it to
        ' the propertytable.
        Dim ps As PropertySpec

        Dim w_pt As New PropertyTable
        ps = Nothing

        ps = New PropertySpec(name, GetType(PropertyTable), "", description, CType(w_pt, Object), Nothing, "", GetType(PropertyBagTypeConverter))
        ps.DisplayName = displayname
        ps.PropertyOrder = displayorder

        ' The group's spec is added before its children are filled in; the children go into w_pt,
        ' the table handed to that spec.
        pt.Add(ps)
        If Not IsNothing(optgrp.option) Then
            For Each subOption As [Option] In optgrp.option
                ' Extract out the display-order of the subproperty so we can update
                ' the list box display order.

                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(subOption.name)) OrElse IsNothing(filterList)) Then
                    AddOptionToTable(subOption, w_pt, optionPath, resetMobileProperties)
                End If

            Next
        End If

        If Not IsNothing(optgrp.optiongroup) Then
            For Each optDir As OptionGroup In optgrp.optiongroup
                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(optDir.name)) OrElse IsNothing(filterList)) Then

                    ' Passing Nothing means exclusions stop at this depth.
                    AddGroupToTable(optDir, w_pt, optionPath, Nothing, resetMobileProperties)
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Same construction as AddGroupToTable, but without mobile resets and with child groups hidden
    ''' by name depending on their parent. Under GeneralAppOptions, ChartsConfiguration,
    ''' AndroidAppProperties and iOSAppProperties are skipped; under NewPageOptions, WebPageOptions
    ''' and MobilePageOptions are skipped. The parent name is tested at every recursive level, so a
    ''' group with either name is trimmed wherever it sits.
    ''' </summary>
    Private Sub AddGroupToTableWithoutFewGroups(ByVal optgrp As OptionGroup, ByRef pt As PropertyTable, ByVal optionPath As String, Optional ByVal filterList As ArrayList = Nothing)
        If IsNothing(optgrp) Then
            Exit Sub
        End If

        Dim name As String = optgrp.name
        If (optionPath <> "") Then
            optionPath += "/"
        End If
        optionPath += name

        Dim description As String = optgrp.description
        Dim displayname As String = optgrp.displayname
        Dim displayorder As Integer = 0
        If Not IsNothing(optgrp.displayorder) Then
            displayorder = CType(Val(optgrp.displayorder), Integer)
        End If
        Dim feature As String = optgrp.feature

        ' And finally, make the propertyspec and add it to
        ' the propertytable.
        Dim ps As PropertySpec

        Dim w_pt As New PropertyTable
        ps = Nothing

        ps = New PropertySpec(name, GetType(PropertyTable), "", description, CType(w_pt, Object), Nothing, "", GetType(PropertyBagTypeConverter))
        ps.DisplayName = displayname
        ps.PropertyOrder = displayorder

        pt.Add(ps)
        If Not IsNothing(optgrp.option) Then
            For Each subOption As [Option] In optgrp.option
                ' Extract out the display-order of the subproperty so we can update
                ' the list box display order.

                If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(subOption.name)) OrElse IsNothing(filterList)) Then
                    ' Options here show stored or default values according to SetOptionvalue,
                    ' never mobile resets.
                    AddOptionToTable(subOption, w_pt, optionPath, False)
                End If

            Next
        End If

        If Not IsNothing(optgrp.optiongroup) Then
            If (optgrp.name = "GeneralAppOptions") Then
                For Each optDir As OptionGroup In optgrp.optiongroup
                    If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(optDir.name)) OrElse IsNothing(filterList)) Then
                        If (optDir.name <> "ChartsConfiguration" AndAlso optDir.name <> "AndroidAppProperties" AndAlso optDir.name <> "iOSAppProperties") Then
                            AddGroupToTableWithoutFewGroups(optDir, w_pt, optionPath, Nothing)
                        End If
                    End If
                Next
            ElseIf (optgrp.name = "NewPageOptions") Then
                For Each optDir As OptionGroup In optgrp.optiongroup
                    If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(optDir.name)) OrElse IsNothing(filterList)) Then
                        If (optDir.name <> "WebPageOptions" AndAlso optDir.name <> "MobilePageOptions") Then
                            AddGroupToTableWithoutFewGroups(optDir, w_pt, optionPath, Nothing)
                        End If
                    End If
                Next
            Else
                ' Parents with other names keep every child that filterList does not exclude.
                For Each optDir As OptionGroup In optgrp.optiongroup
                    If ((Not IsNothing(filterList) AndAlso Not filterList.Contains(optDir.name)) OrElse IsNothing(filterList)) Then
                        AddGroupToTableWithoutFewGroups(optDir, w_pt, optionPath, Nothing)
                    End If
                Next
            End If

        End If

    End Sub

#Region "Page Types"
    ''' <summary>
    ''' Loads a fresh copy of the options file, builds its grid table without the
    ''' UniversalPanelOptions and General roots, and overlays values from pt onto that table.
    ''' Table-valued children of DataEntryForms and Reports under both WebPageOptions and
    ''' MobilePageOptions are replaced by same-named tables at pt's root, and AndroidAppProperties
    ''' and iOSAppProperties under GeneralAppOptions are replaced the same way. Returns the fresh
    ''' table; pt itself receives no new values. The fresh instance has SetOptionvalue unset, so it
    ''' shows stored values.
    ''' </summary>
    Public Function UpdatePropertyTableForPageTypes(ByRef pt As PropertyTable) As PropertyTable
        Dim leftpTabletemp As PropertyTable
        Dim appwizOptionsxml As AppwizardOptions = AppwizardOptions.GetFromXML()
        Dim filterlist As New ArrayList
        filterlist.Add("UniversalPanelOptions")
        filterlist.Add("General")
        leftpTabletemp = appwizOptionsxml.GetPropertyTable(filterlist)

        ' A root entry can match at most one of the names tested below.
        For Each psNewPageOptionsTemp As PropertySpec In leftpTabletemp.Properties
            If psNewPageOptionsTemp.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptionsTemp.Value Is PropertyTable) Then
                    'NewPageOptions node found
                    Dim ptNewPageOptionsTemp As PropertyTable = CType(psNewPageOptionsTemp.Value, PropertyTable)
                    For Each psWebPageOptionsTemp As PropertySpec In ptNewPageOptionsTemp.Properties
                        If psWebPageOptionsTemp.Name = "WebPageOptions" Then

                            If (TypeOf psWebPageOptionsTemp.Value Is PropertyTable) Then
                                Dim ptWebPageOptionsTemp As PropertyTable = CType(psWebPageOptionsTemp.Value, PropertyTable)
                                For Each psDataEntryFormsTemp As PropertySpec In ptWebPageOptionsTemp.Properties
                                    If psDataEntryFormsTemp.Name = "DataEntryForms" Then
                                        ' Replaces table-valued children of DataEntryForms with
                                        ' same-named tables found at the root of pt.
                                        UpdateInnerPropertyTable(psDataEntryFormsTemp, pt)
                                    End If

                                    If psDataEntryFormsTemp.Name = "Reports" Then
                                        UpdateInnerPropertyTable(psDataEntryFormsTemp, pt)
                                    End If
                                Next
                            End If

                        End If

                        If psWebPageOptionsTemp.Name = "MobilePageOptions" Then
                            If (TypeOf psWebPageOptionsTemp.Value Is PropertyTable) Then
                                Dim ptMabilePageOptionsTemp As PropertyTable = CType(psWebPageOptionsTemp.Value, PropertyTable)
                                For Each psDataEntryFormsTemp As PropertySpec In ptMabilePageOptionsTemp.Properties
                                    If psDataEntryFormsTemp.Name = "DataEntryForms" Then
                                        UpdateInnerPropertyTable(psDataEntryFormsTemp, pt)
                                    End If

                                    If psDataEntryFormsTemp.Name = "Reports" Then
                                        UpdateInnerPropertyTable(psDataEntryFormsTemp, pt)
                                    End If
                                Next
                            End If

                        End If
                    Next
                End If
            End If

            If psNewPageOptionsTemp.Name = "GeneralAppOptions" Then
                If (TypeOf psNewPageOptionsTemp.Value Is PropertyTable) Then
                    Dim ptnew As PropertyTable = CType(psNewPageOptionsTemp.Value, PropertyTable)
                    For Each pspec As PropertySpec In ptnew.Properties
                        ' Only a root entry of pt named AndroidAppProperties is used, and the
                        ' first such entry wins.
                        If pspec.Name = "AndroidAppProperties" AndAlso TypeOf pspec.Value Is PropertyTable Then
                            For Each psdybtable As PropertySpec In pt.Properties
                                If pspec.Name = psdybtable.Name Then
                                    pspec.Value = psdybtable.Value
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' A second pass over the same GeneralAppOptions table, this time for iOSAppProperties.
            If psNewPageOptionsTemp.Name = "GeneralAppOptions" Then
                If (TypeOf psNewPageOptionsTemp.Value Is PropertyTable) Then
                    Dim ptnew As PropertyTable = CType(psNewPageOptionsTemp.Value, PropertyTable)
                    For Each pspec As PropertySpec In ptnew.Properties
                        If pspec.Name = "iOSAppProperties" AndAlso TypeOf pspec.Value Is PropertyTable Then
                            For Each psdybtable As PropertySpec In pt.Properties
                                If pspec.Name = psdybtable.Name Then
                                    pspec.Value = psdybtable.Value
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Next
        Return leftpTabletemp
    End Function
    ''' <summary>
    ''' Copies values from ptTemp's root specs onto the rows of PagesToCreate under NewPageOptions,
    ''' taking WebPageOptions for pageType Large and MobilePageOptions for Small; any other pageType
    ''' leaves pTable untouched. pTable is modified in place and the same object is returned. Rows
    ''' with no same-named spec in ptTemp keep their values, and when ptTemp repeats a name the last
    ''' one wins because the inner loop does not stop.
    ''' </summary>
    Public Function UpdatePropertyTableForPagesToCreate(ByVal pTable As PropertyTable, ByVal ptTemp As PropertyTable, ByVal pageType As String) As PropertyTable
        'pTable is result table
        '*************************************************************
        'Large part
        '*************************************************************
        Dim resultTable As PropertyTable = pTable
        'Adding pages to the large part
        If pageType = "Large" Then
            For Each psNewPageOptionslarge As PropertySpec In resultTable.Properties
                If psNewPageOptionslarge.Name = "NewPageOptions" Then
                    If (TypeOf psNewPageOptionslarge.Value Is PropertyTable) Then
                        'NewPageOptions node found
                        Dim ptNewPageOptionslarge As PropertyTable = CType(psNewPageOptionslarge.Value, PropertyTable)
                        For Each psWebPageOptionslarge As PropertySpec In ptNewPageOptionslarge.Properties
                            If psWebPageOptionslarge.Name = "WebPageOptions" Then
                                'WebPageOptions node found
                                If (TypeOf psWebPageOptionslarge.Value Is PropertyTable) Then
                                    Dim ptWebPageOptionslarge As PropertyTable = CType(psWebPageOptionslarge.Value, PropertyTable)
                                    For Each psPagesToCreatelarge As PropertySpec In ptWebPageOptionslarge.Properties
                                        If psPagesToCreatelarge.Name = "PagesToCreate" Then
                                            'PagesToCreate node found
                                            Dim ptPagesToCreatelarge As PropertyTable = CType(psPagesToCreatelarge.Value, PropertyTable)
                                            For Each pPagesToCreaterowLarge As PropertySpec In ptPagesToCreatelarge.Properties
                                                ' all pages are added here
                                                For Each pPagesToCreaterowtemp As PropertySpec In ptTemp.Properties
                                                    If pPagesToCreaterowLarge.Name = pPagesToCreaterowtemp.Name Then
                                                        pPagesToCreaterowLarge.Value = pPagesToCreaterowtemp.Value
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next 'property loop
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        ' Same walk for the mobile side; Large and Small are tested independently of each other.
        If pageType = "Small" Then
            'Adding pages to the small part
            For Each psNewPageOptionslarge As PropertySpec In resultTable.Properties
                If psNewPageOptionslarge.Name = "NewPageOptions" Then
                    If (TypeOf psNewPageOptionslarge.Value Is PropertyTable) Then
                        'NewPageOptions node found
                        Dim ptNewPageOptionslarge As PropertyTable = CType(psNewPageOptionslarge.Value, PropertyTable)
                        For Each psMObilePageOptionslarge As PropertySpec In ptNewPageOptionslarge.Properties
                            If psMObilePageOptionslarge.Name = "MobilePageOptions" Then
                                'MobilePageOptions node found
                                If (TypeOf psMObilePageOptionslarge.Value Is PropertyTable) Then
                                    Dim ptWebPageOptionslarge As PropertyTable = CType(psMObilePageOptionslarge.Value, PropertyTable)
                                    For Each psPagesToCreatelarge As PropertySpec In ptWebPageOptionslarge.Properties
                                        If psPagesToCreatelarge.Name = "PagesToCreate" Then
                                            'PagesToCreate node found
                                            Dim ptPagesToCreatelarge As PropertyTable = CType(psPagesToCreatelarge.Value, PropertyTable)
                                            For Each pPagesToCreaterowLarge As PropertySpec In ptPagesToCreatelarge.Properties
                                                ' all pages are added here
                                                For Each pPagesToCreaterowtemp As PropertySpec In ptTemp.Properties
                                                    If pPagesToCreaterowLarge.Name = pPagesToCreaterowtemp.Name Then
                                                        pPagesToCreaterowLarge.Value = pPagesToCreaterowtemp.Value
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next 'property loop
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        Return resultTable
    End Function
    ''' <summary>
    ''' Applies the same DataEntryForms and Reports overlay as UpdatePropertyTableForPageTypes, but
    ''' directly onto the current application settings' table. Unlike the other AppInfoSettings
    ''' methods here, it does not save afterwards.
    ''' </summary>
    Public Sub UpdateAppInfoSettingsForPageTypes(ByRef pt As PropertyTable)
        For Each psNewPageOptions As PropertySpec In AppInfoSettings.Current.PropertyTable.Properties
            If psNewPageOptions.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    'NewPageOptions node found
                    Dim ptNewPageOptions As PropertyTable = CType(psNewPageOptions.Value, PropertyTable)
                    For Each psWebPageOptions As PropertySpec In ptNewPageOptions.Properties
                        If psWebPageOptions.Name = "WebPageOptions" Then
                            'WebPageOptions node found
                            If (TypeOf psWebPageOptions.Value Is PropertyTable) Then
                                Dim ptWebPageOptions As PropertyTable = CType(psWebPageOptions.Value, PropertyTable)
                                For Each psDataEntryForms As PropertySpec In ptWebPageOptions.Properties
                                    If psDataEntryForms.Name = "DataEntryForms" Then
                                        'Property found
                                        UpdateInnerPropertyTable(psDataEntryForms, pt)

                                    End If

                                    If psDataEntryForms.Name = "Reports" Then
                                        UpdateInnerPropertyTable(psDataEntryForms, pt)

                                    End If
                                Next
                            End If
                        End If

                        If psWebPageOptions.Name = "MobilePageOptions" Then
                            'MobilePageOptions node found
                            If (TypeOf psWebPageOptions.Value Is PropertyTable) Then
                                Dim ptMobilePageOptions As PropertyTable = CType(psWebPageOptions.Value, PropertyTable)
                                For Each psDataEntryForms As PropertySpec In ptMobilePageOptions.Properties
                                    If psDataEntryForms.Name = "DataEntryForms" Then
                                        'Property found
                                        UpdateInnerPropertyTable(psDataEntryForms, pt)

                                    End If

                                    If psDataEntryForms.Name = "Reports" Then
                                        UpdateInnerPropertyTable(psDataEntryForms, pt)

                                    End If
                                Next
                            End If
                        End If

                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Takes the nested table of the last table-valued root spec in propTable and copies its values
    ''' by name onto every child of the settings' GeneralAppOptions except AndroidAppProperties and
    ''' iOSAppProperties, which UpdateAppInfoSettingsForAndroidAndIos handles. Then saves the
    ''' application settings.
    ''' </summary>
    Public Sub UpdateAppInfoSettingsForGeneralAppOptions(ByVal propTable As PropertyTable)

        Dim nptnew As New PropertyTable
        ' Later table-valued entries replace earlier ones: with roots A and B both holding tables,
        ' B's table is used. With none, the new table created above is used.
        For Each pspec As PropertySpec In propTable.Properties
            If TypeOf pspec.Value Is PropertyTable Then
                nptnew = CType(pspec.Value, PropertyTable)
            End If
        Next
        If Not (propTable Is Nothing) Then
            For Each psgeneralappoption As PropertySpec In AppInfoSettings.Current.PropertyTable.Properties
                If psgeneralappoption.Name = "GeneralAppOptions" Then
                    If (TypeOf psgeneralappoption.Value Is PropertyTable) Then
                        Dim gptem As PropertyTable = CType(psgeneralappoption.Value, PropertyTable)
                        For Each pspec As PropertySpec In gptem.Properties
                            If pspec.Name <> "iOSAppProperties" AndAlso pspec.Name <> "AndroidAppProperties" Then
                                ' No Exit For, so if nptnew repeats a name the last match wins.
                                For Each psdybtable As PropertySpec In nptnew.Properties
                                    If pspec.Name = psdybtable.Name Then
                                        pspec.Value = psdybtable.Value
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            Next
        End If

        ' Saved whether or not anything matched.
        AppInfoSettings.Current.SaveAppSettings()
    End Sub
    ''' <summary>
    ''' Copies an edited dialog table back into the application settings. The settings'
    ''' NewAppOptions entry is overlaid table by table and then replaced outright by propTable's own
    ''' NewAppOptions entry when one exists; under NewPageOptions, the PageCommonOptions and
    ''' MasterPages tables are replaced by those found in propTable. Then saves.
    ''' </summary>
    Public Sub UpdateAppInfoSettingsForNewPageAndNewAppOptions(ByVal propTable As PropertyTable)

        Dim PageProperty As PropertySpec = Nothing
        Dim MasterPageProperty As PropertySpec = Nothing
        ' Finds PageCommonOptions and MasterPages under propTable's NewPageOptions; whichever is
        ' missing leaves that part of the settings unchanged.
        For Each psNewPageOptions As PropertySpec In propTable.Properties
            If psNewPageOptions.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    For Each psNewPageCommonProperty As PropertySpec In CType(psNewPageOptions.Value, PropertyTable).Properties
                        If psNewPageCommonProperty.Name = "PageCommonOptions" Then
                            PageProperty = psNewPageCommonProperty
                        End If
                        If psNewPageCommonProperty.Name = "MasterPages" Then
                            MasterPageProperty = psNewPageCommonProperty
                        End If
                    Next
                End If
            End If
        Next
        For Each psNewPageOptions As PropertySpec In AppInfoSettings.Current.PropertyTable.Properties
            If psNewPageOptions.Name = "NewAppOptions" Then
                ' Replaces table-valued children of the settings' NewAppOptions with same-named
                ' root entries of propTable; the whole value may be swapped just below.
                UpdateInnerPropertyTable(psNewPageOptions, propTable)
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    For Each ps As PropertySpec In propTable.Properties
                        ' A root entry of propTable named NewAppOptions replaces the settings'
                        ' value as a whole.
                        If psNewPageOptions.Name = ps.Name Then
                            psNewPageOptions.Value = ps.Value
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not PageProperty Is Nothing AndAlso psNewPageOptions.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    For Each psNewPageCommonProperty As PropertySpec In CType(psNewPageOptions.Value, PropertyTable).Properties
                        ' Replaced only when the settings' entry currently holds a table.
                        If psNewPageCommonProperty.Name = "PageCommonOptions" AndAlso TypeOf psNewPageCommonProperty.Value Is PropertyTable Then
                            If psNewPageCommonProperty.Name = PageProperty.Name Then
                                psNewPageCommonProperty.Value = PageProperty.Value
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If

            If Not MasterPageProperty Is Nothing AndAlso psNewPageOptions.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    For Each psNewPageCommonProperty As PropertySpec In CType(psNewPageOptions.Value, PropertyTable).Properties
                        ' Same replacement for MasterPages, again only when the settings' entry
                        ' holds a table.
                        If psNewPageCommonProperty.Name = "MasterPages" AndAlso TypeOf psNewPageCommonProperty.Value Is PropertyTable Then
                            If psNewPageCommonProperty.Name = MasterPageProperty.Name Then
                                psNewPageCommonProperty.Value = MasterPageProperty.Value
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If

        Next

        ' Saved whether or not any entry was found.
        AppInfoSettings.Current.SaveAppSettings()
    End Sub

#End Region

#Region "The below code is for the Android panel belongs to iOs panel"

    ''' <summary>
    ''' Replaces the AndroidAppProperties and iOSAppProperties tables under the settings'
    ''' GeneralAppOptions with root entries of propTable of the same names, first match for each,
    ''' then saves. A name missing from propTable leaves that table as it was.
    ''' </summary>
    Public Sub UpdateAppInfoSettingsForAndroidAndIos(ByVal propTable As PropertyTable)

        For Each generaloption As PropertySpec In AppInfoSettings.Current.PropertyTable.Properties
            If generaloption.Name = "GeneralAppOptions" Then
                If (TypeOf generaloption.Value Is PropertyTable) Then
                    Dim gentable As PropertyTable = CType(generaloption.Value, PropertyTable)
                    For Each pspecandroidtable As PropertySpec In gentable.Properties
                        If pspecandroidtable.Name = "AndroidAppProperties" AndAlso TypeOf pspecandroidtable.Value Is PropertyTable Then
                            For Each tempspec As PropertySpec In propTable.Properties
                                If pspecandroidtable.Name = tempspec.Name Then
                                    pspecandroidtable.Value = tempspec.Value
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If

            End If

            If generaloption.Name = "GeneralAppOptions" Then
                If (TypeOf generaloption.Value Is PropertyTable) Then
                    Dim gentable As PropertyTable = CType(generaloption.Value, PropertyTable)
                    For Each pspecIostable As PropertySpec In gentable.Properties
                        If pspecIostable.Name = "iOSAppProperties" AndAlso TypeOf pspecIostable.Value Is PropertyTable Then
                            For Each tempspec As PropertySpec In propTable.Properties
                                If pspecIostable.Name = tempspec.Name Then
                                    pspecIostable.Value = tempspec.Value
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If

            End If
        Next

        ' Saved whether or not either table was replaced.
        AppInfoSettings.Current.SaveAppSettings()
    End Sub

#End Region

#Region "Drag And Drop"
    ''' <summary>
    ''' Writes values from pt into the configuration held in existingPt for one panel style. A fixed
    ''' set of pairs links each style to one or more rows under WebPageOptions or MobilePageOptions,
    ''' in DataEntryForms or Reports, and UpdateInnerPropertyTable then looks inside each chosen row
    ''' for a child named exactly panelStyle. existingPt is changed in place; pt is returned as
    ''' given.
    ''' </summary>
    Public Function UpdatePropertyTableFromDragAndDropConfigureWiz(ByRef existingPt As PropertyTable, ByVal pt As PropertyTable, ByVal panelStyle As String) As PropertyTable
        For Each psNewPageOptions As PropertySpec In existingPt.Properties
            If psNewPageOptions.Name = "NewPageOptions" Then
                If (TypeOf psNewPageOptions.Value Is PropertyTable) Then
                    'NewPageOptions node found
                    Dim ptNewPageOptions As PropertyTable = CType(psNewPageOptions.Value, PropertyTable)
                    For Each psWebPageOptions As PropertySpec In ptNewPageOptions.Properties
                        If psWebPageOptions.Name = "WebPageOptions" Then
                            'WebPageOptions node found
                            If (TypeOf psWebPageOptions.Value Is PropertyTable) Then
                                Dim ptWebPageOptions As PropertyTable = CType(psWebPageOptions.Value, PropertyTable)
                                For Each psDataEntryForms As PropertySpec In ptWebPageOptions.Properties
                                    If psDataEntryForms.Name = "DataEntryForms" Then
                                        'Property found
                                        Dim ptDataEntryForms As PropertyTable = CType(psDataEntryForms.Value, PropertyTable)
                                        For Each psDataEntryFormsRow As PropertySpec In ptDataEntryForms.Properties
                                            ' Each row name is tested against every pair
                                            ' independently, so one row can serve several styles:
                                            ' EditRecord accepts three styles and AddRecord two.
                                            If psDataEntryFormsRow.Name = "ShowManyToMany_Child" Then
                                                If panelStyle = "ShowManyToMany_Child" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "ShowTablewithDetailinrow" Then
                                                If panelStyle = "ShowManyToMany_Enhanced" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "ShowTablewithDetailbelow" Then
                                                If panelStyle = "ShowManyToMany_EnhancedWithDetailBelow" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "ShowRecord" Then
                                                If panelStyle = "ShowManyToMany_Record" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "EditRecord" Then
                                                If panelStyle = "ShowManyToMany_EditRecord" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If

                                            If psDataEntryFormsRow.Name = "AddRecord" Then
                                                If panelStyle = "AddRec_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "AddRecord" Then
                                                If panelStyle = "AddRec_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "EditRecord" Then
                                                If panelStyle = "EditRec_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "EditRecord" Then
                                                If panelStyle = "EditRec_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "EditTable" Then
                                                If panelStyle = "EditTable" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                        Next
                                    End If
                                    If psDataEntryForms.Name = "Reports" Then
                                        For Each psReportsRow As PropertySpec In DirectCast(psDataEntryForms.Value, PropertyTable).Properties
                                            ' ShowGallery is looked for under both Gallery and
                                            ' GalleryWithTextbelow; a row with no child of that
                                            ' name is left unchanged.
                                            If psReportsRow.Name = "Gallery" Then
                                                If panelStyle = "ShowGallery" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "GalleryWithTextbelow" Then
                                                If panelStyle = "ShowGallery" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "GalleryWithOverlaidText" Then
                                                If panelStyle = "ShowGallerywithOverlaidText" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            ' Parent and child variants of a style reach the same
                                            ' row, where only the child named by the full style is
                                            ' updated.
                                            If psReportsRow.Name = "Enhanced" Then
                                                If panelStyle = "RecInTable_RISepC_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Enhanced" Then
                                                If panelStyle = "RecInTable_RISepC_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "ShowTablewithDetailinrow" Then
                                                If panelStyle = "RecInTable_RISepC_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "ShowTablewithDetailinrow" Then
                                                If panelStyle = "RecInTable_RISepC_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "EnhancedwithDetailbelow" Then
                                                If panelStyle = "ShowTable_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "EnhancedwithDetailbelow" Then
                                                If panelStyle = "ShowTable_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "ShowTablewithDetailbelow" Then
                                                If panelStyle = "ShowTable_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "ShowTablewithDetailbelow" Then
                                                If panelStyle = "ShowTable_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Record" Then
                                                If panelStyle = "ShowRec_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Record" Then
                                                If panelStyle = "ShowRec_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            ' EmailTable reaches two rows, Emailable-Printable and
                                            ' Emailable-PrintableTable.
                                            If psReportsRow.Name = "Emailable-Printable" Then
                                                If panelStyle = "EmailTable" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Emailable-PrintableTable" Then
                                                If panelStyle = "EmailTable" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Emailable-PrintableRecord" Then
                                                If panelStyle = "EmailRec_Parent" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psReportsRow.Name = "Emailable-PrintableRecord" Then
                                                If panelStyle = "EmailRec_Child" Then
                                                    UpdateInnerPropertyTable(psReportsRow, pt, panelStyle)
                                                End If
                                            End If
                                        Next
                                    End If

                                Next
                            End If
                        End If
                        ' Mobile side: only the pairs below apply, all under MobilePageOptions.
                        If psWebPageOptions.Name = "MobilePageOptions" Then
                            'MobilePageOptions node found
                            If (TypeOf psWebPageOptions.Value Is PropertyTable) Then
                                Dim ptMobilePageOptions As PropertyTable = CType(psWebPageOptions.Value, PropertyTable)
                                For Each psDataEntryForms As PropertySpec In ptMobilePageOptions.Properties
                                    If psDataEntryForms.Name = "DataEntryForms" Then
                                        'Property found
                                        Dim ptDataEntryForms As PropertyTable = CType(psDataEntryForms.Value, PropertyTable)
                                        For Each psDataEntryFormsRow As PropertySpec In ptDataEntryForms.Properties
                                            If psDataEntryFormsRow.Name = "AddRecordMobile" Then
                                                If panelStyle = "AddRecMobile_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                            If psDataEntryFormsRow.Name = "EditRecordMobile" Then
                                                If panelStyle = "EditRecMobile_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psDataEntryFormsRow, pt, panelStyle)
                                                End If
                                            End If
                                        Next
                                    End If
                                    If psDataEntryForms.Name = "Reports" Then
                                        Dim ptReports As PropertyTable = CType(psDataEntryForms.Value, PropertyTable)
                                        For Each psReports As PropertySpec In ptReports.Properties
                                            If psReports.Name = "ReportMobile" Then
                                                If panelStyle = "ShowTableMobile" Then
                                                    UpdateInnerPropertyTable(psReports, pt, panelStyle)
                                                End If
                                            End If
                                            If psReports.Name = "RecordMobile" Then
                                                If panelStyle = "ShowRecMobile_DTB_Parent" Then
                                                    UpdateInnerPropertyTable(psReports, pt, panelStyle)
                                                End If
                                            End If
                                            If psReports.Name = "RecordMobile" Then
                                                If panelStyle = "ShowRecMobile_DTB_Child" Then
                                                    UpdateInnerPropertyTable(psReports, pt, panelStyle)
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If


                    Next

                End If
            End If
        Next
        ' The caller's result lives in existingPt; pt comes back as passed in.
        Return pt
    End Function
    ''' <summary>
    ''' Finds, among the children of options, every entry named panelStyle and copies onto its
    ''' sub-properties the values of same-named root entries of pt, first match each. For a child
    ''' holding {X, Y} and pt holding {Y = 3, Z = 5}, only Y becomes 3; X keeps its value and Z is
    ''' ignored.
    ''' </summary>
    Private Sub UpdateInnerPropertyTable(ByRef options As PropertySpec, ByVal pt As PropertyTable, ByVal panelStyle As String)
        Dim ptChild As PropertyTable = CType(options.Value, PropertyTable)
        For Each psDataEntryFormsRow As PropertySpec In ptChild.Properties
            If psDataEntryFormsRow.Name = panelStyle Then
                Dim ptDataEntryFormsRow As PropertyTable = CType(psDataEntryFormsRow.Value, PropertyTable)
                For Each subProp As PropertySpec In ptDataEntryFormsRow.Properties
                    For Each ps As PropertySpec In pt.Properties
                        If subProp.Name = ps.Name Then
                            subProp.Value = ps.Value
                            Exit For
                        End If
                    Next
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces the value of each table-valued child of propSpec with the value of the first
    ''' same-named root entry in pt. Leaf children are left alone, so whole subtables are swapped
    ''' rather than merged.
    ''' </summary>
    Private Sub UpdateInnerPropertyTable(ByRef propSpec As PropertySpec, ByVal pt As PropertyTable)
        Dim ptChild As PropertyTable = CType(propSpec.Value, PropertyTable)
        For Each ps As PropertySpec In ptChild.Properties
            If (TypeOf ps.Value Is PropertyTable) Then
                'Property found
                For Each psorginal As PropertySpec In pt.Properties
                    If ps.Name = psorginal.Name Then
                        ps.Value = psorginal.Value
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

#End Region

End Class
