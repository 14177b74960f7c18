' A modal dialog that shows application wizard options in a PropertyGrid, lets the user edit them,
' checks them, and writes them back to the application settings and the theme's
' AppwizardOptions.xml. The first constructor builds the grid from the top-level options through
' InitializePropertySheet. The second finds one option group by its display name and builds the
' grid through InitializePropertySheetOnConfigure. Both load AppwizardOptions from XML, keep the
' top-level options before and after merging in the settings, and feed btnOk_Click. On OK, the
' grid table passes a write check, platform validation, SaveUpdatedWizardOption and the
' export-threshold check before any settings are applied or files written. Reset re-runs the same
' initializer with "Default" values.
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SharedUtils
Imports System.Runtime.InteropServices
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Friend Class AppWizardOptionsDialog
    Inherits Form

    Private pt As PropertyTable
    Private configuration As PropertyTable = New PropertyTable
    Private isNewAppMode As Boolean
    Private CreatingNewApplication As Boolean = False
    ''' <summary>
    ''' Shared by every instance of the dialog. Each constructor overwrites it, and btnOk_Click
    ''' replaces it with newly created settings when CreatingNewApplication is True, so the result
    ''' can still be read through the class after the dialog closes.
    ''' </summary>
    Friend Shared aiSettings As AppInfoSettings
    ''' <summary>
    ''' Both constructors add the same two names. SaveUpdatedWizardOption passes this list to
    ''' GetPropertyTable when it builds propertytbl.
    ''' </summary>
    Dim filterList As New ArrayList
    Private selectedText As String
    Private isNewApp As Boolean = False
    Private isFromToolOptionsMenu As Boolean = False
    Private isFromConfigure As Boolean = False
    Private propertytbl As PropertyTable
    ''' <summary>
    ''' Mirrors Form.DialogResult. It becomes OK only once every check in btnOk_Click has passed.
    ''' Setting it to None on a failed check keeps the form open so the user can correct the values.
    ''' </summary>
    Friend dlgResult As DialogResult = Windows.Forms.DialogResult.None

    Private _isAndroidAppMode As Boolean = False
    ''' <summary>
    ''' Set by the caller after construction. It switches on Android validation in btnOk_Click and
    ''' the mobile-property reset in btnReset_Click.
    ''' </summary>
    Public Property isAndroidAppMode() As Boolean
        Get
            Return Me._isAndroidAppMode
        End Get
        Set(ByVal value As Boolean)
            Me._isAndroidAppMode = value
        End Set
    End Property

    Private _isiOSAppMode As Boolean = False
    Public Property isiOSAppMode() As Boolean
        Get
            Return Me._isiOSAppMode
        End Get
        Set(ByVal value As Boolean)
            Me._isiOSAppMode = value
        End Set
    End Property
    Private _currentTheme As String
    Public Property CurrentTheme() As String
        Get
            Return Me._currentTheme
        End Get
        Set(ByVal value As String)
            Me._currentTheme = value
        End Set
    End Property

    ''' <summary>
    ''' isNewApp decides whether the grid merges the passed aiS or AppInfoSettings.Current.
    ''' isFromToolOptionsMenu changes the title and which groups SetExpanded opens. CreatingNewApp
    ''' decides whether OK creates new settings. The fields are assigned before
    ''' InitializePropertySheet because it reads them.
    ''' </summary>
    Friend Sub New(Optional ByVal isNewApp As Boolean = False, Optional ByRef aiS As AppInfoSettings = Nothing, Optional ByVal isFromToolOptionsMenu As Boolean = False, Optional ByVal CreatingNewApp As Boolean = False)
        isNewAppMode = isNewApp
        CreatingNewApplication = CreatingNewApp
        Me.isFromToolOptionsMenu = isFromToolOptionsMenu
        aiSettings = aiS
        InitializeComponent()
        If isFromToolOptionsMenu Then
            Me.Text = "Configure Application"
        End If
        filterList.Add("UniversalPanelOptions")
        filterList.Add("General")
        InitializePropertySheet(isNewApp, False)
    End Sub

    ''' <summary>
    ''' selectedTex is the display name of the option group to edit. CreatingNewApplication follows
    ''' isNewApp, but is forced to False while an application is open, so OK then updates the
    ''' current settings instead of creating new ones.
    ''' </summary>
    Friend Sub New(ByVal selectedTex As String, Optional ByVal isNewApp As Boolean = False, Optional ByRef aiS As AppInfoSettings = Nothing, Optional ByVal currentTheme As String = Nothing)
        selectedText = selectedTex
        isNewAppMode = isNewApp
        CreatingNewApplication = isNewApp
        If IsApplicationOpen() Then
            CreatingNewApplication = False
        End If
        Me.CurrentTheme = currentTheme
        aiSettings = aiS
        InitializeComponent()
        filterList.Add("UniversalPanelOptions")
        filterList.Add("General")
        ' Set before the grid is built. btnOk_Click, btnReset_Click and SaveUpdatedWizardOption
        ' take the configure path whenever this flag is True.
        isFromConfigure = True
        InitializePropertySheetOnConfigure(isNewApp, False)
    End Sub

    ''' <summary>
    ''' The options are reloaded from XML on every call, so Reset discards all unsaved edits.
    ''' isSetToDefault picks the "Default" value set instead of the "Original" one.
    ''' </summary>
    Private Sub InitializePropertySheet(ByVal isNewApp As Boolean, ByVal isSetToDefault As Boolean)
        SetUpTableValue()
        InitializeControls()
        gridControl.Refresh()
        Me.ActiveControl = gridControl
        gridControl.LeftColumnWidthRatio = 0.7000000000000001
        Me.dlgResult = DialogResult.None
        Dim aiS As AppInfoSettings
        Dim obj As AppwizardOptions = AppwizardOptions.GetFromXML
        Dim list As New ArrayList
        list.Add("UniversalPanelOptions")
        list.Add("General")
        ' Taken before UpdateAppwizardOptions runs, so TopMasterOptions keeps the top-level
        ' options exactly as read from XML.
        TopMasterOptions = obj.option
        obj.option = Nothing

        If isNewApp Then
            aiS = aiSettings
            isNewApp = isNewApp
        Else
            aiS = AppInfoSettings.Current
            isNewApp = isNewApp
        End If

        ' After the merge with the chosen settings' property table, TopOptions holds the merged
        ' top-level options, which btnOk_Click uses when it applies the settings.
        obj.UpdateAppwizardOptions(aiS.PropertyTable, False)
        TopOptions = obj.option
        obj.option = Nothing
        If isSetToDefault Then
            gridControl.CollapseAllGridItems()
            gridControl.SelectedObject = obj.GetPropertyTableFromWizardOptions(list, isFromToolOptionsMenu, "Default")
        Else
            gridControl.SelectedObject = obj.GetPropertyTableFromWizardOptions(list, isFromToolOptionsMenu, "Original")
        End If

        ' SetExpanded reads SelectedGridItem.Parent, so the grid must have a selected item by this
        ' point.
        SetExpanded(gridControl.SelectedGridItem)
    End Sub

    Private Sub InitializePropertySheetOnConfigure(ByVal isNewApp As Boolean, ByVal isSetToDefault As Boolean, Optional ByVal resetMobileProperties As Boolean = False)
        SetUpTableValue()
        InitializeControls()
        gridControl.Refresh()
        Me.ActiveControl = gridControl
        gridControl.LeftColumnWidthRatio = 0.7000000000000001
        Me.dlgResult = DialogResult.None

        Dim aiS As AppInfoSettings
        Dim obj As AppwizardOptions = AppwizardOptions.GetFromXML
        TopMasterOptions = obj.option
        obj.option = Nothing

        If isNewApp Then
            aiS = aiSettings
            isNewApp = isNewApp
        Else
            aiS = AppInfoSettings.Current
            isNewApp = isNewApp
        End If

        obj.UpdateAppwizardOptions(aiS.PropertyTable, False)
        Dim opg As OptionGroup
        Dim optGrp As OptionGroup
        ' Strips asterisks at both ends and then spaces. For example, "** Security **" becomes
        ' "Security". Text with only a single asterisk is left as it is.
        If selectedText.Contains("**") Then
            selectedText = selectedText.Trim("*"c).Trim
        End If

        TopOptions = obj.option
        obj.option = Nothing

        GroupOptions = obj.optiongroup
        ' GetOptionGroup writes any match into optGrp by reference. A match in a later top-level
        ' group replaces an earlier one. If nothing matches, optGrp stays Nothing and is passed on
        ' that way. Top-level groups are never matched themselves, only their descendants.
        For Each opgr As OptionGroup In GroupOptions
            opg = GetOptionGroup(opgr, selectedText, optGrp)
        Next

        If isSetToDefault Then
            gridControl.CollapseAllGridItems()
            ' resetMobileProperties is passed on only for a reset. The normal load always passes
            ' False.
            gridControl.SelectedObject = obj.GetPropertyTable(optGrp, CurrentTheme, "Default", resetMobileProperties)
        Else
            gridControl.SelectedObject = obj.GetPropertyTable(optGrp, CurrentTheme, "Original", False)
        End If
        gridControl.ExpandAllGridItems()
    End Sub


    ''' <summary>
    ''' Climbs to the Root item first, so it works from whichever item is selected. It then expands
    ''' a named category and only its first child, because Exit For leaves after one pass. Outside
    ''' tool-options mode it also selects the first child of "New Applications".
    ''' </summary>
    Private Sub SetExpanded(ByRef grdItem As System.Windows.Forms.GridItem)
        Dim parentGIt As System.Windows.Forms.GridItem = grdItem.Parent
        ' The loop assumes a Root ancestor exists. A grid item with no Root above it would reach
        ' Nothing and throw.
        While Not parentGIt.GridItemType = Windows.Forms.GridItemType.Root
            parentGIt = parentGIt.Parent
        End While

        For Each gIt As Windows.Forms.GridItem In parentGIt.GridItems
            If isFromToolOptionsMenu Then
                If gIt.Label = "General Application Options" Then
                    gIt.Expanded = True
                    For Each grItem As Windows.Forms.GridItem In gIt.GridItems
                        grItem.Expanded = True
                        Exit For
                    Next
                End If
            Else
                If gIt.Label = "New Pages" Then
                    gIt.Expanded = True
                    For Each grItem As Windows.Forms.GridItem In gIt.GridItems
                        grItem.Expanded = True
                        Exit For
                    Next
                End If
            End If
        Next

        For Each gI As Windows.Forms.GridItem In parentGIt.GridItems
            If Not isFromToolOptionsMenu Then
                If gI.Label = "New Applications" Then
                    gI.Expanded = True
                    For Each grItem As Windows.Forms.GridItem In gI.GridItems
                        grItem.Expanded = True
                        grItem.Select()
                        Exit For
                    Next
                End If
            End If
        Next

    End Sub

    Private Function GetOption(ByRef arr As ArrayList, ByVal parentGroup As OptionGroup) As OptionGroup
        Dim OptGrp As OptionGroup

        For Each Option1 As [Option] In parentGroup.option
            arr.Add(Option1)
        Next

        If Not parentGroup.optiongroup Is Nothing Then
            For Each optionGrp As OptionGroup In parentGroup.optiongroup
                If Not optionGrp.optiongroup Is Nothing Then
                    OptGrp = GetOption(arr, optionGrp)
                End If
                For Each opt As [Option] In optionGrp.option
                    arr.Add(opt)
                Next
            Next
        End If
        Return OptGrp
    End Function

    ''' <summary>
    ''' Depth-first search. A child's subgroups are searched before the child's own name is
    ''' compared, so a matching child replaces a deeper match. Exit For stops scanning siblings only
    ''' after a direct child matches. When nothing matches, foundGroup keeps the value it came in
    ''' with.
    ''' </summary>
    Private Function GetOptionGroup(ByVal optionGrp As OptionGroup, ByVal text As String, ByRef foundGroup As OptionGroup) As OptionGroup
        If Not optionGrp.optiongroup Is Nothing Then
            For Each childGrp As OptionGroup In optionGrp.optiongroup
                Dim optGrp As OptionGroup
                If Not childGrp.optiongroup Is Nothing Then
                    optGrp = GetOptionGroup(childGrp, text, foundGroup)
                End If
                If childGrp.displayname = text Then
                    foundGroup = childGrp
                    Exit For
                End If
            Next
        End If
        Return foundGroup
    End Function

    ''' <summary>
    ''' Removes every property whose name is in list, at any depth of nested PropertyTables.
    ''' </summary>
    Private Sub FilterEntireHierarchy(ByVal pt As PropertyTable, ByVal list As ArrayList)
        Dim pslist(pt.Properties.Count - 1) As PropertySpec
        ' Copies the specs to an array first, because removing from pt while enumerating
        ' pt.Properties would break the enumeration. An empty table gives pslist(-1), which is an
        ' empty array, so the loop simply does nothing.
        pt.Properties.CopyTo(pslist)
        For Each ps As PropertySpec In pslist
            If list.Contains(ps.Name) Then
                pt.Remove(ps.Name)
            ElseIf TypeOf ps.Value Is PropertyTable Then
                FilterEntireHierarchy(ps.Value, list)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Depth-first search for selectedGrdItem. On a match it expands the item and every ancestor,
    ''' then selects it. Return ends only the current recursion level, so the calling levels go on
    ''' scanning their remaining siblings.
    ''' </summary>
    Private Sub SetSelected(ByRef grdItem As System.Windows.Forms.GridItem, ByVal selectedGrdItem As System.Windows.Forms.GridItem, ByRef selObject As GridItem)
        For Each gI As Windows.Forms.GridItem In grdItem.GridItems
            If gI.Equals(selectedGrdItem) Then
                Dim gItem As System.Windows.Forms.GridItem = gI
                While gItem IsNot Nothing
                    gItem.Expanded = True
                    gItem = gItem.Parent
                End While
                gI.Select()
                Return
            Else
                If gI.GridItems.Count > 0 Then
                    SetSelected(gI, selectedGrdItem, selObject)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Breadth-first search. Collection is 1-based, so Item(1) and Remove(1) take the oldest queued
    ''' item. The search needs the grid to have a SelectedGridItem to climb from.
    ''' </summary>
    Private Function FindPropertyGridItem(ByVal PropertyGrid As PropertyGrid, ByVal item_label As String) As GridItem
        ' Find the root of the property grid item hierarchy.
        Dim grid_item As System.Windows.Forms.GridItem
        ' Search the GridItem hierarchy from the root.
        grid_item = PropertyGrid.SelectedGridItem
        While Not grid_item.Parent Is Nothing
            grid_item = grid_item.Parent
        End While

        ' Add the root to the search collection.
        Dim grid_items As New Collection
        grid_items.Add(grid_item)

        ' Search the collection until it is empty.
        Do While grid_items.Count <> 0
            ' Retrieve the next grid_item.
            grid_item = grid_items.Item(1)
            grid_items.Remove(1)
            ' Uses the same asterisk stripping as the configure path, so a label passed as "**
            ' Name **" matches "Name". Repeating the trim on later passes changes nothing.
            If Not item_label Is Nothing AndAlso item_label.Contains("**") Then
                item_label = item_label.Trim("*"c).Trim
            End If
            ' See if this item is correct.
            If grid_item.Label = item_label Then Return grid_item

            ' Add this grid_item's GridItems to the search collection.
            For Each sub_grid_item In grid_item.GridItems
                grid_items.Add(sub_grid_item)
            Next sub_grid_item
        Loop

        ' The item is not anywhere in the tree. Return Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' TopOptions holds merged values and TopMasterOptions holds the values as read from XML.
    ''' GroupOptions is filled only on the configure path.
    ''' </summary>
    Private Property TopOptions() As [Option]()
    Private Property TopMasterOptions() As [Option]()
    Private Property GroupOptions() As OptionGroup()

    ''' <summary>
    ''' Looks up themes for the passed settings' theme, or for the current application's theme when
    ''' no settings were passed. KeyPreview lets the form's KeyDown handler see F1 before the
    ''' focused grid does.
    ''' </summary>
    Private Sub InitializeControls()
        Dim themesList As ThemeProperties()

        If aiSettings Is Nothing Then
            themesList = GetAvailableThemes(AppInfoSettings.Current.GetOptionString("Theme", Nothing), False, themeFamilyStyle.FluidiOs)
        Else
            themesList = GetAvailableThemes(aiSettings.GetOptionString("Theme", Nothing), False, themeFamilyStyle.FluidiOs)
        End If

        Me.KeyPreview = True
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' selectedText stays Nothing in the first constructor, so that path always falls through
        ' to the general wizard topic.
        Select Case selectedText
            Case "Android Application Properties"
                HelpMenuHandler.ShowHelp(Me, "ApplicationOptions_Android")
            Case "iOS Application Properties"
                HelpMenuHandler.ShowHelp(Me, "ApplicationOptions_iOS")
            Case Else
                HelpMenuHandler.ShowHelp(Me, "ApplicationWizardOptions")
        End Select
    End Sub

    Private Sub AppWizardOptionsDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        MainForm.DialogIsOpen = False
        ' Stores the form's size and position, which _sizeLoc restores in the Load handler.
        _sizeLoc.SetValues(Me)
    End Sub


    Private Sub Dialog_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes modifier bits, so only a bare F1 matches. PerformClick reuses the topic
        ' choice in btnHelp_Click.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Dim appPath As String
            ' The write check runs only for an existing application. If it fails, the result is
            ' Cancel, which closes the dialog without saving.
            If Not isNewAppMode Then
                appPath = AppInfoSettings.GetFilePath(SharedUtils.GetApplicationDirectory())
                If Not PageBuilder.PageUtils.IsWriteAllowed(appPath, False, True, "saved", False) Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.dlgResult = Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If
            End If
            Dim newPt As New PropertyTable
            newPt = Me.gridControl.SelectedObject
            Dim errMsg As String = Nothing
            Dim errorMessage As String = Nothing
            ' Android validation is checked before iOS. Either failure shows the error message and
            ' keeps the dialog open with result None.
            If Me.isAndroidAppMode AndAlso Not AndroidApp.CheckProperties(newPt, errMsg) Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.dlgResult = Windows.Forms.DialogResult.None
                MessageBox.Show(errMsg, "Failed Saving Android Application Settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf Me.isiOSAppMode AndAlso Not iOSApp.CheckProperties(newPt, errorMessage) Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.dlgResult = Windows.Forms.DialogResult.None
                MessageBox.Show(errorMessage, "Failed Saving iOS Application Settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Must run before the threshold check, because it builds propertytbl, which
            ' IsExportThresholdValid reads.
            SaveUpdatedWizardOption()
            Dim thresholdval As Boolean = IsExportThresholdValid(Me.propertytbl)
            If thresholdval = False Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.dlgResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
            ' Setup Application Level settings before calling callback
            Dim userWzdOptions As AppwizardOptions = AppwizardOptions.GetFromXML

            Dim appWzdOptions As AppwizardOptions = AppwizardOptions.GetFromXML
            appWzdOptions.UpdateAppwizardOptions(Me.propertytbl, False)
            appWzdOptions.option = TopOptions
            ' A new application gets fresh settings built from the merged options. Otherwise
            ' exactly one update path is chosen, in this order of priority: mobile, configure,
            ' tool options, then new page and new app options.
            If CreatingNewApplication Then
                aiSettings = AppInfoSettings.CreateApplicationSettings(appWzdOptions)
            Else
                If isAndroidAppMode Or isiOSAppMode Then
                    appWzdOptions.UpdateAppInfoSettingsForAndroidAndIos(newPt)
                ElseIf isFromConfigure Then
                    appWzdOptions.UpdateAppInfoSettingsForPageTypes(newPt)
                ElseIf isFromToolOptionsMenu Then
                    appWzdOptions.UpdateAppInfoSettingsForGeneralAppOptions(newPt)
                Else
                    appWzdOptions.UpdateAppInfoSettingsForNewPageAndNewAppOptions(newPt)
                End If
                StateManager.ChangeType = StateManager.BuildStatus.None
            End If

            ' Set when any edited value lies under GeneralAppOptions, as tracked by
            ' gridControl_PropertyValueChanged.
            If _regenerateAll Then
                AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing)
            End If

            ' Set before the files are written. An exception after this point is caught and
            ' reported, but dlgResult stays OK.
            Me.dlgResult = Windows.Forms.DialogResult.OK
            Dim appWzdUserOptions As AppwizardOptions = AppwizardOptions.GetFromXML
            appWzdUserOptions.UpdateAppwizardOptions(Me.propertytbl, False)
            appWzdUserOptions.option = TopMasterOptions

            Dim appWzdOptionsPath As String
            appWzdOptionsPath = GetAppWzdOptionsPath(DesignerSettings.Current.SelectedTheme, "AppwizardOptions.xml")
            ' Clears the read-only flag first, because saving over a read-only file would fail.
            SetFileReadOnly(appWzdOptionsPath, False)
            AppwizardOptions.SaveToXML(appWzdOptionsPath, appWzdUserOptions)

            userWzdOptions.UpdateAppwizardOptions(propertytbl, True)
            userWzdOptions.option = TopMasterOptions
            ' Writes to the same path as the save just above, so the file ends up holding
            ' userWzdOptions, merged with True and carrying the unmerged top-level options.
            AppwizardOptions.SaveToXML(appWzdOptionsPath, userWzdOptions)
            If Not isNewAppMode Then
                SetURLEncrypted(AppInfoSettings.Current.GetOptionString("EncryptURL", "GeneralAppOptions/Security", ""))
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Failed Saving Application Settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Len returns 0 for Nothing, so an unset name does nothing. Directories pass the existence
    ''' check as well, and File.GetAttributes accepts them.
    ''' </summary>
    Public Sub SetFileReadOnly(ByVal fileName As String, ByVal bReadOnly As Boolean)

        ' make sure a file name has been entered
        If Len(fileName) >= 1 Then

            ' make sure the file or folder exists
            If IO.File.Exists(fileName) OrElse IO.Directory.Exists(fileName) Then

                ' get the file attributes for the file
                Dim fileAttrs = IO.File.GetAttributes(fileName)

                If bReadOnly = True Then
                    ' check if the file is not read-only
                    If (fileAttrs And IO.FileAttributes.ReadOnly) = 0 Then

                        ' make the file Read-Only
                        IO.File.SetAttributes(fileName, fileAttrs Or IO.FileAttributes.ReadOnly)

                    End If
                Else
                    ' Xor runs only after the bit is known to be set, so it acts as a removal. For
                    ' example, ReadOnly|Archive (1|32 = 33) Xor 1 gives 32, which leaves Archive
                    ' in place.
                    If (fileAttrs And IO.FileAttributes.ReadOnly) > 0 Then
                        ' remove the Read Only file attribute
                        IO.File.SetAttributes(fileName, fileAttrs _
                             Xor IO.FileAttributes.ReadOnly)
                    End If

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the path GeneralAppOptions, WebPageOptions, ExportThreshold, ThresholdValue. A
    ''' missing level, a failed cast or non-numeric text such as "abc" raises an exception, which
    ''' turns the count into 0. CommonUtils.ValidateExportThreshold then decides with that value.
    ''' </summary>
    Private Function IsExportThresholdValid(ByVal pt As PropertyTable, Optional ByVal displayMessage As Boolean = True) As Boolean
        Dim cnt As Integer = 0
        Try
            Dim val As String = CType(CType(CType(pt.ItemContainsString("GeneralAppOptions").Value, PropertyTable).ItemContainsString("WebPageOptions").Value, PropertyTable).ItemContainsString("ExportThreshold").Value, PropertyTable).ItemContainsString("ThresholdValue").Value.ToString
            cnt = Convert.ToInt32(val)
        Catch ex As Exception
            cnt = 0
        End Try
        Return CommonUtils.ValidateExportThreshold(cnt, displayMessage)
    End Function

    Private Sub AppWizardOptionsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

    ''' <summary>
    ''' Passes CreatingNewApplication rather than isNewAppMode. After the second constructor with an
    ''' application open, the reset therefore merges AppInfoSettings.Current.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        If isFromConfigure Then
            If isAndroidAppMode Or isiOSAppMode Then
                InitializePropertySheetOnConfigure(CreatingNewApplication, True, True)
            Else
                InitializePropertySheetOnConfigure(CreatingNewApplication, True)
            End If
        Else
            InitializePropertySheet(CreatingNewApplication, True)
        End If
    End Sub

    Private Function getCodeLanguage(ByVal langauge As String) As String
        ' Any value other than "CSharp" maps to Visual Basic. A Nothing argument throws on Equals.
        If langauge.Equals("CSharp") Then
            Return "C#"
        End If
        Return "Visual Basic .NET"
    End Function

    Private Function getFrameVersion(ByVal version As String) As String
        ' Any value other than "v2_0" maps to 3.5. A Nothing argument throws on Equals.
        If version.Equals("v2_0") Then
            Return ".NET Framework 2.0"
        End If
        Return ".NET Framework 3.5"
    End Function

    Private Function getYesNo(ByVal val As Boolean) As BoolEnum
        If val Then
            Return BoolEnum.Yes
        End If
        Return BoolEnum.No
    End Function

    Private Function getBooleanValue(ByVal val As BoolEnum) As Boolean
        If val = BoolEnum.Yes Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reverse lookup in htable: finds the key whose display text matches val, ignoring case. For
    ''' example, "label on top" returns "LabelOnTop". Text with no match is returned unchanged.
    ''' </summary>
    Private Function trimSpace(ByVal val As String) As String
        Dim ienu As IDictionaryEnumerator = htable.GetEnumerator
        While ienu.MoveNext
            If [String].Compare(ienu.Value, val, True) = 0 Then
                Return ienu.Key.ToString()
            End If
        End While
        Return val
    End Function

    ''' <summary>
    ''' Maps compact option values (keys) to display text (values).
    ''' </summary>
    Private htable As New Hashtable
    Private Sub SetUpTableValue()
        ' Both initializers call this, including on every Reset. The Count check stops a second
        ' fill, because Hashtable.Add throws on a duplicate key.
        If htable.Count = 0 Then
            htable.Add("ShowRecordPage", "Show Record Page")
            htable.Add("EditRecordPage", "Edit Record Page")
            htable.Add("DefaultToTheme", "Design Theme Default")
            htable.Add("AboveTable", "Above Table")
            htable.Add("AboveColumn", "Above Column")
            htable.Add("LabelOnSide", "Label on Side")
            htable.Add("LabelOnTop", "Label on Top")
            htable.Add("WordsStartingWithSearchString", "Words starting with search string")
            htable.Add("AnywhereInString", "Any text containing search string")
            htable.Add("AtBeginningOfMatchedString", "At beginning of matched string")
            htable.Add("InMiddleOfMatchedString", "In middle of matched string")
            htable.Add("AtEndOfMatchedString", "At end of matched string")
        End If
    End Sub

    Private Function GetValueWithSpace(ByVal val As String) As String
        ' The Hashtable indexer gives Nothing for a missing key, so unknown values come back
        ' unchanged.
        If IsNothing(htable(val)) Then
            Return val
        Else
            Return htable(val)
        End If
    End Function
    ''' <summary>
    ''' Once set, it is never cleared while the dialog is open. Even an edit the user later reverts
    ''' still sets RegenerateAll on OK.
    ''' </summary>
    Private _regenerateAll As Boolean = False


    Private Sub gridControl_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles gridControl.PropertyValueChanged
        If IsUnderGeneralAppOptions(e.ChangedItem) Then
            _regenerateAll = True
        End If
    End Sub


    ''' <summary>
    ''' On the configure path, the grid table is first converted by UpdatePropertyTableForPageTypes
    ''' and merged with False. Otherwise it is merged directly with True. propertytbl is then taken
    ''' from the merged options, limited by filterList.
    ''' </summary>
    Private Sub SaveUpdatedWizardOption()
        Dim obj As AppwizardOptions = AppwizardOptions.GetFromXML
        Dim pt As New PropertyTable
        pt = gridControl.SelectedObject
        If isFromConfigure Then
            Dim ptrby As PropertyTable = obj.UpdatePropertyTableForPageTypes(pt)
            obj.UpdateAppwizardOptions(ptrby, False)
        Else
            obj.UpdateAppwizardOptions(pt, True)
        End If
        Me.propertytbl = obj.GetPropertyTable(filterList)
        obj.UpdateAppwizardOptions(Me.propertytbl, False)

    End Sub
    ''' <summary>
    ''' str holds the name of the most recent nested table entered by GetOptionsList. arr collects
    ''' OptionValues entries.
    ''' </summary>
    Private str As String
    Private arr As New ArrayList

    ''' <summary>
    ''' Depth-first search over option groups by display name. When a group matches, values from arr
    ''' are applied to it and the scan of that level stops. Deeper levels searched earlier may
    ''' already have applied their own matches.
    ''' </summary>
    Private Sub GetListOfAllTheOptionGroup(ByRef optionGrp() As OptionGroup)
        For Each optgrp As OptionGroup In optionGrp
            If optgrp.displayname = selectedText Then
                UpdateOtionValue(optgrp, arr)
                Exit For
            End If
            If optgrp.optiongroup IsNot Nothing Then
                GetListOfAllTheOptionGroup(optgrp.optiongroup)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks every descendant group of parentGroup, but not parentGroup's own options. For each
    ''' option it copies the value of every arr entry whose _name equals the group's name and whose
    ''' DisplayName equals the option's display name. If several entries match, the last one wins.
    ''' </summary>
    Private Function UpdateOtionValue(ByRef parentGroup As OptionGroup, ByVal arr As ArrayList) As OptionGroup
        If Not parentGroup.optiongroup Is Nothing Then
            For Each optionGrp As OptionGroup In parentGroup.optiongroup
                If Not optionGrp.option Is Nothing Then
                    For Each opt As [Option] In optionGrp.option
                        For Each objval As Object In arr
                            Dim optValue As OptionValues = CType(objval, OptionValues)
                            If optionGrp.name = optValue._name Then
                                If opt.displayname = optValue._psec.DisplayName Then
                                    opt.value = optValue._psec.Value
                                End If
                            End If
                        Next
                    Next

                End If
                If Not optionGrp.optiongroup Is Nothing Then
                    UpdateOtionValue(optionGrp, arr)
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Pairs a leaf PropertySpec with the name of the nested table it was found under, for matching
    ''' against option groups by name.
    ''' </summary>
    Public Structure OptionValues
        Public _name As String
        Public _psec As PropertySpec
    End Structure

    ''' <summary>
    ''' Records each non-table property together with the current str, and descends into nested
    ''' tables. str is not restored when the recursion returns, so leaves that follow a nested table
    ''' in the same parent carry that nested table's name.
    ''' </summary>
    Private Sub GetOptionsList(ByRef pt As PropertyTable, ByRef arr As ArrayList)
        For Each ps As PropertySpec In pt.Properties
            If Not (TypeOf ps.Value Is PropertyTable) Then
                Dim oValuePtyList As OptionValues
                oValuePtyList._name = str
                oValuePtyList._psec = ps
                arr.Add(oValuePtyList)
            Else
                str = ps.Name
                Me.GetOptionsList(CType(ps.Value, PropertyTable), arr)
            End If
        Next
    End Sub

    ''' <summary>
    ''' With selectedText Nothing, values are applied to every child group. Otherwise they are
    ''' applied only to the child whose display name equals text, and the scan stops there.
    ''' optionGrp.optiongroup must not be Nothing, because the loop enumerates it directly.
    ''' </summary>
    Private Sub GetOptionGroup(ByRef optionGrp As OptionGroup, ByVal text As String, ByVal arr As ArrayList)
        For Each childGrp As OptionGroup In optionGrp.optiongroup
            If childGrp.optiongroup IsNot Nothing Then
                GetOptionGroup(childGrp, text, arr)
            End If
            If selectedText IsNot Nothing Then
                If childGrp.displayname = text Then
                    UpdateOtionValue(childGrp, arr)
                    Exit For
                End If
            Else
                UpdateOtionValue(childGrp, arr)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Climbs parent items until it finds one whose PropertyDescriptor is named GeneralAppOptions.
    ''' It returns False at the first item with no descriptor, such as a category or root item. For
    ''' example, editing ThresholdValue climbs through ExportThreshold and WebPageOptions and
    ''' returns True.
    ''' </summary>
    Private Function IsUnderGeneralAppOptions(ByVal item As GridItem) As Boolean
        If Not IsNothing(item) Then
            If Not IsNothing(item.PropertyDescriptor) Then
                If Not IsNothing(item.PropertyDescriptor.Name) Then
                    If item.PropertyDescriptor.Name = "GeneralAppOptions" Then
                        Return True
                    End If
                    Return IsUnderGeneralAppOptions(item.Parent)
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shared by all instances, so the size and position saved on close are reused the next time
    ''' the dialog opens.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

End Class
End Namespace
