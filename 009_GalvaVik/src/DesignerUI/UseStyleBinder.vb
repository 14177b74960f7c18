' Drives the designer panel for "Use" tags and tag types derived from them. The constructor works
' out the current type from the compositor's Type attribute, or for Header, Footer and Menu from
' the definition's own attribute, then lays out the panels. Each change of type, whether in the
' constructor or from the type combo box, goes through ShowPropertyPanelForCurrentType, which
' moves LayoutPanel1 and resizes the form. For Header, Footer, Menu and both pagination types it
' also adds a note label about the shared ASCX control. SaveBindings first rebuilds the compositor
' if the combo now holds a different type, then saves the layout panel, the button panel for
' button types only, and finally the base bindings.
Option Strict Off
Option Explicit On 

Imports GalvaVik.Designer.BinderUtils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Elements
Imports BaseClasses.Utils

Namespace DesignerUI
    Friend Class UseStyleBinder
        Inherits TagBinderBase

        ''' <summary>
        ''' Current use style type. It is set by the constructor and by the type combo, and it picks
        ''' both the layout in ShowPropertyPanelForCurrentType and which panels SaveBindings saves.
        ''' </summary>
        Private _type As String

        ''' <summary>
        ''' Note label for shared-control types, created once and reused on later type changes.
        ''' </summary>
        Private _noteLabel As System.Windows.Forms.Label

        'Arrange all the items below the type combo box
        Private Const PANEL_X As Integer = 0 'Panels left position in pixels
        ''' <summary>
        ''' pnlUseContent sits 24 px down when the type combo is shown, so the combo above it stays
        ''' visible. With the combo hidden it moves up to the top edge.
        ''' </summary>
        Private Const PANEL_TYPESHOWING_Y As Integer = 24 ' Panels top position in pix when showing type
        Private Const PANEL_TYPEHIDDEN_Y As Integer = 0 ' Panels top position in pix when type hidden
        Private Const PANEL_LAYOUT_X_POS As Integer = 2 'TableView -- Layout panel offset loc
        ''' <summary>
        ''' For button types, LayoutPanel1 sits below ButtonStylesPanel1 at y = 146. For all other
        ''' types it moves up to y = 4.
        ''' </summary>
        Private Const PANEL_LAYOUT_BUTTON_Y_POS As Integer = 146
        Private Const PANEL_LAYOUT_NONBUTTON_Y_POS As Integer = 4
        ''' <summary>
        ''' Web ListItems added to the type combo. A ListItem built from one argument uses its text
        ''' as its value. "Range Filter" and "User Control" get values without the space, so the
        ''' value stored as the type differs from the text the user sees.
        ''' </summary>
        Private _listItemAny = New System.Web.UI.WebControls.ListItem("Any")
        Private _listItemButton = New System.Web.UI.WebControls.ListItem("Button")
        Private _listItemFooter = New System.Web.UI.WebControls.ListItem("Footer")
        Private _listItemHeader = New System.Web.UI.WebControls.ListItem("Header")
        Private _listItemMenu = New System.Web.UI.WebControls.ListItem("Menu")
        Private _listItemPagination = New System.Web.UI.WebControls.ListItem("Pagination")
        Private _listItemRangeFilter = New System.Web.UI.WebControls.ListItem("Range Filter", "RangeFilter")
        Private _listItemSearch = New System.Web.UI.WebControls.ListItem("Search")
        Private _listItemUserControl = New System.Web.UI.WebControls.ListItem("User Control", "UserControl")

        Private Const PASSTHROUGH_INTERNALUSE_TABLECONTROL As String = "InternalUse:TableControl"
        Private Const PASSTHROUGH_HIGHLIGHTSETTINGS As String = "HiliteSettings"

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Constructor for Use tag binder. 
        ''' </summary>
        ''' <param name="node"></param>
        ''' <param name="cbf"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
            ' A tag that is not "Use" (compared in invariant lower case) passes its own tag type
            ' to the base. A "Use" tag passes its TypeParam, converted to a compositor type. IIf
            ' evaluates both branches, so the conversion runs for every node.
            MyBase.New(node, cbf, _
              IIf(Not (StringUtils.InvariantLCase(node.TagType) = StringUtils.InvariantLCase("Use")), _
                node.TagType, _
              ConvertUseTypeToCompositorType(CType(node.TypeParam, String))))
            Me.InitializeComponent()
            'Set member variable _type to current type.
            If CurrentCompositor Is Nothing Then
                'If no Compositor found, either cbf is Nothing or Use is for Header/Footer/Menu.
                If cbf Is Nothing Then
                    ' Without a definition, _type stays Nothing and the panels keep their designer
                    ' layout.
                    Return
                End If
                ' Only Header, Footer and Menu are recognised when no compositor exists. Any other
                ' type returns early, leaving the layout as designed.
                Select Case cbf.GetSelfAttribute(ComponentAttributes.Type, Nothing)
                    Case Constants.UseStyleType.Header
                        _type = Constants.UseStyleType.Header
                    Case Constants.UseStyleType.Footer
                        _type = Constants.UseStyleType.Footer
                    Case Constants.UseStyleType.Menu
                        _type = Constants.UseStyleType.Menu
                    Case Else
                        Return
                End Select
            Else
                _type = CurrentCompositor.GetAttribute(ComponentAttributes.Type, Nothing)
            End If
            ' The type selector starts hidden; in PopulateTypeList it comes back only for an empty
            ' type or a TypeParam of "Any".
            Me.HideTypeSelector()
            Me.ShowPropertyPanelForCurrentType()

        End Sub

        ''' <summary>
        ''' Populate the type combobox.
        ''' </summary>
        ''' <remarks>In order to add more types, create a const in Constants.vb, add the type name to a ListItem object variable
        ''' along with the type's display name and then add the ListItem to the combobox.  If type is Button, create a ButtonStylesPanel 
        ''' and add it to pnlUseContent.  
        ''' </remarks>
        Private Sub PopulateTypeList()
            ' Items are added in a fixed order, so index positions match this list.
            cmbType.Items.Add(_listItemAny)
            cmbType.Items.Add(_listItemButton)
            cmbType.Items.Add(_listItemFooter)
            cmbType.Items.Add(_listItemHeader)
            cmbType.Items.Add(_listItemMenu)
            cmbType.Items.Add(_listItemPagination)
            cmbType.Items.Add(_listItemRangeFilter)
            cmbType.Items.Add(_listItemSearch)
            cmbType.Items.Add(_listItemUserControl)

            ' In VB, a Nothing string compares equal to "", so an unset _type falls through to
            ' selecting "Any" by its exact text.
            If _type <> "" Then
                GalvaVik.Designer.BinderUtils.SetSelectedItemValue(cmbType, _type, False)
            Else
                cmbType.SelectedIndex = cmbType.FindStringExact(CType(_listItemAny.text, String))
            End If
            ' Moves pnlUseContent to y = 24 or y = 0 to match whether the combo must be visible.
            If _type = "" OrElse Node.TypeParam = "Any" Then
                Me.ShowTypeSelector()
            Else
                Me.HideTypeSelector()
            End If
        End Sub

        ''' <summary>
        ''' Shows the type selector.
        ''' </summary>
        ''' <remarks>Normally invisible unless type is "Any"</remarks>
        Private Sub ShowTypeSelector()
            pnlUseContent.Location = New System.Drawing.Point(PANEL_X, PANEL_TYPESHOWING_Y)
        End Sub

        ''' <summary>
        ''' Hides the type selector.
        ''' </summary>
        ''' <remarks>Should normally be invisible unless type is "Any"</remarks>
        Private Sub HideTypeSelector()
            pnlUseContent.Location = New System.Drawing.Point(PANEL_X, PANEL_TYPEHIDDEN_Y)
        End Sub

        ''' <summary>
        ''' Handles the case where user changes type from the type combobox
        ''' </summary>
        Private Sub cmbType_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.SelectedValueChanged

            'Set the current type to the selected type
            _type = GetSelectedItemValue(cmbType)
            ' Setting SelectedIndex from code also raises this event, so PopulateTypeList's
            ' initial selection relayouts the panels too.
            Me.ShowPropertyPanelForCurrentType()
        End Sub

        ''' <summary>
        ''' Sizes the form around LayoutPanel1 with a 5 px margin. For example, a 300 × 200 layout
        ''' panel for Button gives a width of 2 + 300 + 5 = 307 and a height of 146 + 200 + 5 = 351.
        ''' A shared-control type instead gives a height of 4 + 200 + 5 + 150 = 359, leaving room
        ''' for the note label.
        ''' </summary>
        Private Sub ShowPropertyPanelForCurrentType()
            Dim padding As Integer = 5
            Dim requestedPropertiesWhenNone As Integer = 150
            Select Case _type
                Case Constants.UseStyleType.Button
                    ButtonStylesPanel1.Visible = True
                    LayoutPanel1.Location = New Point(PANEL_LAYOUT_X_POS, PANEL_LAYOUT_BUTTON_Y_POS)

                    Me.Width = LayoutPanel1.Left + LayoutPanel1.Width + padding
                    Me.Height = LayoutPanel1.Top + LayoutPanel1.Height + padding
                Case Constants.UseStyleType.Menu, _
                    Constants.UseStyleType.Footer, _
                    Constants.UseStyleType.Header, _
                    Constants.UseStyleType.Pagination, _
                    Constants.UseStyleType.DatePagination
                    ButtonStylesPanel1.Visible = False
                    LayoutPanel1.Location = New Point(PANEL_LAYOUT_X_POS, PANEL_LAYOUT_NONBUTTON_Y_POS)

                    Me.Width = LayoutPanel1.Left + LayoutPanel1.Width + padding
                    Me.Height = LayoutPanel1.Top + LayoutPanel1.Height + padding + requestedPropertiesWhenNone
                    ' Only the first shared-control type grows pnlUseContent by 150 px and creates
                    ' the label. Later type changes reuse both, so the panel does not grow again.
                    If _noteLabel Is Nothing Then
                        pnlUseContent.Height += requestedPropertiesWhenNone
                        _noteLabel = New System.Windows.Forms.Label()
                    End If

                    Dim lbl As System.Windows.Forms.Label = _noteLabel
                    ' Each shared-control branch starts from a default path for its control. It
                    ' takes the path from the Layout attribute when one is present.
                    If _type = Constants.UseStyleType.Header Then
                        Dim layout As String = "Header and Footer / Header.ascx"
                        If Not CurrentCompositor Is Nothing AndAlso CurrentCompositor.IsAttributePresent(ComponentAttributes.Layout) Then
                            layout = CurrentCompositor.GetAttribute(ComponentAttributes.Layout, Nothing)
                            ' Turns a Layout path into its ASCX form. For example, "..\Header and
                            ' Footer\Header.html" becomes "../Header and Footer/Header.html", then
                            ' "Header and Footer/Header.html", then "Header and
                            ' Footer/Header.ascx". Every "../" is removed, not only a leading one.
                            layout = layout.Replace("\", "/").Replace("../", "")
                            layout = layout.Replace(".html", ".ascx")
                        End If
                        lbl.Text = "The PageHeader control on this page is an ASCX control shared by all pages." + vbCrLf + _
                                    "To modify the control, select " + layout + " in the Application Explorer."
                    ElseIf _type = Constants.UseStyleType.Menu Then
                        Dim layout As String = "Menu Panels / Menu.ascx"
                        If Not CurrentCompositor Is Nothing AndAlso CurrentCompositor.IsAttributePresent(ComponentAttributes.Layout) Then
                            layout = CurrentCompositor.GetAttribute(ComponentAttributes.Layout, Nothing)
                            layout = layout.Replace("\", "/").Replace("../", "")
                            layout = layout.Replace(".html", ".ascx")
                        End If
                        ' The Menu note names the compositor itself and the "Configure Menu..."
                        ' command instead of a layout path.
                        lbl.Text = "The Menu control on this page is an ASCX control shared by all pages." + vbCrLf + _
                                    "To modify the menu , right-click on the """ + CurrentCompositorName + """ control and select ""Configure Menu..."""
                    ElseIf _type = Constants.UseStyleType.Footer Then
                        Dim layout As String = "Header and Footer / Footer.ascx"
                        If Not CurrentCompositor Is Nothing AndAlso CurrentCompositor.IsAttributePresent(ComponentAttributes.Layout) Then
                            layout = CurrentCompositor.GetAttribute(ComponentAttributes.Layout, Nothing)
                            layout = layout.Replace("\", "/").Replace("../", "")
                            layout = layout.Replace(".html", ".ascx")
                        End If
                        lbl.Text = "The PageFooter control on this page is an ASCX control shared by all pages." + vbCrLf + _
                                    "To modify the control, select " + layout + " in the Application Explorer."
                    ElseIf _type = Constants.UseStyleType.Pagination Then
                        Dim layout As String = "Shared / Pagination.ascx"
                        If Not CurrentCompositor Is Nothing AndAlso CurrentCompositor.IsAttributePresent(ComponentAttributes.Layout) Then
                            layout = CurrentCompositor.GetAttribute(ComponentAttributes.Layout, Nothing)
                            layout = layout.Replace("\", "/").Replace("../", "")
                            layout = layout.Replace(".html", ".ascx")
                        End If
                        lbl.Text = "The Pagination control on this page is an ASCX control shared by all pages." + vbCrLf + _
                                    "To modify the control, select " + layout + " in the Application Explorer."
                    ElseIf _type = Constants.UseStyleType.DatePagination Then
                        Dim layout As String = "Shared / DatePagination.ascx"
                        If Not CurrentCompositor Is Nothing AndAlso CurrentCompositor.IsAttributePresent(ComponentAttributes.Layout) Then
                            layout = CurrentCompositor.GetAttribute(ComponentAttributes.Layout, Nothing)
                            layout = layout.Replace("\", "/").Replace("../", "")
                            layout = layout.Replace(".html", ".ascx")
                        End If
                        lbl.Text = "The Date Pagination control on this page is an ASCX control shared by all pages." + vbCrLf + _
                                    "To modify the control, select " + layout + " in the Application Explorer."
                    End If

                    ' The label is as wide as the layout panel and exactly fills the 150 px added
                    ' to the form's height.
                    lbl.Width = LayoutPanel1.Width
                    lbl.Height = requestedPropertiesWhenNone


                    ' The note sits 25 px right of and 25 px below the layout panel, inside the
                    ' 150 px added for it.
                    lbl.Location = New Point(LayoutPanel1.Left + 25, LayoutPanel1.Top + LayoutPanel1.Height + 25)

                    ' After the first add the label has a parent, so it is never added to
                    ' pnlUseContent twice.
                    If lbl.Parent Is Nothing Then pnlUseContent.Controls.Add(lbl)
                ' "Any" and every type not listed above get the compact layout with no button
                ' panel and no extra height.
                Case Else
                    ButtonStylesPanel1.Visible = False
                    LayoutPanel1.Location = New Point(PANEL_LAYOUT_X_POS, PANEL_LAYOUT_NONBUTTON_Y_POS)

                    Me.Width = LayoutPanel1.Left + LayoutPanel1.Width + padding
                    Me.Height = LayoutPanel1.Top + LayoutPanel1.Height + padding
            End Select

        End Sub
        
        ''' <summary>
        ''' Hides all property panels, usually because current compositor is hidden.
        ''' </summary>
        Private Sub HidePropertyPanels()
            ' Only the button panel is hidden; LayoutPanel1 stays as it is.
            ButtonStylesPanel1.Visible = False
        End Sub

#Region " Save Bindings "
        ''' <summary>
        ''' Save Button properties
        ''' </summary>
        ''' <param name="deviceSize"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
            ' The type comparison runs only when the combo has been populated. If the selected
            ' value differs from the stored Type attribute, the compositor is rebuilt under the
            ' new type before any panel saves its bindings.
            If cmbType.Items.Count > 0 Then
                If GetSelectedItemValue(cmbType) <> GetAttribute(ComponentAttributes.Type) Then
                    ChangeCompositorType(CurrentCompositorName, GetSelectedItemValue(cmbType))
                End If
            End If

            ' The layout panel is saved for every type, after any rebuild of the compositor.
            LayoutPanel1.SaveBindings()

            ' Button settings are saved only for Button, ImageButton, LinkButton and PushButton,
            ' compared in invariant lower case.
            Select Case StringUtils.InvariantLCase(_type)
                Case StringUtils.InvariantLCase(Constants.UseStyleType.Button), StringUtils.InvariantLCase(Constants.UseStyleType.ImageButton), StringUtils.InvariantLCase(Constants.UseStyleType.LinkButton), StringUtils.InvariantLCase(Constants.UseStyleType.PushButton)
                    ButtonStylesPanel1.SaveBindings()
                Case Else
            End Select

            ' The base bindings are saved last, after this binder's own panels.
            MyBase.SaveBindings(deviceSize)
        End Sub
#End Region

        ''' <summary>
        ''' Replaces a compositor with a copy that differs only in its Type attribute. Every other
        ''' attribute is copied unchanged. Event bindings whose producer or consumer refers to the
        ''' compositor are dropped. Nothing happens if no compositor of that name exists.
        ''' </summary>
        Private Sub ChangeCompositorType(ByVal compName As String, ByVal newType As String)
            Dim newCompositorCdf As New ComponentAttributeGroup(Nothing)
            'Get current compositor cdf
            If Not ComponentDef.IsCompositorExisting(compName) Then Return
            Dim currentCompositorCdf As ComponentAttributeGroup = ComponentDef.GetCompositor(compName, False)
            Dim currentCompAttributes As IDictionary = currentCompositorCdf.GetAttributes()

            'Create a new cdf with current attributes with a new type
            Dim newDictItem As DictionaryEntry
            ' Each attribute is copied across, and only the Type entry takes the new value.
            For Each dictItem As DictionaryEntry In currentCompAttributes
                newDictItem = dictItem
                If newDictItem.Key = ComponentAttributes.Type Then
                    newCompositorCdf.CreateOrUpdateAttribute(ComponentAttributes.Type, newType)
                Else
                    newCompositorCdf.CreateOrUpdateAttribute(newDictItem.Key, newDictItem.Value)
                End If
            Next

            'Reset the event bindings in self
            Dim parentEventBindings As ArrayList = CType(ComponentDef.GetEventBindingsForSelf(), ArrayList)
            Dim selfEventBindings As New ArrayList()
            Dim eb As GalvaVik.Designer.Cdf.ComponentDefinitionTypes.ProducerConsumerPair
            For Each eb In parentEventBindings
                ' Appending "." to both sides matches the name itself and its members, but not
                ' other names that share its prefix. For example, with compName "Btn1", a producer
                ' "Btn1.Click" becomes "BTN1.CLICK." and is dropped, while "Btn10.Click" becomes
                ' "BTN10.CLICK.", which does not start with "BTN1.", so it is kept.
                If Not (StringUtils.InvariantUCase(eb.Producer & ".").StartsWith(StringUtils.InvariantUCase(compName & ".")) OrElse StringUtils.InvariantUCase(eb.Consumer & ".").StartsWith(StringUtils.InvariantUCase(compName & "."))) Then
                    selfEventBindings.Add(eb)
                End If
            Next
            ' Self event bindings keep every one that does not name the compositor.
            ComponentDef.setEventBindingsInSelf(selfEventBindings)

            'Delete CurrentCompositor from parent and create new one and set props.
            ComponentDef.RemoveCompositor(compName, False)
            ' The old compositor is removed before the rebuilt one is added under the same name.
            ComponentDef.AddCompositor(compName, newCompositorCdf)
        End Sub

    End Class
End Namespace
