' Shows one data component of the block editor's definition as a syntax-highlighted SQL preview of
' its query or as a list of the controls that use it, with toolbar buttons to switch views, open
' the query wizard or delete it. A caller hands in the component through LoadComp and then calls
' Refresh, which rebuilds the preview, the usage list and the button states from that component.
' Both views are docked in the same place, and SetDisplayMode brings one to the front. The chosen
' view lives in a shared field, so a panel reopens on the view last picked in any panel. Deleting
' removes the component, strips its name from every other component's filter list and records an
' undo step.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports ASPXParser
Imports GalvaVik.Designer.CustomDataGrid
Imports ComponentFactory.Krypton.Toolkit

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Partial Friend Class DataSourcePanel
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Icon strip passed with an index and a 16 by 16 size to GetSubImage to get each toolbar
  ''' button's image.
  ''' </summary>
  Private std16 As Image = MainForm.LoadImageResource("Standard16.gif")

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    btnQuery.Image = MainForm.Instance.GetSubImage(std16, 43, New Size(16, 16))
    btnDelete.Image = MainForm.Instance.GetSubImage(std16, 6, New Size(16, 16))
    btnUsedBy.Image = MainForm.Instance.GetSubImage(std16, 67, New Size(16, 16))
    btnEdit.Image = MainForm.Instance.GetSubImage(std16, 68, New Size(16, 16))

    Me.Dock = DockStyle.Fill
    'Add any initialization after the InitializeComponent() call

  End Sub

  ''' <summary>
  ''' InitializeUI and every button handler read this, so LoadComp must run before Refresh or any
  ''' click.
  ''' </summary>
  Private _comp As Designer.Cdf.ComponentAttributeGroup

  Public Sub LoadComp(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
    _comp = comp
  End Sub

  Public ReadOnly Property Comp() As Designer.Cdf.ComponentAttributeGroup
    Get
      Return _comp
    End Get
  End Property

  ''' <summary>
  ''' Hides Control.Refresh: instead of only repainting, it rebuilds every view from the loaded
  ''' component.
  ''' </summary>
  Public Shadows Sub Refresh()
    InitializeUI()
  End Sub

  Private initializing As Boolean = False
  Private Sub InitializeUI()
    Dim sqlString As String
    Dim langPath As String
    Dim tablesOrDataSources() As Designer.Cdf.ComponentAttributeGroup

    ' Layout is suspended for the whole rebuild and resumed in Finally; an exception part way
    ' through is only written to the trace output, and the panel keeps whatever had been set by
    ' then.
    Try
      Me.SuspendLayout()
      initializing = True

      'get SQLString here
      sqlString = PageBuilderQueryPanel.GetSQLString(_comp, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, Nothing)

      ' The SQL language definition is loaded from the LanguageSyntax folder on every refresh,
      ' before InitSQLPreview and the text are applied.
      langPath = SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
      ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.LoadLanguageDefinition(ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.Language.SQL, langPath, _SQLPreview)

      PageBuilderQueryPanel.InitSQLPreview(_SQLPreview)
      _SQLPreview.Document.Text = sqlString


      ' Tables, records and unknown types are counted as used by one control, themselves, so the
      ' list shows their own name and Delete stays off; only a DataSource gets a real count from
      ' the compositors that use it.
      If _comp.Type = "Table" OrElse _comp.Type = "Record" Then
        btnUsedBy.Text = "Used by 1 control"
        tbUsedBy.Text = _comp.Name
      ElseIf _comp.Type = "DataSource" Then
        tablesOrDataSources = DataSourceTab.GetCompositorUseDataSource(_comp.Name, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors(""))
        tbUsedBy.Text = ""
        ' Names are joined with line breaks and the trailing break is trimmed, e.g. users A and B
        ' give "A", a line break, then "B".
        For Each tableOrDataSource As Designer.Cdf.ComponentAttributeGroup In tablesOrDataSources
          tbUsedBy.Text &= tableOrDataSource.Name & vbCrLf
        Next
        tbUsedBy.Text = tbUsedBy.Text.Trim
        ' Three users give "Used by 3 controls"; zero gives "Not used", the text the Delete check
        ' below looks for.
        If tablesOrDataSources.Length = 0 Then
          btnUsedBy.Text = "Not used"
        ElseIf tablesOrDataSources.Length = 1 Then
          btnUsedBy.Text = "Used by 1 control"
        Else
          btnUsedBy.Text = "Used by " & tablesOrDataSources.Length & " controls"
        End If
      Else
        btnUsedBy.Text = "Used by 1 control"
        tbUsedBy.Text = _comp.Name
      End If

      ' Delete is enabled by matching the button caption, so the wording set above and this check
      ' must change together.
      btnDelete.Enabled = btnUsedBy.Text.Contains("Not used")
      btnEdit.Enabled = True

      'External References DataSource can't be edited
      If _comp.Type = "Table" AndAlso _comp.IsAttributePresent("PanelStyle") AndAlso Not IsNothing(_comp.GetAttribute("PanelStyle", Nothing)) Then
        If _comp.GetAttribute("PanelStyle", Nothing).Equals(Designer.StyleNameEnum.ShowManyToMany_Child.ToString) Then
          btnEdit.Enabled = False
        ElseIf _comp.GetAttribute("PanelStyle", Nothing).Equals(Designer.StyleNameEnum.ShowManyToMany_EditRecord.ToString) Then
          btnEdit.Enabled = False
        ElseIf _comp.GetAttribute("PanelStyle", Nothing).Equals(Designer.StyleNameEnum.ShowManyToMany_GroupBy.ToString) Then
          btnEdit.Enabled = False
        ElseIf _comp.GetAttribute("PanelStyle", Nothing).Equals(Designer.StyleNameEnum.ShowManyToMany_EnhancedWithDetailBelow.ToString) Then
          btnEdit.Enabled = False
        ElseIf _comp.GetAttribute("PanelStyle", Nothing).Equals(Designer.StyleNameEnum.ShowManyToMany_Record.ToString) Then
          btnEdit.Enabled = False
        End If
      End If

    Catch ex As System.Exception
      System.Diagnostics.Trace.WriteLine(ex.ToString())
    Finally
      initializing = False
      Me.ResumeLayout()
    End Try

  End Sub

#Region "Display mode"
  ''' <summary>
  ''' Shared by all panels, so the view last chosen in any panel is restored when a panel gets a new
  ''' parent.
  ''' </summary>
  Private Shared _showQuery As Boolean = True
  ''' <summary>
  ''' Brings one view above the other and checks only its button, so the two toolbar buttons behave
  ''' as a pair.
  ''' </summary>
  Private Sub SetDisplayMode(ByVal showQuery As Boolean)
    If showQuery Then
      _SQLPreview.BringToFront()
      btnUsedBy.Checked = False
      btnQuery.Checked = True
    Else
      tbUsedBy.BringToFront()
      btnUsedBy.Checked = True
      btnQuery.Checked = False
    End If
    _showQuery = showQuery
  End Sub
#End Region

  ''' <summary>
  ''' Mouse down, mouse up and click on the preview all hand focus back to the toolbar.
  ''' </summary>
  Private Sub _SQLPreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SQLPreview.MouseDown
    ToolStrip1.Focus()
  End Sub
  Private Sub _SQLPreview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SQLPreview.MouseUp
    ToolStrip1.Focus()
  End Sub

  Private Sub _SQLPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _SQLPreview.Click
    ToolStrip1.Focus()
  End Sub


  ''' <summary>
  ''' Pending code and configure-tab edits are committed first so the wizard opens on current data;
  ''' a component with no table name opens on the tables step, one with a table name on the query
  ''' step, and a DataSource on the field step.
  ''' </summary>
  Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
    MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitCodeAndConfigureTabChanges()
    If _comp.Type = "Table" OrElse _comp.Type = "Record" Then
      If _comp.TableName = "" Then
        BlockEditor.ShowQueryWizardDialog(_comp.Name, "TablesStep")
      Else
        BlockEditor.ShowQueryWizardDialog(_comp.Name, "QueryStep")
      End If
    ElseIf _comp.Type = "DataSource" Then
      If Not IsNothing(MainForm.Instance) Then
        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitCodeAndConfigureTabChanges()
        BlockEditor.ShowQueryWizardDialog(_comp.Name, "FieldStep")
      End If
    Else
      If Not IsNothing(MainForm.Instance) Then
        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitCodeAndConfigureTabChanges()
        If _comp.TableName = "" Then
          BlockEditor.ShowQueryWizardDialog(_comp.Name, "TablesStep")
        Else
          BlockEditor.ShowQueryWizardDialog(_comp.Name, "QueryStep")
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handles clicks on both mode buttons: the sender picks the view, the query for btnQuery and the
  ''' usage list for btnUsedBy.
  ''' </summary>
  Private Sub btnMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUsedBy.Click, btnQuery.Click
    Dim btn As ToolStripButton = CType(sender, ToolStripButton)
    SetDisplayMode(btn Is btnQuery)

  End Sub

  ''' <summary>
  ''' Runs when the panel gets a new parent, re-applying the shared view choice.
  ''' </summary>
  Private Sub DataSourcePanel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
    SetDisplayMode(_showQuery)
  End Sub

  Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
    ' The grid position is taken before anything changes, so the undo entry records where the grid
    ' stood.
    Dim position As CustomDataGrid.Position = New CustomDataGrid.Position(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Position)

    Dim compDef As Designer.Cdf.ComponentDefinition
    compDef = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
    ' The compositor list is fetched before the removal, so the loop below still visits every
    ' component that was present.
    Dim comps As Designer.Cdf.ComponentAttributeGroup() = compDef.GetCompositors("")

    ' Nothing happens when the name is no longer a compositor.
    If (compDef.IsCompositorExisting(_comp.Name)) Then
      compDef.RemoveCompositor(_comp.Name, False)
      'Remove the deleted table name from control's filters attribute
      For Each otherComp As Designer.Cdf.ComponentAttributeGroup In comps
        ' Each component's filter list is rebuilt without entries naming the deleted component; a
        ' component whose list is Nothing keeps Nothing rather than getting an empty array.
        Dim newControlsToFilter As New List(Of Designer.Cdf.Generated.ControlToFilterType)
        If Not otherComp.ControlsToFilter Is Nothing Then
          For Each ctf As Designer.Cdf.Generated.ControlToFilterType In otherComp.ControlsToFilter
            If ctf.ControlName <> _comp.Name Then
              newControlsToFilter.Add(ctf)
            End If
          Next
          otherComp.ControlsToFilter = newControlsToFilter.ToArray()
        End If
      Next

      Dim message As String = "Delete " + _comp.Name
      ' After the definition changes, the undo step is recorded, the tree node removed, the file
      ' marked as being edited, and the formula tab told to reload on its next visit.
      MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(message, position, False, False, False)
      MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataSourceTab.DeleteSelectedNode()
      ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress

      Dim className As String
      className = MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Name", "")

      MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.FormulaTab.ResetOnNextVisit(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.FormulaTab.Comp)
    End If

  End Sub

End Class
End Namespace
