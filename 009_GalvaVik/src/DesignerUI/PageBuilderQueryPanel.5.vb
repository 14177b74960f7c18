Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class PageBuilderQueryPanel

    ''' <summary>
    ''' The keys, button texts and clause flags start empty each time the panel is initialized.
    ''' </summary>
    Private Sub InitializePrivateMembers()
        Me._KeyNames = New ArrayList
        Me._buttonLabelTexts = New ArrayList
        Me._FKClauseAdded = False
        Me._QueryDefClauseAdded = False
        Me._UrlParameterClauseAdded = False
    End Sub

    ''' <summary>
    ''' Removes the generated criteria rows (names starting GENNED_) and starts both row counters
    ''' again at 1, where AddCriteriaTableRow places the first row.
    ''' </summary>
    Private Sub ResetSelectRecordsPanel()
        For i As Integer = Me.pnlSelectRecords.Controls.Count - 1 To 0 Step -1
            If Me.pnlSelectRecords.Controls(i).Name.StartsWith(GENNED_SELECT_PANEL_CONTROL_PREFIX) Then
                Me.pnlSelectRecords.Controls.RemoveAt(i)
            End If
        Next
        Me.lblWhere.Visible = False
        Me._noneQueryRowsIndex = 1
        Me._queryRowIndex = 1
        Me._FKClauseAdded = False
        Me._QueryDefClauseAdded = False
        Me._UrlParameterClauseAdded = False
        Me.pnlSelectRecords.Height = INITIAL_SELECT_PANEL_HEIGHT
    End Sub

    ''' <summary>
    ''' Grows the select records panel to hold the criteria rows placed so far (both counters
    ''' already point past the last row) and moves the where clauses panel below it.
    ''' </summary>
    Private Sub ExpandSelectRecordsPanel()
        pnlSelectRecords.Height = STARTING_CRITERIA_ROW_Y_POS + (_noneQueryRowsIndex + _queryRowIndex - 2) * CRITERIA_ROW_OFFSET
        pnlWhereClauses.Location = New Point(pnlWhereClauses.Location.X, pnlSelectRecords.Location.Y + pnlSelectRecords.Height + 7)
    End Sub

    ''' <summary>
    ''' The query header and the criteria are shown when the panel first loads.
    ''' </summary>
    Private Sub PageBuilderQueryPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Renames the wizard's custom query; the dialog updates the wizard, the label follows.
    ''' </summary>
    Private Sub btnRenameQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRenameQuery.Click
        Dim dlg As New RenameQueryDialog(PageBuilderWizardDialog.Instance.QueryName)
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            Me.lblQueryName.Text = PageBuilderWizardDialog.Instance.QueryName
        End If
    End Sub

    Private Sub btnVPKPrompt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVPKPrompt.Click
        Dim dlg As New VPKPromptDialog()
        dlg.ShowDialog(Me)
    End Sub

    Private Sub pbxVPKHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxVPKHelp.Click
        HelpMenuHandler.ShowHelp(Me, "VirtualPrimaryKeys")
    End Sub

End Class
End Namespace
