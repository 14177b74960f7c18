' Manages the display-style options area of a field binder control. Picking a style radio button
' hides every options panel, shows the one for that style, resizes the control to fit, sets or
' clears the Required checkbox, and tells the owning binder that the display style changed. The
' other handlers keep the text-mode, list-source, editor-type, display-format and Required
' controls consistent, and they store settings as passthroughs. State shared across handlers
' includes the wModified and hModified flags, _ignoreNotifications, which blocks re-entrant combo
' events, and _suppressRequiredCheckedChangedHandling.
Option Explicit On

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Dialogs
Namespace DesignerUI
  Partial Friend Class FieldValueStyleBinder
    Inherits TagBinderBase

    ''' <summary>
    ''' Underlying values follow declaration order, so DSCheckBox is 0 and DSSelector is 13;
    ''' inserting a member in the middle shifts every later value for any code that stores these as
    ''' numbers.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Enum controlStyles
      DSCheckBox
      DSDropDownList
      DSFileUpload
      DSImage
      DSImageButton
      DSLabel
      DSLinkButton
      DSListBox
      DSLiteral
      DSPushButton
      DSRadioButtonList
      DSTextBox
      DSFileDownLoad
      DSSelector
    End Enum

#Region "Private Member Variables"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns at once when given Nothing, so neither the size nor the binder changes. Otherwise it
    ''' hides everything first so that only one panel is ever visible, then shows the group box and
    ''' the chosen panel.
    ''' </summary>
    Private Sub ShowProperOptionsPanel(ByRef optionsPanel As Control)

      If IsNothing(optionsPanel) Then Exit Sub
      Const bufferSpace As Integer = 5

      Me.HideAllOptionsPanels()

      Me.gbxDSOptions.Visible = True

      optionsPanel.Visible = True

      ' The control grows to the bottom of the shown panel plus the buffer, e.g. a panel at Top
      ' 120 with Height 80 gives Height 205.
      Me.Height = optionsPanel.Top + optionsPanel.Height + bufferSpace

      ' The binder is notified only when both Node and Binder are set; either being Nothing skips
      ' the event without error.
      If Not IsNothing(Me.Node) Then
        Dim arg As New BinderTreeNodeArgs(Me.Node)
        If Not IsNothing(Me.Binder) Then
          Me.Binder.OnComponentDisplayStyleChanged(Me, arg)
        End If
      End If

    End Sub

    Private Sub EnableRequired()
      cbxRequired.Enabled = True

      Exit Sub

    End Sub

    Private Sub DisableRequired()
      ' Clearing the box before disabling it raises cbxRequired_CheckedChanged, which may prompt
      ' about a database-required field; answering No there re-checks the box, and it is then
      ' disabled while still checked.
      cbxRequired.Checked = False
      cbxRequired.Enabled = False

      Exit Sub

    End Sub

    ''' <summary>
    ''' Collapses the control to just below btnEditDisplayProperties plus 5, and hides the group box
    ''' and six panels. It raises no binder notification.
    ''' </summary>
    Private Sub HideAllOptionsPanels()
      Const bufferSpace As Integer = 5

      Me.gbxDSOptions.Visible = False
      Me.pnlCheckBoxStyleOptions.Visible = False
      Me.pnlListStyleOptions.Visible = False
      Me.pnlLiteralLabelStyleOptions.Visible = False
      Me.pnlTextBoxStyleOptions.Visible = False
      Me.pnlButtonStyleOptions.Visible = False
      Me.pnlFileDownload.Visible = False

      Me.Height = btnEditDisplayProperties.Top + btnEditDisplayProperties.Height + bufferSpace

      Exit Sub

    End Sub

#End Region

#Region " Style Radio Button Clicks "

    Private Sub rbtnDSCheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Unlike the label and literal handlers, this one does not call SetStyleSpecificProperties.
      ShowProperOptionsPanel(pnlCheckBoxStyleOptions)
      'Required is not valid for checkboxes
      DisableRequired()
    End Sub

    Private Sub rbtnDSLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Label and literal share one panel; SetStyleSpecificProperties runs after the panel is
      ' visible.
      ShowProperOptionsPanel(pnlLiteralLabelStyleOptions)
      SetStyleSpecificProperties()

      'Required is not valid for labels
      'I don't want to allow run-time value overrides for labels...
      DisableRequired()
    End Sub

    Private Sub rbtnDSTextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' SetTextModeOptions runs after the panel is shown, and Required stays editable for text
      ' boxes.
      ShowProperOptionsPanel(pnlTextBoxStyleOptions)
      SetTextModeOptions()
      EnableRequired()
    End Sub

    Private Sub rbtnDSLiteral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ShowProperOptionsPanel(pnlLiteralLabelStyleOptions)
      SetStyleSpecificProperties()

      'Required is not valid for literals
      'I don't want to allow run-time value overrides for literals...
      DisableRequired()
    End Sub

    Private Sub rbtnDSDropDownList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' The drop-down, list box and radio-button-list styles all share pnlListStyleOptions and the
      ' same setup, and each one leaves Required editable.
      ShowProperOptionsPanel(pnlListStyleOptions)
      Me.SetListModeOptions()
      EnableRequired()
    End Sub

    Private Sub rbtnDSListBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ShowProperOptionsPanel(pnlListStyleOptions)
      Me.SetListModeOptions()
      EnableRequired()
    End Sub

    Private Sub rbtnDSRadioButtonList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ShowProperOptionsPanel(pnlListStyleOptions)
      Me.SetListModeOptions()
      EnableRequired()
    End Sub

    Private Sub rbtnDSSelector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' The selector and all button styles drop the LOADDATA_PARAM_NAME passthrough before showing
      ' the shared button panel.
      RemovePassthrough(LOADDATA_PARAM_NAME)
      ShowProperOptionsPanel(pnlButtonStyleOptions)

      'Required is no longer valid for selector
      'I don't want to allow run-time value overrides for selector button...
      DisableRequired()

    End Sub

    Private Sub rbtnDSFileUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' The companion field is initialised before the panel is shown; upload and download share
      ' pnlFileDownload.
      Me.InitialiseFileCompanionField()
      ShowProperOptionsPanel(pnlFileDownload)
      ' in FW 2.0 we want to set this to enabled since it could be null if the user might have DO not upload property
      If Designer.ApplicationFunctions.IsFrameWork20() OrElse Designer.ApplicationFunctions.IsFrameWork35() Then
        EnableRequired()
      Else
        DisableRequired()
      End If
      'Required is not valid for FileUpload
      'I don't want to allow run-time value overrides for the FileUpload since Run time doesnt handle this
    End Sub

    ''' <summary>
    ''' Because this runs on CheckedChanged, it also runs when the download option is deselected,
    ''' not only when it is picked.
    ''' </summary>
    Private Sub rbtnDSFileDownLoad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Me.InitialiseFileCompanionField()
      ShowProperOptionsPanel(pnlFileDownload)
      'Required is not valid for FileUpload
      'I don't want to allow run-time value overrides for the FileUpload since Run time doesnt handle this
      DisableRequired()
    End Sub


    Private Sub rbtnDSImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Image has no options panel, so this collapses the area directly and the binder gets no
      ' display-style notification.
      HideAllOptionsPanels()
      'Required is not valid for Image
      'I don't want to allow run-time value overrides for images...
      DisableRequired()
    End Sub

    Private Sub rbtnDSImageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      RemovePassthrough(LOADDATA_PARAM_NAME)
      ShowProperOptionsPanel(pnlButtonStyleOptions)
      'Required is not valid for ImageButton
      'I don't want to allow run-time value overrides for image buttons...
      DisableRequired()
    End Sub

    Private Sub rbtnDSLinkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      RemovePassthrough(LOADDATA_PARAM_NAME)
      ShowProperOptionsPanel(pnlButtonStyleOptions)
      'Required is not valid for LinkButton
      'I don't want to allow run-time value overrides for link buttons...
      DisableRequired()
    End Sub

    Private Sub rbtnDSPushButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      RemovePassthrough(LOADDATA_PARAM_NAME)
      ShowProperOptionsPanel(pnlButtonStyleOptions)
      'Required is not valid for PushButton
      'I don't want to allow run-time value overrides for push buttons...
      DisableRequired()
    End Sub

#End Region

    Private Sub txtRTEWidth_Modified(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRTEWidth.ModifiedChanged
      ' The flag only ever becomes True here; nothing in these handlers resets it when the text is
      ' edited back.
      If (txtRTEWidth.Modified = True) Then
        wModified = True
      End If
    End Sub

    Private Sub txtRTEHeight_Modified(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRTEHeight.ModifiedChanged
      If (txtRTEHeight.Modified = True) Then
        hModified = True
      End If
    End Sub

    Private Sub rbtnTMMultiLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTMMultiLine.CheckedChanged

      ' Only the transition to checked acts. Multi-line turns the editor on and moves focus to the
      ' editor-type combo.
      If (rbtnTMMultiLine.Checked = True) Then
        use_Editor()
        cmbEditorType.Focus()
      End If
    End Sub

    Private Sub rbtnTMPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTMPassword.CheckedChanged

      ' Password and single-line both turn the editor off; the matching uncheck events do nothing.
      If (rbtnTMPassword.Checked = True) Then
        donotuse_Editor()
      End If
    End Sub

    Private Sub rbtnTMsinglelineCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTMSingleLine.CheckedChanged

      If (rbtnTMSingleLine.Checked = True) Then
        donotuse_Editor()
      End If
    End Sub

    Private Sub rbtnCreateFromDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnCreateFromDB.CheckedChanged

      ' The two list-source options enable opposite text boxes, so exactly one item source is
      ' editable at a time.
      If (rbtnCreateFromDB.Checked) Then
        txtMaxItemsToDisplay.Enabled = True
        txtSpecifiedItems.Enabled = False

      End If
    End Sub

    Private Sub rbtnSpecifyItems_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSpecifyItems.CheckedChanged

      If (rbtnSpecifyItems.Checked) Then
        txtMaxItemsToDisplay.Enabled = False
        txtSpecifiedItems.Enabled = True
      End If
    End Sub

#Region "Button Style Options"

    ''' <summary>
    ''' Removes the five button-related passthrough keys.
    ''' </summary>
    Private Sub ClearButtonStylePassthroughs()
      RemovePassthrough("CausesValidation")
      RemovePassthrough("Consumers")
      RemovePassthrough("RedirectURL")
      RemovePassthrough("RedirectArgument")
      RemovePassthrough("CommandName")
      Exit Sub
    End Sub

#End Region

    Private Sub pbxDisplayStyleHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Both help images open the same "DisplayStyle" topic.
      HelpMenuHandler.ShowHelp(Me, "DisplayStyle")
    End Sub

    Private Sub pbxFlDownLoadFldHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxFlDownLoadFldHelp.Click
      HelpMenuHandler.ShowHelp(Me, "DisplayStyle")
    End Sub

    Private Sub btnEditDisplayProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDisplayProperties.Click
      Dim table, field, connection As String
      Dim dlg As FieldPropertiesDialog
      Dim dr As DialogResult
      Dim ex As Exception

      table = GetAttribute("Table")
      field = GetAttribute("Field")
      ' An empty string comes back when the table is not among the linked tables, and the dialog
      ' is then given an empty connection name.
      connection = GetConnectionName(table)
      Try
        dlg = New FieldPropertiesDialog(connection, table, field, False)
        ' The dialog is disposed before the result is tested, because only the DialogResult value
        ' is needed afterwards.
        dr = dlg.ShowDialog(Me)
        dlg.Dispose()
        ' Only OK asks for a deferred refresh, but the steps after it run for both OK and Cancel.
        If dr = Windows.Forms.DialogResult.OK Then
          'put deferred refresh request into binder
          BindingWizard.Instance.RaiseDeferredRefreshEvent = True
        End If
        'update table-field related info
        SetTableDef(GetAttribute("Table"))
        ' The Table and Field attributes are read again rather than taken from the locals saved
        ' before the dialog.
        SetColumnDef(GetAttribute("Field"))

        'Handle following issues in both OK and Cancel case:
        '-- In display format dialog, user can set a custom format; must set this format in CMB
        '-- format settings may have changed; update UI to display settings
        InitializeDisplayFormatForPropertyDialog()

        'Editor Properties dialog may effect the required setting on this mainscreen
        'so update "Required" checkbox
        UpdateRequiredCheckboxSettings()
        ' Any exception inside the Try is caught and dropped, so a failure part way leaves the
        ' remaining refresh steps undone with no message.
        cbxVisible.Focus()
      Catch ex
      End Try

    End Sub

    Private Function GetConnectionName(ByVal tableName As String) As String
      Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
      Dim i As Integer
      Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition

      ' This is a linear scan that returns the connection of the first table whose name matches
      ' exactly; a missing list or no match gives "".
      tables = Designer.ApplicationFunctions.GetLinkedTables(True, True)
      i = 0
      If tables IsNot Nothing Then
        For i = 0 To tables.Count - 1
          tableDef = CType(tables(i), GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
          If tableDef.TableName = tableName Then
            Return tableDef.ConnectionName
          End If
        Next
      End If
      Return ""
    End Function

    Private Sub cmbEditorType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEditorType.SelectedIndexChanged

      Dim selectedEditor As String
      'On Page load multiline editor not checked
      selectedEditor = cmbEditorType.SelectedItem.ToString

      ' The editor choice is stored as a passthrough only while multi-line mode is checked; in
      ' other modes the combo value is not saved.
      If rbtnTMMultiLine.Checked Then
        SetPassthrough("RichTextEditorType", selectedEditor, True)
        use_Editor()
      End If

    End Sub

    ''' <summary>
    ''' Only the two recognised editor names trigger a check for their DLL in the application's bin
    ''' folder; any other name returns True without a check.
    ''' </summary>
    Private Function CheckDLLForEditor(ByVal editorName As String) As Boolean

      Dim errorMessage As String = ""
      Dim title, dllPath As String
      Dim messageBox As OverwriteMessageBox
      Dim editorDLL As Boolean
      Dim buttons() As String
      Dim buttonsOverwriteMessageBox As ButtonsForOverwriteMessageBox
      Dim savedTopicUrl As String
      Dim result As DialogResult

      title = ""
      dllPath = ""
      editorDLL = False

      Select Case editorName
        Case "CKEditor"
          title = "CKEditor.NET.dll not found"
          errorMessage = "In order to generate code for CKEditor, CKEditor.NET.dll is required"
          dllPath = Designer.SharedUtils.GetApplicationPath("bin", "CKEditor.NET.dll", "")
          editorDLL = True
        Case "Cute Editor"
          title = "CuteEditor.dll not found"
          errorMessage = "In order to generate code for Cute Editor, CuteEditor.dll is required"
          dllPath = Designer.SharedUtils.GetApplicationPath("bin", "CuteEditor.dll", "")
          editorDLL = True
      End Select

      If editorDLL = True Then
        If IO.File.Exists(dllPath) = False Then
          buttons = New String() {"OK"}
          buttonsOverwriteMessageBox = New ButtonsForOverwriteMessageBox(buttons)
          savedTopicUrl = HelpMenuHandler.GetTopicUrl("ApplicationType", True)
          messageBox = New OverwriteMessageBox(errorMessage, "See Online Help", savedTopicUrl, title, buttonsOverwriteMessageBox)
          messageBox.TopMost = True

          result = messageBox.ShowDialog()
          messageBox.Dispose()

          ' Both branches put the combo back to the stored RichTextEditorType passthrough and
          ' return False, so a missing DLL always rejects the choice, whatever button is pressed.
          ' Setting SelectedItem here can raise cmbEditorType_SelectedIndexChanged again.
          If result = Windows.Forms.DialogResult.OK Then
            cmbEditorType.SelectedItem = GetPassthrough("RichTextEditorType")
            Return False
          Else
            cmbEditorType.SelectedItem = GetPassthrough("RichTextEditorType")
            Return False
          End If

        End If
        Return True
      End If
      Return True

    End Function

    Private Sub cmbField_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbField.SelectedIndexChanged
    End Sub

    Private Sub cmbDisplayFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDisplayFormat.SelectedIndexChanged
      ' Assigning SelectedItem, DropDownStyle and Text below raises this event and TextChanged
      ' again; the flag makes those nested calls return at once.
      If _ignoreNotifications Then Return
      ' Choosing the custom entry makes the combo editable and empties it so that the user can
      ' type a format. The method returns before the culture step.
      If Me.cmbDisplayFormat.Text.Trim.StartsWith("<Custom Format>") Then
        _ignoreNotifications = True
        Me.cmbDisplayFormat.SelectedItem = Nothing
        Me.cmbDisplayFormat.DropDownStyle = ComboBoxStyle.DropDown
        Me.cmbDisplayFormat.Text = ""

        _ignoreNotifications = False
        Return
      Else
        Me.cmbDisplayFormat.DropDownStyle = ComboBoxStyle.DropDownList
      End If

      Dim cultureInfo As System.Globalization.CultureInfo

      ' The thread culture is saved before TurnOnCurrentCulture and put back in Finally, so the
      ' culture is unchanged afterwards even if the call throws; any error while restoring is
      ' ignored.
      cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
      Try
        FieldPropertiesDialog.TurnOnCurrentCulture()
      Finally
        Try
          System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo
        Catch ex As Exception

        End Try
      End Try
    End Sub

    Private Sub cmbDisplayFormat_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDisplayFormat.TextChanged
      ' Edits made while a custom format is being set up are skipped, and other text changes
      ' repeat the same save, call and restore of the culture.
      If _ignoreNotifications Then Return

      Dim cultureInfo As System.Globalization.CultureInfo

      cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
      Try
        FieldPropertiesDialog.TurnOnCurrentCulture()
      Finally
        Try
          System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo
        Catch ex As Exception

        End Try
      End Try
    End Sub

    Private Sub pbxListStyleHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxListStyleHelp.Click
      HelpMenuHandler.ShowHelp(Me, "ListStyleOptions")
    End Sub

    Private Sub cbxRequired_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxRequired.CheckedChanged
      If Not _suppressRequiredCheckedChangedHandling Then


        ' Only unchecking is checked against the database rule; checking the box never prompts.
        If Not cbxRequired.Checked Then
          If MustBeRequired() Then

            Dim result As DialogResult = MessageBox.Show("""" & CurrentCompositorName & """  corresponds to a field that is required by the database (" & lblTableField.Text & "), and does not have a default value." & vbCrLf & _
                            "Not requiring a value may cause a run-time error if no value is provided.  Proceed?", _
                            "Field Is Required By The Database", _
                            MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Question)

            ' Re-checking here raises this handler again, but with Checked True it does nothing
            ' more, so the prompt appears only once.
            If result = DialogResult.No Then
              cbxRequired.Checked = True
            End If

          End If
        End If
      End If
    End Sub

  End Class

End Namespace
