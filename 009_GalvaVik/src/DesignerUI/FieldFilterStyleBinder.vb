' Lets the designer choose how a field filter renders: as a text box, drop-down list, list box or
' quick selector. The constructor reads the tag's "FieldDisplayStyle" attribute and its
' passthroughs to set the radio buttons, inputs and population panel. It then disables choices
' ruled out by the tag type, license, binding mode or device size. The CheckedChanged handlers
' keep dependent controls enabled and filled as the user switches styles. SaveBindings writes the
' selected style and its passthroughs back before calling the base implementation.
Option Strict On
Option Explicit On 

Imports System
Imports GalvaVik.DesignerUI
Imports Microsoft.VisualBasic
Imports GalvaVik.Designer
Imports BaseClasses.Utils

Namespace DesignerUI
Friend Class FieldFilterStyleBinder
	Inherits TagBinderBase
	
	''' <summary>
	''' Compositor-specific width key, preferred over the generic "Columns" passthrough whenever the
	''' current compositor defines it.
	''' </summary>
	Private _textBoxWidthParamName As String
	''' <summary>
	''' Any non-empty value of this passthrough means the list holds only values from the result
	''' set; its absence means all possible values.
	''' </summary>
	Private Const POPULATE_FILTER_PASSTHROUGH_NAME As String = "OnlyDisplayMatchableValues"
	Private Const CSS_CLASS As String = "CssClass"
    Private _textBoxRow As String = "Rows"
    Private _SelectionMode As String = "SelectionMode"
	Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition)
		MyBase.New(node, cbf, node.TagType)
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		' Must be built before the display style is read, because the TextBox branch below and
		' SaveBindings look it up; e.g. a compositor named "Grid" gives "GridTextBox:Columns".
		_textBoxWidthParamName = CurrentCompositorName & "TextBox:Columns"
				
		' Date filters can only be text boxes, so the attribute is forced to "TextBox" before it
		' is read below, which routes the load into the TextBox branch. The Else branch does not
		' touch rbtnSelector.
		If GetAttribute("Type") = "DateFilter" Then
			SetAttribute("FieldDisplayStyle", "TextBox")
			rbtnDropDownList.Enabled = False
			rbtnListBox.Enabled = False
			rbtnSelector.Enabled = False
		Else
			rbtnDropDownList.Enabled = True
			rbtnListBox.Enabled = True
		End If
		
        Dim allPossibleValuesText As String = "All possible values"
        Dim usuallyFasterText As String = " (usually faster)"
        Dim onlyValuesContainedText As String = "Only values contained in "

        Dim usuallySlowerText As String = " result set (usually slower)"
        Dim tableName As String = GetPassthrough("InternalUse:Table")
        Dim columnName As String = GetPassthrough("Field")
        ' If either the table or the field passthrough is empty, the captions drop the qualifier;
        ' otherwise table "Orders" and field "Status" give "All possible values in Orders.Status
        ' (usually faster)".
        If tableName = "" OrElse columnName = "" Then
            rbtnAllPossibleValues.Text = allPossibleValuesText + usuallyFasterText
            rbtnCurrentlyUsedValues.Text = onlyValuesContainedText + usuallySlowerText
        Else
            rbtnAllPossibleValues.Text = allPossibleValuesText + " in " + tableName + "." + _
                                            columnName + usuallyFasterText
            rbtnCurrentlyUsedValues.Text = onlyValuesContainedText + tableName + "." + columnName + _
                                            usuallySlowerText
        End If

        ' An empty or unrecognized style falls to the final Else, which checks the text box
        ' without loading its width.
        Dim populateFilterWith As String = GetAttribute("FieldDisplayStyle")

        ' Setting Checked raises the matching CheckedChanged handler below, which also sets the
        ' enablement of the dependent controls.
        If populateFilterWith = "QuickSelector" Then
            rbtnSelector.Checked = True
            pnlPopulateFilter.Enabled = False
        ElseIf populateFilterWith = "DropDownList" Then
            rbtnDropDownList.Checked = True
            pnlPopulateFilter.Enabled = True
            ' Only emptiness is tested, so any stored value selects "currently used values".
            If GetPassthrough(POPULATE_FILTER_PASSTHROUGH_NAME) <> "" Then
                rbtnAllPossibleValues.Checked = False
                rbtnCurrentlyUsedValues.Checked = True
            Else
                rbtnAllPossibleValues.Checked = True
                rbtnCurrentlyUsedValues.Checked = False
            End If
        ElseIf populateFilterWith = "TextBox" Then
            rbtnTextBox.Checked = True
            ' Width lookup order: compositor-specific key, then "Columns", then 20. The TextBox
            ' handler and SaveBindings use the same order.
            If CurrentCompositor.IsPropertyExists(_textBoxWidthParamName, False) Then
                txtTextBoxColumns.Text = GetPassthrough(_textBoxWidthParamName)
            Else
                txtTextBoxColumns.Text = GetPassthrough("Columns")
            End If
            If txtTextBoxColumns.Text = "" Then
                txtTextBoxColumns.Text = CStr(20)
            End If
            pnlPopulateFilter.Enabled = False
        ElseIf populateFilterWith = "ListBox" Then
            rbtnListBox.Checked = True
            pnlPopulateFilter.Enabled = True
            If GetPassthrough(POPULATE_FILTER_PASSTHROUGH_NAME) <> "" Then
                rbtnAllPossibleValues.Checked = False
                rbtnCurrentlyUsedValues.Checked = True
            Else
                rbtnAllPossibleValues.Checked = True
                rbtnCurrentlyUsedValues.Checked = False
            End If

            ' Rows defaults to 5 when the passthrough is empty.
            txtRowsColumns.Text = GetPassthrough(_textBoxRow)
            If txtRowsColumns.Text = String.Empty Then
                txtRowsColumns.Text = "5"
            End If
            Dim strMultiselect As String = GetPassthrough(_SelectionMode)
            ' The comparison ignores case. Any other value leaves the checkbox in the state set by
            ' the designer.
            If (StringUtils.InvariantUCase(strMultiselect)).Equals("MULTIPLE") Then
                chbMultipleSelection.Checked = True
            End If
        Else
            rbtnTextBox.Checked = True
            pnlPopulateFilter.Enabled = False
        End If


        ' Runs after the style is loaded, so a stored ListBox style stays checked while its
        ' controls become unusable.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiSelectListBoxFilter) Then
            rbtnListBox.Enabled = False
            chbMultipleSelection.Enabled = False
            txtRowsColumns.Enabled = False
        End If

        ' SuperBasic mode only hides the detailed controls. The values loaded above are still
        ' saved by SaveBindings.
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
            chbMultipleSelection.Visible = False
            txtRowsColumns.Visible = False
            txtTextBoxColumns.Visible = False
            lblTextBoxWidth.Visible = False
            lblListBoxRows.Visible = False
            lblPopulateText.Visible = False
            rbtnCurrentlyUsedValues.Visible = False
            rbtnAllPossibleValues.Visible = False
        End If


        ' On large devices the quick selector is disabled, but a stored QuickSelector choice stays
        ' checked.
        Dim deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()

        If deviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large Then
            rbtnSelector.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Each style handler acts only when its own button becomes checked. The button being unchecked
    ''' does nothing, so each handler sets every dependent control itself and makes sure one
    ''' population option is selected.
    ''' </summary>
    Private Sub rbtnDropDownList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDropDownList.CheckedChanged
        If rbtnDropDownList.Checked Then
            lblTextBoxWidth.Enabled = False
            txtTextBoxColumns.Enabled = False
            lblListBoxRows.Enabled = False
            txtRowsColumns.Enabled = False
            chbMultipleSelection.Enabled = False
            pnlPopulateFilter.Enabled = True
            If rbtnAllPossibleValues.Checked = False AndAlso rbtnCurrentlyUsedValues.Checked = False Then
                rbtnAllPossibleValues.Checked = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' The population panel is disabled, yet a default option is still chosen. SaveBindings removes
    ''' that passthrough for QuickSelector anyway.
    ''' </summary>
    Private Sub rbtnSelector_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSelector.CheckedChanged
        If rbtnSelector.Checked Then
            lblTextBoxWidth.Enabled = False
            txtTextBoxColumns.Enabled = False
            lblListBoxRows.Enabled = False
            txtRowsColumns.Enabled = False
            chbMultipleSelection.Enabled = False
            pnlPopulateFilter.Enabled = False
            If rbtnAllPossibleValues.Checked = False AndAlso rbtnCurrentlyUsedValues.Checked = False Then
                rbtnAllPossibleValues.Checked = True
            End If
        End If

    End Sub
    Private Sub rbtnListBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnListBox.CheckedChanged
        If rbtnListBox.Checked Then
            lblTextBoxWidth.Enabled = False
            txtTextBoxColumns.Enabled = False
            lblListBoxRows.Enabled = True
            txtRowsColumns.Enabled = True
            chbMultipleSelection.Enabled = True
            ' Only a stored "SINGLE" clears the checkbox; otherwise it keeps its current state.
            Dim strMultiselect As String = GetPassthrough(_SelectionMode)
            If (StringUtils.InvariantUCase(strMultiselect)).Equals("SINGLE") Then
                chbMultipleSelection.Checked = False
            End If
            pnlPopulateFilter.Enabled = True
            If rbtnAllPossibleValues.Checked = False AndAlso rbtnCurrentlyUsedValues.Checked = False Then
                rbtnAllPossibleValues.Checked = True
            End If
            ' Reloads rows from the passthrough, so edits typed earlier are lost when switching
            ' back to ListBox.
            txtRowsColumns.Text = GetPassthrough(_textBoxRow)
            If txtRowsColumns.Text = String.Empty Then
                txtRowsColumns.Text = "5"
            End If
        End If

    End Sub
    Private Sub rbtnTextBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTextBox.CheckedChanged
        If rbtnTextBox.Checked Then
            lblTextBoxWidth.Enabled = True
            txtTextBoxColumns.Enabled = True
            lblListBoxRows.Enabled = False
            txtRowsColumns.Enabled = False
            chbMultipleSelection.Enabled = False
            ' Reloading the width here discards any value typed before switching away from
            ' TextBox.
            If CurrentCompositor.IsPropertyExists(_textBoxWidthParamName, False) Then
                txtTextBoxColumns.Text = GetPassthrough(_textBoxWidthParamName)
            Else
                txtTextBoxColumns.Text = GetPassthrough("Columns")
            End If
            If txtTextBoxColumns.Text = "" Then
                txtTextBoxColumns.Text = CStr(20)
            End If

            pnlPopulateFilter.Enabled = False
        End If

    End Sub
	''' <summary>
	''' Writes to the tag at once instead of waiting for SaveBindings. It also fires while the
	''' constructor checks the box from a stored "MULTIPLE", rewriting the same value.
	''' </summary>
	Private Sub chbMultipleSelection_CheckedChanged(sender As Object, e As System.EventArgs) Handles chbMultipleSelection.CheckedChanged
        If chbMultipleSelection.Checked Then
            SetPassthrough(_SelectionMode, "Multiple", True)
        Else
            SetPassthrough(_SelectionMode, "Single", True)
        End If
    End Sub
	''' <summary>
	''' Exactly one branch runs. The final Else covers TextBox and the case where no style button is
	''' checked. Each branch removes the passthroughs used by other styles, so switching styles
	''' leaves no stale settings.
	''' </summary>
	Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
		If rbtnDropDownList.Checked Then
			SetAttribute("FieldDisplayStyle", "DropDownList")
			
			If rbtnAllPossibleValues.Checked Then
				' Removing the passthrough, rather than storing False, is how "all possible
				' values" is recorded, because the loader tests only for a non-empty value.
				RemovePassthrough(POPULATE_FILTER_PASSTHROUGH_NAME)
			Else				
				SetPassthrough(POPULATE_FILTER_PASSTHROUGH_NAME, Boolean.TrueString, True)
			End If

			' Both width keys are removed because either one may hold the stored width.
			RemovePassthrough(_textBoxWidthParamName)
			RemovePassthrough("Columns")
			SetPassthrough(CSS_CLASS, "Filter_Input", True)
			
		ElseIf rbtnListBox.Checked Then
			
			SetAttribute("FieldDisplayStyle", "ListBox")
			
			If rbtnAllPossibleValues.Checked Then
				RemovePassthrough(POPULATE_FILTER_PASSTHROUGH_NAME)
			Else				
				SetPassthrough(POPULATE_FILTER_PASSTHROUGH_NAME, Boolean.TrueString, True)
			End If

            ' Rows text is saved exactly as typed, with no validation here.
            SetPassthrough(_textBoxRow, txtRowsColumns.Text, True)
            ' Despite its name, this variable holds the selection mode, "Single" or "Multiple".
            Dim height As String = "Single"
            If chbMultipleSelection.Checked Then
                height = "Multiple"
            End If
            SetPassthrough(_SelectionMode, height, True)
            SetPassthrough(CSS_CLASS, "Filter_Input", True)
			RemovePassthrough(_textBoxWidthParamName)
			RemovePassthrough("Columns")
			
		ElseIf rbtnSelector.Checked Then
			
			SetAttribute("FieldDisplayStyle", "QuickSelector")
			
			' QuickSelector is the only style that also drops the CssClass passthrough.
			RemovePassthrough(POPULATE_FILTER_PASSTHROUGH_NAME)
			RemovePassthrough(_textBoxWidthParamName)
			RemovePassthrough("Columns")
			RemovePassthrough(CSS_CLASS)
			
		Else
			
			SetAttribute("FieldDisplayStyle", "TextBox")

			' The width is saved under the compositor-specific name if it exists, otherwise under
			' the generic "Columns" name, matching the order used when loading.
			If CurrentCompositor.IsPropertyExists(_textBoxWidthParamName, False) Then
				' The width text is stored as typed. Empty text is possible here if the user
				' cleared the box after the default was filled in.
				SetPassthrough(_textBoxWidthParamName, txtTextBoxColumns.Text, True)
			Else
				SetPassthrough("Columns", txtTextBoxColumns.Text, True)
			End If
			SetPassthrough(CSS_CLASS, "Filter_Input", True)
			' Text boxes are never populated from a list, so the population flag is cleared.
			RemovePassthrough(POPULATE_FILTER_PASSTHROUGH_NAME)
			
		End If
		
		' The base call comes after all attribute and passthrough updates, with deviceSize passed
		' through unchanged.
		MyBase.SaveBindings(deviceSize)
		
	End Sub
	
	Private Sub pbxPopulateFilterHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxPopulateFilterHelp.Click
		' Opens the help topic for filter display properties with this control as the owner.
		HelpMenuHandler.ShowHelp(Me, "FieldFilterDisplayProperties")
	End Sub
	
	Private Sub rbtnAllPossibleValues_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnAllPossibleValues.CheckedChanged
		
	End Sub
	
	Private Sub lblPopulateText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPopulateText.Click
		
	End Sub
	
End Class
End Namespace
