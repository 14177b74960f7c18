Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports BaseClasses.Utils
Imports ListItem = System.Web.UI.WebControls.ListItem

Namespace DesignerUI

    Friend Class SelfStyleBinder
        Inherits TagBinderBase

        ''' <summary>
        ''' This is read once from the "Type" self attribute and decides which panels are shown and
        ''' which help text is used.
        ''' </summary>
        Private _oldType As String
        Private _supportsWhiteSpaceEncoding As Boolean

        ''' <summary>
        ''' This constructor only sets up the top-level master controls. All other panels keep their
        ''' designer defaults.
        ''' </summary>
        Friend Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplication Then
                Me.lblMasterTopPath.Enabled = False
                Me.lblMasterTop.Enabled = False
                Me.btnBrowseTop.Enabled = False
            Else
                'Dealing with template master - update the label with the file saved in the CDF
                If ComponentDef.IsSelfAttributeExisting("TopMasterLayout") Then
                    Me.lblMasterTopPath.Text = ComponentDef.GetSelfAttribute("TopMasterLayout", Nothing)
                End If
            End If

        End Sub

        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Cdf.ComponentDefinition)
            MyBase.New(node, cbf, "")

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            _oldType = ComponentDef.GetSelfAttribute("Type", Nothing)

            If _oldType = "Page" Then
                Me.lblPageTitleLabel.Visible = True
                Me.PnlPageTitle.Visible = True
                Me.lblNoPageTitle.Visible = False

                Me.pnlMasterPage.Visible = True
                Me.pnlMenuHighlightSettings.Visible = True

                ' Without a MasterLayout attribute the default master cannot be browsed and no
                ' menu list is built. The pop-up and new-window masters are still loaded below.
                If ComponentDef.IsSelfAttributeExisting("MasterLayout") Then
                    Me.pnlMasterPage.Enabled = True
                    Me.lblMasterPath.Text = ComponentDef.GetSelfAttribute("MasterLayout", Nothing)
                    Me.pnlMenuHighlightSettings.Visible = True
                    Me.PopulateMenuListInMaster()
                Else
                    Me.lblMaster.Enabled = False
                    Me.btnBrowseMaster.Enabled = False
                End If

                ' The "" default keeps these labels equal to what SaveBindings compares against
                ' when the attribute is missing, so opening and saving an unchanged page does not
                ' mark the CDF dirty.
                Me.lblMasterPopupPath.Text = ComponentDef.GetSelfAttribute("PopupMasterLayout", "")
                Me.lblMasterNewWindowPath.Text = ComponentDef.GetSelfAttribute("NewWindowMasterLayout", "")

                ' The top-level master applies only to web application projects. Otherwise its
                ' label stays empty.
                If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplication Then
                    Me.lblMasterTopPath.Enabled = False
                    Me.lblMasterTop.Enabled = False
                    Me.btnBrowseTop.Enabled = False
                Else
                    'Dealing with template master - update the label with the file saved in the CDF
                    If ComponentDef.IsSelfAttributeExisting("TopMasterLayout") Then
                        Me.lblMasterTopPath.Text = ComponentDef.GetSelfAttribute("TopMasterLayout", Nothing)
                    End If
                End If

                ' In all-devices mode the pop-up and new-window masters cannot be changed. Their
                ' labels keep the loaded values, so SaveBindings writes nothing for them.
                If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize() = Cdf.Constants.DeviceSizeEnum.Large Then
                    btnBrowseNewWindow.Enabled = False
                    btnBrowsePopup.Enabled = False
                    lblMasterNewWindowPath.Enabled = False
                    lblMasterPopupPath.Enabled = False
                End If
            Else
                lblPageTitleLabel.Visible = False
                Me.PnlPageTitle.Visible = False
                lblNoPageTitle.Visible = True

                Me.pnlMasterPage.Visible = False
                Me.pnlMenuHighlightSettings.Visible = False
            End If

            Select Case _oldType
                Case "Header"
                    Me.lblExplanation.Text = "To modify the logo, select the Logo node in the tree on the left and select an image file."
                Case "Footer"
                    Me.lblExplanation.Text = "To modify the copyright notice, select the Copyright node in the tree on the left and enter the updated text."
                Case "Menu"
                    Me.lblExplanation.Text = "To modify the menu, double click the menu on the page to display the Menu Wizard." & ControlChars.NewLine & _
                                                "You can make additional changes on this dialog box by selecting a menu item from" & ControlChars.NewLine & _
                                                "the tree on the left."
                Case "Pagination"
                    Me.lblExplanation.Text = "This page or control has no settable Display options." & ControlChars.NewLine & _
                                                "To change the number of rows displayed:" & ControlChars.NewLine & _
                                                "Step 1:  Open the appropriate page and select the table control you wish to modify." & ControlChars.NewLine & _
                                                "Step 2:  Select the table control you wish to modify in the Design Mode." & ControlChars.NewLine & _
                                                "Step 3:  Select the desired page size in the Properties window."
                Case Else
                    Me.lblExplanation.Text = ""
            End Select
            ' This runs before the page title is read from ComponentDef.
            SelfBinder.EnsureLayoutAndGenerateDirPropertyIsAccurate(ComponentDef)
            'Retrieve the Page Title from the component definition file.
            InitializePageTitle()
        End Sub

        'Set the PageTitle into the UI.
        Private Sub InitializePageTitle()
            ' Change the Panel focus based on whether "PageTitle" exists in CDF
            If ComponentDef Is Nothing OrElse Not ComponentDef.IsCompositorExisting("PageTitle") Then
                PnlPageTitle.Enabled = False
                Return
            Else
                PnlPageTitle.Enabled = True
            End If

            Dim textProperty As PassthroughValue
            Dim pageCompositor As ComponentAttributeGroup = Me.ComponentDef.GetCompositor("PageTitle", False)
            textProperty = pageCompositor.GetProperty("Text", False)
            Dim PtTypeString As String = System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.Resource)

            ' The stored Type is compared with the enum member's name as a string. Any other type,
            ' or no Text property at all, is treated as custom text.
            If (Not textProperty Is Nothing) AndAlso textProperty.Type = PtTypeString Then
                'The text has been specifed in a resource key.
                Me.rbtnUseResource_Click(Nothing, Nothing)
                Me.ResourcePickerDropDownList1.InitializeResourcePicker(textProperty)
            Else
                Me.rbtnUseText_Click(Nothing, Nothing)
                If Not textProperty Is Nothing Then
                    Me.txtTextBox.Text = textProperty.Value
                End If

                'If no text/ResourceKey has been specified - it is OK - we will initialize the resource picker to "No Selection"
                Me._supportsWhiteSpaceEncoding = True
                Me.ResourcePickerDropDownList1.InitializeResourcePicker(Nothing)
            End If

        End Sub

        'Fills in the drop down list with menu files found in the master file
        Private Sub PopulateMenuListInMaster()
            Dim componentCDF As ComponentDefinition = Nothing
            Dim frontEndComp As ComponentAttributeGroup
            Dim menuName As String
            Dim masterLayoutPath As String
            Dim mli As ListItem
            Dim menuItem As ListItem
            Dim menuHighlightItem As ListItem

            cmbMenuList.Items.Clear()

            masterLayoutPath = lblMasterPath.Text
            If IsNothing(masterLayoutPath) Then
                masterLayoutPath = ""
                Return
            End If
            ' Make it xml path
            masterLayoutPath = masterLayoutPath.Replace(".master", ".xml").Replace("/", "\")
            masterLayoutPath = BinderUIUtils.GetFullPath(Binder.FullLayoutPath, masterLayoutPath)

            ' If the master's XML file is missing, the menu list stays empty and the highlight
            ' panel is disabled further down.
            If System.IO.File.Exists(masterLayoutPath) Then
                componentCDF = New ComponentDefinition(masterLayoutPath)
            End If

            If componentCDF IsNot Nothing Then
                ' Only compositors of Type "Menu" are listed. Text is the menu Name and Value is
                ' its Layout file, which PopulateMenuItemList reads.
                For Each frontEndComp In componentCDF.GetCompositors("")
                    If frontEndComp.GetAttribute("Type", Nothing) = "Menu" Then
                        menuName = frontEndComp.GetAttribute("Name", Nothing)
                        mli = New ListItem(menuName, frontEndComp.GetAttribute("Layout", Nothing))
                        cmbMenuList.Items.Add(mli)
                    End If
                Next
            End If

            'Now select the previously saved menu.
            If ComponentDef.IsSelfAttributeExisting("MenuFileToHilite") AndAlso cmbMenuList.Items IsNot Nothing Then
                For Each menuItem In cmbMenuList.Items
                    If menuItem.Text.Equals(ComponentDef.GetSelfAttribute("MenuFileToHilite", Nothing), StringComparison.InvariantCultureIgnoreCase) Then
                        cmbMenuList.SelectedItem = menuItem
                        Exit For
                    End If
                Next
            End If
            ' This runs after the saved menu is selected because it reads
            ' cmbMenuList.SelectedItem. With no match it clears the item list and disables it.
            Me.PopulateMenuItemList()
            'Now highlight the previously saved menu item
            If ComponentDef.IsSelfAttributeExisting("MenuHiliteItem") Then
                For Each menuHighlightItem In cmbMenuHighlightSetting.Items
                    ' MenuHiliteItem holds the button group Name, which is the list item's Value,
                    ' not its display text.
                    If menuHighlightItem.Value.Equals(ComponentDef.GetSelfAttribute("MenuHiliteItem", Nothing), StringComparison.InvariantCultureIgnoreCase) Then
                        cmbMenuHighlightSetting.SelectedItem = menuHighlightItem
                        Exit For
                    End If
                Next
            End If
            'Hide this settings if no menu file is available
            If cmbMenuList.Items Is Nothing OrElse cmbMenuList.Items.Count = 0 Then
                pnlMenuHighlightSettings.Enabled = False
            Else
                pnlMenuHighlightSettings.Enabled = True
            End If
        End Sub

        'Populates the list of menu items in a drop down.
        Private Sub PopulateMenuItemList()
            'Extract the menu Id from the menufile

            Me.cmbMenuHighlightSetting.Enabled = True
            Me.cmbMenuHighlightSetting.Items.Clear()

            ' A blank Value leaves the item list empty, and the check below then disables it.
            If Me.cmbMenuList.SelectedItem IsNot Nothing AndAlso ((CType(cmbMenuList.SelectedItem, ListItem).Value).Trim() <> "") Then
                Dim menuFile As String = CType(cmbMenuList.SelectedItem, ListItem).Value
                Dim menuCDFPath As String
                Dim menuCDFInfo As System.IO.FileInfo
                Dim menuValue As ComponentAttributeGroup
                Dim menuCDF As ComponentDefinition
                Dim menuItemListItem As ListItem

                If IsNothing(menuFile) Then
                    menuFile = ""
                End If
                ' Make it menu cdf path
                'Go from .html or .ascx file to .layout file
                menuFile = menuFile.Replace(".html", ".xml").Replace(".ascx", ".xml")
                menuCDFPath = BinderUIUtils.GetFullPath(Binder.FullLayoutPath, menuFile)

                menuCDFInfo = New System.IO.FileInfo(menuCDFPath)
                menuCDF = Nothing
                If menuCDFInfo.Exists Then
                    menuCDF = New ComponentDefinition(menuCDFPath)
                End If

                If Not menuCDF Is Nothing Then
                    For Each menuValue In menuCDF.GetAttributeGroups().Values
                        ' Only Button groups become highlight choices. The text is their
                        ' "Button-Text" property and the value is their Name. The EndsWith check
                        ' is case-sensitive.
                        If menuValue.GetAttribute("Type", Nothing) = "Button" Then
                            'We do not want the "hilite" types
                            If Not menuValue.GetAttribute("Name", Nothing).EndsWith("Hilited") Then
                                menuItemListItem = New ListItem(menuValue.GetPropertyString("Button-Text", False, Nothing), menuValue.GetAttribute("Name", Nothing))
                                Me.cmbMenuHighlightSetting.Items.Add(menuItemListItem)
                            End If
                        End If
                    Next
                End If
            End If

            If Me.cmbMenuHighlightSetting Is Nothing OrElse Me.cmbMenuHighlightSetting.Items.Count <= 0 Then
                cmbMenuHighlightSetting.Enabled = False
            End If

        End Sub

        'Repopulate the list of menu items in a drop down.
        Private Sub cmbMenuList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMenuList.SelectedIndexChanged
            ' After the user picks a menu, the saved highlight item is reselected only if the new
            ' menu contains it.
            Me.PopulateMenuItemList()
            If ComponentDef.IsSelfAttributeExisting("MenuHiliteItem") Then
                BinderUtils.SetSelectedItemValue(cmbMenuHighlightSetting, ComponentDef.GetSelfAttribute("MenuHiliteItem", Nothing), False)
            End If
        End Sub

        'Put values into cbf
        Friend Overrides Sub SaveBindings(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            ' This reads the current Type attribute, not _oldType. Non-page components save
            ' nothing from this panel.
            If ComponentDef.GetSelfAttribute("Type", Nothing) <> "Page" Then
                ' Only required for pages.
                Return
            End If

            Me.SavePageTitle()


            ' Each master path is written only when it differs from the stored value, and a
            ' missing attribute counts as "". Only then are the explorer refresh and dirty flags
            ' raised, so an empty label over a missing attribute writes nothing.
            If Me.lblMasterPath.Text <> ComponentDef.GetSelfAttribute("MasterLayout", "") Then
                ComponentDef.CreateOrUpdateSelfAttribute("MasterLayout", Me.lblMasterPath.Text)
                Binder.AppExplorerTreeNeedsRefresh = True
                BindingWizard.Instance.CbfIsDirty = True
            End If

            If Me.lblMasterTopPath.Text <> ComponentDef.GetSelfAttribute("TopMasterLayout", "") Then
                ComponentDef.CreateOrUpdateSelfAttribute("TopMasterLayout", Me.lblMasterTopPath.Text)
                Binder.AppExplorerTreeNeedsRefresh = True
                BindingWizard.Instance.CbfIsDirty = True
            End If

            If Me.lblMasterPopupPath.Text <> ComponentDef.GetSelfAttribute("PopupMasterLayout", "") Then
                ComponentDef.CreateOrUpdateSelfAttribute("PopupMasterLayout", Me.lblMasterPopupPath.Text)
                Binder.AppExplorerTreeNeedsRefresh = True
                BindingWizard.Instance.CbfIsDirty = True
            End If

            If Me.lblMasterNewWindowPath.Text <> ComponentDef.GetSelfAttribute("NewWindowMasterLayout", "") Then
                ComponentDef.CreateOrUpdateSelfAttribute("NewWindowMasterLayout", Me.lblMasterNewWindowPath.Text)
                Binder.AppExplorerTreeNeedsRefresh = True
                BindingWizard.Instance.CbfIsDirty = True
            End If

            ' The menu attributes are written whenever a menu is selected, even if unchanged. With
            ' no menu selected, the stored MenuFileToHilite and MenuHiliteItem are left as they
            ' were.
            If cmbMenuList.SelectedItem IsNot Nothing Then
                Dim selItem As ListItem = CType(cmbMenuList.SelectedItem, ListItem)
                ComponentDef.CreateOrUpdateSelfAttribute("MenuFileToHilite", selItem.Text)

                If cmbMenuHighlightSetting.SelectedItem IsNot Nothing Then
                    selItem = CType(cmbMenuHighlightSetting.SelectedItem, ListItem)
                    ComponentDef.CreateOrUpdateSelfAttribute("MenuHiliteItem", selItem.Value)
                End If
            End If
        End Sub

        Private Sub SavePageTitle()
            If Me.ComponentDef Is Nothing Then Return

            If Not Me.ComponentDef.IsCompositorExisting("PageTitle") Then
                Exit Sub
            End If
            'Only when the panel content had been modified we would overide the CDF content
            If Me.PnlPageTitle.Enabled = False Then Exit Sub
            Dim pageCompositor As ComponentAttributeGroup = Me.ComponentDef.GetCompositor("PageTitle", False)
            If rbtnUseText.Checked = True Then
                Dim textValue As New PassthroughValue(Me.txtTextBox.Text, PassThroughValueType.Text)
                ' An empty text box writes nothing, so clearing the box leaves any earlier title
                ' in the CDF.
                If textValue IsNot Nothing AndAlso textValue.Value <> "" Then
                    pageCompositor.CreateOrUpdatePassthroughAttribute("Text", textValue.Value, textValue.Type)
                End If
            Else
                ' With nothing selected in the resource list, whatever is typed in the combo is
                ' stored as the resource key.
                If Me.ResourcePickerDropDownList1.cmbResourceList.SelectedItem IsNot Nothing Then
                    Dim resourceValue As New PassthroughValue(BinderUtils.GetSelectedItemValue(Me.ResourcePickerDropDownList1.cmbResourceList), PassThroughValueType.Resource)
                    pageCompositor.CreateOrUpdatePassthroughAttribute("Text", resourceValue.Value, resourceValue.Type)
                Else
                    Dim resourceValue As New PassthroughValue(Me.ResourcePickerDropDownList1.cmbResourceList.Text, PassThroughValueType.Resource)
                    pageCompositor.CreateOrUpdatePassthroughAttribute("Text", resourceValue.Value, resourceValue.Type)
                End If
            End If
        End Sub


        ''' <summary>
        ''' The check ignores case and matches any text starting with "&lt;title", anywhere in the
        ''' code.
        ''' </summary>
        Private Function IsTitleTagPresent(ByVal fullHtmlCode As String) As Boolean

            If IsNothing(fullHtmlCode) Then
                Return False
            End If

            If StringUtils.InvariantUCase(fullHtmlCode).IndexOf(StringUtils.InvariantUCase("<Title")) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ' returns -1 if no location is found to insert the code.
        Private Function GetLocationToInsertTitleTage(ByVal fullHtmlCode As String) As Integer
            If IsNothing(fullHtmlCode) Then
                Return -1
            End If

            Dim location As Integer = -1

            ' Returns the earlier of "/>" or "</head>" found after "<head". Example:
            ' "<html><head></head>" gives "<head" at 6 and "</head>" at 12, so the result is 12.
            location = StringUtils.InvariantUCase(fullHtmlCode).IndexOf(StringUtils.InvariantUCase("<head"))
            Dim fullTagEndMark As String = "/>"
            Dim tagEndMark As String = "</head>"

            Dim startSearch As Integer = location
            Dim end1Search As Boolean = False

            Dim pos1 As Integer = -1
            Dim pos2 As Integer = -1
            If location >= 0 Then
                pos1 = StringUtils.InvariantUCase(fullHtmlCode).IndexOf(StringUtils.InvariantUCase(fullTagEndMark), location)
                pos2 = StringUtils.InvariantUCase(fullHtmlCode).IndexOf(StringUtils.InvariantUCase(tagEndMark), location)
            End If

            Dim pos As Integer = -1
            If pos1 < 0 Then
                If pos2 > 0 Then
                    pos = pos2
                End If
            Else
                If pos2 < 0 Then
                    If pos1 > 0 Then
                        pos = pos1
                    End If
                Else
                    If pos1 < pos2 Then
                        pos = pos1
                    Else
                        If pos2 < pos1 Then
                            pos = pos2
                        Else ' can't be equal
                            pos = -1
                        End If
                    End If
                End If
            End If

            Return pos
        End Function

        ''' <summary>
        ''' Writes and marks dirty only on a change. VB string comparison treats Nothing as "", so
        ''' setting "" on a missing attribute does nothing.
        ''' </summary>
        Private Sub UpdateSelfAttribute(ByVal attrName As String, ByVal attrVal As String)
            If Me.ComponentDef.GetSelfAttribute(attrName, Nothing) <> attrVal Then
                Me.ComponentDef.CreateOrUpdateSelfAttribute(attrName, attrVal)
                BindingWizard.Instance.CbfIsDirty = True
            End If
        End Sub


        Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnBrowseMaster.Click, btnBrowseTop.Click, btnBrowseNewWindow.Click, btnBrowsePopup.Click

            ' The dialog starts in the application directory, or in its "Master pages" subfolder
            ' when that exists.
            fileLayoutFileSelector.InitialDirectory = SharedUtils.GetApplicationDirectory()
            If System.IO.Directory.Exists(fileLayoutFileSelector.InitialDirectory & "\" & "Master pages") Then
                fileLayoutFileSelector.InitialDirectory &= "\" & "Master pages"
            End If
            fileLayoutFileSelector.Filter = "Master files (*.master)|*.master"
            fileLayoutFileSelector.FilterIndex = 0
            fileLayoutFileSelector.Title = "Select a master file:"
            Dim dlgResult As DialogResult = System.Windows.Forms.DialogResult.None

            dlgResult = fileLayoutFileSelector.ShowDialog()
            ' Every result except Cancel is accepted. The relative path is stored with forward
            ' slashes, and PopulateMenuListInMaster turns them back into backslashes.
            If dlgResult <> System.Windows.Forms.DialogResult.Cancel Then
                Dim layoutFilePath As String = BinderUIUtils.ConvertFullPathToLayoutRelativePath(fileLayoutFileSelector.FileName)
                Dim whichLabel As System.Windows.Forms.Label = Nothing
                If sender Is Me.btnBrowseMaster Then
                    whichLabel = Me.lblMasterPath
                ElseIf sender Is Me.btnBrowseNewWindow Then
                    whichLabel = Me.lblMasterNewWindowPath
                ElseIf sender Is Me.btnBrowsePopup Then
                    whichLabel = Me.lblMasterPopupPath
                ElseIf sender Is Me.btnBrowseTop Then
                    whichLabel = Me.lblMasterTopPath
                End If
                whichLabel.Text = layoutFilePath.Replace("\", "/")
                ' Only the default master supplies the menu list. The other masters just update
                ' their labels.
                If sender Is Me.btnBrowseMaster Then
                    PopulateMenuListInMaster()
                End If
            End If

        End Sub

        Private Sub rbtnUseResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnUseResource.Click
            Me.rbtnUseResource.Checked = True
            Me.txtTextBox.Enabled = False
            Me.ResourcePickerDropDownList1.Enabled = True
        End Sub

        Private Sub rbtnUseText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnUseText.Click
            Me.rbtnUseText.Checked = True
            Me.txtTextBox.Enabled = True
            Me.ResourcePickerDropDownList1.Enabled = False
        End Sub

    End Class

End Namespace
