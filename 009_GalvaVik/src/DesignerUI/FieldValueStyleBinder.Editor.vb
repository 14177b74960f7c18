' Decides which text editor a bound field gets in the designer, and keeps the stored passthrough
' settings and the dialog's controls in step with that choice. use_Editor first settles on an
' editor type. Without the rich text license feature it is locked to the plain multi-line box;
' otherwise it comes from the stored RichTextEditorType passthrough or, failing that, from the
' combo box, and "Default" is resolved by comparing the column length with a per-device threshold.
' It then enables the controls for that editor and fills in or clamps its size passthroughs. The
' passthrough store, the size text boxes and the hModified and wModified flags carry state between
' calls.
Imports GalvaVik.Logging
Imports GalvaVik.Designer.SchemaManagement.EntityDefinitions
Imports GalvaVik.Designer.Control
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports GalvaVik.Storage
Imports GalvaVik.Generators
Imports GalvaVik.Globalization


Namespace DesignerUI

    Partial Friend Class FieldValueStyleBinder
        Inherits TagBinderBase

        ''' <summary>
        ''' Has two halves: the first sets etype on every path, and the final Select Case reads it
        ''' to configure the controls and passthroughs for that editor.
        ''' </summary>
        Private Sub use_Editor()
            Dim etype As String
            Dim strInsideControl As String

            ' Read once and passed to every getDefaultRTEValue lookup below, so the threshold, the
            ' size limits, the default sizes and the fallback editor all follow the page's current
            ' preview device.
            Dim size As Cdf.Constants.DeviceSizeEnum = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
            ' With the feature off, the combo box is disabled and shows the plain editor, and
            ' nothing is written back to the passthroughs on this path.
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RichTextEditor) Then
                cmbEditorType.Enabled = False
                lblEditorType.Enabled = False
                cmbEditorType.SelectedItem = "ASP Multi-line"
                etype = "ASP Multi-line"
            Else

                lblEditorType.Enabled = True
                cmbEditorType.Enabled = True

                'First check the raw XML.  We don't want this to clean up to 
                'something else automatically.
                If GetPassthrough("RichTextEditorType") = "FCKEditor" Then
                    cmbEditorType.SelectedItem = "FCKEditor"
                    etype = "FCKEditor"
                ElseIf GetPassthrough("RichTextEditorType") = "HTML Editor" Then
                    cmbEditorType.SelectedItem = "HTML Editor"
                    etype = "HTML Editor"
                ElseIf GetPassthrough("RichTextEditorType") = "Cute Editor" Then
                    cmbEditorType.SelectedItem = "Cute Editor"
                    etype = "Cute Editor"
                ElseIf GetPassthrough("RichTextEditorType") = "CKEditor" Then
                    cmbEditorType.SelectedItem = "CKEditor"
                    etype = "CKEditor"
                ElseIf GetPassthrough("RichTextEditorType") = "Default" Then
                    ' The stored value stays "Default", so the concrete editor is worked out again
                    ' on every call rather than being fixed at one name.
                    cmbEditorType.SelectedItem = "Default"
                    'Must decide to use which editor.
                    Try
                        Dim needRte As Boolean
                        Try
                            Dim fieldLength As Integer = 0
                            Try
                                ' Val reads the leading number of the length text and Fix
                                ' truncates it, so "4000" gives 4000 and non-numeric text gives 0.
                                ' An overflow counts as the largest length, which puts the field
                                ' above any threshold.
                                fieldLength = CInt(Fix(Val(mypage.GetColumnLengthSet(GetAttribute("Table"), GetAttribute("Field")))))
                            Catch ex As OverflowException
                                fieldLength = Int32.MaxValue
                            End Try

                            Dim rteThresholdLength As Long = 0
                            Try
                                ' Parsed the same way as the field length; an overflow sets the
                                ' threshold to Int64.MaxValue, which no Integer field length can
                                ' exceed.
                                rteThresholdLength = CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", size))))
                            Catch ex As OverflowException
                                rteThresholdLength = Int64.MaxValue
                            End Try

                            ' The comparison is strict. With a threshold of 255, a length of 256
                            ' needs a rich editor, while a length of exactly 255 keeps the plain
                            ' box.
                            If fieldLength > rteThresholdLength Then
                                needRte = True
                            Else
                                needRte = False
                            End If
                        Catch ex As Exception
                            needRte = False
                        End Try

                        ' Both checks override the length rule, so a long column still gets the
                        ' plain box if its data type is not accepted or it is a primary key.
                        If Not mypage.IsValidDataTypeForRTE(GetAttribute("Table"), GetAttribute("Field")) OrElse _
                           mypage.IsPrimaryKeyColumn(GetAttribute("Table"), GetAttribute("Field")) Then
                            'enforcing RTE turned off.
                            needRte = False
                        End If

                        If needRte Then
                            ' Any editor name outside the four known ones falls back by device:
                            ' Large gets the plain box and every other size gets HTML Editor.
                            Dim rteType As String = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size)
                            Select Case rteType
                                Case "FCKEditor"
                                    etype = "FCKEditor"
                                Case "HTML Editor"
                                    etype = "HTML Editor"
                                Case "Cute Editor"
                                    etype = "Cute Editor"
                                Case "CKEditor"
                                    etype = "CKEditor"
                                Case Else
                                    If size = (Cdf.Constants.DeviceSizeEnum.Large) Then
                                        etype = "ASP Multi-line"
                                    Else
                                        'Default for mobile.
                                        etype = "HTML Editor"
                                    End If
                            End Select
                        Else
                            etype = "ASP Multi-line"
                        End If
                    Catch ex As Exception
                        ' Any failure while resolving the editor falls back to the plain
                        ' multi-line box.
                        etype = "ASP Multi-line"
                    End Try

                ElseIf GetPassthrough("RichTextEditorType") = "ASP Multi-line" Then
                    cmbEditorType.SelectedItem = "ASP Multi-line"
                    etype = "ASP Multi-line"

                ElseIf cmbEditorType.SelectedItem IsNot Nothing AndAlso cmbEditorType.SelectedItem.Equals("Default") Then
                    Try
                        Dim needRte As Boolean
                        Try
                            Dim fieldLength As Integer = 0
                            Try
                                fieldLength = CInt(Fix(Val(mypage.GetColumnLengthSet(GetAttribute("Table"), GetAttribute("Field")))))
                            Catch ex As OverflowException
                                fieldLength = Int32.MaxValue
                            End Try

                            Dim rteThresholdLength As Long = 0
                            Try
                                rteThresholdLength = CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", size))))
                            Catch ex As OverflowException
                                rteThresholdLength = Int64.MaxValue
                            End Try

                            If fieldLength > rteThresholdLength Then
                                needRte = True
                            Else
                                needRte = False
                            End If
                        Catch ex As Exception
                            needRte = False
                        End Try

                        If Not mypage.IsValidDataTypeForRTE(GetAttribute("Table"), GetAttribute("Field")) OrElse _
                           mypage.IsPrimaryKeyColumn(GetAttribute("Table"), GetAttribute("Field")) Then
                            'enforcing RTE turned off.
                            needRte = False
                        End If
                        If needRte Then
                            ' Stores "Default" rather than the resolved name, so the next call
                            ' takes the "Default" branch above and resolves the editor again.
                            SetPassthrough("RichTextEditorType", "Default", True)
                            ' The device default is used only if it is one of the four rich editor
                            ' names; otherwise the fallback is the same device-based rule as in
                            ' the "Default" branch.
                            If "FCKEditor" = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size) Then
                                etype = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size)
                            ElseIf "HTML Editor" = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size) Then
                                etype = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size)
                            ElseIf "Cute Editor" = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size) Then
                                etype = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size)
                            ElseIf "CKEditor" = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size) Then
                                etype = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", size)
                            ElseIf size = (Cdf.Constants.DeviceSizeEnum.Large) Then
                                etype = "ASP Multi-line"
                            Else
                                'Default for mobile.
                                etype = "HTML Editor"
                            End If
                        Else
                            ' Stores the concrete plain editor name, so later calls take the "ASP
                            ' Multi-line" branch instead of re-checking the column length.
                            SetPassthrough("RichTextEditorType", "ASP Multi-line", True)
                            etype = "ASP Multi-line"
                        End If
                    Catch ex As Exception
                        SetPassthrough("RichTextEditorType", "ASP Multi-line", True)
                        etype = "ASP Multi-line"
                    End Try

                ElseIf cmbEditorType.SelectedItem IsNot Nothing AndAlso cmbEditorType.SelectedItem.Equals("FCKEditor") Then
                    etype = "FCKEditor"
                    SetPassthrough("RichTextEditorType", etype, True)
                ElseIf cmbEditorType.SelectedItem IsNot Nothing AndAlso cmbEditorType.SelectedItem.Equals("HTML Editor") Then
                    etype = "HTML Editor"
                    SetPassthrough("RichTextEditorType", etype, True)
                ElseIf cmbEditorType.SelectedItem IsNot Nothing AndAlso cmbEditorType.SelectedItem.Equals("Cute Editor") Then
                    etype = "Cute Editor"
                    SetPassthrough("RichTextEditorType", etype, True)
                ElseIf cmbEditorType.SelectedItem IsNot Nothing AndAlso cmbEditorType.SelectedItem.Equals("CKEditor") Then
                    etype = "CKEditor"
                    SetPassthrough("RichTextEditorType", etype, True)
                Else
                    ' An empty or unrecognised combo selection becomes the plain editor, and that
                    ' choice is saved.
                    SetPassthrough("RichTextEditorType", "ASP Multi-line", True)
                    etype = "ASP Multi-line"
                End If
            End If

            Select Case etype
                ' HTML Editor leaves the controls and passthroughs exactly as they are.
                Case "HTML Editor"

                Case "FCKEditor", "Cute Editor", "CKEditor"
                    lblTextBoxRows.Enabled = False
                    txtTextBoxRows.Enabled = False
                    lblASPRows.Enabled = False

                    ' "Record" is tested first, so a value containing both words counts as Record.
                    ' Any other value, or a missing attribute, is treated as Table.
                    If CurrentCompositor.IsAttributePresent("InsideControl") Then
                        If CurrentCompositor.GetAttribute("InsideControl", Nothing).Contains("Record") Then
                            strInsideControl = "Record"
                        ElseIf CurrentCompositor.GetAttribute("InsideControl", Nothing).Contains("Table") Then
                            strInsideControl = "Table"
                        Else
                            strInsideControl = "Table"
                        End If
                    Else
                        strInsideControl = "Table"
                    End If

                    'Validation on passthrough.
                    Dim RichTextEditorShowToolbar As String = Me.GetPassthrough("RichTextEditorShowToolbar").ToLowerInvariant
                    ' The test runs on the lowercased value, so the seven accepted words are kept
                    ' as typed in any letter case; anything else is replaced with "Default".
                    If RichTextEditorShowToolbar <> "default" And _
                    RichTextEditorShowToolbar <> "yes" And _
                    RichTextEditorShowToolbar <> "no" And _
                    RichTextEditorShowToolbar <> "hide" And _
                    RichTextEditorShowToolbar <> "show" And _
                    RichTextEditorShowToolbar <> "false" And _
                    RichTextEditorShowToolbar <> "true" Then
                        SetPassthrough("RichTextEditorShowToolbar", "Default", True)
                    End If

                    Dim dweight As Double

                    Try
                        Dim passWeight As String
                        passWeight = GetPassthrough("RichTextEditorWidth")
                        ' A width is kept only if it is non-empty, is not "default" in any case,
                        ' and parses as a Double. Otherwise it is reset to Default, and Exit Try
                        ' skips the range check.
                        If Not passWeight Is Nothing AndAlso passWeight.Trim <> "" AndAlso passWeight.Trim.ToLower <> "Default".ToLower AndAlso Double.TryParse(passWeight, dweight) Then
                            'Do nothing
                        Else
                            SetPassthrough("RichTextEditorWidth", "Default", True)
                            Exit Try
                        End If

                        Dim iweight As Integer = 0

                        Try
                            ' Truncates toward zero, so 300.7 becomes 300 before it is compared
                            ' with the limits.
                            iweight = CInt(Fix(Val(dweight)))
                        Catch ex As OverflowException
                            iweight = Int32.MaxValue
                        End Try


                        ' With a minimum of 100 and a maximum of 800, a width of 50 is replaced by
                        ' the minimum text, 900 by the maximum text, and 300 is left as stored.
                        If iweight < CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMinWidth", size)))) Then
                            SetPassthrough("RichTextEditorWidth", Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMinWidth", size), True)
                        ElseIf iweight > CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMaxWidth", size)))) Then
                            SetPassthrough("RichTextEditorWidth", Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMaxWidth", size), True)
                        End If
                    Catch ex As Exception
                        SetPassthrough("RichTextEditorWidth", "Default", True)
                    End Try


                    ' Height follows the same rules as width, using the RTEMinHeight and
                    ' RTEMaxHeight limits.
                    Dim dheight As Double
                    Try
                        Dim passHeight As String
                        passHeight = GetPassthrough("RichTextEditorHeight")
                        If Not passHeight Is Nothing AndAlso passHeight.Trim <> "" AndAlso passHeight.Trim.ToLower <> "Default".ToLower AndAlso Double.TryParse(passHeight, dheight) Then
                            'do nothing
                        Else
                            SetPassthrough("RichTextEditorHeight", "Default", True)
                            Exit Try
                        End If

                        Dim iheight As Integer = 0
                        Try
                            iheight = CInt(Fix(Val(dheight)))
                        Catch ex As OverflowException
                            iheight = Int32.MaxValue
                        End Try


                        If iheight < CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMinHeight", size)))) Then
                            SetPassthrough("RichTextEditorHeight", Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMinHeight", size), True)
                        ElseIf iheight > CInt(Fix(Val(Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMaxHeight", size)))) Then
                            SetPassthrough("RichTextEditorHeight", Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEMaxHeight", size), True)
                        End If
                    Catch ex As Exception
                        SetPassthrough("RichTextEditorHeight", "Default", True)
                    End Try

                    ' An empty box is filled from the stored height, or from the device's table or
                    ' record default when the stored value is Default. A typed value is saved only
                    ' when hModified is set, and clearing the flag stops later calls from
                    ' rewriting it. The save comes after the range check above, so a typed value
                    ' is range-checked on the next call.
                    If txtRTEHeight.Text = "" Then
                        If GetPassthrough("RichTextEditorHeight") = "Default" Then
                            Select Case strInsideControl
                                Case "Table"
                                    txtRTEHeight.Text = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", size)
                                Case "Record"
                                    txtRTEHeight.Text = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", size)
                            End Select
                        Else
                            txtRTEHeight.Text = GetPassthrough("RichTextEditorHeight")
                        End If
                    ElseIf hModified Then
                        SetPassthrough("RichTextEditorHeight", Me.txtRTEHeight.Text, True)
                        hModified = False
                    End If

                    ' Width mirrors the height handling, using wModified and the table or record
                    ' default widths.
                    If txtRTEWidth.Text = "" Then
                        If GetPassthrough("RichTextEditorWidth") = "Default" Then
                            Select Case strInsideControl
                                Case "Table"
                                    txtRTEWidth.Text = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", size)
                                Case "Record"
                                    txtRTEWidth.Text = Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", size)
                            End Select
                        Else
                            txtRTEWidth.Text = GetPassthrough("RichTextEditorWidth")
                        End If
                    ElseIf wModified Then
                        wModified = False
                        SetPassthrough("RichTextEditorWidth", txtRTEWidth.Text, True)
                    End If
                    ' Rich editors use pixel width and height, so those controls are enabled here
                    ' while the row controls above are disabled.
                    lblRTEWidth.Enabled = True
                    lblRTEHeight.Enabled = True
                    txtRTEHeight.Enabled = True
                    txtRTEWidth.Enabled = True
                    lblRTEHeightPixels.Enabled = True
                    lblRTEWidthPixels.Enabled = True

                    ' Rich editors always use multi-line text mode. The row count gets a minimum
                    ' of 3, and non-numeric text also ends up as 3, because Val returns 0 for it.
                    SetPassthrough(TEXTMODE_PARAM_NAME, MULTILINE_VALUE, True)
                    Try
                        If CInt(Fix(Val(GetPassthrough(TEXTBOXROWS_PARAM_NAME)))) < 3 Then
                            SetPassthrough(TEXTBOXROWS_PARAM_NAME, "3", True) 'Default value from FCKDll.
                        End If
                    Catch ex As Exception
                        SetPassthrough(TEXTBOXROWS_PARAM_NAME, "3", True) 'Default value from FCK Dll
                    End Try

                    Try
                        ' Same minimum rule for the text box width: anything below 50, or failing
                        ' to convert, becomes 50.
                        If CInt(Fix(Val(GetPassthrough(TEXTBOXWIDTH_PARAM_NAME)))) < 50 Then
                            SetPassthrough(TEXTBOXWIDTH_PARAM_NAME, "50", True) 'Default value from FCK Dll
                        End If
                    Catch ex As Exception
                        SetPassthrough(TEXTBOXWIDTH_PARAM_NAME, "50", True) 'Default value from FCK Dll
                    End Try

                Case "ASP Multi-line"

                    ' When the box is empty, the stored row count is tested with Convert.ToInt32,
                    ' which throws on non-numeric text. In that case it is replaced with the
                    ' device's RTEAspDefaultHeight, and the box then shows whatever is stored.
                    If txtTextBoxRows.Text = "" Then
                        Try
                            Dim rows As Integer = Convert.ToInt32(GetPassthrough(TEXTBOXROWS_PARAM_NAME))
                        Catch ex As Exception
                            SetPassthrough(TEXTBOXROWS_PARAM_NAME, Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RTEAspDefaultHeight", size), True)
                        End Try
                        txtTextBoxRows.Text = GetPassthrough(TEXTBOXROWS_PARAM_NAME)
                    Else
                        ' A non-empty rows box is always written back, without a modified-flag
                        ' check like the one the rich editor sizes use.
                        SetPassthrough(TEXTBOXROWS_PARAM_NAME, txtTextBoxRows.Text, True)
                    End If

                    ' The plain box is sized in rows, so the row controls are enabled and every
                    ' pixel size control is disabled.
                    lblTextBoxRows.Enabled = True
                    txtTextBoxRows.Enabled = True
                    lblASPRows.Enabled = True
                    lblRTEWidth.Enabled = False
                    lblRTEHeight.Enabled = False
                    txtRTEHeight.Enabled = False
                    txtRTEWidth.Enabled = False
                    lblRTEHeightPixels.Enabled = False
                    lblRTEWidthPixels.Enabled = False
            End Select
        End Sub

    End Class

End Namespace
