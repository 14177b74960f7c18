' Hosts one property or formula panel for a named control and writes the user's edits back to the
' design data when OK is pressed. The edits go either to a compositor of the component open in the
' block editor or to the column currently shown on the table properties page. The constructor
' restores the dialog's size and position from values shared on MainForm.Instance, and
' SaveSizeAndLocation writes them back there. The caller should place the panel in pnlContent and
' then call InitializeHandlers, so that the panel's DummyButton clicks and the Apply check box can
' decide whether Cancel is enabled. Closing the dialog always refreshes the property view that
' opened it.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI
Public Class PropertyDialog

    ''' <summary>
    ''' Compositor name looked up in the state manager's CDF by SaveData and CancelButton_Click. An
    ''' empty name skips the compositor path in SaveData.
    ''' </summary>
    Public _CtrlName As String
    Public FormulasName As String
    ''' <summary>
    ''' Hosted panel. SaveData casts it to IFormulaPanel or IDatabaseFormulaPanel, and
    ''' ApplyCheckBox_CheckedChanged enables or disables it.
    ''' </summary>
    Public pnl As System.Windows.Forms.UserControl = Nothing
    ''' <summary>
    ''' Set by every Apply check box click so that SaveData records an undo entry even when the
    ''' panel's own Save reports no change. It is cleared once that entry is recorded.
    ''' </summary>
    Public ChangesBool As Boolean = False

    ''' <summary>
    ''' Baseline state of the Apply check box. The Cancel button logic compares the current check
    ''' box state against it.
    ''' </summary>
    Public Enabled As Boolean
    ''' <summary>
    ''' Points at the hosted panel's DummyButton, set by InitializeHandlers. Its clicks are routed
    ''' to editor_SelectionChanged.
    ''' </summary>
    Private WithEvents editor As System.Windows.Forms.Button

    Sub New(ByVal CtrlName As String, ByVal DataValType As String, ByVal CurrentPanel As UserControl)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Depends only on MainForm state, so it can run before the fields below are assigned.
        RestoreSizeLoc()
        _CtrlName = CtrlName
        FormulasName = DataValType
        pnl = CurrentPanel
        Me.Text = CtrlName & " - " & DataValType
        ' Captures the designer default. InitializeHandlers captures it again after the caller has
        ' set the check box.
        Enabled = ApplyCheckBox.Checked

    End Sub

  
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        SaveData()
        SaveSizeAndLocation()
        Me.Close()
    End Sub

    Public Sub SaveSizeAndLocation()

        ' A minimized window's size and location would restore as an unusable dialog, so they are
        ' not stored.
        If Me.WindowState <> FormWindowState.Minimized Then

            MainForm.Instance.PropertyDialogTableWizardSize = Me.Size
            MainForm.Instance.PropertyDialogWizardLocation = Me.Location


        End If
        

    End Sub

    Public Sub RestoreSizeLoc()

        ' A width of 0 means no size has been stored yet, so the designer size is kept.
        If MainForm.Instance.PropertyDialogTableWizardSize.Width > 0 Then
            Me.Size = New System.Drawing.Size(MainForm.Instance.PropertyDialogTableWizardSize.Width, MainForm.Instance.PropertyDialogTableWizardSize.Height)
        End If
        ' Only a positive X is treated as a saved location, so a stored X of 0 or less leaves the
        ' centred start position in place.
        If MainForm.Instance.PropertyDialogWizardLocation.X > 0 Then
            Me.Location = New Point(MainForm.Instance.PropertyDialogWizardLocation.X, MainForm.Instance.PropertyDialogWizardLocation.Y)
            ' Originally (through design), the StartPosition property is set to
            ' the Center of the screen. Since we are overriding that behaviour
            ' here, we need to reset that back to Manual, otherwise it will always
            ' show up at the Center of the screen.
            Me.StartPosition = FormStartPosition.Manual
        End If

    End Sub

    ''' <summary>
    ''' Writes the Apply flag and the panel's edits to one of two targets. When a compositor named
    ''' _CtrlName exists in both the state manager's CDF and the block editor's component
    ''' definition, the compositor path is used. Otherwise the current table column is used.
    ''' </summary>
    Sub SaveData()
        ' Does nothing once the dialog is hidden.
        If Not Me.Visible Then
            Return
        End If
        Dim pnl2 As IFormulaPanel = Nothing
        ' CType throws when the panel does not implement the interface. The empty Catch then
        ' leaves pnl2 or pnl4 as Nothing, which later steps use to decide what to save.
        Try
            If Not pnl Is Nothing Then
                pnl2 = CType(pnl, IFormulaPanel)
            End If
        Catch ex As Exception
        End Try
        Dim pnl4 As IDatabaseFormulaPanel = Nothing
        Try
            If Not pnl Is Nothing Then pnl4 = CType(pnl, IDatabaseFormulaPanel)
        Catch ex As Exception
        End Try


        Dim c As ComponentAttributeGroup = Nothing
        Dim cp As ComponentAttributeGroup = Nothing
        If Not MainForm.Instance.CurrentStateManager.CDF Is Nothing AndAlso _CtrlName <> "" AndAlso MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(_CtrlName) Then
            cp = MainForm.Instance.CurrentStateManager.CDF.GetCompositor(_CtrlName, False)
        End If


        ' Get parent componment's name 
        Dim parentCompName As String = ""
        ' The block editor or its component definition may be unavailable, for example when the
        ' dialog was opened from table properties. Any failure leaves c as Nothing, which selects
        ' the column path.
        Try

            Dim parentComp As GalvaVik.Designer.Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            If Not parentComp Is Nothing Then
                parentCompName = parentComp.GetSelfAttribute("Name", Nothing)

                If Not cp Is Nothing Then
                    If parentComp.IsCompositorExisting(cp.Name) Then
                        c = parentComp.GetCompositor(cp.Name, False)
                    End If
                End If

            End If
        Catch

        End Try

        If Not c Is Nothing AndAlso Not cp Is Nothing Then
            Dim Ischanged As Boolean = False

            Try

                Dim curValue As String

                ' Set the Apply attribute according to the check box
                If ApplyCheckBox.Checked Then
                    curValue = c.GetPropertyString(CType(pnl, IFormulaPanel).ApplyAttributeName, False, "false")
                    ' Any value other than "false" counts as already enabled, so Exit Try skips
                    ' the write.
                    If Not BaseClasses.Utils.StringUtils.InvariantEquals(curValue, "false", True) Then Exit Try ' no need to change
                    c.CreateOrUpdatePassthroughAttribute(CType(pnl, IFormulaPanel).ApplyAttributeName, "true")
                Else
                    curValue = c.GetPropertyString(CType(pnl, IFormulaPanel).ApplyAttributeName, False, "true")
                    If BaseClasses.Utils.StringUtils.InvariantEquals(curValue, "true", True) Then
                        c.CreateOrUpdatePassthroughAttribute(CType(pnl, IFormulaPanel).ApplyAttributeName, "false")
                    End If
                End If

            Catch ex As Exception
            End Try


            ' Writing the Apply attribute does not set Ischanged. A check box change reaches the
            ' undo buffer only through ChangesBool.
            Ischanged = False
            If Not pnl2 Is Nothing Then
                If pnl2.Save(c) Then
                    Ischanged = True
                End If
            End If
            If Ischanged = True Or ChangesBool = True Then

                Dim desc As String = "Formula Changes"
                ' Records the undo entry at the grid's current position and marks the file as
                ' edited.
                MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(desc, New GalvaVik.Designer.CustomDataGrid.Position(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Position), False, False, False)

                ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress

                ' Cleared so that a later save without a new click does not record another undo
                ' entry.
                ChangesBool = False

            End If

        Else
            Dim bIsChanged As Boolean = False
            Dim c2 As ColumnDefinition = Nothing
            If Not TablePropertiesPage.currentColumn Is Nothing Then
                c2 = TablePropertiesPage.currentColumn
            End If
            If Not c2 Is Nothing And Not pnl4 Is Nothing Then
                ' The column property is found by reflection, using the panel's ApplyAttributeName
                ' as the property name.
                Dim propertyInfo As Reflection.PropertyInfo = c2.GetType().GetProperty(pnl4.ApplyAttributeName)
                Dim value As Object = propertyInfo.GetValue(c2, Nothing)
                ' Set the Apply attribute according to the check box
                If ApplyCheckBox.Checked Then
                    ' A Boolean's ToString gives "True" or "False", so the write and the change
                    ' flag happen only when the stored value differs or is Nothing.
                    If value Is Nothing OrElse value.ToString <> "True" Then
                        propertyInfo.SetValue(c2, True)
                        bIsChanged = True
                    End If
                Else
                    If value Is Nothing OrElse value.ToString <> "False" Then
                        propertyInfo.SetValue(c2, False)
                        bIsChanged = True

                    End If

                End If
            End If
            If Not pnl4 Is Nothing Then
                Dim currentMainForm As MainForm
                currentMainForm = MainForm.Instance
                If Not IsNothing(currentMainForm) Then

                    If Not IsNothing(currentMainForm.objTreeView.CurrentSelectedNode) Then
                        Dim currentNode As DesignerTreeNode
                        currentNode = CType(currentMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                        ' The panel's own contents are saved only when the tree selection is a
                        ' database field.
                        Select Case currentNode.NodeType
                            ' For database fields, there are other portions of the panel
                            ' that needs to be saved. For those other types of properties
                            ' that needs saving, add them to these existing properties.
                            Case DesignerTreeNode.TreeNodeType.DatabaseField
                                pnl4.Save()
                        End Select
                    End If
                End If
                ' The field properties are written only when the Apply flag on the column changed.
                If bIsChanged Then

                    GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog.SaveProperties(TablePropertiesPage.fieldProperties)
                End If

            End If

        End If


    End Sub

    Private Sub DemoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        HelpMenuHandler.ShowVideo("Video:FieldProperties")
    End Sub

    ''' <summary>
    ''' Matches the first control in pnlContent by its type name or its direct base type name, so a
    ''' panel derived one level from a known type also matches. Only a matched panel's DummyButton
    ''' is wired up, and a control of any other type leaves editor unchanged. Call this after the
    ''' panel has been added and the check box set, because it also resets the Enabled baseline.
    ''' </summary>
    Public Sub InitializeHandlers()

        If pnlContent.Controls.Count > 0 Then

            ' adding all the exisitng property panels in the propertydialog.
            If pnlContent.Controls.Item(0).GetType().Name = "AdvanceDatabasePopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "AdvanceDatabasePopulatePanel" Then
                editor = CType(pnlContent.Controls.Item(0), AdvanceDatabasePopulatePanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "DatabasePopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "DatabasePopulatePanel" Then
                editor = CType(pnlContent.Controls.Item(0), DatabasePopulatePanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "StaticListPopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "StaticListPopulatePanel" Then
                editor = CType(pnlContent.Controls.Item(0), StaticListPopulatePanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "ResetControlsPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "ResetControlsPanel" Then
                editor = CType(pnlContent.Controls.Item(0), ResetControlsPanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "ApplyToFilterPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "ApplyToFilterPanel" Then
                editor = CType(pnlContent.Controls.Item(0), ApplyToFilterPanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "GenericFormulaPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericFormulaPanel" Then
                editor = CType(pnlContent.Controls.Item(0), GenericFormulaPanel).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "GenericFormulaPanel1" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericFormulaPanel1" Then
                editor = CType(pnlContent.Controls.Item(0), GenericFormulaPanel1).DummyButton

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "GenericDatabaseFormulaPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericDatabaseFormulaPanel" Then
                editor = CType(pnlContent.Controls.Item(0), GenericDatabaseFormulaPanel).DummyButton

            End If

        End If
        Enabled = ApplyCheckBox.Checked
    End Sub


    Private Sub editor_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles editor.Click
        ' Cancel is disabled only when the check box still matches its baseline and the panel
        ' reports no changes.
        If Enabled = ApplyCheckBox.Checked AndAlso Not HasAnyChanges() Then
            If CancelButton.Enabled Then
                CancelButton.Enabled = False
            End If
        Else
            CancelButton.Enabled = True
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click


        ' This compares the exact type name only, unlike HasAnyChanges, so a subclass of
        ' StaticListPopulatePanel does not take this step.
        If pnlContent.Controls.Count > 0 AndAlso pnlContent.Controls.Item(0).GetType().Name = "StaticListPopulatePanel" Then


            If CType(pnlContent.Controls.Item(0), StaticListPopulatePanel).ChangesMade() = False Then
                Dim cp As ComponentAttributeGroup = MainForm.Instance.CurrentStateManager.CDF.GetCompositor(_CtrlName, False)
                ' When the list panel has no changes, the compositor's ChangesMade attribute is
                ' reset to "False". Nothing else is saved on Cancel.
                cp.CreateOrUpdatePassthroughAttribute("ChangesMade", "False")
            End If
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Uses the same type-name matching as InitializeHandlers and returns the matched panel's
    ''' hasChanges value. An empty pnlContent or an unrecognised panel type gives False.
    ''' </summary>
    Private Function HasAnyChanges() As Boolean

        Dim bChangesmade As Boolean = False

        If pnlContent.Controls.Count > 0 Then

            ' adding all the exisitng property panels in the propertydialog.
            If pnlContent.Controls.Item(0).GetType().Name = "AdvanceDatabasePopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "AdvanceDatabasePopulatePanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), AdvanceDatabasePopulatePanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "DatabasePopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "DatabasePopulatePanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), DatabasePopulatePanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "StaticListPopulatePanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "StaticListPopulatePanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), StaticListPopulatePanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "ResetControlsPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "ResetControlsPanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), ResetControlsPanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "ApplyToFilterPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "ApplyToFilterPanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), ApplyToFilterPanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "GenericFormulaPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericFormulaPanel" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), GenericFormulaPanel).hasChanges

            ElseIf pnlContent.Controls.Item(0).GetType().Name = "GenericFormulaPanel1" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericFormulaPanel1" Then
                bChangesmade = CType(pnlContent.Controls.Item(0), GenericFormulaPanel1).hasChanges

            Else

                If pnlContent.Controls.Item(0).GetType().Name = "GenericDatabaseFormulaPanel" OrElse pnlContent.Controls.Item(0).GetType().BaseType.Name = "GenericDatabaseFormulaPanel" Then
                    bChangesmade = CType(pnlContent.Controls.Item(0), GenericDatabaseFormulaPanel).hasChanges

                End If
            End If
        End If

        Return bChangesmade


    End Function


    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
    End Sub

    ''' <summary>
    ''' Handles Click, so it runs only for user clicks, and Checked already holds the new state.
    ''' Both branches mark ChangesBool because either direction is a change to save.
    ''' </summary>
    Private Sub ApplyCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyCheckBox.Click
        If ApplyCheckBox.Checked = True Then
            pnl.Enabled = True
            ChangesBool = True
        Else
            pnl.Enabled = False
            ChangesBool = True
        End If
        CheckCancelEnable()
    End Sub
    ''' <summary>
    ''' Same rule as editor_SelectionChanged, applied right after the Apply check box is clicked.
    ''' </summary>
    Private Function CheckCancelEnable()

        If Enabled = ApplyCheckBox.Checked AndAlso Not HasAnyChanges() Then
            CancelButton.Enabled = False
        Else
            CancelButton.Enabled = True
        End If
    End Function

    ''' <summary>
    ''' Runs on every close, including OK, Cancel and the window's close box. It stores the size and
    ''' location and refreshes the block editor's property grid.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            SaveSizeAndLocation()
            MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.SelectedTag, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef)
        Catch ex As Exception
            ' When the block editor refresh throws, the table properties page is refreshed
            ' instead, if one exists.
            If Not WorkAreaManager.TablePropPage Is Nothing Then
                WorkAreaManager.TablePropPage.RefreshContents()
            End If

        End Try

    End Sub

    Private Sub lblHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
    End Sub
End Class
End Namespace
