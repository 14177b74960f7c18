' Builds the rows and helper logic behind the designer's record-selection query panel.
' AddCriteriaTableRow lays out edit and delete buttons, the clause text and an optional AND label
' inside pnlSelectRecords, and TextifyClause supplies that text from a stored clause.
' TextifyClause calls GetGeoproximityUnit for radius clauses and TableNamingManager to swap unique
' table names for display text. The shared foreign-key and order-by helpers load a table
' definition through a database connection and read its explicit foreign keys; GetOrderBy builds
' on BuildOrderBysFromDFKA. Row layout depends on the counters _queryRowIndex and
' _noneQueryRowsIndex, which AddCriteriaTableRow advances after every row.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses.Configuration

Namespace DesignerUI
Partial Friend Class PageBuilderQueryPanel
    Inherits System.Windows.Forms.UserControl

#Region "Constants"

#End Region

    ''' <summary>
    ''' Adds one criteria row. Rows from the query definition get working edit and delete handlers.
    ''' Other rows get a disabled edit button and a delete wired to btnDeleteCriteriaRow. Each kind
    ''' of row keeps its own counter for control names, while the vertical position uses the sum of
    ''' both counters.
    ''' </summary>
    Private Sub AddCriteriaTableRow(ByVal clauseText As String, ByVal IncludeAndText As Boolean, Optional ByVal IsFromQueryDef As Boolean = True)
        ' Make the non-active query criteria container visible
        lblWhere.Visible = True
        Dim newButton As Button
        Dim newLabel As Label
        Dim newLabelAnd As Label

        ' The index only feeds the generated control names. Names stay distinct within one kind of
        ' row because that kind's counter grows after each call.
        Dim rowIndex As Integer = _noneQueryRowsIndex
        If IsFromQueryDef = True Then
            rowIndex = _queryRowIndex
        End If

        ' Add "edit" button
        newButton = New Button()
        newButton.Name = "GENNED_btnEdit" & rowIndex
        newButton.Image = MainForm.LoadImageResource("icon_edit.gif")
        ' Exactly one counter rises per call, so each new row sits 28 pixels below the last. For
        ' example, with both counters at 1 the row is at STARTING_CRITERIA_ROW_Y_POS; after one
        ' more row the next is at +28.
        Dim y_pos As Integer = STARTING_CRITERIA_ROW_Y_POS + (_noneQueryRowsIndex + _queryRowIndex - 2) * 28

        newButton.Location = New Point(CRITERIA_ROW_EDIT_BUTTON_X_POS, y_pos)
        newButton.Size = New System.Drawing.Size(21, 21)

        If IsFromQueryDef = True Then
            ' Set the event handler
            AddHandler newButton.Click, AddressOf btnEditCriteriaFromQdefRow
        Else
            ' No click handler is attached here, so edit is unavailable for criteria that are not
            ' part of the query definition.
            newButton.Enabled = False
        End If
        pnlSelectRecords.Controls.Add(newButton)

        ' Add "delete" button
        newButton = New Button()
        newButton.Name = "GENNED_btnDelete" & rowIndex
        newButton.Image = MainForm.LoadImageResource("icon_delete.gif")
        newButton.Location = New Point(CRITERIA_ROW_DELETE_BUTTON_X_POS, y_pos)
        newButton.Size = New System.Drawing.Size(21, 21)
        If IsFromQueryDef = True Then
            ' Set the event handler
            AddHandler newButton.Click, AddressOf btnDeleteCriteriaFromQdefRow
        Else
            ' Set the event handler
            AddHandler newButton.Click, AddressOf btnDeleteCriteriaRow
        End If
        pnlSelectRecords.Controls.Add(newButton)


        ' Add the criteria text
        newLabel = New Label()
        newLabel.Name = "GENNED_lblText" & rowIndex

        ' The 5 pixel offset lowers the text relative to the 21 pixel buttons on the same row.
        newLabel.Location = New Point(CRITERIA_ROW_TEXT_X_POS, y_pos + 5)
        newLabel.TextAlign = ContentAlignment.MiddleLeft
        newLabel.AutoSize = True
        newLabel.Text = clauseText
        pnlSelectRecords.Controls.Add(newLabel)

        ' Add the and row if required
        If IncludeAndText = True Then
            newLabelAnd = New Label()
            newLabelAnd.Name = "GENNED_lblAndText" & rowIndex
            newLabelAnd.Text = "AND"
            newLabelAnd.AutoSize = True
            newLabelAnd.TextAlign = ContentAlignment.MiddleLeft

            ' The AND label is placed 10 pixels past the clause label's width, so it follows the
            ' clause text on the same line.
            newLabelAnd.Location = New Point(CRITERIA_ROW_TEXT_X_POS + newLabel.Size.Width + 10, y_pos + 5)
            pnlSelectRecords.Controls.Add(newLabelAnd)
        End If

        ' The counter is advanced only after the controls are placed, so this row used the old sum
        ' for its position and the next row lands one step lower.
        If IsFromQueryDef = True Then
            _queryRowIndex = _queryRowIndex + 1
        Else
            _noneQueryRowsIndex = _noneQueryRowsIndex + 1
        End If
        ' Expand the panel control to show the new criteria row
        ExpandSelectRecordsPanel()

    End Sub

#Region "Geoproximity Search Feature"

    ''' <summary>
    ''' Turns the DefaultDistanceUnit app setting into a display word by prefix matching on the
    ''' lowercased value. Order matters: "mile"/"mi" are tested before "meter"/"m", so "mi" gives
    ''' miles while "mm" or "Meters" gives meters. A missing setting, an empty value or an unmatched
    ''' value such as "inches" leaves the "miles" default.
    ''' </summary>
    Public Shared Function GetGeoproximityUnit() As String
        Dim unitStr As String

        Dim obj As New GalvaVik.Designer.WebConfigSettings(False)
        Dim unitSetting As AppSettingsItem = obj.GetAppSetting(ApplicationSettings.ConfigurationKey.DefaultDistanceUnit)
        unitStr = "miles" ' Use as the default 

        If Not IsNothing(unitSetting) Then
            Dim unit As String = unitSetting.Value.ToLowerInvariant()
            If unit.StartsWith("nauticalmile") OrElse unit.StartsWith("nm") Then
                unitStr = "nautical miles"
            ElseIf unit.StartsWith("mile") OrElse unit.StartsWith("mi") OrElse unit.Length = 0 Then
                unitStr = "miles"
            ElseIf unit.StartsWith("feet") OrElse unit.StartsWith("foot") OrElse unit.StartsWith("ft") Then
                unitStr = "feet"
            ElseIf unit.StartsWith("yard") OrElse unit.StartsWith("yd") Then
                unitStr = "yards"
            ElseIf unit.StartsWith("kilometer") OrElse unit.StartsWith("km") Then
                unitStr = "kilometers"
            ElseIf unit.StartsWith("meter") OrElse unit.StartsWith("m") Then
                unitStr = "meters"
            End If
        End If

        Return unitStr
    End Function

#End Region

    ''' <summary>
    ''' Renders a stored clause as readable text. The clause value is indexed by keys such as
    ''' "Field", "Operator", "Operand.Type" and "Operand.Value". A clause with a radius becomes
    ''' "Within r unit of origin". Any other clause becomes the field, the operator and then an
    ''' operand formatted by operand type.
    ''' </summary>
    Public Shared Function TextifyClause(ByVal clause As System.Collections.DictionaryEntry, ByVal queryname As String) As String
        Dim s As String = ""

        Dim ismaptable As Boolean = False
        s = ""

        Dim queryClauseGeoOrigin As String
        Dim queryClauseField As String
        Dim queryClauseTable As String
        Dim queryClauseRadius As String
        queryClauseGeoOrigin = CType(clause.Value("Origin"), String)
        queryClauseRadius = CType(clause.Value("Radius"), String)
        queryClauseField = CType(clause.Value("Field"), String)
        Dim queryclauseValue As String = CType(clause.Value("Operand.Value"), String)

        ' A table alias that is a unique internal name is shown as its schema and table display
        ' text.
        queryClauseTable = CType(clause.Value("TableAlias"), String)
        If TableNamingManager.IsTableUniqueName(queryClauseTable) Then
            queryClauseTable = TableNamingManager.GetSchemaAndTableDisplayText(queryClauseTable, True)
        End If
        Dim brackets_exist As Object = Nothing ''Can be a boolean variable. But, inter functions return "Nothing"
        brackets_exist = False

        Dim db_col_names() As String
        If queryClauseField IsNot Nothing Then
            ' Handle table names before replacing brackets with nothing
            If queryClauseField.StartsWith("[") AndAlso queryClauseField.EndsWith("]") Then
                brackets_exist = True
            End If
            ' Splitting on both bracket characters drops them and any empty pieces. For example,
            ' "[Orders].[Total]" gives "Orders", "." and "Total". Each name part is re-bracketed
            ' only when the original field was bracketed, and the lone "." is kept, so joining
            ' restores "[Orders].[Total]" with display names substituted.
            db_col_names = queryClauseField.Split(New Char() {"["c, "]"c}, StringSplitOptions.RemoveEmptyEntries)
            For k As Integer = 0 To db_col_names.Length - 1
                If TableNamingManager.IsTableUniqueName(db_col_names(k)) Then
                    db_col_names(k) = TableNamingManager.GetSchemaAndTableDisplayText(db_col_names(k), True)
                End If
                If (db_col_names(k) <> "." AndAlso brackets_exist) Then
                    db_col_names(k) = "[" & db_col_names(k) & "]"
                End If

            Next
            queryClauseField = String.Join("", db_col_names)

            ' Handle field selector values here 
        End If
        ' Field-selector operands are handled in the same way, but their parts are always
        ' re-bracketed, whether or not the original value had brackets.
        If clause.Value("Operand.Type") = FIELD_SELECTOR_OPERAND Then
            db_col_names = queryclauseValue.Split(New Char() {"["c, "]"c}, StringSplitOptions.RemoveEmptyEntries)
            For j As Integer = 0 To db_col_names.Length - 1
                If TableNamingManager.IsTableUniqueName(db_col_names(j)) Then
                    db_col_names(j) = TableNamingManager.GetSchemaAndTableDisplayText(db_col_names(j), True)
                End If
                If (db_col_names(j) <> ".") Then
                    db_col_names(j) = "[" & db_col_names(j) & "]"
                End If
            Next
            queryclauseValue = String.Join("", db_col_names)
        End If


        ' Geoproximity support.
        Dim unitStr As String = GetGeoproximityUnit()

        ' A radius marks a geoproximity clause. It returns at once, so the field, operator and
        ' operand formatting below never run for it.
        If Not IsNothing(queryClauseRadius) Then
            s = "Within " & queryClauseRadius & " " & unitStr & " of " & queryClauseGeoOrigin
            Return s
        End If

        ' Only a table name with a space after its first character is bracketed, so that it stays
        ' one unit once joined with the field.
        If queryClauseTable.IndexOf(" ") > 0 Then
            queryClauseTable = "[" & queryClauseTable & "]"
        End If

        queryClauseField = Cdf.ComponentDefinitionRoutines.EncodeEntity(queryClauseField)
        If queryClauseTable <> "" Then
            ' A field that already contains "].[" is treated as qualified and is not prefixed. For
            ' example, with table Customers, "[City]" becomes "Customers.[City]".
            If queryClauseField.IndexOf("].[") < 0 Then
                queryClauseField = queryClauseTable & "." & queryClauseField
            End If
        End If
        ' "[]." removes an empty qualifier. "_]." drops an underscore that sits just before a
        ' closing bracket.
        queryClauseField = queryClauseField.Replace("[].", "")
        If queryClauseField.Contains("_].") Then
            queryClauseField = queryClauseField.Replace("_].", "].")
        End If
        queryClauseField = Trim(queryClauseField.Replace(" .", "."))

        ' Brackets are removed only when no spaces remain. "Customers.[City]" becomes
        ' "Customers.City", while "[Order Date]" keeps its brackets.
        If (queryClauseField.IndexOf(" ") < 0) Then
            queryClauseField = queryClauseField.Replace("[", "")
            queryClauseField = queryClauseField.Replace("]", "")
        End If

        Dim pureqf As String
        ' The part before the last "." is kept. Without a ".", this is empty.
        pureqf = queryClauseField.Substring(0, Math.Max(0, queryClauseField.LastIndexOf(".")))

        s &= queryClauseField

        s &= " " & clause.Value("Operator").ToString() & " "

        '' If the operator is IS NULL or IS NOT NULL we don't need anything on RHS!
        If clause.Value("Operator").ToString() = "IS NULL" Or clause.Value("Operator").ToString() = "IS NOT NULL" Then
            Return s
        End If

        ' Operand types not listed below add nothing after the operator, so the result then ends
        ' with the operator and a space.
        Select Case clause.Value("Operand.Type").ToString()
            Case FIELD_SELECTOR_OPERAND
                Dim str1 As String
                str1 = queryclauseValue.ToString()
                str1 = str1.Replace("[].", "")
                If str1.Contains("_].") Then
                    str1 = str1.Replace("_].", "].")
                End If


                ' When "].[" occurs at least twice, the text is cut to start at the "[" after the
                ' first match. For example, "[a].[b].[c]" gives pos1 3 and pos2 7, and becomes
                ' "[b].[c]".
                Dim pos1 As Integer = str1.IndexOf("].[") '' Handle functions that contain fields with multiple table levels
                If pos1 >= 0 Then
                    Dim pos2 As Integer = str1.IndexOf("].[", pos1 + 1)
                    If pos2 >= 0 Then
                        str1 = str1.Substring(pos1 + "].[".Length - 1)
                    End If
                End If


                str1 = Trim(str1.Replace(" .", "."))

                If (str1.IndexOf(" ") < 0) Then
                    str1 = str1.Replace("[", "")
                    str1 = str1.Replace("]", "")
                End If

                ' The same "." handling applies to the field selector value.
                pureqf = str1.Substring(0, Math.Max(0, str1.LastIndexOf(".")))

                ' A value qualified by the current query's name loses that qualifier. For example,
                ' queryname "Q1" turns "Q1.Total" into "Total".
                If queryname <> "" Then
                    If str1.StartsWith(queryname) Then
                        str1 = str1.Replace(queryname & ".", "")
                    End If
                End If
                s &= str1

            Case FORMULA_OPERAND
                Dim str2 As String
                str2 = queryclauseValue.ToString()
                ' A single-line formula is returned trimmed at once. A multi-line formula has each
                ' non-empty line trimmed and joined with no separator, so "A +" and " B" become "A
                ' +B".
                If Not str2.Contains(vbCrLf) Then
                    Return s & str2.Trim()
                End If
                Dim strs() As String = str2.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each line As String In strs
                    s &= line.Trim()
                Next

            Case CONSTANT_OPERAND
                ' Constants are shown in double quotes. Query-string operands are shown as
                ' URL("...").
                s &= """" & queryclauseValue & """"

            Case QUERYSTRING_OPERAND
                s &= "URL(""" & queryclauseValue & """)"

                ' Geoproximity support.
            Case CUSTOM_FUNCTION_OPERAND
                s &= queryclauseValue

            Case BUILTIN_FUNCTION_OPERAND
                Dim value As String = queryclauseValue

                ' The built-in LoggedInUserID value is shown as UserId(). Any other built-in name
                ' is shown unchanged.
                If (value) = "LoggedInUserID" Then
                    s &= "UserId()"
                Else
                    s &= value
                End If

        End Select

        Return s
    End Function
    '' checkQuery - whether we should verify the operand of query if there is any associated with this cbf 
    Friend Shared Function GetChildForeignKey(ByVal cbf As Cdf.ComponentAttributeGroup, ByVal checkQuery As Boolean, ByRef fk As SchemaManagement.ForeignKey, ByRef fkcol As SchemaManagement.ForeignKeyColumn, ByRef childColumn As SchemaManagement.ColumnDefinition) As Boolean

        ' Finds the explicit foreign key that links this component's table to a child table. The
        ' fk and fkcol parameters are ByRef loop variables, so on a True result they hold the
        ' matching key and column, and childColumn holds the child table column at the position
        ' parsed from fkcol.InternalName. A missing Table attribute, connection name or table
        ' definition gives False.
        Dim tablename As String = Nothing
        If cbf.IsAttributePresent("Table") = True Then
            tablename = cbf.GetAttribute("Table", Nothing)
        Else
            Return False
        End If

        ' An InternalUse:PopulateFrom property takes precedence over the Table attribute as the
        ' table whose keys are searched.
        If cbf.IsPropertyExists("InternalUse:PopulateFrom", True) Then
            tablename = cbf.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
        ElseIf cbf.IsAttributePresent("Table") = True Then
            tablename = cbf.GetAttribute("Table", Nothing)
        Else
            Return False
        End If

        Dim dbname As String = BinderUtils.GetDBConnectionNameFromGivenTable(tablename)
        If dbname = "" Then
            'the nopopulatetablepanel.aspx shipped with stu1011 will hit this
            'need to given a real db
            Return False
        End If

        ' The table definition is resolved through the named connection. It may be a linked or an
        ' unlinked table.
        Dim dbconn As BaseClasses.Configuration.DatabaseConnection = WizardUtils.GetDBConnectionObject(dbname)
        Dim tbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, dbconn)

        If tbdef Is Nothing Then
            Return False
        End If
        Dim foreignKeys As ArrayList = tbdef.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)

        For Each fk In foreignKeys
            Dim fkcollist As ArrayList = fk.Columns

            Dim foreignColumns As String = ""
            For Each fkcol In fk.Columns
                ' The query list is read again for each column. curr_fk_name comes from the first
                ' query hashtable that has a ForeignKeyName entry, and stays "" if none has one.
                Dim mytables As ArrayList = cbf.GetQuerys()
                Dim curr_fk_name As String = ""
                If (checkQuery AndAlso mytables IsNot Nothing) Then
                    For Each selmycolumn As Hashtable In mytables
                        If selmycolumn.ContainsKey("ForeignKeyName") Then
                            curr_fk_name = selmycolumn.Item("ForeignKeyName")
                            '' ForeignKeyName may be missing from the hashmap when a query is used with the Master Details report.
                            Exit For
                        End If
                    Next
                End If

                ' With checkQuery False, the first column of the first foreign key wins. Otherwise
                ' only a key whose Name matches the query's ForeignKeyName is accepted, and no
                ' match ends in False.
                If ((checkQuery = False) OrElse fk.Name = curr_fk_name) Then
                    ' InternalName must parse as an integer column position in the child table. A
                    ' non-numeric value makes Integer.Parse throw.
                    childColumn = fk.ChildTable.GetColumns()(Integer.Parse(fkcol.InternalName))
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the text used to display this component's value. An InternalUse:PopulateDisplayAs
    ''' property is returned directly. Otherwise the table's explicit foreign keys are searched for
    ''' a column named like the field, and that column's DisplayAs is returned with childColumn set.
    ''' If nothing matches, the field name itself comes back.
    ''' </summary>
    Friend Shared Function GetChildForeignKey2(ByVal cbf As Cdf.ComponentAttributeGroup, ByVal checkQuery As Boolean, ByRef fk As SchemaManagement.ForeignKey, ByRef fkcol As SchemaManagement.ForeignKeyColumn, ByRef childColumn As SchemaManagement.ColumnDefinition) As String

        Dim tablename As String = Nothing
        Dim fieldname As String = Nothing
        ' PopulateValue is read first, so when InternalUse:Table exists a Field property replaces
        ' it.
        If cbf.IsPropertyExists("InternalUse:PopulateValue", True) Then
            fieldname = cbf.GetPropertyString("InternalUse:PopulateValue", False, Nothing)
        End If
        If cbf.IsPropertyExists("InternalUse:Table", True) Then
            tablename = cbf.GetPropertyString("InternalUse:Table", False, Nothing)
            If cbf.IsPropertyExists("Field", True) Then
                fieldname = cbf.GetPropertyString("Field", False, Nothing)
            End If
        Else
            ' Without the InternalUse:Table property, only a drop-down list with both Table and
            ' Field attributes gives a result, which is the Field attribute itself. The display-as
            ' lookup and the foreign-key search are never reached on this path.
            If cbf.IsAttributePresent("Table") = True AndAlso cbf.IsAttributePresent("Field") Then
                If cbf.IsAttributePresent("FieldDisplayStyle") AndAlso cbf.GetAttribute("FieldDisplayStyle", Nothing) = "DropDownList" Then
                    tablename = cbf.GetAttribute("Table", Nothing)
                    fieldname = cbf.GetAttribute("Field", Nothing)
                    Return fieldname
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End If

        If cbf.IsPropertyExists("InternalUse:PopulateDisplayAs", True) Then
            Return cbf.GetPropertyString("InternalUse:PopulateDisplayAs", False, Nothing)
        End If


        Dim dbname As String = BinderUtils.GetDBConnectionNameFromGivenTable(tablename)

        Dim dbconn As BaseClasses.Configuration.DatabaseConnection = WizardUtils.GetDBConnectionObject(dbname)

        Dim tbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, dbconn)

        If tbdef IsNot Nothing Then
            Dim foreignKeys As ArrayList = tbdef.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)

            For Each fk In foreignKeys
                Dim fkcollist As ArrayList = fk.Columns

                Dim foreignColumns As String = ""
                ' fk and fkcol are ByRef loop variables here as well, so the caller sees the key
                ' and column that matched.
                For Each fkcol In fk.Columns
                    If fkcol.Name = fieldname Then
                        childColumn = fk.ChildTable.GetColumns()(Integer.Parse(fkcol.InternalName))
                        Return fkcol.DisplayAs
                    End If
                Next
            Next
        End If
        '' If no child relationship is found, simply return the PV name 
        Return fieldname
    End Function

    Friend Shared Function BuildOrderBysFromDFKA(ByVal cbf As Cdf.ComponentAttributeGroup, ByRef foreignTableName As String) As Cdf.Generated.OrderByType()
        ' Uses the component's own table and field names.
        Return BuildOrderBysFromDFKA(cbf, cbf.TableName, cbf.FieldName, foreignTableName)
    End Function

    ''' <summary>
    ''' Builds order-bys for a field that has a foreign key. If InternalUse:PopulateDisplayAs is
    ''' non-empty, the column names found in that text are used, each ascending and numbered from 0.
    ''' Otherwise the list from GetOrderByColumnsFromDFKA is used. A missing table or column, or any
    ''' exception while reading that list, gives Nothing.
    ''' </summary>
    Friend Shared Function BuildOrderBysFromDFKA(ByVal cbf As Cdf.ComponentAttributeGroup, ByVal tablename As String, ByVal fieldname As String, ByRef foreignTableName As String) As Cdf.Generated.OrderByType()

        ' The table is resolved on the current page's block editor connection, not on a connection
        ' named for the table.
        Dim tbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection)
        If IsNothing(tbdef) Then Return Nothing

        Dim column As SchemaManagement.ColumnDefinition = tbdef.GetColumnByAnyName(fieldname)
        If IsNothing(column) Then Return Nothing

        Dim foreignKeyFromDFKA As SchemaManagement.ForeignKey = Nothing
        Dim foreignKeyColumn As SchemaManagement.ForeignKeyColumn = Nothing
        Dim columndef As SchemaManagement.ColumnDefinition = Nothing

        Dim orderByList() As Cdf.Generated.OrderByType = Nothing

        Try
            orderByList = SchemaManagement.ColumnDefinition.GetOrderByColumnsFromDFKA(column).ToArray()
            '' fieldname is a legacy value, in new cbf base componnets, we load the fieldname from cbf itself.
        Catch

            Return Nothing
        End Try

        foreignTableName = ""
        Dim displayAs As String = ""
        If cbf.IsPropertyExists("InternalUse:PopulateDisplayAs", True) Then
            displayAs = cbf.GetPropertyString("InternalUse:PopulateDisplayAs", False, Nothing)
        End If
        If displayAs <> "" Then
            Dim orderbys As New ArrayList()
            ' The marker string is the single split separator. Each listed punctuation character
            ' is replaced with it, so the split yields the text found between operators, quotes,
            ' parentheses and commas.
            Dim seps As String() = {"^Z^q^X^s^E^p^"}
            displayAs = displayAs.Replace("=", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("+", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("-", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("(", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace(")", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("""", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("'", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace(",", "^Z^q^X^s^E^p^")
            displayAs = displayAs.Replace("  ", " ")

            ' Example: "FirstName + ' ' + LastName" splits into "FirstName ", several " " pieces
            ' and " LastName". The blank pieces are skipped and trimming leaves FirstName and
            ' LastName.
            Dim words As String() = displayAs.Split(seps, StringSplitOptions.None)
            Dim i As Integer = 0
            For Each word As String In words
                If word <> "" AndAlso word <> " " AndAlso Not word.EndsWith("(") Then
                    Dim considerable As Boolean = True
                    word = word.Trim()
                    ' A word is kept only if it names a column, either of this table or in
                    ' "Table.Column" form. In that form the prefix must resolve to a table and the
                    ' suffix to one of its columns. Literals and other words are skipped.
                    If Not IsNothing(tbdef.GetColumnByAnyName(word)) Then
                        considerable = False
                    Else
                        Dim pos As Integer = word.IndexOf(".")
                        ' The dot must not be first and must be followed by at least two
                        ' characters before the word is split into table and column.
                        If pos > 0 AndAlso word.Length > pos + 2 Then
                            Dim pre As String = word.Substring(0, pos)
                            Dim suf As String = word.Substring(pos + 1)
                            Dim pretbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(pre, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection)
                            If Not IsNothing(pretbdef) Then
                                If Not IsNothing(pretbdef.GetColumnByAnyName(suf)) Then
                                    considerable = False
                                End If
                            End If
                        End If
                    End If
                    If considerable Then
                        Continue For
                    End If
                    Dim newOrderBy As New Cdf.Generated.OrderByType
                    newOrderBy.ColumnName = word
                    newOrderBy.Direction = "Asc"
                    ' Position counts only the kept words, so positions run from 0 without gaps.
                    newOrderBy.Position = i.ToString()
                    ' foreignTableName is set only when at least one word is kept, and otherwise
                    ' stays "".
                    foreignTableName = column.ForeignKeyTable
                    orderbys.Add(newOrderBy)
                    i += 1
                End If
            Next

            ' When display text is present, this list is returned even if it is empty, and the
            ' list read from the foreign-key column is ignored.
            Return DirectCast(orderbys.ToArray(GetType(Cdf.Generated.OrderByType)), Cdf.Generated.OrderByType())
        ElseIf orderByList.Length > 0 Then
            If Not IsNothing(column) Then
                foreignTableName = column.ForeignKeyTable
            End If
            Return orderByList
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Chooses the sort order for a component. Its own OrderBys come first, then those from
    ''' BuildOrderBysFromDFKA, and then a single ascending default column. foreignTableName is
    ''' whatever BuildOrderBysFromDFKA left in it.
    ''' </summary>
    Public Shared Function GetOrderBy(ByVal cbf As Cdf.ComponentAttributeGroup, ByVal fromTable As String, ByRef foreignTableName As String) As Cdf.Generated.OrderByType()
        Dim orderbysFromDFKA As Cdf.Generated.OrderByType() = BuildOrderBysFromDFKA(cbf, cbf.TableName, cbf.FieldName, foreignTableName)
        Dim orderBys As Cdf.Generated.OrderByType() = cbf.OrderBys

        If IsNothing(orderBys) AndAlso Not IsNothing(orderbysFromDFKA) Then
            orderBys = orderbysFromDFKA
        End If

        Dim defaultOrderBys As Cdf.Generated.OrderByType()
        ' A default is built only when no order-bys were found and the component has a field name.
        If IsNothing(defaultOrderBys) AndAlso IsNothing(orderBys) = True AndAlso cbf.FieldName <> "" Then
            Dim newOrderBy As New Cdf.Generated.OrderByType
            Dim orderByItems As New ArrayList()

            ' On the populate path the column name is set only when both the table and the column
            ' resolve. Otherwise it stays empty and no default is added.
            If cbf.IsPropertyExists("InternalUse:PopulateFrom", False) AndAlso cbf.IsPropertyExists("InternalUse:PopulateValue", False) Then
                Dim des_tbname As String = cbf.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
                Dim des_colname As String = cbf.GetPropertyString("InternalUse:PopulateValue", False, Nothing)
                Dim tbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(des_tbname, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection)

                If Not tbdef Is Nothing Then
                    Dim col As SchemaManagement.ColumnDefinition = tbdef.GetColumnByAnyName(des_colname)
                    If Not col Is Nothing Then
                        newOrderBy.ColumnName = des_colname
                    End If
                End If
            Else
                Dim tbdef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(cbf.TableName, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection)
                newOrderBy.ColumnName = cbf.FieldName
                If Not IsNothing(tbdef) Then
                    Dim column As SchemaManagement.ColumnDefinition = tbdef.GetColumnByAnyName(cbf.FieldName)
                    If Not IsNothing(column) Then
                        ' A field that is a foreign key is sorted by its ForeignKeyColumn instead
                        ' of by the field itself.
                        If column.ForeignKeyName <> "" Then
                            newOrderBy.ColumnName = column.ForeignKeyColumn
                        End If
                    End If
                End If

            End If
            newOrderBy.Direction = "Asc"
            newOrderBy.Position = "0"
            ' An empty column name adds nothing, so the method then returns Nothing.
            If Not String.IsNullOrEmpty(newOrderBy.ColumnName) Then
                orderByItems.Add(newOrderBy)
                orderBys = DirectCast(orderByItems.ToArray(GetType(Cdf.Generated.OrderByType)), Cdf.Generated.OrderByType())
            End If

        End If
        Return orderBys
    End Function

End Class
End Namespace
