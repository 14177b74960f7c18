' Edits the selected component's passthrough attributes as a stack of name, value and type rows in
' pnlProperties. LoadBindings rebuilds the rows, and SaveBindings replaces all the component's
' passthroughs with those rows plus the ones held aside in _attributesNotShown. A selection
' change, hiding the pane, leaving it or binder exit triggers a save, and a new selection or
' showing the pane triggers a reload. A blank row at the bottom is the entry point: typing a name
' into it adds another blank row below. Change events from formBinder reload the rows unless this
' pane raised them or they concern another node.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms

Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.ComponentDefinition
Imports GalvaVik.Runtime
Imports BaseClasses
Imports BaseClasses.Utils
Imports CSharpUtilities
Imports GalvaVik.Parser

Namespace DesignerUI
Partial Friend Class PropertiesBinder
    Inherits BaseBinderPane

    ''' <summary>
    ''' Holds attributes of the selected component that get no row in the table.
    ''' RefreshPropertiesBinderRows fills it, and SaveProperties writes it back unchanged, because
    ''' the save first removes every passthrough on the component. It is cleared at the start of
    ''' each refresh, so entries never carry over between components.
    ''' </summary>
    Private _attributesNotShown As Dictionary(Of String, PassthroughValue) = New Dictionary(Of String, PassthroughValue)()

    Friend Sub New()
        MyBase.New()
        
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        
    End Sub


#Region "Binding"

    ''' <summary>
    ''' Replaces the selected component's passthroughs with what the pane holds. The order matters:
    ''' every existing passthrough is removed first, then the held-aside attributes are re-added,
    ''' then each row is written. Skipping the re-add would drop attributes the user never saw. The
    ''' dirty-flag checks bracket the write so that PostSaveDirtyFlagCheck can announce a change.
    ''' </summary>
    Private Sub SaveProperties()
        ' While the inactive panel is showing, no rows reflect the component (it is unbound, the
        ' root node, or allows no passthroughs), so nothing is saved.
        If pnlInactive.Visible Then Return

        ' First validation, check for a binding of the selected tree node. If no binding found, return
        If IsNothing(Bindings) Then Return
        ' Second validation, check that selected item is a component. If not a component, return
        If IsNothing(SelectedComponent) Then Return
        ' Validate that we have a selectedComponentName
        If Len(SelectedComponentName) < 1 Then Return

        ' Validate that selected component should have passthroughs. If not, return
        If Not SelectedComponent.IsPassthroughAttributesAllowed() Then
            Return
        End If

        ' Before saving for real, do a "dirty flag" check
        PreSaveDirtyFlagCheck()

        ' Save.  Use the stored component in advance of the removal just below...
        Dim comp As ComponentAttributeGroup = SelectedComponent

        ' The name is captured before the removal so that every following call targets the same
        ' component.
        Dim nID As String = SelectedComponentName

        ' Remove all the exising passthroughs from the component
        Bindings.RemoveCompositorPassthroughAttributes(nID)

        '
        ' The attributes listed in the PropertiesBinder table are not always all the attributes
        ' for that component. (Some may be in the attribute window component properties, two
        ' controls are in the Quick Edit Properties group). We need to add these attributes
        ' not in the table back to the component.
        ' ------------------------------------------------------------------------------------------
        ' When the properties binder loads _attributesNotShown is set to the properties which should
        ' be in the PropertiesBinder but are not.  So before saving, take that dictionary and add
        ' it to the component.
        Dim attributesNotShownEnumerator As IDictionaryEnumerator = CType(_attributesNotShown.GetEnumerator(), IDictionaryEnumerator)
        ' Each value is passed back with its stored type, so a hidden attribute keeps its
        ' encoding.
        While attributesNotShownEnumerator.MoveNext()
            Dim key As String = attributesNotShownEnumerator.Key.ToString()
            Dim value As PassthroughValue = CType(attributesNotShownEnumerator.Value, PassthroughValue)
            Bindings.CreateOrUpdateCompositorPassthroughAttribute(nID, key, value.Value, value.Type)
        End While

        ' Rows are read in the order they sit in pnlProperties.Controls, and this includes the
        ' blank trailing row.
        Dim propertiesBinderRows() As PropertiesBinderRow = GetPropertiesBinderRows()

        Dim propertyName, propertyValue As String
        Dim propertyType As Cdf.Generated.PassThroughValueType

        For Each propertiesBinderRow As PropertiesBinderRow In propertiesBinderRows
            propertyName = propertiesBinderRow.tbxName.Text
            propertyValue = propertiesBinderRow.tbxValue.Text

            ' Three options:
            ' Index 0 is "HTML encoded"
            ' Index 1 is "Unencoded"
            ' Index 2 is "Resource Key"
            '
            ' The Enumeration Cdf.PassThroughValueType("Text", "Literal) is a 
            ' little loose with the spelling, so these must match it.
            '   PassThroughValueType.Literal = not encoded
            '   PassThroughValueType.Text = html encoded
            '   PassThroughValueType.Model = Resource Key
            Select Case propertiesBinderRow.cmbType.SelectedIndex
                Case 0
                    propertyType = PassThroughValueType.Text
                Case 1
                    propertyType = PassThroughValueType.Literal
                Case 2
                    propertyType = PassThroughValueType.Model
                ' An index of -1 (nothing selected) or any unexpected index saves as Text, which
                ' matches the HTML Encoded fallback used when loading.
                Case Else
                    propertyType = PassThroughValueType.Text
            End Select


            ' here, nID is THE compositor name
            '	propertyName = the actual passthrough name (like "AllowDismissErrorMessage" for TabContainers in Compositor)

            If Len(propertyName) > 0 AndAlso Len(propertyValue) > 0 Then
                ' A row with an empty name or an empty value is skipped. So the blank trailing row
                ' is never saved, and clearing a value removes that attribute, since all
                ' passthroughs were removed above. Two rows with the same name are both passed to
                ' CreateOrUpdateCompositorPassthroughAttribute, in row order.
                Bindings.CreateOrUpdateCompositorPassthroughAttribute(nID, propertyName, propertyValue, propertyType)
            End If
        Next

        ' After saving, do a post-save dirty flag check
        PostSaveDirtyFlagCheck()

    End Sub

#End Region

#Region "Load Properties"

    ''' <summary>
    ''' Rebuilds the table for the current selection. Old rows and held-aside attributes are cleared
    ''' first. No Bindings or an unbound component gives the unbindable message; the root node or a
    ''' component without passthroughs gives the no-properties message. Rows are built only when
    ''' none of these apply.
    ''' </summary>
    Private Sub RefreshPropertiesBinderRows()

        RemoveAllPropertiesBinderRows()
        _attributesNotShown.Clear()

        If IsNothing(Bindings) OrElse IsSelectedComponentUnbound Then
            UpdateInactivePanel(False, False)
            Return
        End If

        If IsSelectedComponentTheRootNode Then
            UpdateInactivePanel(True, False)
            Return
        End If

        If Not SelectedComponent.IsPassthroughAttributesAllowed() Then
            UpdateInactivePanel(True, False)
            Return
        End If

        UpdateInactivePanel(True, True)

        Dim comp As ComponentAttributeGroup
        Dim parentControl As Control = pnlProperties

        Dim nameCount As Integer = 0

        ' Rows stack downward from just below the column header, and each new row's top is the
        ' previous row's bottom. So with a header bottom of 20, the first row starts at 24.
        Dim top As Integer = lblNameCol.Bounds.Bottom + 4

        comp = SelectedComponent
        Dim listOfProperties As System.Collections.ICollection = comp.GetPropertyNames()

        Dim pb As PropertiesBinderRow

        ' There are attributes we do not show but should exist on the component.  Find out which 
        ' attributes which should not be shown because of the browsable tag.

        Dim propertyObject As Object = Nothing

        ' Only grab all these attributes if 1) superbasic and 2) data is loaded and 3) grabbing superbasic
        ' passthroughs logic thinks data should be loaded, but it's not a good check, we know the tag is
        ' supposed to have data
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic AndAlso SelectedComponent IsNot Nothing AndAlso SelectedComponentNode IsNot Nothing Then
            ' In SuperBasic mode the selected node's tag text is parsed, and its first tag is
            ' turned into an object whose properties can be queried. In other modes propertyObject
            ' stays Nothing, and every property gets a row.
            Dim TagParser As New ASPXParser()
            TagParser.Parse(SelectedComponentNode.TagText)
            Dim aspxTag As Parser.Tag = CType(TagParser.GenAndAspInCurrentDomLevel(0), Parser.Tag)

            propertyObject = PropertyGridUtils.CreateObject(aspxTag, Bindings)
        End If


        For Each name As String In listOfProperties

            Dim o As PassthroughValue = comp.GetProperty(name, False)
            ' A property that this object has and reports as browsable is held in
            ' _attributesNotShown instead of getting a row; SaveProperties still saves it.
            If Not propertyObject Is Nothing AndAlso PropertyGridUtils.HasProperty(propertyObject, name) Then
                If PropertyGridUtils.IsPropertyBrowsable(propertyObject, name) Then
                    _attributesNotShown.Add(name, o)
                    Continue For
                End If
            End If

            Dim value As String = o.GetRawValue

            ' The stored type is compared case-insensitively with the enum names, so "Literal" or
            ' "LITERAL" shows as Unencoded and "Model" shows as Resource Key. Any other or empty
            ' type shows as HTML Encoded. These strings must match the combo items exactly for
            ' AddPropertiesBinderRow to select them.
            Dim type As String = Utils.StringUtils.InvariantLCase(o.Type)
            Dim dropDownType As String
            If type = System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.Literal).ToLowerInvariant() Then
                dropDownType = "Unencoded"
            ElseIf type = System.Enum.GetName(GetType(PassThroughValueType), PassThroughValueType.Model).ToLowerInvariant Then
                dropDownType = "Resource Key"
            Else
                ' We always fall back to HTML encoding, we cannot figure out what to display
                ' build usrPropertiesBinderRow with attribute information
                dropDownType = "HTML Encoded" ' PassThroughValueType.Text
            End If

            ' Row names carry a running number (usrPropertiesBinderRow0, usrPropertiesBinderRow1
            ' and so on) that GetRowIndex later parses back.
            pb = AddPropertiesBinderRow(parentControl, "usrPropertiesBinderRow" & nameCount, name, value, dropDownType, top)
            top = pb.Bounds.Bottom
            nameCount += 1
        Next

        ' add one blank property for obvious user entry point
        pb = AddPropertiesBinderRow(parentControl, "usrPropertiesBinderRow" & nameCount, Nothing, Nothing, Nothing, top)
        ' The trailing row's delete button stays hidden until a name is typed into it, so the
        ' entry row cannot be removed.
        pb.btnDelete.Visible = False

    End Sub

    ''' <summary>
    ''' Either shows the inactive panel with one message or hides it. A False bIsTagBindable wins
    ''' over bIsTagHasProperties, and both True leaves the panel hidden and the table usable.
    ''' SaveProperties checks this panel's visibility to decide whether to save.
    ''' </summary>
    Private Sub UpdateInactivePanel(ByVal bIsTagBindable As Boolean, ByVal bIsTagHasProperties As Boolean)
        Try
            lblTagUnbindable.Visible = False
            lblTagHasNoProperties.Visible = False

            pnlInactive.Visible = False
            ' The panel is reset to the hidden state first, so a previous message never stays up
            ' for a new selection.
            pnlInactive.SendToBack()

            If Not bIsTagBindable Then
                pnlInactive.BringToFront()
                pnlInactive.Visible = True
                lblTagUnbindable.BringToFront()
                lblTagUnbindable.Visible = True
                lblTagUnbindable.Text = "There can be no settable properties for " & _
                                        BindingWizard.Instance.treeBinderMain.SelectedNode.Text & "."
                Return
            End If

            If Not bIsTagHasProperties Then
                pnlInactive.BringToFront()
                pnlInactive.Visible = True
                lblTagHasNoProperties.BringToFront()
                lblTagHasNoProperties.Visible = True
                lblTagHasNoProperties.Text = "There are no settable properties for " & _
                                        BindingWizard.Instance.treeBinderMain.SelectedNode.Text & "."

            End If
        Catch ex As Exception
            ' Any failure is logged as a warning and swallowed, so it never reaches the caller.
            CommonUtils.LogEvent("Unexpected exception in PropertiesBinder.UpdateInactivePanel().  Low memory?", _
                "", "PropertiesBinder.UpdateInactivePanel()", ex, EventLogEntryType.Warning)
        End Try
    End Sub

#End Region

#Region "UI handlers"

    Private Sub RemoveAllPropertiesBinderRows()
        With pnlProperties.Controls
            ' Walks backwards so that RemoveAt does not shift the positions still to be visited,
            ' and the Count checks stop the loop if the collection has shrunk. Only
            ' PropertiesBinderRow controls are removed and disposed; header labels stay.
            For index As Integer = .Count - 1 To 0 Step -1
                If .Count <= index Then
                    Exit For
                End If
                Dim c As Control = .Item(index)

                If TypeOf c Is PropertiesBinderRow AndAlso .Count > index Then
                    .RemoveAt(index)
                    c.Dispose()
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Removes one row and closes the gap by moving every row below it up by its height. For
    ''' example, with rows at 24, 48 and 72, each 24 high, deleting the middle one moves the last to
    ''' 48.
    ''' </summary>
    Private Sub RemovePropertiesBinderRow(ByVal c As PropertiesBinderRow)
        ' Focus moves into the row's name box when the pane does not already hold focus.
        If Not ContainsFocus Then c.tbxName.Focus()

        Dim top As Integer = c.Top
        Dim height As Integer = c.Height

        With pnlProperties.Controls
            For Each p As PropertiesBinderRow In GetPropertiesBinderRows()
                If p.Top > top Then
                    p.Top -= height
                End If
            Next

            .Remove(c)
        End With
        c.Dispose()
    End Sub

    ''' <summary>
    ''' Collects the rows in pnlProperties.Controls order, skipping labels and any other controls.
    ''' </summary>
    Private Function GetPropertiesBinderRows() As PropertiesBinderRow()
        Dim childControls As New ArrayList()

        For Each c As Control In pnlProperties.Controls
            If TypeOf c Is PropertiesBinderRow Then
                childControls.Add(c)
            End If
        Next
        Return CType(childControls.ToArray(GetType(PropertiesBinderRow)), PropertiesBinderRow())
    End Function

    Private Function AddPropertiesBinderRow(ByVal container As Control, ByVal name As String, ByVal propName As String, ByVal propValue As String, ByVal propType As String, ByVal locationTop As Integer) As PropertiesBinderRow
        Dim row As New PropertiesBinderRow

        row.Name = name
        row.tbxName.Text = propName
        row.tbxValue.Text = propValue
        ' FindStringExact returns -1 when propType is Nothing or matches no item. Math.Max turns
        ' that into index 0, which SaveProperties saves as Text.
        row.cmbType.SelectedIndex = Math.Max(0, row.cmbType.FindStringExact(propType))

        ' The row spans the container's display area and stretches with it horizontally.
        row.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        row.Left = container.DisplayRectangle.X
        row.Top = locationTop
        row.Width = container.DisplayRectangle.Width

        container.Controls.Add(row)

        ' Every row gets the same two handlers, and they work out which row is involved from the
        ' sender.
        AddHandler row.tbxName.TextChanged, AddressOf usrPropertiesBinderRow_tbxName_TextChanged
        AddHandler row.btnDelete.Click, AddressOf usrPropertiesBinderRow_btnDelete_Click

        Return row
    End Function

    ''' <summary>
    ''' Grows the table while the user types. When the edited name box belongs to the last control
    ''' in pnlProperties and now has text, that row gets its delete button and a fresh blank row is
    ''' added right under it. Edits in any other row do nothing here. The cast requires the last
    ''' control in pnlProperties to be a row.
    ''' </summary>
    Private Sub usrPropertiesBinderRow_tbxName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tempPropertyContainer As PropertiesBinderRow = _
                CType(pnlProperties.Controls.Item(pnlProperties.Controls.Count - 1), PropertiesBinderRow)
        Dim hasChanged As System.Windows.Forms.TextBox = _
                CType(sender, System.Windows.Forms.TextBox)

        ' IF we are changing IN the BOTTOM control AND we have text added (e.g. we are typing) THEN...
        If hasChanged Is tempPropertyContainer.tbxName AndAlso Len(hasChanged.Text) > 0 Then
            tempPropertyContainer.btnDelete.Visible = True
            ' GetRowIndex plus one is evaluated before concatenation, because + binds tighter than
            ' &. So a bottom row named usrPropertiesBinderRow3 produces usrPropertiesBinderRow4.
            tempPropertyContainer = AddPropertiesBinderRow(tempPropertyContainer.Parent, _
                                   "usrPropertiesBinderRow" & GetRowIndex(tempPropertyContainer) + 1, _
                                   Nothing, Nothing, Nothing, tempPropertyContainer.Bounds.Bottom)
            tempPropertyContainer.btnDelete.Visible = False
        End If
    End Sub

    Private Sub usrPropertiesBinderRow_btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender is the delete button, so the owning row is found by walking up its parents.
        Dim propertiesBinderRow As PropertiesBinderRow = GetPropertiesBinderRowContainer(CType(sender, Control))
        If Not IsNothing(propertiesBinderRow) Then
            RemovePropertiesBinderRow(propertiesBinderRow)
        End If
    End Sub

    Private Shared Function GetRowIndex(ByVal c As PropertiesBinderRow) As Integer
        ' Parses the number after the fixed prefix; for example, usrPropertiesBinderRow12 gives
        ' 12. A name without a numeric suffix makes CInt throw.
        Return CInt(c.Name.Substring("usrPropertiesBinderRow".Length))
    End Function

    Private Shared Function GetPropertiesBinderRowContainer(ByVal c As Control) As PropertiesBinderRow
        ' Returns the nearest row among the control itself and its ancestors, or Nothing if none
        ' is found.
        While Not IsNothing(c)
            If TypeOf c Is PropertiesBinderRow Then Return CType(c, PropertiesBinderRow)
            c = c.Parent
        End While
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Saves against the outgoing selection before SelectedComponent changes, and the paired
    ''' Changed handler then loads the new one. Both do nothing while the pane is hidden, because
    ''' the VisibleChanged handler saves on hide and loads on show.
    ''' </summary>
    Private Sub PropertiesBinder_SelectedComponentChanging(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedComponentChanging
        If Me.Visible Then
            Me.SaveBindings()
        End If
    End Sub

    Private Sub PropertiesBinder_SelectedComponentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedComponentChanged
        If Me.Visible Then
            Me.LoadBindings()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the pane saves even while the pane stays visible.
    ''' </summary>
    Private Sub PropertiesBinder_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.SaveBindings()
    End Sub

    Private Sub PropertiesBinder_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then
            Me.SaveBindings()
        Else
            Me.LoadBindings()
        End If
    End Sub

    Private Sub formBinder_BinderExiting(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles formBinder.BinderExiting
        ' On binder exit, saves only when the pane is showing and holds focus.
        If Me.Visible AndAlso Me.ContainsFocus Then
            Me.SaveBindings()
        End If
    End Sub


#Region "database event handlers"

    ''' <summary>
    ''' Every formBinder handler below follows the same pattern: ignore events this pane raised
    ''' itself, ignore events about a node other than the selected one, and reload while visible.
    ''' Args of Nothing trigger a reload whatever the node.
    ''' </summary>
    Private Sub formBinder_ComponentPassthroughAttributesChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentPassthroughAttributesChanged
        If System.Object.ReferenceEquals(sender, Me) Then
            Return
        End If
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then
            Return
        End If

        If Me.Visible Then
            LoadBindings()
        End If
    End Sub

    ''' <summary>
    ''' Binding a node can change whether the table is usable, so the rows are rebuilt.
    ''' </summary>
    Private Sub formBinder_NodeBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeBound
        If System.Object.ReferenceEquals(sender, Me) Then
            Return
        End If
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then
            Return
        End If

        If Me.Visible Then
            LoadBindings()
        End If
    End Sub

    ''' <summary>
    ''' Unbinding can switch the pane to the unbindable message through RefreshPropertiesBinderRows.
    ''' </summary>
    Private Sub formBinder_NodeUnBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeUnBound

        If System.Object.ReferenceEquals(sender, Me) Then
            Return
        End If
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then
            Return
        End If

        If Me.Visible Then
            LoadBindings()
        End If
    End Sub

    ''' <summary>
    ''' Reloads so that the rows reflect the component after its type changes.
    ''' </summary>
    Private Sub formBinder_ComponentTypeChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentTypeChanged
        If System.Object.ReferenceEquals(sender, Me) Then
            Return
        End If
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then
            Return
        End If

        If Me.Visible Then
            LoadBindings()
        End If
    End Sub

    ''' <summary>
    ''' A display style change triggers the same reload path.
    ''' </summary>
    Private Sub formBinder_ComponentDisplayStyleChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentDisplayStyleChanged
        If System.Object.ReferenceEquals(sender, Me) Then
            Return
        End If
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then
            Return
        End If

        If Me.Visible Then
            LoadBindings()
        End If
    End Sub
#End Region


    ''' <summary>
    ''' The base class's save entry point, which only forwards to SaveProperties.
    ''' </summary>
    Friend Overrides Sub SaveBindings()
        Me.SaveProperties()
    End Sub

    ''' <summary>
    ''' After the base check, a dirty binder raises ComponentPassthroughAttributesChanged with Me as
    ''' sender, so other listeners hear of the change. This pane's own handler ignores it through
    ''' the sender check. Any exception from raising the event is swallowed.
    ''' </summary>
    Protected Overrides Sub PostSaveDirtyFlagCheck()
        MyBase.PostSaveDirtyFlagCheck()
        If Not Binder.CbfIsDirty Then
            Exit Sub
        End If
        Try
            Dim args As New BinderTreeNodeArgs(Me.SelectedComponentNode)
            Binder.OnComponentPassthroughAttributesChanged(Me, args)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The base class's load entry point, which rebuilds every row from the selected component.
    ''' </summary>
    Friend Overrides Sub LoadBindings()
        Me.RefreshPropertiesBinderRows()
    End Sub

    ' this is the help button thing, when user clicks on the "Question-mark, i-in-circle" icon
    Private Sub pbxTagPropertiesHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim helpTopic As String
        ' Maps the selected tree node's tag type to a help topic, comparing in invariant upper
        ' case so that "hyperlink" and "HyperLink" reach the same case. Any unlisted tag type
        ' opens CustomPassthroughAttributes. The cast requires SelectedNode to be a
        ' BinderTreeNode.
        Select Case Utils.StringUtils.InvariantUCase(CType(Binder.treeBinderMain.SelectedNode, BinderTreeNode).TagType)
            Case Utils.StringUtils.InvariantUCase("Button"), _
                Utils.StringUtils.InvariantUCase("ImageButton"), _
                Utils.StringUtils.InvariantUCase("LinkButton"), _
                Utils.StringUtils.InvariantUCase("PushButton")
                helpTopic = "ButtonPassthroughs"

            Case Utils.StringUtils.InvariantUCase("CategoryFilter")
                helpTopic = "CategoryFilterPassthroughs"

            Case Utils.StringUtils.InvariantUCase("FieldFilter")
                helpTopic = "FieldFilterPassthroughs"

            Case Utils.StringUtils.InvariantUCase("FieldLabel")
                helpTopic = "FieldLabelPassthroughs"

            Case Utils.StringUtils.InvariantUCase("FieldStatistic")
                helpTopic = "FieldStatisticPassthroughs"

            Case Utils.StringUtils.InvariantUCase("FieldValue")
                helpTopic = "FieldValuePassthroughs"

            Case Utils.StringUtils.InvariantUCase("Html")
                helpTopic = "HTMLPassthroughs"

            Case Utils.StringUtils.InvariantUCase("HyperLink")
                helpTopic = "HyperlinkPassthroughs"

            Case Utils.StringUtils.InvariantUCase("Image")
                helpTopic = "ImagePassthroughs"

            Case Utils.StringUtils.InvariantUCase("Label")
                helpTopic = "LabelPassthroughs"

            Case Utils.StringUtils.InvariantUCase("Literal")
                helpTopic = "LiteralPassthroughs"

            Case Utils.StringUtils.InvariantUCase("Record")
                helpTopic = "RecordPassthroughs"

            Case Utils.StringUtils.InvariantUCase("SearchFilter")
                helpTopic = "SearchFilterPassthroughs"

            Case Utils.StringUtils.InvariantUCase("TabContainer")
                helpTopic = "TabContainerPassthroughs"


            Case Utils.StringUtils.InvariantUCase("TabPanel")
                helpTopic = "TabPanelPassthroughs"

            Case Utils.StringUtils.InvariantUCase("Table")
                helpTopic = "TablePassthroughs"

            Case Utils.StringUtils.InvariantUCase("TableStatistic")
                helpTopic = "TableStatisticPassthroughs"

            Case Utils.StringUtils.InvariantUCase("Text")
                helpTopic = "TextPassthroughs"

            Case Utils.StringUtils.InvariantUCase("USE")
                helpTopic = "UsePassthroughs"
            Case Else
                helpTopic = "CustomPassthroughAttributes"
        End Select

        HelpMenuHandler.ShowHelp(Me, helpTopic)
    End Sub

    ''' <summary>
    ''' The link shares the help handler, and the event args it passes along are not used there.
    ''' </summary>
    Private Sub LinkLblHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLblHelp.LinkClicked
        Me.pbxTagPropertiesHelp_Click(sender, e)
    End Sub
End Class
End Namespace
