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

    ''' <summary>
    ''' Rebuilds the add rows below the criteria: one per foreign key linking the query's tables to
    ''' another record or table panel of the page (first, so a row's number is its index in
    ''' _KeyNames), the URL parameter row, and the Add WHERE and Geo-Proximity buttons. The query
    ''' name and date grouping panels move down below them.
    ''' </summary>
    Private Sub PopulateAddWhereClauseTable()
        Me.SuspendLayout()
        Me.pnlWhereClauses.Controls.Clear()
        RaiseEvent ButtonListCleared(Me, Nothing)
        _buttonCount = 0
        _buttonStartPoint = New Point(STARTING_X_POS, STARTING_Y_POS)
        _buttonLabelTexts.Clear()
        _KeyNames.Clear()
        Me.pnlWhereClauses.Height = STARTING_Y_POS

        Dim height As Integer
        Dim thisPanel As String = PageBuilderWizardDialog.Instance.CurrentPanelName
        Dim pageCBF As Cdf.ComponentDefinition = PageBuilderWizardDialog.Instance.CBF
        _otherPanelsInPage = New ArrayList
        If pageCBF IsNot Nothing Then
            For Each rc As Cdf.ComponentAttributeGroup In pageCBF.GetCompositors("")
                If (rc.Type = "Record" OrElse rc.Type = "Table") AndAlso rc.Name <> thisPanel AndAlso rc.TableName <> "" Then
                    _otherPanelsInPage.Add(rc)
                End If
            Next
        End If
        For Each tableAlias As String In PageBuilderWizardDialog.Instance.DBTables.Keys
            Dim tableName As String = CType(PageBuilderWizardDialog.Instance.DBTables(tableAlias), GalvaVik.Designer.DatabaseTable).TableName
            For Each rc As Cdf.ComponentAttributeGroup In _otherPanelsInPage
                If PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(rc.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection) Is Nothing Then Continue For
                ' Keys from this table to the panel's table show the panel's record; keys from the
                ' panel's table to this one show the records that belong to it.
                For Each fk As GalvaVik.Designer.SchemaManagement.ForeignKey In GetFKs(tableName)
                    If fk.ParentTable = rc.TableName Then AddParentFKButton(tableAlias, fk, rc.Name, height)
                Next
                For Each fk As GalvaVik.Designer.SchemaManagement.ForeignKey In GetFKs(rc.TableName)
                    If fk.ParentTable = tableName Then AddChildFKButton(tableAlias, fk, rc.Name, height)
                Next
            Next
        Next

        AddButtonRow("Primary_Key = URL parameter", AddButtonTypes.AddURLParam)
        AddButtonRow("", AddButtonTypes.AddOtherCriteria)

        Dim btnProximity As New Button
        btnProximity.Name = "btnAddProximity"
        btnProximity.Text = ADD_PROXIMITY_TEXT
        btnProximity.FlatStyle = FlatStyle.System
        btnProximity.Size = New Size(BUTTON_WHERE_WIDTH, BUTTON_HEIGHT)
        btnProximity.Location = New Point(_buttonStartPoint.X, _buttonStartPoint.Y + _buttonCount * VERTICAL_OFFSET)
        btnProximity.Enabled = enableProximityButton
        AddHandler btnProximity.Click, AddressOf btnAddProximity_Click
        Me.pnlWhereClauses.Controls.Add(btnProximity)
        Me.pnlWhereClauses.Height += VERTICAL_OFFSET

        Me.pnlQueryInfo.Top = Me.pnlWhereClauses.Bottom + 7
        Me.pnlCluster.Top = Me.pnlQueryInfo.Bottom + 6
        Me.Height = Me.pnlCluster.Bottom
        If Me.Parent IsNot Nothing Then Me.Parent.Height = Me.Height + 10
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Adds the join clause child = parent of a foreign key to the wizard's query, in the form
    ''' FKClauseExists looks for: Field "[child].[column]", operand "[query].[parent].[column]".
    ''' </summary>
    Private Sub AddFKClauseToQueryDef(ByVal childTableAlias As String, ByVal childTableName As String, ByVal childColumnName As String, ByVal parentTableAlias As String, ByVal parentColumnName As String)
        Dim queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = PageBuilderWizardDialog.Instance.QueryDef
        Dim queryName As String = PageBuilderWizardDialog.Instance.QueryName
        Dim clause As New Hashtable
        clause.Add("TableAlias", queryName)
        clause.Add("Field", "[" & childTableAlias & "].[" & childColumnName & "]")
        clause.Add("Operator", "=")
        clause.Add("Operand.Type", FIELD_SELECTOR_OPERAND)
        clause.Add("Operand.Value", "[" & queryName & "].[" & parentTableAlias & "].[" & parentColumnName & "]")
        clause.Add("CompareDFKA", "Default")
        clause.Add("IgnoreBlankString", "No")
        clause.Add(FilterClauseEditor.connectionKey, PageBuilderWizardDialog.Instance.CurrentDBConnection)
        ' A clause is kept only under an alias the query knows.
        queryDef.AddTableAlias(queryName, queryName)
        queryDef.AddTableAlias(childTableAlias, childTableName)
        queryDef.AddWhereClause(queryDef.whereClauses.Count + 1, clause)
        FKClausesAdded = True
    End Sub

    ''' <summary>
    ''' The SQL a control's query stands for, as the query wizard and the data source panel preview
    ''' it: the given columns (else the control's selects, each with its operation, else *), its table
    ''' and joins, its where clauses and the queries on other controls, its plain selects grouped by
    ''' where it has an operation, and its sort.
    ''' </summary>
    Friend Shared Function GetSQLString(ByVal controlCBF As Cdf.ComponentAttributeGroup, ByVal pageCBF As Cdf.ComponentDefinition, ByVal columns As ArrayList) As String
        Dim fields As New List(Of String)
        Dim groups As New List(Of String)
        If columns IsNot Nothing Then
            For Each col As GalvaVik.Designer.SchemaManagement.ColumnDefinition In columns
                If col Is Nothing Then Continue For
                Dim tableName As String = col.TableAliasName
                If tableName = "" Then tableName = col.TableDef.TableName
                Dim field As String = SelectSql("[" & tableName & "].[" & col.DisplayName & "]", col.DisplayName, col.Calculation, groups)
                If TypeOf col Is AliasColumnDefinition AndAlso CType(col, AliasColumnDefinition).AliasName <> "" Then
                    field &= " AS [" & CType(col, AliasColumnDefinition).AliasName & "]"
                End If
                fields.Add(field)
            Next
        ElseIf controlCBF.Selects IsNot Nothing Then
            For Each sel As Cdf.Generated.SelectType In controlCBF.Selects
                Dim field As String = SelectSql("[" & If(sel.TableAlias <> "", sel.TableAlias, sel.Table) & "].[" & sel.Field & "]", sel.Field, sel.SQLOperation, groups)
                If sel.SelectAs <> "" Then field &= " AS [" & sel.SelectAs & "]"
                fields.Add(field)
            Next
        End If
        If fields.Count = 0 Then fields.Add("*")

        Dim sql As New System.Text.StringBuilder("SELECT " & String.Join(", ", fields.ToArray()))
        sql.Append(vbCrLf & "FROM [" & controlCBF.TableName & "]")
        If controlCBF.Joins IsNot Nothing Then
            For Each joinList As Cdf.Generated.JoinsListType In controlCBF.Joins
                If joinList.Join Is Nothing Then Continue For
                For Each join As Cdf.Generated.JoinType In joinList.Join
                    sql.Append(vbCrLf & "INNER JOIN [" & join.TableToJoin & "] ON " & JoinSideSql(join.LeftJoinContent) & " = " & JoinSideSql(join.RightJoinContent))
                Next
            Next
        End If

        Dim where As New System.Text.StringBuilder
        Dim queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = controlCBF.GetQueryDefinition()
        Dim nextOperator As String = ""
        If queryDef IsNot Nothing Then
            For Each de As DictionaryEntry In queryDef.whereClauses
                where.Append(nextOperator & WhereClauseSql(CType(de.Value, IDictionary)))
                nextOperator = vbCrLf & "  " & If(queryDef.Operators(de.Key) Is Nothing, "AND", queryDef.Operators(de.Key).ToString()) & " "
            Next
        End If
        For Each query As Hashtable In controlCBF.GetQuerys()
            Dim leftSide As Hashtable = CType(query("LeftQueryContent"), Hashtable)
            Dim rightSide As Hashtable = CType(query("RightQueryContent"), Hashtable)
            If leftSide Is Nothing OrElse rightSide Is Nothing Then Continue For
            ' The right side names a control of the page; its table is the one compared with.
            Dim rightTable As String = CStr(rightSide("Prefix"))
            If pageCBF IsNot Nothing AndAlso pageCBF.IsCompositorExisting(rightTable) Then rightTable = pageCBF.GetCompositor(rightTable, False).TableName
            where.Append(nextOperator & "[" & CStr(leftSide("Prefix")) & "].[" & CStr(leftSide("Suffix")) & "] = [" & rightTable & "].[" & CStr(rightSide("Suffix")) & "]")
            nextOperator = vbCrLf & "  AND "
        Next
        If where.Length > 0 Then sql.Append(vbCrLf & "WHERE " & where.ToString())
        If groups.Count > 0 AndAlso groups.Count < fields.Count Then sql.Append(vbCrLf & "GROUP BY " & String.Join(", ", groups.ToArray()))

        If controlCBF.OrderBys IsNot Nothing AndAlso controlCBF.OrderBys.Length > 0 Then
            Dim sorts As New List(Of String)
            For Each orderBy As Cdf.Generated.OrderByType In controlCBF.OrderBys.OrderBy(Function(o) Val(o.Position))
                sorts.Add("[" & orderBy.ColumnName & "] " & orderBy.Direction)
            Next
            sql.Append(vbCrLf & "ORDER BY " & String.Join(", ", sorts.ToArray()))
        End If
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' A select's column as the SQL shows it: a plain one as it is, added to the groups the query is
    ''' grouped by; else under its operation, a count with no field counting the records (COUNT(*)).
    ''' </summary>
    Private Shared Function SelectSql(ByVal column As String, ByVal field As String, ByVal operation As Cdf.Generated.SQLOperationType, ByVal groups As List(Of String)) As String
        If operation = Cdf.Generated.SQLOperationType.None Then
            groups.Add(column)
            Return column
        End If
        Return If(field = "", "COUNT(*)", {"", "COUNT", "SUM", "AVG", "MAX", "MIN"}(operation) & "(" & column & ")")
    End Function

    Private Shared Function JoinSideSql(ByVal side As Cdf.Generated.JoinContentType) As String
        If side Is Nothing Then Return ""
        Return "[" & If(side.TableAlias <> "", side.TableAlias, side.Table) & "].[" & side.Field & "]"
    End Function

    ''' <summary>
    ''' One where clause as SQL: constants quoted, URL values named as the URL parameter that
    ''' supplies them at run time, null tests without an operand.
    ''' </summary>
    Private Shared Function WhereClauseSql(ByVal clause As IDictionary) As String
        Dim op As String = CStr(clause("Operator"))
        Dim text As String = CStr(clause("Field")) & " " & op
        If op = "IS NULL" OrElse op = "IS NOT NULL" OrElse clause("Operand.Type") Is Nothing Then Return text
        Dim value As String = CStr(clause("Operand.Value"))
        Select Case CStr(clause("Operand.Type"))
            Case FIELD_SELECTOR_OPERAND, FORMULA_OPERAND, BUILTIN_FUNCTION_OPERAND, CUSTOM_FUNCTION_OPERAND
                Return text & " " & value
            Case QUERYSTRING_OPERAND
                Return text & " URL(""" & value & """)"
            Case Else
                Return text & " '" & value.Replace("'", "''") & "'"
        End Select
    End Function

    ''' <summary>
    ''' Readies a syntax editor to show a query preview: read-only, without margins.
    ''' </summary>
    Friend Shared Sub InitSQLPreview(ByVal editor As ActiproSoftware.SyntaxEditor.SyntaxEditor)
        editor.Document.ReadOnly = True
        editor.IndicatorMarginVisible = False
        editor.LineNumberMarginVisible = False
        editor.IndentationGuidesVisible = False
    End Sub

End Class
End Namespace
