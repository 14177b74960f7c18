' Shows the control component the current query wizard is editing, with a SQL preview, and lets
' the user delete it. The constructor captures the component, and InitializeUI uses it to enable
' deletion only when nothing uses it. Deleting removes the component from the block editor's
' definition, strips filter entries that name it, records an undo entry and closes the dialog.
' OnShowStep builds the preview and enables Finish.
Namespace DesignerUI
Friend Class QueryWizardInitialStep

    ''' <summary>
    ''' Component being edited, captured once at construction; the handlers read its Type and Name.
    ''' </summary>
    Private _comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Private btnUsedByString As String

    Private ReadOnly Property QueryWizard() As QueryWizard
        Get
            Return CurrentWizard
        End Get
    End Property

    Friend Sub New()
        _comp = QueryWizard.CurrentControlCBF
        Controls.Remove(pbxBulb)
        InitializeComponent()
        InitializeUI()
    End Sub

    Private Sub InitializeUI()
        Dim btnUsedBy As String = ""

        ' Only a data source can come out unused: tables, records and every other type count as
        ' used by one control, so for them Delete stays disabled.
        If _comp.Type = "Table" OrElse _comp.Type = "Record" Then
            btnUsedBy = "Used by 1 control"
        ElseIf _comp.Type = "DataSource" Then
            ' Counts the compositors in the block editor's definition that use this data source by
            ' name; for example, three users give Used by 3 controls.
            Dim ComponentAttrGroupList As Designer.Cdf.ComponentAttributeGroup() = DataSourceTab.GetCompositorUseDataSource(_comp.Name, Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors(""))
            If ComponentAttrGroupList.Length = 0 Then
                btnUsedBy = "Not used"
            ElseIf ComponentAttrGroupList.Length = 1 Then
                btnUsedBy = "Used by 1 control"
            Else
                btnUsedBy = "Used by " & ComponentAttrGroupList.Length & " controls"
            End If
        Else
            btnUsedBy = "Used by 1 control"
        End If


        ' Deletion is allowed only when the label says Not used, which happens only for a data
        ' source with zero users.
        If btnUsedBy.Contains("Not used") = False Then
            Deletebtn.Enabled = False
        End If
    End Sub

    Private Sub Deletebtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Deletebtn.Click
        ' Copies the grid position before any change, so the undo entry records the position from
        ' before the delete.
        Dim oldPos As Designer.CustomDataGrid.Position = New Designer.CustomDataGrid.Position(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Position)


        Dim StartComp As Designer.Cdf.ComponentDefinition =
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
        Dim Comps As Designer.Cdf.ComponentAttributeGroup() = StartComp.GetCompositors("")
        If StartComp.IsCompositorExisting(_comp.Name) Then
            StartComp.RemoveCompositor(_comp.Name, False)
            For Each c As Designer.Cdf.ComponentAttributeGroup In Comps
                Dim A As New List(Of Designer.Cdf.Generated.ControlToFilterType)
                ' Rebuilds each filter list without entries that name the deleted component; for
                ' example, filters on A, X and B with X deleted become A and B. A null list stays
                ' null.
                If c.ControlsToFilter IsNot Nothing Then
                    For Each f As Designer.Cdf.Generated.ControlToFilterType In c.ControlsToFilter
                        If f.ControlName = _comp.Name Then Continue For
                        A.Add(f)
                    Next
                    c.ControlsToFilter = A.ToArray
                End If
            Next
            ' The undo entry is recorded after the definition has changed, tagged with the deleted
            ' name and the earlier grid position.
            Dim undoTag As String = "Delete " & _comp.Name
            Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(undoTag, oldPos, False, False, False)
            ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress

            Dim pageCBFName As String = Main.MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Name", "")

            CurrentWizardDialog.Close()

            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet IsNot Nothing Then
                Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid(
                     Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.SelectedTag,
                     Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef)
            End If
        End If
    End Sub


    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Dim pageBuilderWizDlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim languageFolder As String = Designer.SharedUtils.GetCombinedPath("LanguageSyntax", "", "")

        ' The first editor gets SQL highlighting for the query preview; the second gets no
        ' language because it shows only the control name.
        ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.LoadLanguageDefinition(ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.Language.SQL, languageFolder, _mvFinishStepSyntaxEditor)

        ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.LoadLanguageDefinition(ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.Language.None, languageFolder, SyntaxEditor1)


        Dim query As String = ""

        If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then

            ' In the custom query wizard the preview query stays empty whether or not the name is
            ' in use.
            If Dialogs.NewQueryDialog.IsNameInUse(pageBuilderWizDlg.QueryName, False, Nothing, Nothing, pageBuilderWizDlg.DBConnectionList, False, Nothing) Then
                Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = pageBuilderWizDlg.SchemaManager.GetCurrentlyLinkedTableDefinition(pageBuilderWizDlg.QueryName)

                query = ""

            End If
        Else

            ' Table and Record
            Dim QueryWizard As QueryWizard = CurrentWizard
            Dim TableComponent As Designer.Cdf.ComponentAttributeGroup = QueryWizard.CurrentControlCBF
            Dim columns As New ArrayList

            If TableComponent.Type = "Table" Then
                ' Field selection for a table falls back to All; the chosen fields become the
                ' column list for the SQL string.
                Dim SelectionType As String = TableComponent.GetPropertyString("FieldSelectionType", False, "All")
                columns.AddRange(TableQueryPanel.GetFieldsToSelect(QueryWizard.PageCBF, QueryWizard.CurrentControlCBF, pageBuilderWizDlg.TableDefinition, SelectionType))
                query = PageBuilderQueryPanel.GetSQLString(QueryWizard.CurrentControlCBF, QueryWizard.PageCBF, columns)
            Else


                ' Records and other non-table components build their SQL from the dialog's column
                ' definitions.
                query = PageBuilderQueryPanel.GetSQLString(QueryWizard.CurrentControlCBF, QueryWizard.PageCBF, PageBuilderWizardDialog.Instance.ColumnDefs)

            End If
        End If

        PageBuilderQueryPanel.InitSQLPreview(_mvFinishStepSyntaxEditor)
        PageBuilderQueryPanel.InitSQLPreview(SyntaxEditor1)
        _mvFinishStepSyntaxEditor.Document.Text = query
        SyntaxEditor1.Document.Text = CurrentWizard.CurrentControlName
        ' Both finish flags are set so Finish is enabled on this step; the base handler runs last,
        ' after the step is set up.
        Me.IsInitialized = True
        CType(Wizard, PageBuilderBaseWizard).FinishButton.Enabled = True
        Wizard.FinishEnabled = True
        Me.IsFinish = True

        MyBase.OnShowStep(e)

    End Sub

End Class
End Namespace
