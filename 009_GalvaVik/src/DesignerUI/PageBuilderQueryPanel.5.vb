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
    ''' The wizard's table as a list entry whose Info is the wizard's connection, as the clause
    ''' editors read the server and database from it; Nothing before a table is chosen.
    ''' </summary>
    Private Function GetCurrentTable() As RichListItem
        If PageBuilderWizardDialog.Instance.TableDefinition Is Nothing Then Return Nothing
        Dim tableName As String = PageBuilderWizardDialog.Instance.TableDefinition.TableName
        Return New RichListItem(tableName, tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
    End Function

    ''' <summary>
    ''' The criteria text of the parent key, in the words of its add button.
    ''' </summary>
    Private Function GetRPFKTranslation(ByVal rpfk As RecordPanelForeignKey) As String
        Dim height As Integer
        Return GetDescriptiveFKtext(rpfk.FK, rpfk.IsParentChildRelationship, rpfk.ParentControlName, height)
    End Function

    Private Enum AddButtonTypes
        AddURLParam = 0
        AddFK = 1
        AddOtherCriteria = 2
    End Enum

    ''' <summary>
    ''' Enables the where clauses panel again. While a key or URL row is shown the Add WHERE
    ''' button stays off, and the add buttons, their labels and the URL box come back only when no
    ''' criteria row is drawn.
    ''' </summary>
    Private Sub EnableWhereClausesPanel()
        Dim keyOrUrlRowAdded As Boolean = _FKClauseAdded OrElse _UrlParameterClauseAdded
        For Each ctrl As Control In Me.pnlWhereClauses.Controls
            If ctrl.Text = ADD_WHERE_BUTTON_TEXT AndAlso Not keyOrUrlRowAdded Then
                ctrl.Enabled = True
            ElseIf ctrl.Name.StartsWith(ADD_BUTTON_NAME_PREFIX) OrElse ctrl.Name.StartsWith(ADD_BUTTON_LABEL_NAME_PREFIX) OrElse ctrl.Name = TEXTBOX_NAME Then
                If _noneQueryRowsIndex + _queryRowIndex < 3 Then
                    ctrl.Enabled = True
                End If
            Else
                ctrl.Enabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one row to the where clauses panel: the button, its label and, for the URL row, the
    ''' parameter text box; the panel and its parent grow by one row.
    ''' </summary>
    Private Sub AddButtonRow(ByVal descriptiveText As String, ByVal buttonType As AddButtonTypes)
        Dim keyOrUrlRowAdded As Boolean = _FKClauseAdded OrElse _UrlParameterClauseAdded
        Dim yPos As Integer = _buttonStartPoint.Y + _buttonCount * VERTICAL_OFFSET
        Dim btn As New Button
        btn.Name = ADD_BUTTON_NAME_PREFIX & _buttonCount
        btn.Location = New Point(_buttonStartPoint.X, yPos)
        btn.Height = BUTTON_HEIGHT
        Select Case buttonType
            Case AddButtonTypes.AddURLParam
                btn.Text = ADD_BUTTON_TEXT
                btn.Width = BUTTON_WIDTH
                AddHandler btn.Click, AddressOf btnURLRow_Click
            Case AddButtonTypes.AddFK
                btn.Text = ADD_BUTTON_TEXT
                btn.Width = BUTTON_WIDTH
                AddHandler btn.Click, AddressOf btnKeyRow_Click
            Case AddButtonTypes.AddOtherCriteria
                btn.Text = ADD_WHERE_BUTTON_TEXT
                btn.Width = BUTTON_WHERE_WIDTH
                AddHandler btn.Click, AddressOf btnAddFilterCriteria_Click
        End Select
        btn.FlatStyle = FlatStyle.System
        Me.pnlWhereClauses.Controls.Add(btn)

        Dim xPosLabel As Integer = _buttonStartPoint.X + LABEL_X_OFFSET
        Dim label As New Label()
        If descriptiveText <> "" Then
            label.Name = ADD_BUTTON_LABEL_NAME_PREFIX & _buttonCount
            label.Text = descriptiveText
            Me._buttonLabelTexts.Add(descriptiveText)
            label.Location = New Point(xPosLabel, yPos + LABEL_Y_OFFSET)
            label.Height = LABEL_HEIGHT
            If buttonType = AddButtonTypes.AddFK Then
                label.Width = LABEL_WIDTH
            Else
                label.AutoSize = True
            End If
            label.TextAlign = ContentAlignment.TopLeft
            label.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.pnlWhereClauses.Controls.Add(label)
        End If

        If buttonType = AddButtonTypes.AddURLParam Then
            _urlParamTextbox = New TextBox()
            _urlParamTextbox.Name = TEXTBOX_NAME
            _urlParamTextbox.Text = _urlParam
            _urlParamTextbox.Size = New Size(TEXTBOX_WIDTH, TEXTBOX_HEIGHT)
            _urlParamTextbox.Location = New Point(xPosLabel + label.Width + TEXTBOX_X_OFFSET, yPos)
            AddHandler _urlParamTextbox.Leave, AddressOf txtURLTextBox_Leave
            _urlParamTextbox.Enabled = Not keyOrUrlRowAdded
            Me.pnlWhereClauses.Controls.Add(_urlParamTextbox)
        End If
        If buttonType <> AddButtonTypes.AddOtherCriteria Then
            btn.Enabled = Not keyOrUrlRowAdded
            label.Enabled = Not keyOrUrlRowAdded
        End If

        Me.pnlWhereClauses.Height += VERTICAL_OFFSET
        Me.Height = Me.pnlWhereClauses.Top + Me.pnlWhereClauses.Height
        RaiseEvent ButtonAdded(Me, Nothing)
        Me.Parent.Height = Me.Height + 10
        _buttonCount = _buttonCount + 1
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
