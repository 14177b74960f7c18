' A formula-tab panel lists the qualifying sibling controls of the loaded component as checkboxes
' and keeps the checked names as a comma-separated list in the InternalUse:ResetControls property.
' The host calls Initialize, then LoadComp, then Refresh. Refresh builds the checkboxes and
' records a baseline list and the component's previous AutoPostBack value. When the first box is
' ticked on an empty baseline, CheckedChanged turns AutoPostBack on. It sets it either in the ASPX
' markup held by the block editor's cell editor and on the property sheet's selected tag, or as a
' passthrough attribute. Unticking back to the baseline restores the previous value. Save writes
' the list and reports whether anything changed, including an AutoPostBack change.
Imports System.Windows.Forms
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    Friend Class ResetControlsPanel
        Inherits System.Windows.Forms.UserControl
        Implements IFormulaPanel

        ''' <summary>
        ''' Set by LoadComp and cleared by Initialize. Refresh and CheckedChanged read it without a
        ''' null check, so LoadComp must come first.
        ''' </summary>
        Protected _Comp As ComponentAttributeGroup
        ''' <summary>Clicked on each tick, so a PropertyDialog hosting the panel can enable Cancel.</summary>
        Friend DummyButton As New GenericFormulaPanel.ChangeButton
        ''' <summary>
        ''' True when the ticked names differ from the baseline that Refresh recorded or the last
        ''' Save wrote.
        ''' </summary>
        Friend hasChanges As Boolean

        Public Sub New()
            MyBase.New()

            InitializeComponent()
            ' The panel fills its host, and checkboxes are stacked from the top at fixed x = 0.
            Me.Dock = DockStyle.Fill

        End Sub

        Private _PanelType As String

        ''' <summary>
        ''' Maps each listed control name to its checkbox. Names are unique keys, and this is the
        ''' only source for GetCurrentResetControlInString.
        ''' </summary>
        Private _checkBoxControls As New Dictionary(Of String, CheckBox)
        Private _ResetCtrlAttrName As String = "InternalUse:ResetControls"
        ''' <summary>
        ''' The baseline list compared against the current ticks. Empty means no reset controls were
        ''' ticked, which is what allows AutoPostBack to be switched on.
        ''' </summary>
        Private _prevResetControlsInStr As String = ""
        ''' <summary>
        ''' Nothing stands for no AutoPostBack setting, so a restore removes the attribute instead
        ''' of writing a value.
        ''' </summary>
        Private _prevAutoPostBackVal As String = Nothing

        ''' <summary>
        ''' Plain controls qualify by their Type attribute alone.
        ''' </summary>
        Private _qualifiedCtrlType As String() = {"Label", "Literal", "FieldSort", "TextBox"}
        ''' <summary>
        ''' FieldValue controls qualify by FieldDisplayStyle. FieldFilter controls accept only the
        ''' two list styles in the next array.
        ''' </summary>
        Private _qualifiedFieldValueCtrlType As String() = {"DropDownList", "ListBox", "RadioButtonList", "TextBox", "Literal", "Label", "CheckBox"}
        Private _qualifiedFilterType As String() = {"DropDownList", "ListBox"}
        ''' <summary>
        ''' Aspx controls qualify by their full ControlClass name, not a short style name.
        ''' </summary>
        Private _qualifiedAspxCtrlType As String() = {"System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox", _
                                                 "System.Web.UI.WebControls.RadioButtonList", "System.Web.UI.WebControls.TextBox", "System.Web.UI.WebControls.Literal", "System.Web.UI.WebControls.Label", _
                                                 "System.Web.UI.WebControls.CheckBox"}


#Region " IFormulaPanel Members "

        Public ReadOnly Property ApplyAttributeName() As String Implements IFormulaPanel.ApplyAttributeName
            Get
                Return "InternalUse:ApplyResetControls"
            End Get
        End Property

        ''' <summary>
        ''' The apply flag defaults to off for this panel.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultValueOfApply() As Boolean Implements IFormulaPanel.DefaultValueOfApply
            Get
                Return False

            End Get
        End Property

        Public Sub LoadComp(ByVal comp As ComponentAttributeGroup) Implements IFormulaPanel.LoadComp
            _Comp = comp
        End Sub

        ' GHI 4416 - don't reconstruct the controls everytime the tab is selected.
        ' Once created, just check/uncheck the controls based on the component
        ' attribute.
        Public Shadows Sub Refresh() Implements IFormulaPanel.Refresh
            ' Refresh adds checkboxes with Dictionary.Add, so calling it twice without Initialize
            ' in between throws on the first repeated control name.
            Me.SuspendLayout()
            ' The first checkbox goes 2 pixels below Label1, and each later one goes 2 pixels
            ' below the previous one.
            Dim ypos As Integer = Label1.Height + 2
            Dim compDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            ' The component's InsideItemTemplate attribute is compared case-insensitively to
            ' "true", with "False" when it is missing.
            Dim onInsideItemTemplate As Boolean = StringUtils.InvariantEquals(_Comp.GetAttribute("InsideItemTemplate", "False"), "true", True)
            ' The candidates are the controls that compDef reports for this component's
            ' InsideControl attribute.
            Dim textbox_ctrls As ComponentAttributeGroup() = compDef.GetInsideControls(_Comp.GetAttribute("InsideControl", ""))

            ' Get the existing string list of controls.
            Dim list As String = _Comp.GetPropertyString(_ResetCtrlAttrName, True, "")
            ' Put them in a collection
            Dim existingCtrls As New ArrayList(list.Split(","c))
            ' For each control in the list - add a checkbox with text = control name.
            ' Check the checkbox if it's in the existing string list.
            For Each textbox_ctrl As ComponentAttributeGroup In textbox_ctrls
                Dim onTextboxInsideItemTemplate As Boolean = StringUtils.InvariantEquals(textbox_ctrl.GetAttribute("InsideItemTemplate", "False"), "true", True)
                Dim controlTypeQualified As Boolean = False
                Dim typeCollection As New ArrayList
                ' Only controls on the same side of the item template are offered, and the
                ' component itself is never listed.
                If onTextboxInsideItemTemplate <> onInsideItemTemplate OrElse textbox_ctrl.Name = _Comp.Name Then
                    Continue For
                End If

                Dim controlType As String = textbox_ctrl.GetAttribute("Type", "")
                ' For example, a FieldFilter whose FieldDisplayStyle is TextBox is skipped, while
                ' a FieldValue with the same style qualifies. A plain control of Type Label
                ' qualifies through the default case.
                Select Case controlType
                    Case "FieldValue"
                        Dim fieldDisplayStyle As String = textbox_ctrl.GetAttribute("FieldDisplayStyle", "")
                        typeCollection.AddRange(_qualifiedFieldValueCtrlType)
                        If typeCollection.Contains(fieldDisplayStyle) Then
                            controlTypeQualified = True
                        End If
                    Case "FieldFilter"
                        Dim fieldDisplayStyle As String = textbox_ctrl.GetAttribute("FieldDisplayStyle", "")
                        typeCollection.AddRange(_qualifiedFilterType)
                        If typeCollection.Contains(fieldDisplayStyle) Then
                            controlTypeQualified = True
                        End If
                    Case "Aspx"
                        Dim ControlClass As String = textbox_ctrl.GetAttribute("ControlClass", "")
                        typeCollection.AddRange(_qualifiedAspxCtrlType)
                        If typeCollection.Contains(ControlClass) Then
                            controlTypeQualified = True
                        End If
                    Case Else
                        typeCollection.AddRange(_qualifiedCtrlType)
                        If typeCollection.Contains(controlType) Then
                            controlTypeQualified = True
                        End If

                End Select
                If controlTypeQualified Then
                    Dim cb1 As New CheckBox
                    cb1.Text = textbox_ctrl.Name
                    _checkBoxControls.Add(textbox_ctrl.Name, cb1)
                    ' The stored list is matched by exact, case-sensitive name. A stored value of
                    ' "A,B" ticks A and B. An empty stored value splits into one empty entry,
                    ' which matches no control.
                    If existingCtrls.Contains(textbox_ctrl.Name) Then
                        cb1.Checked = True
                    Else
                        cb1.Checked = False
                    End If
                    ' Each box goes at the current ypos, and ypos then moves down by the box's own
                    ' height plus 2.
                    cb1.Location = New System.Drawing.Point(0, ypos)
                    cb1.AutoSize = True
                    Me.Controls.Add(cb1)
                    AddHandler cb1.CheckedChanged, AddressOf CheckedChanged
                    ypos += cb1.Height + 2
                End If
            Next

            ' The baseline is rebuilt from the boxes just shown, not copied from the stored text,
            ' so a later comparison sees only displayed names, in the same order.
            _prevResetControlsInStr = GetCurrentResetControlInString()

            ' Get preivous autopostback setting
            If _Comp.Type = "Aspx" Then
                Dim blockEditor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
                ' For Aspx components the previous value comes from the autopostback attribute of
                ' the tag whose id equals the component name, in the cell editor's markup.
                Dim fullHtmlString As String = blockEditor.DataGridEditor1.CurrentCellEditor.Text()
                Dim parser As New Parser.ASPXParser
                parser.Parse(fullHtmlString)
                ' Any exception from the tag lookup is ignored, which leaves the previous value as
                ' Nothing.
                Try
                    Dim t As Parser.Tag = parser.GetTagById(_Comp.Name)
                    If Not t Is Nothing AndAlso Not t.Attributes("autopostback") Is Nothing Then
                        _prevAutoPostBackVal = t.Attributes("autopostback").Value
                    End If
                Catch
                End Try
            Else
                ' Other components read the AutoPostBack property, but only when it exists, so a
                ' missing property stays Nothing.
                If _Comp.IsPropertyExists("AutoPostBack", True) Then
                    _prevAutoPostBackVal = _Comp.GetPropertyString("AutoPostBack", True, Nothing)
                End If
            End If
            Me.ResumeLayout()
        End Sub

        ' Fixed the problem with left over unchecked controls in the
        ' combined string.
        Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Recomputed on every tick, so ticking and then unticking a box returns this to False.
            hasChanges = (GetCurrentResetControlInString() <> _prevResetControlsInStr)
            ' This simulated click tells a hosting dialog that something changed.
            DummyButton.RaiseClick()
            Dim blockEditor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor

            ' Aspx components are edited in the markup text, both in the parsed tag and in the
            ' property sheet's selected tag, so the two stay in step.
            If _Comp.Type = "Aspx" Then

                Dim fullHtmlString As String = blockEditor.DataGridEditor1.CurrentCellEditor.Text()
                ' With empty markup there is nothing to parse, so the tick changes only
                ' hasChanges.
                If (Not fullHtmlString = "") Then
                    Dim parser As New Parser.ASPXParser
                    parser.Parse(fullHtmlString)

                    Dim aspxTag As Parser.Tag = parser.GetTagById(_Comp.Name)
                    If Not aspxTag Is Nothing Then
                        If CType(sender, CheckBox).Checked Then
                            ' AutoPostBack is forced on only when the baseline was empty, meaning
                            ' this is the first reset control. It is changed only if neither the
                            ' markup tag nor the selected tag already says True.
                            If _prevResetControlsInStr = "" Then
                                ' set autopostback to true if not already true.
                                If Not StringUtils.InvariantEquals(aspxTag.GetAttribute("autopostback"), "True", True) _
                                    AndAlso Not StringUtils.InvariantEquals(blockEditor.PropertySheet.SelectedTag.GetAttribute("autopostback"), _
                                                                            "True", True) Then
                                    aspxTag.UpdateAttribute("autopostback", "true")
                                    blockEditor.PropertySheet.SelectedTag.UpdateAttribute("autopostback", "true")
                                    ' refresh the property sheet.
                                    MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid( _
                                        blockEditor.PropertySheet.SelectedTag, _
                                        blockEditor.CompDef)
                                    ' set _haveSetAutoPostBack = true - so that it will be picked up in save.
                                    _haveSetAutoPostBack = True
                                End If
                            End If
                        Else
                            ' Get the full string of checked controls
                            If _prevResetControlsInStr = GetCurrentResetControlInString() Then
                                ' if full string is equal to the previous value and user unchecks the latest control
                                ' reset the "autopostback" value.
                                If StringUtils.InvariantEquals(aspxTag.GetAttribute("autopostback"), "True", True) _
                                    AndAlso StringUtils.InvariantEquals(blockEditor.PropertySheet.SelectedTag.GetAttribute("autopostback"), _
                                                                            "True", True) Then
                                    ' set autopostback to previously value.
                                    If _prevAutoPostBackVal Is Nothing Then
                                        ' Nothing previously means the attribute did not exist, so
                                        ' it is removed rather than set to an empty value.
                                        aspxTag.RemoveAttribute("autopostback")
                                        blockEditor.PropertySheet.SelectedTag.RemoveAttribute("autopostback")
                                    Else
                                        aspxTag.UpdateAttribute("autopostback", _prevAutoPostBackVal)
                                        aspxTag.UpdateAttribute("autopostback", _prevAutoPostBackVal)
                                        blockEditor.PropertySheet.SelectedTag.UpdateAttribute("autopostback", _prevAutoPostBackVal)
                                    End If
                                    ' refresh the property sheet.
                                    MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid( _
                                        blockEditor.PropertySheet.SelectedTag, _
                                        blockEditor.CompDef)
                                    ' set _haveSetAutoPostBack = false - autopostback is back to its previous value.
                                    _haveSetAutoPostBack = False
                                End If
                            End If
                        End If

                        ' The parsed markup, changed or not, is printed back into the cell editor,
                        ' because edits to aspxTag exist only in the parser until then.
                        blockEditor.DataGridEditor1.CurrentCellEditor.Text = parser.PrintWithoutTrim()
                    End If
                End If
            Else
                ' Non-Aspx components keep AutoPostBack as a passthrough attribute on _Comp, with
                ' the same first-tick and back-to-baseline rules.
                If CType(sender, CheckBox).Checked Then
                    If _prevResetControlsInStr = "" Then
                        ' set autopostback to true if not already true.
                        If Not StringUtils.InvariantEquals(_Comp.GetPropertyString("AutoPostBack", True, ""), "True", True) Then
                            _Comp.CreateOrUpdatePassthroughAttribute("AutoPostBack", "True")
                            ' refresh the property sheet.
                            MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid( _
                                blockEditor.PropertySheet.SelectedTag, _
                                blockEditor.CompDef)
                            ' set _haveSetAutoPostBack = true - so that it will be picked up in save.
                            _haveSetAutoPostBack = True
                        End If
                    End If
                Else
                    ' Get the full string of checked controls
                    If _prevResetControlsInStr = GetCurrentResetControlInString() Then
                        ' if full string is equal to the previous value and user unchecks the latest control
                        ' reset the "autopostback" value.
                        If StringUtils.InvariantEquals(_Comp.GetPropertyString("AutoPostBack", True, ""), "True", True) Then
                            ' set autopostback to previously value.
                            If _prevAutoPostBackVal Is Nothing Then
                                ' As in the Aspx branch, a missing previous value means the
                                ' property is removed.
                                _Comp.RemoveProperty("AutoPostBack", True)
                            Else
                                _Comp.CreateOrUpdatePassthroughAttribute("AutoPostBack", _prevAutoPostBackVal)
                            End If
                            ' refresh the property sheet.
                            MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid( _
                                blockEditor.PropertySheet.SelectedTag, _
                                blockEditor.CompDef)
                            ' set _haveSetAutoPostBack = false - autopostback is back to its previous value.
                            _haveSetAutoPostBack = False
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The handler is detached before each box is disposed, so disposing fires no
        ''' CheckedChanged. State is then reset for the next LoadComp and Refresh.
        ''' </summary>
        Public Sub Initialize() Implements IFormulaPanel.Initialize
            For Each cb1 As CheckBox In _checkBoxControls.Values
                RemoveHandler cb1.CheckedChanged, AddressOf CheckedChanged
                Me.Controls.Remove(cb1)
                cb1.Dispose()
            Next
            _Comp = Nothing
            _prevResetControlsInStr = ""
            _checkBoxControls = New Dictionary(Of String, CheckBox)
            _prevAutoPostBackVal = Nothing
            _haveSetAutoPostBack = False
        End Sub

        Public Function GetCurrentResetControlInString() As String
            Dim ResetControlsValue As String = ""
            ' The order follows the dictionary enumeration, so the baseline and later strings are
            ' built the same way and can be compared as text.
            Dim iter As System.Collections.IDictionaryEnumerator = _checkBoxControls.GetEnumerator()
            While iter.MoveNext()
                Dim cb1 As System.Windows.Forms.CheckBox = CType(iter.Value, System.Windows.Forms.CheckBox)
                If cb1.Checked Then
                    ResetControlsValue = ResetControlsValue & iter.Key.ToString & ","
                End If
            End While
            ' With boxes A, B and C and only A and C ticked, the loop builds "A,C," and the trim
            ' gives "A,C". With nothing ticked the result is "".
            Return ResetControlsValue.TrimEnd(","c)
        End Function

        ''' <summary>
        ''' Set by CheckedChanged when it changes AutoPostBack, so Save reports dirty even when the
        ''' reset list matches the baseline.
        ''' </summary>
        Dim _haveSetAutoPostBack As Boolean = False
        Public Function Save(ByVal comp As ComponentAttributeGroup) As Boolean Implements IFormulaPanel.Save
            Dim isDirty As Boolean = False
            ' Without a target component nothing is written and False is returned.
            If comp Is Nothing Then
                Return isDirty
            End If

            ' The flag is cleared once reported, so a second Save without new changes does not
            ' report dirty for it again.
            If _haveSetAutoPostBack Then
                isDirty = True
                _haveSetAutoPostBack = False
            End If

            Dim ResetControlsValue As String = GetCurrentResetControlInString()
            If ResetControlsValue <> _prevResetControlsInStr Then
                ' An empty list removes the property instead of storing an empty string.
                If ResetControlsValue = "" Then
                    comp.RemoveProperty(_ResetCtrlAttrName, True)
                Else
                    comp.CreateOrUpdatePassthroughAttribute(_ResetCtrlAttrName, ResetControlsValue)
                End If
                ' record the latest check reset control values in case user unchecks
                ' a checkbox after a save.
                _prevResetControlsInStr = ResetControlsValue
                ' The saved list becomes the new baseline, so later untick logic and hasChanges
                ' compare against what was last written.
                isDirty = True
            End If
            Return isDirty
        End Function

#End Region

    End Class
End Namespace
