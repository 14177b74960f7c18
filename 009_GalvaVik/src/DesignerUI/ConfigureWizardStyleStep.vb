' Shows the panel-style options for the wizard's current panel in a property grid and writes the
' chosen values back onto that panel control. ResetUpPropertyTable builds the option table for a
' style from the application settings and fills it from a freshly populated prototype panel.
' OnShowStep and OnValidateStep rebuild that table only when CurrentPanelStyle differs from
' LastRefreshedPanelStyle. OnValidateStep then applies the grid to CurrentPanelControl: it merges
' buttons from the prototype, reusing existing ones by action type and creating the rest through
' PopulatebtnFrmProtoType, and then sets paging, header, layout and style. Layout values
' snapshotted earlier are compared at the end, and any change resets the page definition and field
' step and reruns validation.
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.PageBuilderStyleletFilter
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Utils
Imports GalvaVik.Logging
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.ScriptExecution

Namespace DesignerUI
''' <summary>
''' Wizard step that takes propTbl, PropertySheet, GrayOutOptions and GetButtonValueTable from
''' StyleStep and overrides its table-building hooks. The owning ConfigureWizard holds the panel
''' being edited, the current panel style and the current field direction.
''' </summary>
Friend Class ConfigureWizardStyleStep
Inherits StyleStep

    ''' <summary>
    ''' Casts the hosting wizard with CType, so this step only works inside a ConfigureWizard; any
    ''' other wizard type raises InvalidCastException on first access.
    ''' </summary>
    Private ReadOnly Property ConfigureWizard() As ConfigureWizard
        Get
            Return CType(Me.CurrentWizard, ConfigureWizard)
        End Get
    End Property

    ' Used to store the label of the last refreshed panel style. This will be used to
    ' determine if the style has changed in "Validate" and the UI must be refreshed.
    ' This can't be stored in CurrentPanelStyle since the user could be going forwards
    ' or backwards in the page list and we need to know if we need to update the panel
    ' dialog.  
    Private _lastRefreshedPanelStyle As String = ""

    ''' <summary>
    ''' Set in InitializeUIControls from the style option group whose name equals the wizard's
    ''' current panel style, paired with that group's display name.
    ''' </summary>
    Private selectedPayload As Payload
    ''' <summary>
    ''' Snapshot of the panel type, table layout, record layout and field direction as of the last
    ''' check. OnValidateStep compares the panel against these to decide whether the page definition
    ''' must be rebuilt. The panel type starts empty and InitializeUIControls does not take it, so
    ''' the first validation of a panel with a non-empty PanelType counts as a change.
    ''' </summary>
    Private previousPanelType As String = ""
    Private previousTableLayoutType As TableFieldsLayoutType = TableFieldsLayoutType.Automatic
    Private previousRecordLayoutType As FieldsLayoutType = FieldsLayoutType.Automatic
    Private previousFieldDirection As PageDefinitionPopulator.FieldDirection = PageDefinitionPopulator.FieldDirection.Across

    ''' <summary>
    ''' Shorthand for the wizard's panel being configured, used for the layout snapshot, the
    ''' ShowManyToMany child test in ResetUpPropertyTable and the change check at the end of
    ''' OnValidateStep.
    ''' </summary>
    Private ReadOnly Property CurrentPanelControl() As PanelControl
        Get
            Return ConfigureWizard.CurrentPanelControl
        End Get
    End Property

    ' Initialize the initial values for the controls based on the current state.
    Protected Overrides Sub InitializeUIControls()
        ' This is the needed to get the current PanelStyle choosed in the CreateWizard flow. 
        Dim settings As AppwizardOptions = AppwizardOptions.GetFromXML

        ' Takes the first option group named NewPageOptions. If there is none, page stays Nothing
        ' and GetFromPageName and GetFromStyleName return empty strings for it.
        Dim page As GalvaVik.Designer.OptionGroup = Nothing
        For Each group2 As OptionGroup In settings.optiongroup
            If group2.name = "NewPageOptions" Then
                page = group2
                Exit For
            End If
        Next

        ' We need to get the panelstyle choose by user in "Wizard_CreatePage" and initialize the RadioButton for the same.
        For Each Panel As ToolBoxStyle In PageBuilderWizardDialog.Instance.PanelList
            Dim Panelstylename As String = Panel.defaultvalue
            For Each grp As OptionGroup In settings.style
                If Panelstylename = grp.name Then
                    ' A toolbox panel is matched to a style option group by its defaultvalue, and
                    ' only the group that is also the wizard's current style is loaded; every
                    ' other style is skipped.
                    If (grp.name = Me.ConfigureWizard.CurrentPanelStyle) Then
                        ' Extract page/panel style name out of the current configuration
                        Dim pageName As String = GetFromPageName(page, grp.name)
                        Dim styleName As String = GetFromStyleName(page, grp.name)
                        ' Keeps the matched group with its display name, then rebuilds the
                        ' property grid for that style so the grid reflects the style chosen
                        ' earlier in the wizard.
                        selectedPayload = New Payload(grp, grp.displayname)
                        ResetUpPropertyTable(grp.name)
                    End If
                End If
            Next
        Next
        ' Baseline for the change check at the end of OnValidateStep. It is taken after the grid
        ' is rebuilt, so later edits are compared against what the panel had when the step was
        ' initialised.
        previousTableLayoutType = Me.CurrentPanelControl.TableFieldsLayout
        previousRecordLayoutType = Me.CurrentPanelControl.FieldsLayout
        previousFieldDirection = ConfigureWizard.CurrentFieldDirection
    End Sub

    ''' <summary>
    ''' Overriding OnShowStep in ConfigureWizardStyleStep 
    ''' OnShowStep method called when previous button is clicked.Updaing the property table with previosly selected value.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        ' The base handler has already run. The grid is rebuilt and the layout snapshot retaken
        ' only when the style changed since the last refresh, so returning to this step with the
        ' same style keeps the user's edits.
        If ConfigureWizard.CurrentPanelStyle <> LastRefreshedPanelStyle Then
            SetUpPropertyTable()
            InitializeUIControls()
        End If
        ' Recorded even when nothing was rebuilt, so the next show or validation compares against
        ' the style now displayed.
        LastRefreshedPanelStyle = ConfigureWizard.CurrentPanelStyle
    End Sub

    ''' <summary>
    ''' Setting this to anything other than the wizard's CurrentPanelStyle, such as an empty string,
    ''' forces the next OnShowStep or OnValidateStep to rebuild the grid. OnValidateStep uses the
    ''' same trick on the field step's own property.
    ''' </summary>
    Friend Property LastRefreshedPanelStyle() As String
        Get
            Return _lastRefreshedPanelStyle
        End Get
        Set(ByVal Value As String)
            _lastRefreshedPanelStyle = Value
        End Set
    End Property

    ' Gets the display name given the stylename
    Private Function GetDisplayNameForStyle(ByVal optiongroup As OptionGroup, ByVal stylename As String) As String
        ' Depth-first search of the option tree for the group that lists stylename among its panel
        ' styles; a null group yields an empty string.
        If optiongroup Is Nothing Then
            Return ""
        End If
        Dim result As String
        ' See if the current option group has the current style name
        If Not optiongroup.panelstyle Is Nothing Then
            For Each panelstyle As PanelStyle In optiongroup.panelstyle
                If panelstyle.stylename = stylename Then
                    result = optiongroup.displayname
                    For Each child As OptionGroup In optiongroup.optiongroup
                        If child.name = panelstyle.stylename Then
                            ' The result is the group's display name followed by "; " and the
                            ' display name of each child group named after the style. For example,
                            ' a group shown as "List" with such a child shown as "Compact" gives
                            ' "List; Compact".
                            result &= "; " & child.displayname
                        End If
                    Next
                    Return result
                End If
            Next
        End If

        ' Recurse through the children
        If Not optiongroup.optiongroup Is Nothing Then
            For Each group As OptionGroup In optiongroup.optiongroup
                Dim childResult As String
                childResult = GetDisplayNameForStyle(group, stylename)
                ' A child that finds nothing returns Nothing or "". VB string comparison treats
                ' Nothing as equal to "", so both count as not found and the search moves on to
                ' the next child.
                If childResult <> "" Then
                    Return childResult
                End If
            Next
        End If
        ' Returns Nothing rather than "" when this subtree has no match; callers comparing with ""
        ' treat both the same way.
        Return Nothing
    End Function

    ' Return the display name of the panel style (name of the page)
    Private Function GetFromPageName(ByVal optiongroup As OptionGroup, ByVal stylename As String) As String
        Dim result As String
        If optiongroup Is Nothing Then
            Return ""
        End If
        ' See if the current option group has the current style name
        If Not optiongroup.panelstyle Is Nothing Then
            For Each panelstyle As PanelStyle In optiongroup.panelstyle
                ' Unlike GetDisplayNameForStyle, a match here also needs a child group named after
                ' the style. A panel style without such a child is passed over, and the search
                ' continues into the children.
                If panelstyle.stylename = stylename Then
                    result = optiongroup.displayname
                    For Each child As OptionGroup In optiongroup.optiongroup
                        If child.name = panelstyle.stylename Then
                            ' Only the group's own display name is returned, which is the first
                            ' part of the "group; child" text GetDisplayNameForStyle would build.
                            Return result
                        End If
                    Next
                End If
            Next
        End If

        ' Recurse through the children
        If Not optiongroup.optiongroup Is Nothing Then
            For Each group As OptionGroup In optiongroup.optiongroup
                Dim childResult As String
                childResult = GetFromPageName(group, stylename)
                If childResult <> "" Then
                    Return childResult
                End If
            Next
        End If
        Return ""
    End Function

    ' Return the display name of the style (from the current panel label)
    Private Function GetFromStyleName(ByVal optiongroup As OptionGroup, ByVal stylename As String) As String
        Dim result As String
        If optiongroup Is Nothing Then
            Return ""
        End If
        ' See if the current option group has the current style name
        If Not optiongroup.panelstyle Is Nothing Then
            For Each panelstyle As PanelStyle In optiongroup.panelstyle
                If panelstyle.stylename = stylename Then
                    result = optiongroup.displayname
                    For Each child As OptionGroup In optiongroup.optiongroup
                        If child.name = panelstyle.stylename Then
                            ' Returns the child's display name, the second part of that text,
                            ' under the same match rule as GetFromPageName.
                            Return child.displayname
                        End If
                    Next
                End If
            Next
        End If

        ' Recurse through the children
        If Not optiongroup.optiongroup Is Nothing Then
            For Each group As OptionGroup In optiongroup.optiongroup
                Dim childResult As String
                childResult = GetFromStyleName(group, stylename)
                If childResult <> "" Then
                    Return childResult
                End If
            Next
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Setting the PropertyTable value with the buttons selected by user 
    ''' in BuildColumn
    ''' </summary>
    Protected Overrides Sub MapCurrentPanelValue()
        Dim mappings As New Hashtable()
        'Set all YESNOENUM values to Yes initially
        For Each spec As PropertySpec In CType(propTbl, PropertyBag).Properties
            ' Every Yes/No property starts at Yes, so a button option with no matching button on
            ' the panel shows Yes. Type.GetType returns Nothing for a name it cannot resolve,
            ' which never equals YESNOEnum, so such specs are left alone.
            If Type.GetType(spec.TypeName) Is GetType(YESNOEnum) Then
                spec.Value = YESNOEnum.Yes
            End If
        Next

        If Not (IsNothing(Me.ConfigureWizard.CurrentPanelControl)) Then
            For Each button As ButtonControl In Me.ConfigureWizard.CurrentPanelControl.Buttons
                ' Button options are keyed by the ButtonActionType name. A button with no matching
                ' entry is ignored; a matching entry shows Yes or No according to IsShown.
                Dim propSpec As PropertySpec = Me.propTbl(button.ButtonActionType.ToString())
                If (Not (IsNothing(propSpec))) Then
                    propSpec.Value = PropertyTable.getYesNoValue(button.IsShown)
                End If
            Next
        End If

        If (Not (IsNothing(Me.propTbl("HasColumnHeaders")))) Then
            ' These reads use CurrentPanelControl without the null check used for the buttons
            ' above, so the method expects the wizard to have a current panel.
            Me.propTbl("HasColumnHeaders").Value = PropertyTable.getYesNoValue(Me.ConfigureWizard.CurrentPanelControl.HasColumnHeaders)
        End If

        If (Not (IsNothing(Me.propTbl("HasPagination")))) Then
            Me.propTbl("HasPagination").Value = PropertyTable.getYesNoValue(Me.ConfigureWizard.CurrentPanelControl.HasPagination)
        End If

        If (Not (IsNothing(Me.propTbl("HasPanelHeader")))) Then
            Me.propTbl("HasPanelHeader").Value = PropertyTable.getYesNoValue(Me.ConfigureWizard.CurrentPanelControl.HasPanelHeader)
        End If

        If (Not (IsNothing(Me.propTbl("HasRowSelectionCheckbox")))) Then
            Me.propTbl("HasRowSelectionCheckbox").Value = PropertyTable.getYesNoValue(Me.ConfigureWizard.CurrentPanelControl.HasRowSelectionCheckbox)
        End If

        If (Not (IsNothing(Me.propTbl("PageSize")))) Then
            Me.propTbl("PageSize").Value = Me.ConfigureWizard.CurrentPanelControl.PageSize
        End If

        ' Written with no existence check, so every table this method is called on must contain a
        ' PanelStyle entry.
        Me.propTbl("PanelStyle").Value = Me.ConfigureWizard.CurrentPanelControl.PanelStyle.ToString()
    End Sub

    ''' <summary>
    ''' Generating a button object based on value of a button passed as a parameter.
    ''' We are directly making a copy of value set, insteading of throwing button protype values
    ''' </summary>
    ''' <param name="btnProtoType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function PopulatebtnFrmProtoType(ByVal btnProtoType As ButtonControl, ByVal Panel As PanelControl, ByVal tableDefinition As XmlTableDefinition, Optional ByVal updateMD As Boolean = True, Optional ByVal ParentName As String = "") As ButtonControl
        Dim btn As New ButtonControl
        Dim panelFieldNameList As New ArrayList
        Dim qyFieldNameList As New ArrayList
        Dim queryOnLinkF As Boolean = False
        ' Check if the panelname selected  has query on field
        ' If yes then set the Onkfrecord as specify columns
        Dim dataT As XmlTableDefinition = tableDefinition
        ' For each panel query whose left side has a suffix and whose right side has a prefix, the
        ' right prefix becomes a panel field name. Every table column with a foreign key to
        ' ParentName is also added as a query field.
        If Not Panel Is Nothing AndAlso Not IsNothing(Panel.Querys) AndAlso Panel.Querys.Count > 0 Then
            For Each query As QueryType In Panel.Querys
                If Not IsNothing(query.LeftQueryContent) AndAlso Not IsNothing(query.RightQueryContent) _
                 AndAlso Not IsNothing(query.LeftQueryContent.Suffix) AndAlso Not IsNothing(query.RightQueryContent.Prefix) Then
                    panelFieldNameList.Add(query.RightQueryContent.Prefix)
                    For Each col As SchemaManagement.ColumnDefinition In dataT.GetColumns
                        If col.ForeignKeyTable = ParentName AndAlso Not col.ForeignKey Is Nothing Then
                            qyFieldNameList.Add(col.DisplayName)
                        End If
                    Next
                End If
            Next
        End If

        ' queryOnLinkF tells PopulateButtonProperties that at least one linking column was found.
        ' With no queries, or a ParentName that no foreign key targets, it stays False.
        If qyFieldNameList.Count > 0 Then
            queryOnLinkF = True
        End If


        btn.IsShown = btnProtoType.IsShown
        btn.ButtonActionType = btnProtoType.ButtonActionType
        btn.CausesValidation = btnProtoType.CausesValidation
        btn.CommandName = btnProtoType.CommandName
        btn.Consumers = btnProtoType.Consumers
        btn.RedirectURL = btnProtoType.RedirectURL
        ' Consumer keywords are compared case-insensitively and replaced by concrete targets: PAGE
        ' becomes "page", CONTROL becomes the panel name, and CONTROLROW becomes the panel name
        ' plus "Row". For a panel named "PanelList1", CONTROLROW gives "PanelList1Row"; any other
        ' value is kept as copied.
        Select Case BaseClasses.Utils.StringUtils.InvariantUCase(btn.Consumers)
            Case "PAGE"
                btn.Consumers = "page"
            Case "CONTROL"
                btn.Consumers = Panel.Name
            Case "CONTROLROW"
                btn.Consumers = Panel.Name & "Row"
        End Select
        ' Called after RedirectURL and Consumers are set from the prototype, so the StyleStep
        ' helper works on the copied values.
        StyleStep.SetUpRedirectURL(btn, dataT, "")
        btn.FieldName = btnProtoType.FieldName
        btn.ImageURL = btnProtoType.ImageURL
        btn.Index = btnProtoType.Index
        ' The name is not copied from the prototype: it is built from the action type and passed
        ' through the wizard's GetUniqueName together with updateMD.
        btn.Name = Me.ConfigureWizard.GetUniqueName(PageDefinitionPopulator.GetButtonName(btnProtoType.ButtonActionType), updateMD)

        btn.Onmouseout = btnProtoType.Onmouseout
        btn.Onmouseover = btnProtoType.Onmouseover
        ' Panel is read here and below without a null check, so a Panel is required even though
        ' the query scan above tolerates Nothing.
        btn.ParentName = Panel.Name
        btn.TableName = dataT.TableName
        btn.ToolTip = btnProtoType.ToolTip

        ' Table- and device-specific settings are filled in last, after every copied field, using
        ' the field lists gathered from the panel queries.
        PageDefinitionPopulator.PopulateButtonProperties(btn, dataT, Panel.DeviceSizeEnum, panelFieldNameList, qyFieldNameList, queryOnLinkF, "")
        Return btn
    End Function

    Protected Overrides Sub SetUpPropertyTable()
        ' Always rebuilds for the wizard's current style, whereas InitializeUIControls calls
        ' ResetUpPropertyTable directly with the style name it matched.
        ResetUpPropertyTable(ConfigureWizard.CurrentPanelStyle)
    End Sub

    Private Sub ResetUpPropertyTable(ByVal styleName As String)

        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        Dim appInfoSettings As AppInfoSettings = AppInfoSettings.Current
        Dim appInfoSettingsCopy As AppInfoSettings = AppInfoSettings.GetClone(AppInfoSettings.Current)

        Dim panelPath As String = AppInfoSettings.Current.GetPanelOptionPath(styleName)
        Dim pagePath As String = AppInfoSettings.Current.GetPageOptionPath(panelPath)

        ' The option group comes from the GetClone result rather than from AppInfoSettings.Current
        ' directly. Its key is NewPageOptions/ followed by the panel path resolved from the style
        ' name; the page path is resolved from that panel path.
        propTbl = appInfoSettingsCopy.GetOptionGroup("NewPageOptions/" & panelPath)

        propTbl = FilterUnwantedProperty(propTbl)

        ' If filtering leaves nothing, the method returns early and the property sheet keeps
        ' whatever object it showed before.
        If propTbl Is Nothing Then
            Return
        End If

        ' NOTE: This maps only those options that are specific to Gallery panel style or to
        ' Gallery with overlaid text panel style.
        If styleName = StyleNameEnum.ShowGallery.ToString() _
        OrElse styleName = StyleNameEnum.ShowGallerywithOverlaidText.ToString() Then
            ' Only the two gallery styles get the extra style-specific filter; all other styles
            ' keep the table as filtered above.
            propTbl = FilterStyleSpecificProperty(propTbl, styleName)
        End If

        ' The prototype for the style supplies the device size. PopulateParentPanelControl builds
        ' a full panel from it, using a new empty Hashtable, the dialog's schema and table, and
        ' the wizard's current field direction, and that panel's values fill the grid below.
        Dim panelPrototypeForDeviceSize As PanelControl = DesignerUI.PageBuilder.PageUtils.GetPanelProtoTypeForStyle(styleName)
        Dim prototypePanel As PanelControl = PageDefinitionPopulator.PopulateParentPanelControl( _
                                                dlg.SchemaManager, New Hashtable(), _
                                                panelPrototypeForDeviceSize, panelPath, pagePath, _
                                                dlg.TableDefinition, "", panelPrototypeForDeviceSize.DeviceSizeEnum, _
                                                ConfigureWizard.CurrentFieldDirection)

        If (Not (IsNothing(propTbl("TableButtons")))) Then
            Dim tableButtonsPropTbl As PropertyTable = propTbl("TableButtons").Value
            ' On large-device panels, only button options with no value yet are set to No, so
            ' existing values are kept. On other sizes every option is reset to No. In both cases
            ' the prototype's buttons then override the entries they match.
            If prototypePanel.DeviceSizeEnum = Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                For Each propertySpec As PropertySpec In CType(tableButtonsPropTbl, PropertyBag).Properties
                    If (IsNothing(propertySpec.Value)) OrElse (propertySpec.Value.ToString().Equals("")) Then
                        'Only set to No when the button state is not set (using Add Column flow, this wouldn't happen)
                        propertySpec.Value = "No"
                    End If
                Next
            Else
                For Each propertySpec As PropertySpec In CType(tableButtonsPropTbl, PropertyBag).Properties
                    propertySpec.Value = "No"
                Next
            End If
            If (Not (IsNothing(prototypePanel.Buttons))) Then
                ' Each prototype button with a matching entry sets that entry to Yes or No from
                ' IsShown; prototype buttons with no entry are ignored.
                For Each button As ButtonControl In prototypePanel.Buttons 'GET A MERGED ARRAY OF BUTTONS
                    If (Not (IsNothing(tableButtonsPropTbl(button.ButtonActionType.ToString())))) Then
                        tableButtonsPropTbl(button.ButtonActionType.ToString()).Value = PropertyTable.getYesNoValue(button.IsShown).ToString()
                    End If

                    ' The grid lists CSV export under ExportButton, so a prototype ExportCSVButton
                    ' drives that entry. OnValidateStep maps the key back to ExportCSVButton when
                    ' reading the grid.
                    If button.ButtonActionType = ButtonActionName.ExportCSVButton Then
                        tableButtonsPropTbl(ButtonActionName.ExportButton.ToString()).Value = PropertyTable.getYesNoValue(button.IsShown).ToString()
                    End If
                Next
            End If
        End If

        If (Not (IsNothing(propTbl("TableRowButtons")))) Then
            Dim tableRowButtonsPropTbl As PropertyTable = propTbl("TableRowButtons").Value
            ' Same filling rule as the table buttons: large devices only fill blanks with No,
            ' while other sizes clear every row-button option to No before the prototype's buttons
            ' are applied.
            If prototypePanel.DeviceSizeEnum = Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                For Each propertySpec As PropertySpec In CType(tableRowButtonsPropTbl, PropertyBag).Properties
                    If (IsNothing(propertySpec.Value)) OrElse (propertySpec.Value.ToString().Equals("")) Then
                        propertySpec.Value = "No"
                    End If
                Next
            Else
                For Each propertySpec As PropertySpec In CType(tableRowButtonsPropTbl, PropertyBag).Properties
                    propertySpec.Value = "No"
                Next
            End If
            If (Not (IsNothing(prototypePanel.Buttons))) Then
                Dim button As ButtonControl
                For Each button In prototypePanel.Buttons
                    If (Not (IsNothing(tableRowButtonsPropTbl(button.ButtonActionType.ToString())))) Then
                        tableRowButtonsPropTbl(button.ButtonActionType.ToString()).Value = PropertyTable.getYesNoValue(button.IsShown).ToString()
                    End If
                Next
            End If

            ' The row-selection checkbox is not a button, so it is set from the prototype panel's
            ' own flag after the button loop.
            If Not (IsNothing(tableRowButtonsPropTbl("RowSelectionCheckbox"))) Then
                Dim hasRowSelectionCheckbox As YESNOEnum = PropertyTable.getYesNoValue(prototypePanel.HasRowSelectionCheckbox)
                tableRowButtonsPropTbl("RowSelectionCheckbox").Value = hasRowSelectionCheckbox.ToString()
            End If
        End If

        If (Not (IsNothing(propTbl("PageSize")))) Then
            propTbl("PageSize").Value = prototypePanel.PageSize.ToString()
        End If


        If (Not (IsNothing(propTbl("NumberOfColumns")))) Then
            ' Both column-count options take the prototype's NumberOfColumns; OnValidateStep reads
            ' each one back and ignores zero.
            propTbl("NumberOfColumns").Value = prototypePanel.NumberOfColumns
        End If

        If (Not (IsNothing(propTbl("NumberOfColumnsForGallerywithOverlaidText")))) Then
            propTbl("NumberOfColumnsForGallerywithOverlaidText").Value = prototypePanel.NumberOfColumns
        End If

        If (Not (IsNothing(propTbl("PaginationControl")))) Then
            propTbl("PaginationControl").Value = PropertyTable.getYesNoValue(prototypePanel.HasPagination).ToString()
        End If

        If (Not (IsNothing(propTbl("PanelHeading")))) Then
            propTbl("PanelHeading").Value = PropertyTable.getYesNoValue(prototypePanel.HasPanelHeader).ToString()
            'In case of showmanytomany child the default value of panel heading should be set to no instead of yes 
            If (CurrentPanelControl.StyleName = StyleNameEnum.ShowManyToMany_Child) Then
                ' When the current panel has the ShowManyToMany child style, the heading defaults
                ' to No, overriding the prototype value just set.
                propTbl("PanelHeading").Value = YESNOEnum.No
            End If
        End If

        If (Not (IsNothing(propTbl("HideDataUntilSearched")))) Then
            propTbl("HideDataUntilSearched").Value = PropertyTable.getYesNoValue(prototypePanel.HideDataUntilSearched).ToString()
        End If

        If (Not (IsNothing(propTbl("ExpandCollapse")))) Then
            propTbl("ExpandCollapse").Value = PropertyTable.getYesNoValue(prototypePanel.PanelHeader.HasExpandCollapseIcon).ToString()
        End If


        ' Outside large devices, the heading option has its FeatureKey cleared to an empty string.
        If Not (IsNothing(propTbl("PanelHeading"))) AndAlso (panelPrototypeForDeviceSize.DeviceSizeEnum <> Designer.Cdf.Constants.DeviceSizeEnum.Large) Then
            propTbl.Item("PanelHeading").FeatureKey = ""
        End If

        If propTbl Is Nothing Then
            Return
        End If

        ' Without a primary key, the row-selection checkbox is made read-only; OnValidateStep also
        ' forces HasRowSelectionCheckbox to False for such tables whatever the grid holds.
        If Not PageBuilderWizardDialog.Instance.TableDefinition.HasPrimayKey() AndAlso Not propTbl("TableRowButtons") Is Nothing Then
            Dim tblRowButtonsPropTbl As PropertyTable = propTbl("TableRowButtons").Value
            If Not tblRowButtonsPropTbl Is Nothing AndAlso Not tblRowButtonsPropTbl("RowSelectionCheckbox") Is Nothing Then
                tblRowButtonsPropTbl("RowSelectionCheckbox").ReadOnlyProperty = True
            End If
        End If

        ' The grid is bound only after all values are filled, then expanded, grayed out through
        ' GrayOutOptions and refreshed.
        Me.PropertySheet.SelectedObject = propTbl
        Me.PropertySheet.ExpandAllGridItems()

        GrayOutOptions(propTbl, False)
        Me.PropertySheet.Refresh()
    End Sub

    ''' <summary>
    ''' The reason why we are storing buttons in CDF when OK button or Next button is clicked is because
    ''' due to shadow widget/filter there are couple of references which are getting added to button consumer
    ''' which may be not desired. 
    ''' e.g:- button consumer normally are of the following form and external entity with reference to panel
    ''' which may not be desired is below
    ''' <button OnClientClick="" CommandName="" Consumers="control PanelGalleryRow1" ButtonActionType="Popup" OnMouseOver=""
    '''             IsShown="true" OnMouseOut="" Name="btnGalleryPopup1" />
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        'Initially we are setting value in the property table and saving in the 
        'panel control only when it loses focus or when ok button is clicked

        Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        'if style has changed, reset the property page
        If ConfigureWizard.CurrentPanelStyle <> LastRefreshedPanelStyle Then
            ' Rebuilds the grid first when the style changed, so the base validation and every
            ' read below use the table for the current style.
            SetUpPropertyTable()
            InitializeUIControls()
        End If
        LastRefreshedPanelStyle = ConfigureWizard.CurrentPanelStyle

        MyBase.OnValidateStep(e)  'MergeStyle doesn't complete the wizard, rather it happens right away
        Dim buttonList As New ArrayList
        Dim panelbuttonCount As Integer = 0
        Dim rowbuttonCount As Integer = 0
        Dim fk As ForeignKey = Nothing
        ' In Page Study millstone if the first pagestep is a sub panel step then fk will be null which 
        ' might cause the nullref
        Dim ParentForeignKey As Boolean
        ' fk stays Nothing when the dialog has no parent foreign key, and new buttons are then
        ' populated with an empty parent name.
        If Not dlg.ParentForeignKey Is Nothing Then
            fk = dlg.ParentForeignKey.FK
            ParentForeignKey = Not dlg.ParentForeignKey.IsParentChildRelationship
        End If

        Dim curPanel As PanelControl = Me.ConfigureWizard.CurrentPanelControl
        Dim tableDefinition As XmlTableDefinition = CurrentWizardDialog.TableDefinition

        ' Maps button action names to the selected values. Convert.ToBoolean of a missing key
        ' (Nothing) gives False, so a button absent from the table is treated as off.
        Dim buttonValueTable As Hashtable = GetButtonValueTable()

        ' The ExportButton entry is moved to the ExportCSVButton key so it matches the action type
        ' of the prototype's export button, mirroring ResetUpPropertyTable. Hashtable.Add throws
        ' if an ExportCSVButton key is already present.
        If buttonValueTable.ContainsKey(ButtonActionName.ExportButton.ToString()) Then
            buttonValueTable.Add(ButtonActionName.ExportCSVButton.ToString(), buttonValueTable(ButtonActionName.ExportButton.ToString()))
            buttonValueTable.Remove(ButtonActionName.ExportButton.ToString())
        End If

        ' Both flags are cleared and set again only from the counts gathered below, so a panel
        ' that lost its last button of a kind ends with that flag False.
        curPanel.HasPanelButtons = False
        curPanel.HasRowButtons = False

        ' Only buttons that the prototype has and shows can end up on the panel. The list built
        ' below replaces curPanel.Buttons entirely, so any other existing button is dropped.
        Dim protoPanel As PanelControl = Me.ConfigureWizard.GetCurrentPanelPrototype()
        Dim button As ButtonControl
        ' When the panel already has buttons, they are merged with the prototype's; otherwise the
        ' Else branch creates every enabled prototype button from scratch.
        If Not curPanel.Buttons Is Nothing AndAlso (curPanel.Buttons.Length <> 0) AndAlso Not protoPanel.Buttons Is Nothing Then
            For Each dbbutton As ButtonControl In protoPanel.Buttons
                If (dbbutton.IsShown = True _
                AndAlso Convert.ToBoolean(buttonValueTable(dbbutton.ButtonActionType.ToString()))) Then
                    Dim buttonExistsInCDF As Boolean = False
                    ' An existing button counts as the same one when its action type matches and
                    ' its name is not blank. It is kept with its name and settings, marked shown,
                    ' and only the first match is used. For example, an existing "btnX1" with the
                    ' prototype's action type is reused instead of a new uniquely named button
                    ' being made.
                    For Each CDFbutton As ButtonControl In curPanel.Buttons
                        If CDFbutton.ButtonActionType.ToString.Equals(dbbutton.ButtonActionType.ToString) _
                        AndAlso CDFbutton.Name.Trim() <> "" Then
                            buttonExistsInCDF = True
                            CDFbutton.IsShown = True
                            buttonList.Add(CDFbutton)
                            If PageDefinitionPopulator.IsPanelButton(CDFbutton.ButtonActionType.ToString()) Then 'because to enable pagination control panelbutton count should be greater than zero
                                panelbuttonCount += 1
                            ElseIf PageDefinitionPopulator.IsRowButton(CDFbutton.ButtonActionType.ToString()) Then
                                rowbuttonCount += 1
                            End If
                            Exit For
                        End If
                    Next

                    If Not buttonExistsInCDF Then
                        'If a Panel is set a shadow in a page and the Panel contains buttons, 
                        'when the user selects shadow button, the dbbutton.ParentName should be same as  fk.ParentTable
                        Dim newButton As ButtonControl
                        ' With a parent foreign key, the new button's query fields are limited to
                        ' columns that reference fk.ParentTable; without one, the parent name is
                        ' empty.
                        If fk Is Nothing Then
                            newButton = PopulatebtnFrmProtoType(dbbutton, curPanel, tableDefinition, , "")
                        Else
                            newButton = PopulatebtnFrmProtoType(dbbutton, curPanel, tableDefinition, , fk.ParentTable)
                        End If
                        ' Visibility is checked after PopulatebtnFrmProtoType has run
                        ' PopulateButtonProperties, so only a button still shown after population
                        ' is counted and added.
                        If newButton.IsShown Then
                            If PageDefinitionPopulator.IsPanelButton(newButton.ButtonActionType.ToString()) Then 'because to enable pagination control panelbutton count should be greater than zero
                                panelbuttonCount += 1
                            ElseIf PageDefinitionPopulator.IsRowButton(newButton.ButtonActionType.ToString()) Then
                                rowbuttonCount += 1
                            End If
                            buttonList.Add(newButton)
                        End If
                    End If
                End If
            Next
        Else
            If (Not (IsNothing(protoPanel.Buttons))) Then
                For Each btn As ButtonControl In protoPanel.Buttons
                    If (btn.IsShown = True _
                    AndAlso Convert.ToBoolean(buttonValueTable(btn.ButtonActionType.ToString()))) Then
                        button = New ButtonControl

                        If fk Is Nothing Then
                            button = PopulatebtnFrmProtoType(btn, curPanel, tableDefinition, , "")
                        Else
                            button = PopulatebtnFrmProtoType(btn, curPanel, tableDefinition, , fk.ParentTable)
                        End If
                        If button.IsShown Then
                            If PageDefinitionPopulator.IsPanelButton(button.ButtonActionType.ToString()) Then 'because to enable pagination control panelbutton count should be greater than zero
                                panelbuttonCount += 1
                            ElseIf PageDefinitionPopulator.IsRowButton(button.ButtonActionType.ToString()) Then
                                rowbuttonCount += 1
                            End If
                            buttonList.Add(button)
                        End If
                    End If
                Next
            End If
        End If

        ' An empty list leaves the panel with Buttons set to Nothing rather than an empty array,
        ' and both button flags stay False.
        If buttonList.Count > 0 Then
            curPanel.Buttons = CType(buttonList.ToArray(GetType(ButtonControl)), ButtonControl())
            If panelbuttonCount > 0 Then
                curPanel.HasPanelButtons = True
            End If
            If rowbuttonCount > 0 Then
                curPanel.HasRowButtons = True
            End If
        Else
            curPanel.Buttons = Nothing
        End If

        If (Not (IsNothing(propTbl("TableRowButtons")))) Then
            Dim tableRowButtonsPropTbl As PropertyTable = propTbl("TableRowButtons").Value

            If Not (IsNothing(tableRowButtonsPropTbl("RowSelectionCheckbox"))) Then
                ' The checkbox is on only when the table has a primary key and the grid says Yes;
                ' And evaluates both sides.
                Dim hasRowSelectionCheckbox As Boolean = tableDefinition.HasPrimayKey() And
                                                         PropertyTable.getBooleanValue(tableRowButtonsPropTbl("RowSelectionCheckbox").Value)
                curPanel.HasRowSelectionCheckbox = hasRowSelectionCheckbox
            End If

        End If

        curPanel.ColumnSpan = PageDefinitionPopulator.GetColumnSpan(curPanel)
        If (Not (IsNothing(propTbl("PageSize")))) Then
            ' Convert.ToUInt32 throws for PageSize text that is not numeric or is negative.
            curPanel.PageSize = Convert.ToUInt32(propTbl("PageSize").Value.ToString())
        End If

        Dim ncols As UInteger = 0
        If (Not (IsNothing(propTbl("NumberOfColumns")))) Then
            ncols = Convert.ToUInt32(propTbl("NumberOfColumns").Value.ToString())
            ' Zero leaves the panel's column count unchanged. When both column options exist, the
            ' overlaid-text option is applied second and wins.
            If Not ncols = 0 Then
                curPanel.NumberOfColumns = ncols
            End If
        End If
        ncols = 0
        If Not IsNothing(propTbl("NumberOfColumnsForGallerywithOverlaidText")) Then
            ncols = Convert.ToUInt32(propTbl("NumberOfColumnsForGallerywithOverlaidText").Value.ToString())
            If Not ncols = 0 Then
                curPanel.NumberOfColumns = ncols
            End If
        End If

        ' Column headers default to the prototype's setting and are overridden only when the grid
        ' offers ColumnHeadings, in which case the page sort is re-initialised.
        curPanel.HasColumnHeaders = protoPanel.HasColumnHeaders
        Dim hasColumnHeadersOldValue As Boolean
        If Not (IsNothing(propTbl("ColumnHeadings"))) Then
            hasColumnHeadersOldValue = curPanel.HasColumnHeaders
            curPanel.HasColumnHeaders = PropertyTable.getBooleanValue(propTbl("ColumnHeadings").Value)
            Me.ConfigureWizard.InitializePageSort()
        End If

        If (Not (IsNothing(propTbl("PaginationControl")))) Then
            curPanel.HasPagination = PropertyTable.getBooleanValue(propTbl("PaginationControl").Value)
        End If
        ' Turning pagination off clears the pagination control name. Turning it on keeps an
        ' existing name or asks the wizard for a unique one based on "Pagination".
        If curPanel.HasPagination = False Then
            curPanel.Pagination = ""
        Else
            If curPanel.Pagination.Trim() = "" Then
                curPanel.Pagination = ConfigureWizard.GetUniqueName("Pagination", True)
            End If
        End If


        If Not (IsNothing(propTbl("PanelHeading"))) Then
            curPanel.HasPanelHeader = PropertyTable.getBooleanValue(propTbl("PanelHeading").Value)
        End If

        If Not (IsNothing(propTbl("HideDataUntilSearched"))) Then
            curPanel.HideDataUntilSearched = PropertyTable.getBooleanValue(propTbl("HideDataUntilSearched").Value)
        End If

        If Not (IsNothing(propTbl("PanelFieldDirection"))) Then
            ' Matching ignores case, and a value other than the two known phrases leaves the field
            ' direction unchanged. The direction set here feeds the change check at the end.
            Select Case StringUtils.InvariantUCase(CType(propTbl("PanelFieldDirection").Value.ToString, String))
                Case "ACROSS THEN DOWN"
                    Me.ConfigureWizard.CurrentFieldDirection = PageDefinitionPopulator.FieldDirection.Across
                Case "DOWN THEN ACROSS"
                    Me.ConfigureWizard.CurrentFieldDirection = PageDefinitionPopulator.FieldDirection.Down
            End Select
        End If


        ' Unknown phrases fall back to Automatic, the same as "Best guess".
        If Not IsNothing(propTbl("FieldsLayout")) Then
            Select Case StringUtils.InvariantUCase(CType(propTbl("FieldsLayout").Value.ToString, String))
                Case "BEST GUESS"
                    curPanel.FieldsLayout = Designer.FieldsLayoutType.Automatic
                Case "1 COLUMN"
                    curPanel.FieldsLayout = Designer.FieldsLayoutType.OneColumn
                Case "2 COLUMNS"
                    curPanel.FieldsLayout = Designer.FieldsLayoutType.TwoColumns
                Case "3 COLUMNS"
                    curPanel.FieldsLayout = Designer.FieldsLayoutType.ThreeColumns
                Case Else
                    curPanel.FieldsLayout = Designer.FieldsLayoutType.Automatic
            End Select
        End If

        ' The style starts from the prototype and is then refined by the grid. For a Gallery
        ' prototype the Yes/No option chooses scrolling; otherwise the option chooses label
        ' placement or, for Yes/No, scrolling. For example, "Above fields" gives "Label on Top",
        ' and an unrecognised value keeps the prototype's style.
        curPanel.PanelStyle = protoPanel.PanelStyle

        If (Not (IsNothing(propTbl("PanelStyle")))) Then
            If (curPanel.PanelStyle = "Gallery") Then
                Select Case StringUtils.InvariantUCase(CType(propTbl("PanelStyle").Value.ToString, String))
                    Case "NO"
                        curPanel.PanelStyle = "Gallery"
                    Case "YES"
                        curPanel.PanelStyle = "GalleryWithScrolling"
                End Select
            Else
                Select Case StringUtils.InvariantUCase(CType(propTbl("PanelStyle").Value.ToString, String))
                    Case "LEFT OF FIELDS"
                        curPanel.PanelStyle = "Label on Side"
                    Case "ABOVE FIELDS"
                        curPanel.PanelStyle = "Label on Top"
                    Case "NO LABELS"
                        curPanel.PanelStyle = "No Labels"
                    Case "NO"
                        curPanel.PanelStyle = "Regular"
                    Case "YES"
                        curPanel.PanelStyle = "Scrolling"
                End Select
            End If
        End If


        If Not (IsNothing(propTbl("ExpandCollapse"))) Then
            ' Set only when the panel has a header object to hold it.
            If Not (curPanel.PanelHeader Is Nothing) Then
                curPanel.PanelHeader.HasExpandCollapseIcon = PropertyTable.getBooleanValue(propTbl("ExpandCollapse").Value)
            End If
        End If

        If Not (IsNothing(propTbl("TableFieldsLayout"))) Then
            Try
                Dim layoutName As String = propTbl("TableFieldsLayout").Value
                ' Digits followed by a space are spelled out so the text can match an enum member
                ' name; for example, "3 Across" becomes "ThreeAcross". Enum.Parse here is
                ' case-sensitive, and any failure is swallowed, leaving TableFieldsLayout
                ' unchanged.
                layoutName = layoutName.Replace("2 ", "Two")
                layoutName = layoutName.Replace("3 ", "Three")
                layoutName = layoutName.Replace("4 ", "Four")
                layoutName = layoutName.Replace("5 ", "Five")
                layoutName = layoutName.Replace("6 ", "Six")
                layoutName = layoutName.Replace("7 ", "Seven")
                layoutName = layoutName.Replace("8 ", "Eight")
                'Check if the change is present for column 
                curPanel.TableFieldsLayout = System.Enum.Parse(GetType(TableFieldsLayoutType), layoutName)
            Catch ex As Exception
                'Going forward if the flow for premoter variable changes this exception would happen.
            End Try
        End If
        ' Compares the panel type, both layouts and the field direction with the snapshot. Any
        ' difference means the page definition was built for a different shape and must be
        ' rebuilt.
        If Me.ConfigureWizard.CurrentPanelControl.PanelType <> Me.previousPanelType OrElse _
            CurrentPanelControl.TableFieldsLayout <> Me.previousTableLayoutType OrElse _
            Me.CurrentPanelControl.FieldsLayout <> Me.previousRecordLayoutType OrElse _
            Me.ConfigureWizard.CurrentFieldDirection <> Me.previousFieldDirection Then

            ' The snapshot is updated before the recursive call below, so the nested
            ' OnValidateStep finds no difference and does not loop, unless the reset itself
            ' changes one of these four values.
            previousPanelType = Me.ConfigureWizard.CurrentPanelControl.PanelType
            previousTableLayoutType = CurrentPanelControl.TableFieldsLayout
            previousRecordLayoutType = CurrentPanelControl.FieldsLayout
            previousFieldDirection = Me.ConfigureWizard.CurrentFieldDirection

            ' reset everything
            Me.ConfigureWizard.InitializePageDef()
            ' Column definitions and filters are cleared along with the page definition and wizard
            ' structures, and TablesRemovedOrAdded is raised so field selection starts over.
            dlg.ColumnDefs.Clear()
            dlg.FilterList.Clear()
            Me.ConfigureWizard.InitializeWizardStructures()

            ' Reset the fields lists and let the user re-pick fields?
            CurrentWizardDialog.TablesRemovedOrAdded = True

            ' Initialize() will skip the ConfigureFieldStep if it's already been initialized.
            Dim configureFieldsStep As ConfigureWizardFieldStep = CType(ConfigureWizard._fieldsStep, ConfigureWizardFieldStep)
            ' Clearing the field step's LastRefreshedPanelStyle makes it treat its style as
            ' changed, so InitializeUI rebuilds it instead of skipping. OnValidateStep then reruns
            ' with the same event args so the rebuilt structures receive the grid's settings
            ' again.
            configureFieldsStep.LastRefreshedPanelStyle = ""
            ConfigureWizard._fieldsStep.InitializeUI()

            'calling OnValidateStep , as fields and configure pagination is drop down setting depends on number of fields selected by user
            OnValidateStep(e)
        End If

        ' Computed last, after any nested validation, from the final pagination and panel-button
        ' flags.
        curPanel.HasButtonPaginationBar = curPanel.HasPagination Or curPanel.HasPanelButtons
    End Sub
End Class
End Namespace
