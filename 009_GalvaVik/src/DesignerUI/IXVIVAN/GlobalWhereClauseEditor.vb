' Provides a dialog that adds or edits either a global WHERE clause or an initialize/validate
' column formula, depending on the step name passed to the constructor. Each constructor stores
' one cache and calls Initialize, which shows the matching controls, fills the column and operator
' or event lists and, when editing, loads the existing entry by its key. btnOK_Click checks the
' inputs, builds a new clause or formula, removes the old entry if editing, adds the new one, sets
' the cache's IsUpdated flag and closes the dialog. The stepName, Mode and key_Edit fields set in
' Initialize decide which branch btnOK_Click takes.
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports System.Web.UI.WebControls

Namespace DesignerUI.IXVIVAN

	Friend Class GlobalWhereClauseEditor

        ''' <summary>
        ''' btnOK_Click compares Mode only against MODE_ADD, so any other value, including
        ''' MODE_EDIT, takes the replace path that removes key_Edit from the cache.
        ''' </summary>
        Friend Const MODE_ADD As String = "Add"
        Friend Const MODE_EDIT As String = "Edit"

        'Error string constants
        Friend Const Cannot_Load_FilterClauseEditor As String = "Please select a server and database."
        Friend Const Cannot_Load_FilterClauseEditor_Title As String = "Missing server or database"

        Private _mode As String
        Friend Property Mode() As String
            Get
                Return _mode
            End Get
            Set(ByVal Value As String)
                _mode = Value
            End Set
        End Property
		Private _clauseID As Integer
		Friend Property ClauseID() As Integer
			Get
				Return _clauseID
			End Get
			Set(ByVal Value As Integer)
				_clauseID = Value
			End Set
		End Property
		Private _ShouldAddAlias As Boolean = False
		Friend Property ShouldAddAlias() As Boolean
			Get
				Return _ShouldAddAlias
			End Get
			Set(ByVal Value As Boolean)
				_ShouldAddAlias = Value
			End Set
		End Property

        ''' <summary>
        ''' Holds the cache key of the entry being edited, copied from the constructor's key in
        ''' Initialize. It stays empty in add mode, and in edit mode when no key is given.
        ''' </summary>
        Private key_Edit As String = ""

        Friend Const connectionKey As String = "DatabaseConnection"

        ''' <summary>
        ''' Use with stepName "WHERE": this overload leaves _FormulaCache unset, and the Initialize
        ''' and Validate branches index and update _FormulaCache.
        ''' </summary>
        Friend Sub New(ByVal stepName As String, ByVal globalWhereCache As GlobalWhereClauseCache, Optional ByVal isEdit As Boolean = False, Optional ByVal key As Object = Nothing)
            MyBase.New()
            _GlobalWhereCache = globalWhereCache
            Initialize(stepName, isEdit, key)
        End Sub
        ''' <summary>
        ''' Use with stepName "Initialize" or "Validate": this overload leaves _GlobalWhereCache
        ''' unset, and the WHERE branch reads and writes only that cache.
        ''' </summary>
        Friend Sub New(ByVal stepName As String, ByVal formulaCache As AuditTrailFormulaCache, Optional ByVal isEdit As Boolean = False, Optional ByVal key As Object = Nothing)
            MyBase.New()
            _FormulaCache = formulaCache
            Initialize(stepName, isEdit, key)
        End Sub
        ' Macro Builder
        Private _currentBindingControl As TagBinderBase
        Private _currentQueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition
        Private _currentTableDef As XmlTableDefinition
        ''' <summary>
        ''' Each operator item shows its Text in cmbOperator and stores its Value in
        ''' WhereClause.Operand, e.g. "is equal to" is saved as "=". Edit mode maps the stored
        ''' operand back to display text and finds it by exact text, so the Text here must match
        ''' what ConvertOperatorToString returns.
        ''' </summary>
        Private _listItemEquals As New ListItem("is equal to", "=")
        Private _listItemNotEquals As New ListItem("is not equal to", "!=")
        Private _listItemLessThan As New ListItem("is less than", "<")
        Private _listItemGreaterThan As New ListItem("is greater than", ">")
        Private _listItemLessThanOrEqualTo As New ListItem("is less than or equal to", "<=")
        Private _listItemGreaterThanOrEqualTo As New ListItem("is greater than or equal to", ">=")
        Private _listItemIsNull As New ListItem("is NULL", "IS NULL")
        Private _listItemIsNotNull As New ListItem("is not NULL", "IS NOT NULL")
        Private _listItemLike As New ListItem("is like", "LIKE")
        Private _listItemNotLike As New ListItem("is not like", "NOT LIKE")
        ''' <summary>
        ''' Starts-with and ends-with share the LIKE keyword, and the suffix in the value tells the
        ''' two apart, e.g. "starts with" is stored as "LIKE START_WITH".
        ''' </summary>
        Private _listItemStartsWith As New ListItem("starts with", "LIKE START_WITH")
        Private _listItemEndsWith As New ListItem("ends with", "LIKE END_WITH")
        Private _listItemContains As New ListItem("contains", "contains")
        Private _listItemDoesNotContain As New ListItem("does not contain", "does not contain")

        ''' <summary>
        ''' For these event items the Text is the short name shown in lstOperator and the Value is
        ''' saved in Formula.Event. "Inserting" and "Updating" appear in both the initialize and
        ''' validate sets with different values, but each step loads only one set, so the text stays
        ''' unique within the list.
        ''' </summary>
        Private _listItemInitializeWhenReading As New ListItem("Reading", "Initialize when reading")
        Private _listItemInitializeWhenInserting As New ListItem("Inserting", "Initialize when inserting")
        Private _listItemInitializeWhenUpdating As New ListItem("Updating", "Initialize when updating")
        Private _listItemValidateWhenInserting As New ListItem("Inserting", "Validate when inserting")
        Private _listItemValidateWhenUpdating As New ListItem("Updating", "Validate when updating")

        Private _GlobalWhereCache As GlobalWhereClauseCache
        Private _FormulaCache As AuditTrailFormulaCache
        ''' <summary>
        ''' Set once in Initialize and read again by btnOK_Click. The values "WHERE", "Initialize"
        ''' and "Validate" choose the branch; any other value leaves the controls as designed, and
        ''' OK then does nothing.
        ''' </summary>
        Private stepName As String = ""

        Private _schema As XmlTableDefinition
        Private _connectionName As String
        Private _queryName As String
        Private _tableInfo As TableSchemaManager

        ''' <summary>
        ''' InitializeComponent must run first because every later step reads or changes the
        ''' dialog's controls. Mode starts as Add and is switched to Edit only in the branch that
        ''' matches stepName.
        ''' </summary>
        Private Sub Initialize(ByVal stepName As String, Optional ByVal isEdit As Boolean = False, Optional ByVal key As Object = Nothing)
            '
            'Required when using the Windows Form Designer.
            '
            Me.InitializeComponent()
            Me.stepName = stepName
            'set up Mode
            Me.Mode = MODE_ADD
            '--------------------------------------------------
            ' Setup Formula Context Menu
            '--------------------------------------------------
            Dim ixvivan As Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            Dim ca As Cdf.ComponentAttributeGroup = Nothing
            Dim td As SchemaManagement.XmlTableDefinition = Nothing
            Dim locateSameTable As Boolean = False
            FormulaTabInPagesTab.SetContextMenu(Me.txtFormula, td, _
                                                ixvivan, ca, True, False, _
                                                False, True, True, _
                                                False, locateSameTable)
            Select Case stepName
                Case "WHERE"
                    ' The visibility changes are grouped inside SuspendLayout and ResumeLayout so
                    ' the form lays itself out once. WHERE uses the operator combo box and the
                    ' blank-string checkbox, and hides the event list and the DFKA checkbox.
                    SuspendLayout()

                    cmbOperator.Items.Clear()
                    cmbOperator.Visible = True
                    lstOperator.Visible = False
                    cbCmpDFKA.Visible = False
                    cbIgnoreBlankStr.Visible = True
                    cmbColumnName.Items.Clear()
                    ResumeLayout(False)

                    ' Both lists must be filled before an edit entry is restored, because
                    ' FindStringExact below can only select items that already exist.
                    PopulateColumnList(isEdit)
                    PopulateOperatorList()

                    ' If isEdit is True but key is Nothing, the dialog is in Edit mode with no
                    ' fields loaded and key_Edit still empty.
                    If isEdit Then
                        Mode = MODE_EDIT
                        If key IsNot Nothing Then

                            ' Restore object variables based on the info from the key represented by Key
                            Dim wc As WebConfigDataAccessLayerWhereClauseSection.WhereClause = _GlobalWhereCache(key.ToString)
                            Me.key_Edit = key.ToString
                            ' FindStringExact returns -1 when the stored column is no longer among
                            ' the linked tables. SelectedIndex is then -1, and btnOK_Click rejects
                            ' it through its "< 1" check.
                            cmbColumnName.SelectedIndex = cmbColumnName.FindStringExact(wc.LHS)
                            cmbOperator.SelectedIndex = cmbOperator.FindStringExact(BatchMeisterWizard.ConvertOperatorToString(wc.Operand))

                            ' The DFKA checkbox is hidden in this step and forced off, so a saved
                            ' WHERE clause always has CompareWithDFKAValue False.
                            cbCmpDFKA.Checked = False
                            cbIgnoreBlankStr.Checked = wc.IgnoreIfEvaluatesToBlankString
                            txtFormula.Text = wc.RHS
                        End If
                    End If
                Case "Initialize"
                    SuspendLayout()
                    cmbOperator.Visible = False
                    lstOperator.Visible = True
                    cbCmpDFKA.Visible = False
                    cbIgnoreBlankStr.Visible = False
                    lblOperator.Text = "&Initialize when"
                    ResumeLayout(False)

                    cmbOperator.Items.Clear()

                    ' The event list is filled before the columns. Neither list depends on the
                    ' other, but both must be filled before the edit restore below.
                    PopulateInitializationEventList()
                    PopulateColumnList(isEdit)
                    If isEdit Then
                        Mode = MODE_EDIT
                        If key IsNot Nothing Then
                            ' Restore object variables based on the info from the key represented by Key
                            Dim formula As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula = _FormulaCache(key.ToString)
                            Me.key_Edit = key.ToString
                            cmbColumnName.SelectedIndex = cmbColumnName.FindStringExact(formula.ColumnName)
                            ' The stored event value is turned back into its short display name,
                            ' e.g. "Reading", and matched against the item text, so
                            ' ConvertEventToUIName must return the same text as the event
                            ' ListItems.
                            lstOperator.SelectedIndex = lstOperator.FindStringExact(BatchMeisterWizard.ConvertEventToUIName(formula.Event))
                            txtFormula.Text = formula.Value
                        End If
                    End If
                ' Mirrors the Initialize branch, using the validation events and an Alt+V label.
                Case "Validate"
                    SuspendLayout()
                    cmbOperator.Visible = False
                    lstOperator.Visible = True
                    cbCmpDFKA.Visible = False
                    cbIgnoreBlankStr.Visible = False
                    lblOperator.Text = "&Validate when"
                    ResumeLayout(False)

                    cmbOperator.Items.Clear()

                    PopulateValidationEventList()
                    PopulateColumnList(isEdit)
                    If isEdit Then
                        Mode = MODE_EDIT
                        If key IsNot Nothing Then
                            ' Restore object variables based on the info from the key represented by Key
                            Dim formula As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula = _FormulaCache(key.ToString)
                            Me.key_Edit = key.ToString
                            cmbColumnName.SelectedIndex = cmbColumnName.FindStringExact(formula.ColumnName)
                            lstOperator.SelectedIndex = lstOperator.FindStringExact(BatchMeisterWizard.ConvertEventToUIName(formula.Event))
                            txtFormula.Text = formula.Value
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Selects a field in a table/database picker. When the table is bound, it first selects
        ''' the server, database and table alias in that order. The AndAlso chain stops at the first
        ''' call that returns 0 or less, and the field is selected only if all three succeed.
        ''' </summary>
        Private Sub SelectTableAndField(ByVal dbTblFieldGrp As DatabaseTableFieldGroup, ByVal tableName As String, ByVal fieldName As String, ByVal tableAliasName As String)
            Dim tableDef As SchemaManagement.XmlTableDefinition = dbTblFieldGrp.tblDBGroup.GetDefForTableInDropDown(tableName)
            ' If the table is not yet bound, then we have to bind it to make an appropriate selection
            ' in the tblDbGroup external control.
            If Not IsNothing(tableDef) Then
                ' We need to keep the current state of the servers and database lists to be
                'disabled based on whether the current tagname binding is full or relative.  If relative, disable the 
                ' database choice box.  Make sure to enable them both at the end of binding the control.
                Dim isCurrentlyServerMenuEnabled As Boolean = dbTblFieldGrp.tblDBGroup.cmbServers.Enabled
                Dim isCurrentlyDBMenuEnabled As Boolean = dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled

                Dim dbConnection As BaseClasses.Configuration.DatabaseConnection = tableDef.Connection
                If (dbTblFieldGrp.tblDBGroup.SelectServer(dbConnection.DatabaseServerDisplayName, True) > 0) _
                   AndAlso (dbTblFieldGrp.tblDBGroup.SelectDatabase(dbConnection.DatabaseName, True) > 0) _
                   AndAlso (dbTblFieldGrp.tblDBGroup.SelectTable(tableAliasName, True) > 0) Then

                    dbTblFieldGrp.SelectField(fieldName)
                End If

                ' Puts back the Enabled states captured before the selection calls, so the server
                ' and database menus stay as enabled or disabled as they were before.
                dbTblFieldGrp.tblDBGroup.cmbServers.Enabled = isCurrentlyServerMenuEnabled
                dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled = isCurrentlyDBMenuEnabled
            Else
                ' With no bound table definition, only the field is selected and the server and
                ' database menus are not touched.
                dbTblFieldGrp.SelectField(fieldName)
            End If
        End Sub

        ''' <summary>
        ''' Scans the wizard's DBTables in order for a key equal to aliasName, with case-sensitive
        ''' comparison, and returns that table's TableName. If nothing matches, it returns an empty
        ''' string.
        ''' </summary>
        Friend Shared Function FindActualTableName(ByVal aliasName As String) As String
            Dim de As DictionaryEntry
            For Each de In PageBuilderWizardDialog.Instance.DBTables
                If DirectCast(de.Key, String) = aliasName Then
                    Return CType(de.Value, DatabaseTable).TableName
                End If
            Next

            Return ""
        End Function

        'Given a table alias name, returns the underlying table name.
        Friend Shared Function GetTableNameFromAlias(ByVal qdef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal aliasName As String) As String
            If qdef Is Nothing Then
                'could be that this is lookup.  In that case there is no alias, so just return the
                ' table name
                Return aliasName
            End If
            For Each s As String In qdef.tableAliases.Keys
                If StringUtils.InvariantLCase(s) = StringUtils.InvariantLCase(aliasName) Then
                    Dim tableName As String = CType(qdef.tableAliases(s), String)
                    Return tableName
                End If
            Next
            Return aliasName
        End Function

        Friend Property DefaultTablename() As String
            Get
                Return _defaultTablename
            End Get
            Set(ByVal Value As String)
                _defaultTablename = Value
            End Set
        End Property

        Friend Property AllowableLeftTables() As ArrayList
            Get
                Return _allowableLeftTables
            End Get
            Set(ByVal Value As ArrayList)
                _allowableLeftTables = Value
            End Set
        End Property

        Friend Property DataSource() As String
            Get
                Return _dataSource
            End Get
            Set(ByVal Value As String)
                _dataSource = Value
            End Set
        End Property

        Friend Property DataSourceFields() As ArrayList
            Get
                Return _dataSourceFields
            End Get
            Set(ByVal Value As ArrayList)
                _dataSourceFields = Value
            End Set
        End Property

        Private _defaultTablename As String
        Private _allowableLeftTables As ArrayList
        Private _dataSource As String
        Private _dataSourceFields As ArrayList

        ''' <summary>
        ''' This method will populate a tables ComboBox with the table aliases defined within the current
        ''' Query Definition, skipping the query's own name.
        ''' </summary>
        ''' <param name="initialTableValue">The (optional) initial value to be selected in the list</param>
        ''' <param name="tableDropDownList">The ComboBox within which the tables will be put.</param>
        ''' <remarks></remarks>
        Friend Sub PopulateNonVirtualTableList(ByVal initialTableValue As String, ByRef tableDropDownList As System.Windows.Forms.ComboBox)
            Dim tableAliases As IDictionary = _currentQueryDef.GetAllTableAliases()
            Dim de As DictionaryEntry
            Dim item As ListItem
            If tableDropDownList Is Nothing Then
                Throw New ArgumentNullException("tableDropDownList")
            End If
            tableDropDownList.SuspendLayout()
            For Each de In tableAliases
                ' The key is compared to _queryName with case-sensitive comparison, so an alias
                ' that matches the query name only when case is ignored is still listed.
                If CStr(de.Key) <> _queryName Then
                    ' The item text is the alias and its value is the underlying table name, so
                    ' the alias is what the user sees.
                    item = New ListItem(CStr(de.Key), CStr(de.Value))
                    tableDropDownList.Items.Add(item)
                    ' The initial value is also compared by exact case, and when nothing matches,
                    ' the combo box keeps whatever selection it already had.
                    If CStr(de.Key) = initialTableValue Then
                        tableDropDownList.SelectedItem = item
                    End If
                End If
            Next
            tableDropDownList.ResumeLayout(False)
        End Sub

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DialogType As Integer
            PanelWizard = 0
            QueryWizard = 1
            PropertiesDialog = 2
        End Enum

        ''' <summary>
        ''' Only stored here and returned to callers. Nothing in this dialog branches on it.
        ''' </summary>
        Friend Property CurrentDialogType() As DialogType
            Get
                Return _dialogType
            End Get
            Set(ByVal Value As DialogType)
                _dialogType = Value
            End Set
        End Property
        Private _dialogType As DialogType
        ''' <summary>
        ''' The items are added in a fixed order, so this order is the order shown in the dropdown.
        ''' FindStringExact matches ListItem.ToString, which returns the item's Text, so the default
        ''' is found by its display wording.
        ''' </summary>
        Private Sub PopulateOperatorList()
            cmbOperator.Items.Add(_listItemEquals)
            cmbOperator.Items.Add(_listItemNotEquals)
            cmbOperator.Items.Add(_listItemLessThan)
            cmbOperator.Items.Add(_listItemGreaterThan)
            cmbOperator.Items.Add(_listItemLessThanOrEqualTo)
            cmbOperator.Items.Add(_listItemGreaterThanOrEqualTo)
            cmbOperator.Items.Add(_listItemIsNull)
            cmbOperator.Items.Add(_listItemIsNotNull)
            cmbOperator.Items.Add(_listItemLike)
            cmbOperator.Items.Add(_listItemNotLike)
            cmbOperator.Items.Add(_listItemStartsWith)
            cmbOperator.Items.Add(_listItemEndsWith)
            cmbOperator.Items.Add(_listItemContains)
            cmbOperator.Items.Add(_listItemDoesNotContain)

            ' Select "is equal to" as the default operator
            cmbOperator.SelectedIndex = cmbOperator.FindStringExact("is equal to")
        End Sub
        ''' <summary>
        ''' Appends without clearing, and Initialize calls it only once, on a freshly built list.
        ''' </summary>
        Private Sub PopulateInitializationEventList()
            lstOperator.Items.Add(_listItemInitializeWhenReading)
            lstOperator.Items.Add(_listItemInitializeWhenInserting)
            lstOperator.Items.Add(_listItemInitializeWhenUpdating)
        End Sub

        Private Sub PopulateValidationEventList()
            lstOperator.Items.Add(_listItemValidateWhenInserting)
            lstOperator.Items.Add(_listItemValidateWhenUpdating)
        End Sub
        ''' <summary>
        ''' Keyed by the lowercase display name, so columns with the same name in several linked
        ''' tables appear once, using the first spelling seen. For example, "CustomerID" from one
        ''' table and "customerid" from another give one entry, "CustomerID". A SortedList returns
        ''' its values in key order, so the combo box is sorted alphabetically without regard to
        ''' case.
        ''' </summary>
        Private columnList As New SortedList
        Private Sub PopulateColumnList(Optional ByVal isEdit As Boolean = False)
            ' populate ComboBox Column Name
            ' load fields from the currently linked tables
            columnList.Clear()
            cmbColumnName.Items.Clear()
            ' The placeholder always sits at index 0, which is why the column checks in
            ' btnOK_Click treat any index below 1 as no selection.
            cmbColumnName.Items.Add("<Please select a column name>")

            Dim schemaManager As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
            ' Only tables currently linked through the shared schema manager supply columns. If
            ' none are linked, the combo box holds just the placeholder.
            Dim tabledefs As List(Of XmlTableDefinition) = schemaManager.GetCurrentlyLinkedTableDefinitions(False)
            For Each tabledef As XmlTableDefinition In tabledefs
                For Each coldef As SchemaManagement.ColumnDefinition In tabledef.GetColumns
                    If Not columnList.ContainsKey(coldef.DisplayName.ToLower) Then
                        columnList.Add(coldef.DisplayName.ToLower, coldef.DisplayName)
                    End If
                Next
            Next

            For Each column As String In columnList.Values
                cmbColumnName.Items.Add(column)
            Next
            cmbColumnName.SelectedIndex = cmbColumnName.FindStringExact("<Please select a column name>")
        End Sub

        Private Const ColumnNameNotSELECTED_MESSAGE As String = "Please select a valid column name."
        Private Const OperatorNotSELECTED_MESSAGE As String = "Please select an operator."
        Private Const EventNotSELECTED_MESSAGE As String = "Please select an event."

#Region "Sub Handlers"

        ''' <summary>
        ''' Each step checks its required fields and stops with a message box if one fails, leaving
        ''' the dialog open. The dialog closes only after the cache has been changed and flagged as
        ''' updated.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Select Case stepName
                Case "WHERE"
                    ' An index of 0 is the placeholder and -1 means no item is selected, so both
                    ' are rejected.
                    If cmbColumnName.SelectedIndex < 1 Then
                        MessageBox.Show(ColumnNameNotSELECTED_MESSAGE, "Invalid Column Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If cmbOperator.SelectedIndex < 0 Then
                        MessageBox.Show(OperatorNotSELECTED_MESSAGE, "Invalid Operator", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If Me.Mode.Equals(GlobalWhereClauseEditor.MODE_ADD) Then
                        Dim newClause As New WebConfigDataAccessLayerWhereClauseSection.WhereClause

                        newClause.Apply = True
                        newClause.LHS = cmbColumnName.SelectedItem.ToString
                        ' The ListItem Value, e.g. "!=" rather than "is not equal to", is what
                        ' gets saved as the operand.
                        newClause.Operand = DirectCast(cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        ' TrimStart removes every leading "=" and space, and Trim then strips the
                        ' remaining outer whitespace. For example, "= [Price] * 2 " becomes
                        ' "[Price] * 2", and "==5" becomes "5".
                        newClause.RHS = txtFormula.Text.TrimStart("="c, " "c).Trim()
                        newClause.CompareWithDFKAValue = cbCmpDFKA.Checked
                        newClause.IgnoreIfEvaluatesToBlankString = cbIgnoreBlankStr.Checked
                        _GlobalWhereCache.Add(newClause)
                        ' IsUpdated tells whoever owns the cache that it now differs from what was
                        ' loaded.
                        _GlobalWhereCache.IsUpdated = True
                        Me.Close()
                    Else
                        Dim wc As New WebConfigDataAccessLayerWhereClauseSection.WhereClause
                        wc.LHS = cmbColumnName.SelectedItem.ToString
                        wc.Operand = DirectCast(cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        wc.RHS = txtFormula.Text.TrimStart("="c, " "c).Trim()
                        wc.CompareWithDFKAValue = cbCmpDFKA.Checked
                        wc.IgnoreIfEvaluatesToBlankString = cbIgnoreBlankStr.Checked
                        ' The old entry is removed by its original key before the rebuilt clause
                        ' is added, so an edit replaces the entry instead of leaving both the old
                        ' and new versions.
                        _GlobalWhereCache.Remove(Me.key_Edit)
                        _GlobalWhereCache.Add(wc)
                        _GlobalWhereCache.IsUpdated = True
                        Me.Close()
                    End If
                Case "Initialize"
                    If cmbColumnName.SelectedIndex < 1 Then
                        MessageBox.Show(ColumnNameNotSELECTED_MESSAGE, "Invalid Column Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If lstOperator.SelectedIndex < 0 Then
                        MessageBox.Show(EventNotSELECTED_MESSAGE, "Invalid Event Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If Me.Mode.Equals(GlobalWhereClauseEditor.MODE_ADD) Then
                        Dim newFormula As New WebConfigDataAccessLayerWhereClauseSection.Formula

                        newFormula.Apply = True
                        newFormula.ColumnName = cmbColumnName.SelectedItem.ToString
                        newFormula.Event = DirectCast(lstOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        newFormula.Value = txtFormula.Text.TrimStart("="c, " "c).Trim()
                        ' Allow only one formula to be specified for a given function for a given column.
                        For Each f As WebConfigDataAccessLayerWhereClauseSection.Formula In _FormulaCache.Values
                            If StringUtils.InvariantEquals(f.ColumnName, newFormula.ColumnName, True) AndAlso StringUtils.InvariantEquals(f.Event, newFormula.Event, True) Then
                                MessageBox.Show(newFormula.Event & " formula has already been specified for a field " & f.ColumnName & ". Please select a different column name or edit the existing " & newFormula.Event & " formula for " & f.ColumnName & " field.", "Formula already specified", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                        Next

                        _FormulaCache.Add(newFormula)
                        _FormulaCache.IsUpdated = True
                        Me.Close()
                    Else
                        Dim editedFormula As New WebConfigDataAccessLayerWhereClauseSection.Formula
                        editedFormula.ColumnName = cmbColumnName.SelectedItem.ToString
                        editedFormula.Event = DirectCast(lstOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        editedFormula.Value = txtFormula.Text.TrimStart("="c, " "c).Trim()
                        ' Allow only one formula to be specified for a given function for a given column.

                        If _FormulaCache(Me.key_Edit) IsNot Nothing Then
                            Dim oldFormula As WebConfigDataAccessLayerWhereClauseSection.Formula = _FormulaCache(Me.key_Edit)
                            For Each f As WebConfigDataAccessLayerWhereClauseSection.Formula In _FormulaCache.Values
                                If Not StringUtils.InvariantEquals(f.ColumnName, oldFormula.ColumnName, True) _
                                  Or Not StringUtils.InvariantEquals(f.Event, oldFormula.Event, True) Then
                                    If StringUtils.InvariantEquals(f.ColumnName, editedFormula.ColumnName, True) AndAlso StringUtils.InvariantEquals(f.Event, editedFormula.Event, True) Then
                                        MessageBox.Show(editedFormula.Event & " formula has already been specified for a field " & editedFormula.ColumnName & ". Please select a different column name or edit the existing " & editedFormula.Event & " formula for " & editedFormula.ColumnName & " field.", "Formula already specified", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If
                                End If
                            Next
                        End If

                        ' Same replace order as the WHERE edit path: remove by the original key,
                        ' then add the rebuilt formula.
                        _FormulaCache.Remove(Me.key_Edit)
                        _FormulaCache.Add(editedFormula)
                        _FormulaCache.IsUpdated = True
                        Me.Close()
                    End If
                ' Runs the same column and event checks as Initialize, then writes the new or
                ' edited formula straight to the cache.
                Case "Validate"
                    If cmbColumnName.SelectedIndex < 1 Then
                        MessageBox.Show(ColumnNameNotSELECTED_MESSAGE, "Invalid Column Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If lstOperator.SelectedIndex < 0 Then
                        MessageBox.Show(EventNotSELECTED_MESSAGE, "Invalid Event Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    If Me.Mode.Equals(GlobalWhereClauseEditor.MODE_ADD) Then
                        Dim newFormula As New WebConfigDataAccessLayerWhereClauseSection.Formula

                        newFormula.Apply = True
                        newFormula.ColumnName = cmbColumnName.SelectedItem.ToString
                        newFormula.Event = DirectCast(lstOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        newFormula.Value = txtFormula.Text.TrimStart("="c, " "c).Trim()


                        _FormulaCache.Add(newFormula)
                        _FormulaCache.IsUpdated = True
                        Me.Close()
                    Else
                        Dim editedFormula As New WebConfigDataAccessLayerWhereClauseSection.Formula
                        editedFormula.ColumnName = cmbColumnName.SelectedItem.ToString
                        editedFormula.Event = DirectCast(lstOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                        editedFormula.Value = txtFormula.Text.TrimStart("="c, " "c).Trim()


                        _FormulaCache.Remove(Me.key_Edit)
                        _FormulaCache.Add(editedFormula)
                        _FormulaCache.IsUpdated = True
                        Me.Close()
                    End If
            End Select
        End Sub

        Private Sub cmbOperator_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperator.SelectedValueChanged
            ' Compares the display text without regard to case, so "is Null" matches the "is NULL"
            ' item. The null tests have no right-hand value, so the formula box and both
            ' checkboxes are disabled. Disabled controls keep their contents, and btnOK_Click
            ' still reads and saves them.
            If cmbOperator.SelectedItem IsNot Nothing AndAlso (StringUtils.InvariantEquals(cmbOperator.SelectedItem.ToString, "is Null", True) Or StringUtils.InvariantEquals(cmbOperator.SelectedItem.ToString, "is not Null", True)) Then
                txtFormula.Enabled = False
                cbCmpDFKA.Enabled = False
                cbIgnoreBlankStr.Enabled = False
            Else
                txtFormula.Enabled = True
                cbCmpDFKA.Enabled = True
                cbIgnoreBlankStr.Enabled = True
            End If

        End Sub

        Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            ' Opens the help topic keyed by this name for the dialog. F1 is also routed here
            ' through the KeyDown handler.
            HelpMenuHandler.ShowHelp(Me, "BatchMeister")
        End Sub

        Private Sub btnVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVideo.Click
            HelpMenuHandler.ShowVideo("")
        End Sub

        Private Sub lblHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
            ' This link opens the online formula help topic instead of the dialog's own topic.
            HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
        End Sub
        'Handle F1 key press
        Private Sub Dialog_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' Only F1 with no Shift, Ctrl or Alt opens help. It does this by clicking the Help
            ' button, so both paths run the same handler.
            If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                Me.btnHelp.PerformClick()
            End If
        End Sub

#End Region

	End Class
End Namespace
