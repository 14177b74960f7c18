' Provides the wizard step where the user picks a panel type from a tree with "Web" and "Mobile"
' headings. InitializeUI rebuilds the tree from PageBuilderWizardDialog.PanelList. It marks styles
' that the table definition does not allow with " **" and reveals the primary-key controls.
' Selecting a node pushes that style into the ConfigureWizard and resets the column and filter
' lists, and GetTemplate supplies the matching thumbnail. OnValidateStep refuses to move on for an
' unlicensed style, a missing selection or a style that needs a primary key. It also asks the user
' to confirm a panel/page size mismatch and stores the confirmed panel type in
' _previousPanelMismatchConfirmation so the same question isn't asked again.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms


Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Tools
Imports BaseClasses.Configuration


Namespace DesignerUI

Class ConfigureWizardTypeStep
    Inherits TypeStep


    ''' <summary>
    ''' Has the user been prompted to confirm a panel / page type mismatch?
    ''' </summary>
    Dim _previousPanelMismatchConfirmation As String = ""

    ''' <summary>
    ''' Strongly-typed version of base.CurrentWizard.
    ''' </summary>
    Private ReadOnly Property ConfigureWizard() As ConfigureWizard
        Get
            ' The cast throws if the base wizard is not a ConfigureWizard, so this step only works
            ' inside that wizard.
            Return CType(CurrentWizard, ConfigureWizard)
        End Get
    End Property

    ''' <summary>
    ''' The tree is cleared first, so the method can run again (as the primary-key button does)
    ''' without duplicating nodes. MyBase.InitializeUI runs last, after the nodes and the selection
    ''' are in place.
    ''' </summary>
    Friend Overrides Sub InitializeUI()
        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        trPanelTypes.Nodes.Clear()

        Dim xmlTableDef As XmlTableDefinition = GetLinkedOrUnlinkedTableDef(ConfigureWizard._tableName, dlg.CurrentDBConnection)
        ' This flag decides both whether the Mobile heading is added and whether any mobile style
        ' is kept at all.
        Dim mobileStartPageExist As Boolean = DesignerTreeView.HasMobileStartPage()


        Dim mobilePage As System.Windows.Forms.TreeNode = Nothing

        Dim desktopPage As System.Windows.Forms.TreeNode = Nothing

        ' Medium is the default when no design page is open, so the first Web style gets
        ' preselected.
        Dim currentPageDeviceSizeEnum As Constants.DeviceSizeEnum = Constants.DeviceSizeEnum.Medium
        Dim firstMobilePageNode As TreeNode = Nothing
        Dim firstDesktopPageNode As TreeNode = Nothing

        Dim form As Main.MainForm = Main.MainForm.Instance
        If form IsNot Nothing AndAlso form.CurrentDesignAndPreviewPage IsNot Nothing Then
            currentPageDeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(form.objTreeView.CurrentSelectedNode.Tag.ToString, True)
        End If
        'Add Desktop heading
        desktopPage = New System.Windows.Forms.TreeNode("Web")
        trPanelTypes.Nodes.Add(desktopPage)

        'Add Mobile heading
        mobilePage = New System.Windows.Forms.TreeNode("Mobile")
        ' The Mobile node is always created so later code can fill and expand it. It is only shown
        ' when a mobile start page exists and the panel group is not Workflow.
        If mobileStartPageExist AndAlso Me.ConfigureWizard.PanelGroup <> ReportFormTab.PanelGroupingType.Workflow Then
            trPanelTypes.Nodes.Add(mobilePage)
        End If

        Dim panelstyle As ToolBoxStyle
        For Each panelstyle In dlg.PanelList
            Dim style As System.Windows.Forms.TreeNode = Nothing
            Dim dispName As String
            dispName = panelstyle.displayname
            If panelstyle IsNot Nothing AndAlso Not LicenseFeatures.PanelDragDropEnabled(panelstyle.displayname) Then
                Dim message As String = LicenseFeatures.PanelDragDropLevelRequired(panelstyle.displayname)
            End If
            ' A style the table definition does not allow is still listed, but with a " **"
            ' suffix, and the primary-key label and button are shown. They stay visible until the
            ' button handler hides them.
            If (BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(xmlTableDef, panelstyle.name)) Then
                style = New System.Windows.Forms.TreeNode(dispName)
            Else
                style = New System.Windows.Forms.TreeNode(dispName & " **")
                lblPrimaryKey.Visible = True
                btnPrimaryKey.Visible = True
            End If

            ' The Tag holds the internal style name. OnValidateStep, GetTemplate and AfterSelect
            ' all find the ToolBoxStyle again by comparing this Tag with ToolBoxStyle.name.
            style.Tag = panelstyle.name
            ' A style counts as mobile when its display name contains "Mobile", and the test is
            ' case-sensitive. Mobile styles are dropped entirely when no mobile start page exists.
            If dispName.Contains("Mobile") Then
                If mobileStartPageExist Then
                    mobilePage.Nodes.Add(style)
                    If (IsNothing(firstMobilePageNode)) Then
                        firstMobilePageNode = style
                    End If

                End If
            Else
                'sort the Gallery panel to the top
                If panelstyle.name.IndexOf("Gallery") >= 0 Then
                    desktopPage.Nodes.Insert(0, style)
                    firstDesktopPageNode = style
                Else
                    desktopPage.Nodes.Add(style)
                End If
                If (IsNothing(firstDesktopPageNode)) Then
                    firstDesktopPageNode = style
                End If
            End If


        Next

        desktopPage.ExpandAll()
        If Not IsNothing(mobilePage) Then
            mobilePage.ExpandAll()
        End If

        ' On a Small page the first mobile style is selected. If no mobile style was added,
        ' firstMobilePageNode is Nothing and nothing is selected.
        If currentPageDeviceSizeEnum = Constants.DeviceSizeEnum.Small Then
            trPanelTypes.SelectedNode = firstMobilePageNode
        Else
            trPanelTypes.SelectedNode = firstDesktopPageNode
        End If

        ' Despite its name, this flag records whether the Mobile heading ended up with no
        ' children. An empty Mobile heading is then removed from the tree.
        Dim mobileStartPageHasNoDesktopPage As Boolean = False
        Dim rootCategory As TreeNode
        For Each rootCategory In trPanelTypes.Nodes
            If rootCategory.Text = "Mobile" AndAlso IsNothing(rootCategory.FirstNode) Then
                mobileStartPageHasNoDesktopPage = True
                Exit For
            End If
        Next

        If mobileStartPageHasNoDesktopPage Then
            trPanelTypes.Nodes.Remove(mobilePage)
        End If
        MyBase.InitializeUI()

    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: license, then selection, then primary key, then device-size
    ''' mismatch. The first failure sets e.Cancel and returns, so the user sees at most one message
    ''' per attempt.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim CurrentPanelType As String = Nothing
        If Not IsNothing(trPanelTypes.SelectedNode) Then
            CurrentPanelType = CStr(trPanelTypes.SelectedNode.Tag)
        End If

        Dim styleName As ToolBoxStyle = Nothing
        For Each styleName In PageBuilderWizardDialog.Instance.PanelList
            If styleName.name = CurrentPanelType Then
                Exit For
            End If
        Next

        ' A license failure only shows the feature message and cancels. Unlike the later checks,
        ' it neither clears ShouldValidate nor jumps back to this step.
        If styleName IsNot Nothing AndAlso Not LicenseFeatures.PanelDragDropEnabled(styleName.displayname) Then
            LicenseManager.ShowFeatureMessage(styleName.displayname)

            e.Cancel = True
            Return
        End If

        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim xmlTableDef As XmlTableDefinition = GetLinkedOrUnlinkedTableDef(ConfigureWizard._tableName, dlg.CurrentDBConnection)

        ' Heading nodes carry no Tag, and CStr(Nothing) gives Nothing. Selecting "Web" or "Mobile"
        ' therefore lands here the same way as having no selection.
        If IsNothing(trPanelTypes.SelectedNode) OrElse IsNothing(CurrentPanelType) Then
            e.Cancel = True
            Me.ShouldValidate = False

            CurrentWizard.JumpToStep(Me)
            MessageBox.Show(PageBuilderWizardDialog.Instance, "Please select a panel type.", "No Panel Type Selected", MessageBoxButtons.OK)
            trPanelTypes.Focus()
            Return
        End If

        ' This is the same test InitializeUI uses to add the " **" suffix, so only those marked
        ' styles are rejected here.
        If Not BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(xmlTableDef, CurrentPanelType) Then
            e.Cancel = True
            Me.ShouldValidate = False

            CurrentWizard.JumpToStep(Me)
            MessageBox.Show(PageBuilderWizardDialog.Instance, "The selected panel type requires a primary key.", "Panel Type Requires Primary Key", MessageBoxButtons.OK)
            trPanelTypes.Focus()
            Return
        End If


        Dim form As Main.MainForm = Main.MainForm.Instance
        ' The size check only runs while a design page is open. The page size comes from the
        ' selected designer tree node, just as in InitializeUI.
        If form IsNot Nothing AndAlso form.CurrentDesignAndPreviewPage IsNot Nothing Then
            'Gets the current page from the query param. 
            Dim currentPageDeviceSizeEnum As Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize _
                  (form.objTreeView.CurrentSelectedNode.Tag.ToString, True)
            Dim panelDeviceSizeEnum As Constants.DeviceSizeEnum = Constants.DeviceSizeEnum.Medium
            If Not IsNothing(Me.ConfigureWizard.CurrentPanelControl) Then
                panelDeviceSizeEnum = ConfigureWizard.CurrentPanelControl.DeviceSizeEnum
            End If
            'If wizard is already initialized and current panel types equal to previous panel types that user selected 
            'in this wizard, then the user has already gone through the checking on the device sizes, should skip the checking. 
            If (panelDeviceSizeEnum <> currentPageDeviceSizeEnum) AndAlso Not _
            Me.ConfigureWizard.CurrentPanelControl.PanelType.Equals(_previousPanelMismatchConfirmation) Then

                ' A Small panel on a larger page gets the "mobile panel on a Web page" wording.
                ' Any other mismatch gets the reverse wording.
                If panelDeviceSizeEnum = Constants.DeviceSizeEnum.Small Then
                    If System.Windows.Forms.MessageBox.Show(PageBuilderWizardDialog.Instance, "You are attempting to add a mobile panel onto a full-size Web page." _
                          & " OK to do so?", "Panel-Page Size Conflict", MessageBoxButtons.OKCancel) _
                          <> Windows.Forms.DialogResult.OK Then
                        ' Cancelling leaves _previousPanelMismatchConfirmation unchanged, so the
                        ' next attempt asks again.
                        e.Cancel = True
                        Me.ShouldValidate = False

                        CurrentWizard.JumpToStep(Me)
                        trPanelTypes.Focus()
                        Return
                    Else
                        'Remember the fact that the user has been prompted about this mismatch instance.
                        _previousPanelMismatchConfirmation = Me.ConfigureWizard.CurrentPanelControl.PanelType
                    End If
                Else
                    If System.Windows.Forms.MessageBox.Show(PageBuilderWizardDialog.Instance, "You are attempting to add a full-size Web panel onto a mobile page." _
                          & " The full-size page may not work well in a small mobile environment." _
                          & " OK to do so?", "Panel-Page Size Conflict", MessageBoxButtons.OKCancel) _
                          <> Windows.Forms.DialogResult.OK Then
                        e.Cancel = True
                        Me.ShouldValidate = False

                        CurrentWizard.JumpToStep(Me)
                        trPanelTypes.Focus()
                        Return
                    Else
                        'Remember the fact that the user has been prompted about this mismatch instance.
                        _previousPanelMismatchConfirmation = Me.ConfigureWizard.CurrentPanelControl.PanelType
                    End If
                End If


            End If
        End If

    End Sub

    Private Sub trPanelTypes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles trPanelTypes.DoubleClick
        ' A double-click jumps straight to the step named "StyleStep".
        CurrentWizard.JumpToStepByName("StyleStep")
    End Sub

    ''' <summary>
    ''' The method maps the selected node's style to a template by display name, with "Add Table"
    ''' rewritten to "Edit Table". If that fails, it retries with every space in the original
    ''' display name replaced by "able ", so "Show Record" becomes "Showable Record".
    ''' </summary>
    Friend Function GetTemplate() As PanelTemplate
        Dim CurrentPanelType As String = Nothing
        If Not IsNothing(trPanelTypes.SelectedNode) Then
            CurrentPanelType = CStr(trPanelTypes.SelectedNode.Tag)
        End If

        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim template As PanelTemplate = Nothing
        Dim foundTemplate As Boolean = False
        Dim panelstyle As ToolBoxStyle = Nothing

        For Each panelstyle In PageBuilderWizardDialog.Instance.PanelList
            If panelstyle.name = CurrentPanelType Then
                Exit For
            End If
        Next

        Dim Displayname As String = panelstyle.displayname


        If Displayname = "Add Table" Then Displayname = "Edit Table"

        For Each template In dlg.TemplateList
            If template.DisplayName = Displayname Then
                foundTemplate = True
                Exit For
            End If
        Next

        If Not foundTemplate Then
            For Each template In dlg.TemplateList
                ' The fallback works on panelstyle.displayname, not on the rewritten Displayname,
                ' so "Add Table" is tried here as "Addable Table".
                If template.DisplayName = panelstyle.displayname.Replace(" ", "able ") Then
                    foundTemplate = True
                    Exit For
                End If
            Next
        End If

        Return template
    End Function

    ''' <summary>
    ''' On success the table gets a virtual primary key on the current connection. The wizard data
    ''' and structures are then refreshed, and InitializeUI is rerun so the " **" marks are
    ''' recomputed; it shows the controls again if some style is still not allowed. Focus goes back
    ''' to the tree either way.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrimaryKey.Click
        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim connections As DatabaseConnection() = New DatabaseConnection() {dlg.CurrentDBConnection}
        If TableHandler.AddNewVirtualPrimaryKey(connections, Me.ConfigureWizard._tableName) Then
            CurrentWizard.RefreshCBF()
            Me.lblPrimaryKey.Visible = False
            btnPrimaryKey.Visible = False
            Me.CurrentWizard.InitializeWizardStructures()
            Me.InitializeUI()
        End If
        trPanelTypes.Focus()
    End Sub

    ''' <summary>
    ''' Every selection resets the wizard's panel state. It sets the style, name and panel type,
    ''' reinitialises the page definition, clears ColumnDefs and FilterList, and rebuilds the
    ''' structures. Column and filter choices made in later steps are therefore lost when the
    ''' selection changes.
    ''' </summary>
    Private Sub trPanelTypes_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles trPanelTypes.AfterSelect
        Dim panelType As String

        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        If IsNothing(trPanelTypes.SelectedNode) Then
            Exit Sub
        End If

        Dim objNode As System.Windows.Forms.TreeNode
        objNode = CType(trPanelTypes.SelectedNode, TreeNode)
        panelType = CStr(objNode.Tag)

        Dim styleName As ToolBoxStyle = Nothing


        For Each styleName In PageBuilderWizardDialog.Instance.PanelList
            If styleName.name = panelType Then
                Exit For
            End If
        Next

        If Not IsNothing(styleName) Then


            Dim template As PanelTemplate = GetTemplate()

            If Not IsNothing(template) Then
                ' When no template is found, the previous thumbnail stays on screen.
                pbxThumbnail.Image = template.Thumbnail
            End If

            Me.ConfigureWizard.CurrentPanelStyle = styleName.defaultvalue
            Me.ConfigureWizard.CurrentPanelName = styleName.displayname
            Me.ConfigureWizard._panelInfo.panelType = styleName.name
            Me.ConfigureWizard.InitializePageDef()

            dlg.ColumnDefs.Clear()
            dlg.FilterList.Clear()

            Me.ConfigureWizard.InitializeWizardStructures()
            ' The table configuration steps are re-enabled only after the wizard structures have
            ' been rebuilt for the new style.
            CurrentWizard.EnableTableConfigurationSteps()
        End If

    End Sub

End Class

End Namespace
