' Generates the Oracle PL/SQL text for one table's package: a REF CURSOR type declaration plus the
' AddRecord, DeleteRecord, GetList, DeleteRecords, DrillDown, GetRecord, UpdateRecord, GetStats
' and Export procedures. Every generator reads the same table definition passed to the
' constructor, walks its columns in order, and collects parameter lists, column lists and WHERE
' fragments in StringBuilders before assembling the procedure text. Each CRUD generator takes a
' signatureOnly flag. When it is set, the leading "--" comment block is left out and the text
' stops after the parameter list with ");", the form used in a package specification. Otherwise
' the full IS ... BEGIN ... END; body follows. Column lists too long for one PL/SQL string are
' split by DBDeploymentTools.SplitString into several VARCHAR2 variables that the generated code
' joins with ||.
Imports System.Text
Imports BaseClasses.Data.SqlProvider
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.CodeGenerator.DBDeploymentTools

Namespace Designer.CodeGenerator
''' <summary>
''' All SQL text is built from TableDefinition, so one instance produces every procedure of a single
''' table's package. Names are passed through RDbAdapterUtils for the Oracle adapter type.
''' </summary>
Friend Class OracleStoredProcedureGenerator
	Implements IStoredProcedureGenerator

#Region "Ctor and properties"

	''' <summary>
	''' Keeps the given definition; every Generate method reads columns, names and the alias from it
	''' each time it is called.
	''' </summary>
	Friend Sub New(ByRef xmlDef As XmlTableDefinition)
		Me._tableDef = xmlDef
	End Sub

	''' <summary>
	''' Backing field for TableDefinition; set only by the constructor.
	''' </summary>
	Private _tableDef As XmlTableDefinition
	Friend ReadOnly Property TableDefinition() As XmlTableDefinition
		Get
			Return _tableDef
		End Get
	End Property

#End Region

#Region "Creation/Deletion of sprocs"

	Friend Function GenerateDrop(ByVal procName As String) As String Implements IStoredProcedureGenerator.GenerateDrop
		Return Nothing
	End Function

	''' <summary>
	''' Declares OUTPUTCURSOR, the REF CURSOR type used for the OUT cursor parameters of GetList,
	''' DrillDown, GetRecord, GetStats and Export. This text has to come before those procedures in
	''' the package so their signatures compile.
	''' </summary>
	Friend Function GenerateHeader() As String Implements IStoredProcedureGenerator.GenerateHeader
		Dim sb As New System.Text.StringBuilder()
		sb.Append("TYPE OUTPUTCURSOR IS REF CURSOR;")
		Return sb.ToString()
	End Function

#End Region

#Region "CRUDS sprocs"

	''' <summary>
	''' Builds AddRecord. The first column pass builds the primary-key WHERE clause. The second pass
	''' builds the IN/OUT parameter list, the INSERT column and value lists, a RETURNING clause for
	''' identity keys, and follow-up UPDATEs for columns that have non-sequence database defaults.
	''' </summary>
	Friend Function GenerateAdd(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateAdd
		Dim sb As New System.Text.StringBuilder
		' The unique table name is reduced to its plain table name and encoded for Oracle before
		' it is written into INSERT and UPDATE text.
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)

		Dim col As ColumnDefinition
		Dim i As Integer

		' columns holds the procedure parameters, while columnNames and outputParams are the
		' parallel INSERT column and VALUES lists. returnColumns, returnValues and returnParams
		' hold the OUT parameters, the RETURNING columns and the INTO targets.
		Dim columns As New StringBuilder
		Dim columnNames As New StringBuilder
		Dim outputParams As New StringBuilder
		Dim returnColumns As New StringBuilder
		Dim returnValues As New StringBuilder
		Dim returnParams As New StringBuilder

		' updateStmts collects one guarded UPDATE per defaulted column. whereClause is needed by
		' those UPDATEs, so it must be complete before the second loop starts.
		Dim updateStmts As New StringBuilder
		Dim whereClause As New StringBuilder

		' This first pass only builds the key WHERE clause. Doing it in its own loop means the
		' UPDATEs generated in the second loop already see every key column, including keys that
		' come after the defaulted column.
		i = 0
		For Each col In TableDefinition.GetColumns()
			Dim daCaption As String = col.DisplayName
			' The parameter name depends on the column position i, so both loops must count i
			' identically for names in the WHERE clause to match the declared parameters.
			Dim daParamName As String = RDbAdapterUtils.GetSqlParameterName(daCaption, i, AdapterMetaData.SQLAdapterType.Oracle)

			Dim daColumnDbType As String = col.DatabaseType
			Dim daNewDefaultValue As String = col.DBDefaultValue
			Dim daIsIdentity As Boolean = col.Identity
			Dim daIsPrimaryKey As Boolean = col.PrimaryKey

			If daIsPrimaryKey Then
				If whereClause.Length > 0 Then
					whereClause.Append(pFormat(0, " AND ", 0))
				End If
				' An identity key has its value only after the INSERT, so the WHERE clause
				' compares it with the _out parameter filled by RETURNING rather than with an
				' input parameter.
				If daIsIdentity AndAlso daIsPrimaryKey Then
					whereClause.Append(pFormat(0, RDbAdapterUtils.EncodeIdentifier(daCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = p_" & daParamName & "_out", 0))
				Else
					whereClause.Append(pFormat(0, RDbAdapterUtils.EncodeIdentifier(daCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = p_" & daParamName, 0))
				End If
			End If

			i = i + 1
		Next

		' Second pass: i restarts at 0 so GetSqlParameterName yields the same names as the first
		' pass.
		i = 0
		For Each col In TableDefinition.GetColumns()
			Dim daCaption As String = col.DisplayName
			Dim daEncodedCaption As String = RDbAdapterUtils.EncodeIdentifier(daCaption, AdapterMetaData.SQLAdapterType.Oracle)
			Dim daColumnDbType As String = col.DatabaseType
			Dim daNewDefaultValue As String = col.DBDefaultValue
			Dim daColumnLengthSet As String = col.LengthSet
			Dim daIsIdentity As Boolean = col.Identity
			Dim daReadOnly As Boolean = col.ReadOnlyColumn
			Dim daIsPrimaryKey As Boolean = col.PrimaryKey

			Dim daParamName As String = RDbAdapterUtils.GetSqlParameterName(daCaption, i, AdapterMetaData.SQLAdapterType.Oracle)
			' Maps the column's database type to the PL/SQL type written after each parameter
			' name.
			Dim daParamDbType As String = RDbAdapterUtils.GetOracleParameterType(daColumnDbType)

			' An identity primary key gets an OUT parameter. returnColumns is appended after all
			' other parameters, so these come last in the signature.
			If daIsIdentity Then	'Put primary key auto seeded fields at the end of the parameter list
				If daIsPrimaryKey Then
					'Add return columns
					If returnColumns.Length > 0 Then
						returnColumns.Append(pFormat(0, ",", 1))
					End If
					' The first form ("p_X_out OUT type") goes in the signature. The second form,
					' with no type, is the INTO target of RETURNING.
					Dim returnParamName As String = GetParameter("p_", daParamName, "_out", daParamDbType, True)
					Dim returnParam As String = GetParameter("p_", daParamName, "_out", "", False)
					returnColumns.Append(pFormat(1, returnParamName, 0))

					If returnValues.Length > 0 Then
						returnValues.Append(pFormat(0, ",", 1))
						returnParams.Append(pFormat(0, ",", 1))
					End If
					returnValues.Append(pFormat(3, daEncodedCaption, 0))
					returnParams.Append(pFormat(3, returnParam, 0))
				End If
			End If

			' Every non-read-only column becomes an IN parameter "p_name type", including identity
			' and defaulted columns, so the signature does not depend on the defaults.
			If Not daReadOnly Then
				If columns.Length > 0 Then
					columns.Append(pFormat(0, ",", 1))
				End If
				columns.Append(pFormat(1, GetParameter("p_", daParamName, "", daParamDbType, False), 0))
			End If

			' A column goes into the INSERT when it is writable or identity, and it has no
			' default, a ".nextval" default, or is a key. For example, a writable column with
			' default SYSDATE is left out here and handled by the UPDATE block below, while an
			' identity key defaulting to seq.nextval is inserted.
			If Not daReadOnly Or daIsIdentity Then
				'Insert database default values for all those columns that don't specify values explicitly.
				If (daNewDefaultValue.Length = 0) OrElse (daNewDefaultValue.EndsWith(".nextval") OrElse daIsPrimaryKey) Then
					If columnNames.Length > 0 Then
						columnNames.Append(pFormat(0, ",", 1))
						outputParams.Append(pFormat(0, ",", 1))
					End If
					columnNames.Append(pFormat(3, daEncodedCaption, 0))
					' A sequence default is written as the VALUES expression itself, so the
					' sequence supplies the value and the matching input parameter is not used
					' here.
					If daNewDefaultValue.EndsWith(".nextval") Then
						outputParams.Append(pFormat(3, daNewDefaultValue, 0))
					Else
						outputParams.Append(pFormat(3, "p_" & daParamName, 0))
					End If
				End If
			End If

			'Handle columns with database defaults that we'd have to insert after added
			If (daNewDefaultValue.Length > 0) AndAlso (Not daNewDefaultValue.EndsWith(".nextval")) AndAlso (Not daIsPrimaryKey) Then
				updateStmts.Append(pFormat(1, "IF p_" & daParamName & " IS NOT NULL", 1))
				updateStmts.Append(pFormat(1, "THEN", 1))

				Dim daUpdateWhereClause As String = ""
				If whereClause.Length <> 0 Then
					daUpdateWhereClause = " WHERE " & whereClause.ToString()
				End If

				' Each UPDATE targets the new row through the key WHERE clause built in the first
				' loop. For an identity key, that clause uses the value just returned into
				' p_..._out.
				updateStmts.Append(pFormat(2, "UPDATE " & tableName & " SET " & daEncodedCaption & " = " & "p_" & daParamName & daUpdateWhereClause & ";", 1))

				updateStmts.Append(pFormat(1, "END IF;", 1))
			End If

			i = i + 1
		Next

		' Identity OUT parameters are placed after all IN parameters, joined with a comma only if
		' there are IN parameters.
		If returnColumns.Length > 0 Then
			If columns.Length > 0 Then
				columns.Append(pFormat(0, ",", 1))
			End If
			columns.Append(pFormat(0, returnColumns.ToString, 0))
		End If

		' The "--" description is part of the body form only; the specification form starts
		' directly with PROCEDURE.
		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Creates a new record in the " & TableDefinition.TableName & " table", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE AddRecord", 0))
		sb.Append(pFormat(0, "(", 1))
		sb.Append(pFormat(0, columns.ToString, 1))
		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If
		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		sb.Append(pFormat(0, "BEGIN", 1))
		sb.Append(pFormat(1, "INSERT", 1))
		sb.Append(pFormat(1, "INTO " & tableName, 1))
		' With no insertable column, the INSERT is emitted with DEFAULT VALUES instead of column
		' and VALUES lists.
		If columnNames.Length > 0 Then
			sb.Append(pFormat(2, "(", 1))
			sb.Append(pFormat(0, columnNames.ToString, 1))
			sb.Append(pFormat(2, ")", 1))
			sb.Append(pFormat(1, "VALUES", 1))
			sb.Append(pFormat(2, "(", 1))
			sb.Append(pFormat(0, outputParams.ToString, 1))
			sb.Append(pFormat(2, ")", 0))
		Else
			sb.Append(pFormat(1, "DEFAULT VALUES", 2))
		End If

		' RETURNING ... INTO copies the database-assigned identity values into the OUT parameters
		' declared at the end of the signature.
		If returnValues.Length > 0 Then
			sb.Append(pFormat(0, "", 1))
			sb.Append(pFormat(1, "RETURNING", 1))
			sb.Append(pFormat(0, returnValues.ToString, 1))
			sb.Append(pFormat(1, "INTO", 1))
			sb.Append(pFormat(0, returnParams.ToString, 0))
		End If

		sb.Append(pFormat(0, ";", 2))

		' The guarded UPDATEs run after the INSERT statement and its terminating ";", inside the
		' same BEGIN ... END block.
		If updateStmts.Length > 0 Then
			sb.Append(pFormat(1, "-- Call UPDATE for fields that have database defaults", 1))
			sb.Append(pFormat(0, updateStmts.ToString, 0))
		End If

		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds DeleteRecord, which takes one pk_ parameter per key column and deletes the row
	''' matching all of them.
	''' </summary>
	Friend Function GenerateDelete(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDelete
		Dim sb As New System.Text.StringBuilder
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)

		Dim col As ColumnDefinition
		Dim i As Integer
		Dim hasPrimaryKeyColumns As Boolean = False
		Dim pkColumns As New StringBuilder
		Dim pkWhereClause As New StringBuilder

		i = 0
		For Each col In TableDefinition.GetColumns()
			Dim daCaption As String = col.DisplayName
			Dim daIsPrimaryKey As Boolean = col.PrimaryKey

			Dim daParamName As String = RDbAdapterUtils.GetSqlParameterName(daCaption, i, AdapterMetaData.SQLAdapterType.Oracle)
			Dim daColumnDbType As String = col.DatabaseType
			Dim daColumnLengthSet As String = col.LengthSet

			If daIsPrimaryKey Then
				hasPrimaryKeyColumns = True

				If pkColumns.Length > 0 Then
					pkColumns.Append(pFormat(0, ",", 1))
				End If
				' Key parameters use the pk_ prefix and the column's raw DatabaseType as their
				' type.
				pkColumns.Append(pFormat(1, GetParameter("pk_", daParamName, "", daColumnDbType, False), 0))

				' Conditions after the first are placed on a new line and joined with AND, giving
				' "a = pk_a AND b = pk_b" for a two-column key.
				If pkWhereClause.Length > 0 Then
					pkWhereClause.Append(pFormat(0, "", 1))
					pkWhereClause.Append(pFormat(1, "AND ", 0))
				End If
				pkWhereClause.Append(pFormat(0, RDbAdapterUtils.EncodeIdentifier(daCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = pk_" & daParamName, 0))
			End If

			i = i + 1
		Next

		' A table with no key column produces an empty string, in both signature and body form.
		If Not hasPrimaryKeyColumns Then
			Return sb.ToString
		End If

		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Deletes a record from the " & tableName & " table.", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE DeleteRecord", 0))
		sb.Append(pFormat(0, "(", 1))
		sb.Append(pFormat(0, pkColumns.ToString, 1))
		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If
		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		sb.Append(pFormat(0, "BEGIN", 1))
		sb.Append(pFormat(1, "DELETE " & tableName, 1))
		sb.Append(pFormat(1, "WHERE " & pkWhereClause.ToString & ";", 1))
		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds GetList, a dynamic-SQL procedure that counts the matching rows and opens a cursor on
	''' one page of them. The caller supplies the join, where and sort text and the page number and
	''' size.
	''' </summary>
	Friend Function GenerateGetList(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGetList
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim aliasName As String = RDbAdapterUtils.EncodeIdentifier(TableDefinition.TableAliasName, AdapterMetaData.SQLAdapterType.Oracle)

		' Large initial capacity, since the generated body repeats every column list several
		' times.
		Dim sb As New StringBuilder(1024000)
		Dim pkColumns As New StringBuilder
		Dim pkAliasColumns As New StringBuilder
		Dim selectColumnList As New StringBuilder
		Dim cursorColumnList As New StringBuilder
		Dim innerGetColumnList As New StringBuilder
		Dim outerGetColumnList As New StringBuilder
		Dim aliasColumnList As New StringBuilder
		Dim pkAliasWhereClause As New StringBuilder
		Dim returnString As String = ""

		Dim col As ColumnDefinition
		Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod

		Dim hasPrimaryKeyColumns As Boolean = False
		Dim updatingOptimisticConcurrency As Boolean = False

		For Each col In TableDefinition.GetColumns()
			Dim colCaption As String = col.DisplayName
			Dim encodedCaption As String = RDbAdapterUtils.EncodeIdentifier(colCaption, AdapterMetaData.SQLAdapterType.Oracle)

			Dim isPrimaryKey As Boolean = col.PrimaryKey
			Dim colDBType As String = col.DatabaseType
			Dim colLengthSet As String = col.LengthSet

			' For keyed tables, the alias-qualified key columns are collected here; they become
			' the default ORDER BY when the caller passes no sort string.
			If isPrimaryKey Then
				hasPrimaryKeyColumns = True
				If pkColumns.Length > 0 Then
					pkColumns.Append(pFormat(0, ",", 0))
				End If
				If pkAliasColumns.Length > 0 Then
					pkAliasColumns.Append(pFormat(0, ",", 0))
				End If
				If pkAliasWhereClause.Length > 0 Then
					pkAliasWhereClause.Append(pFormat(0, " AND ", 0))
				End If

				pkAliasColumns.Append(pFormat(0, aliasName & "." & encodedCaption, 0))
				pkColumns.Append(pFormat(0, encodedCaption, 0))
				pkAliasWhereClause.Append(pFormat(0, aliasName & "." & encodedCaption & " = IS_ALIAS." & encodedCaption, 0))
			End If

			' Plain encoded column names, used as the outer select list when the table has no key.
			If selectColumnList.Length > 0 Then
				selectColumnList.Append(pFormat(0, ",", 1))
			End If

			selectColumnList.Append(pFormat(IIf(selectColumnList.Length > 0, 3, 0), encodedCaption, 0))

			' Optional per-type conversion format with one placeholder for the column. When one
			' exists, the select item becomes "format(col) AS col" so the result column keeps its
			' name.
			Dim colTypeConversionFormatString As String = RDbAdapterUtils.GetColumnTypeConversionFormatString(col.DatabaseType, False, True, AdapterMetaData.SQLAdapterType.Oracle)
			Dim selectString As String
			If Not IsNothing(colTypeConversionFormatString) Then
				selectString = String.Format(colTypeConversionFormatString, encodedCaption) & " AS " & encodedCaption
			Else
				selectString = encodedCaption
			End If

			If cursorColumnList.Length > 0 Then
				cursorColumnList.Append(pFormat(0, ",", 1))
			End If
			cursorColumnList.Append(pFormat(IIf(selectColumnList.Length > 0, 3, 0), selectString, 0))

			' Alias-qualified raw columns ("alias.col"), used as the outer select list for keyed
			' tables.
			If innerGetColumnList.Length > 0 Then
				innerGetColumnList.Append(pFormat(0, ",", 1))
				innerGetColumnList.Append(pFormat(3, aliasName & "." & encodedCaption, 0))
			Else
				innerGetColumnList.Append(pFormat(0, aliasName & "." & encodedCaption, 0))
			End If

			' The alias-aware conversion format takes the alias and the column as two
			' placeholders. This builds the innermost select list for keyed tables.
			colTypeConversionFormatString = RDbAdapterUtils.GetColumnTypeConversionFormatString(col.DatabaseType, True, True, AdapterMetaData.SQLAdapterType.Oracle)
			If Not IsNothing(colTypeConversionFormatString) Then
				selectString = String.Format(colTypeConversionFormatString, aliasName, encodedCaption) & " AS " & encodedCaption
			Else
				selectString = aliasName & "." & encodedCaption
			End If

			If outerGetColumnList.Length > 0 Then
				outerGetColumnList.Append(pFormat(0, ",", 1))
				outerGetColumnList.Append(pFormat(3, selectString, 0))
			Else
				outerGetColumnList.Append(pFormat(0, selectString, 0))
			End If

			If aliasColumnList.Length > 0 Then aliasColumnList.Append(",")
			aliasColumnList.Append(aliasName & "." & encodedCaption)
		Next

		If concurrencyMethod Is Nothing OrElse concurrencyMethod.Trim() = "" Then
			updatingOptimisticConcurrency = False
		ElseIf concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "None".ToLower(System.Globalization.CultureInfo.InvariantCulture) Then
			updatingOptimisticConcurrency = False
		End If

		Dim pkAliasFieldNames As New System.Collections.ArrayList
		Dim fieldNames As New System.Collections.ArrayList
		Dim pkInnerFieldNames As New System.Collections.ArrayList
		Dim innerFieldNames As New System.Collections.ArrayList
		Dim fieldContent As ArrayList
		Dim innerFieldContent As ArrayList
		Dim pkAliasFieldContent As ArrayList
		Dim pkInnerFieldContent As ArrayList

		' SplitString breaks each list at its ",\r\n" separators into pieces within the 32676
		' limit declared for each VARCHAR2 variable. It fills the names list and returns content
		' in the same order, which the IndexOf lookups below rely on.
		pkAliasFieldContent = DBDeploymentTools.SplitString(innerGetColumnList.ToString, 32676, "," & vbCrLf, vbCrLf, "l_query_cols", pkAliasFieldNames)
		pkInnerFieldContent = DBDeploymentTools.SplitString(outerGetColumnList.ToString, 32676, "," & vbCrLf, vbCrLf, "l_query_cols_inner", pkInnerFieldNames)

		fieldContent = DBDeploymentTools.SplitString(selectColumnList.ToString, 32676, "," & vbCrLf, vbCrLf, "l_query_cols", fieldNames)
		innerFieldContent = DBDeploymentTools.SplitString(cursorColumnList.ToString, 32676, "," & vbCrLf, vbCrLf, "l_query_cols_inner", innerFieldNames)

		Dim queryFieldNames As System.Collections.ArrayList
		Dim queryInnerFieldNames As System.Collections.ArrayList
		Dim queryFieldContent As ArrayList
		Dim queryInnerFieldContent As ArrayList
		' Keyed tables select alias-qualified columns at every level. Tables without keys use the
		' plain and converted lists.
		If hasPrimaryKeyColumns Then
			queryFieldNames = pkAliasFieldNames
			queryInnerFieldNames = pkInnerFieldNames
			queryFieldContent = pkAliasFieldContent
			queryInnerFieldContent = pkInnerFieldContent
		Else
			queryFieldNames = fieldNames
			queryInnerFieldNames = innerFieldNames
			queryFieldContent = fieldContent
			queryInnerFieldContent = innerFieldContent
		End If

		Dim fieldContentString As String
		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Returns a query resultset from table " & tableName, 1))
			sb.Append(pFormat(0, "-- given the search criteria and sorting condition.", 1))
			sb.Append(pFormat(0, "-- It will return a subset of the data based", 1))
			sb.Append(pFormat(0, "-- on the current page number and batch size.  Table joins can", 1))
			sb.Append(pFormat(0, "-- be performed if the join clause is specified.", 1))
			sb.Append(pFormat(0, "-- ", 1))
			sb.Append(pFormat(0, "-- If the resultset is not empty, it will return:", 1))
			sb.Append(pFormat(0, "--    1) The total number of rows which match the condition;", 1))
			sb.Append(pFormat(0, "--    2) The resultset in the current page", 1))
			sb.Append(pFormat(0, "-- If nothing matches the search condition, it will return:", 1))
			sb.Append(pFormat(0, "--    1) count is 0 ;", 1))
			sb.Append(pFormat(0, "--    2) empty resultset.", 1))
		End If
		' The signature is the same for keyed and unkeyed tables; only the body differs.
		sb.Append(pFormat(0, "PROCEDURE GetList", 0))
		sb.Append(pFormat(0, "(", 1))

		sb.Append(pFormat(1, "p_join_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_where_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_sort_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_page_number INTEGER,", 1))
		sb.Append(pFormat(1, "p_batch_size INTEGER,", 1))
		sb.Append(pFormat(1, "p_total_size OUT INTEGER,", 1))

		sb.Append(pFormat(1, "p_list OUT OUTPUTCURSOR", 1))

		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If

		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))

		'generated variables
		sb.Append(pFormat(1, "l_query_from VARCHAR2(32676);", 1))

		sb.Append(pFormat(1, "l_query_where VARCHAR2(32676);", 1))

		Dim questionMarkStr As String
		' Declares one VARCHAR2 variable per chunk of the outer and the inner column lists.
		For Each questionMarkStr In queryFieldNames
			sb.Append(pFormat(1, questionMarkStr & " VARCHAR2(32676);", 1))
		Next

		Dim innerFieldEntry As String
		For Each innerFieldEntry In queryInnerFieldNames
			sb.Append(pFormat(1, innerFieldEntry & " VARCHAR2(32676);", 1))
		Next

		sb.Append(pFormat(1, "l_from_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_alias_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_join_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_sort_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_where_str VARCHAR2(32676);", 1))

		'variables for the row number logic
		sb.Append(pFormat(1, "l_count_query VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_end_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(1, "l_start_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(0, "BEGIN", 1))

		sb.Append(pFormat(1, "-- Set up the from string as the base table.", 1))
		' The table name is placed inside a PL/SQL string literal, so its single quotes are
		' doubled; the alias follows it.
		sb.Append(pFormat(1, "l_from_str := '" & tableName.Replace("'", "''") & " " & aliasName & "';", 1))
		sb.Append(pFormat(1, "l_alias_str := '" & aliasName & "';", 2))

		sb.Append(pFormat(1, "-- Set up the join string.", 1))
		' A NULL join becomes a single space so the concatenations below never produce a NULL
		' query string.
		sb.Append(pFormat(1, "l_join_str := p_join_str;", 1))
		sb.Append(pFormat(1, "IF p_join_str is null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_join_str := ' ';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the where string.", 1))
		' A NULL where string leaves a blank filter; otherwise "WHERE " is prepended to the
		' caller's condition.
		sb.Append(pFormat(1, "l_where_str := ' ';", 1))
		sb.Append(pFormat(2, "IF p_where_str is not null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_where_str := 'WHERE ' || p_where_str;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		'generate the count command
		sb.Append(pFormat(1, "-- Get the total count of rows the query will return", 1))
		' The count runs only for page_number > 0 and batch_size >= 0. Otherwise p_total_size is
		' never assigned and returns NULL.
		sb.Append(pFormat(1, "IF p_page_number > 0 and p_batch_size >= 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_count_query := ", 1))
		sb.Append(pFormat(3, "'SELECT count(*) ' ||", 1))
		sb.Append(pFormat(3, "'FROM ' || l_from_str || ' ' || l_join_str || ' ' ||", 1))
		sb.Append(pFormat(3, "l_where_str || ' ';", 2))
		sb.Append(pFormat(2, "-- Run the count query", 1))
		sb.Append(pFormat(2, "EXECUTE IMMEDIATE l_count_query", 1))
		sb.Append(pFormat(2, "INTO p_total_size;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		'Now generate the actual query processing
		sb.Append(pFormat(1, "-- Set up column name variable(s)", 1))
		Dim fieldContentPiece As String
		' Each chunk variable is assigned its column text as a quoted literal, with embedded
		' single quotes doubled.
		For Each questionMarkStr In queryFieldNames
			sb.Append(pFormat(1, questionMarkStr & " := ", 1))
			fieldContentString = CStr(queryFieldContent(queryFieldNames.IndexOf(questionMarkStr)))
			sb.Append(pFormat(2, "'" & fieldContentString.Replace("'", "''") & "';", 1))
		Next

		For Each innerFieldEntry In queryInnerFieldNames
			sb.Append(pFormat(1, innerFieldEntry & " := ", 1))
			fieldContentPiece = CStr(queryInnerFieldContent(queryInnerFieldNames.IndexOf(innerFieldEntry)))
			sb.Append(pFormat(2, "'" & fieldContentPiece.Replace("'", "''") & "';", 1))
		Next

		sb.Append(pFormat(1, "", 1))

		sb.Append(pFormat(1, "-- Get the list.", 1))
		' A page is returned only when both page number and batch size are positive; batch size 0
		' still gets a count above but only the empty cursor below.
		sb.Append(pFormat(1, "IF p_page_number > 0 AND p_batch_size > 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "-- If the caller did not pass a sort string, use a default value", 1))
		sb.Append(pFormat(2, "IF p_sort_str IS NOT NULL", 1))
		sb.Append(pFormat(2, "THEN", 1))
		sb.Append(pFormat(3, "l_sort_str := 'ORDER BY ' || p_sort_str;", 1))
		sb.Append(pFormat(2, "ELSE", 1))

		' With a key, the default sort is the alias-qualified key columns ascending; without a key
		' no ORDER BY is added, so the row order is not fixed.
		If hasPrimaryKeyColumns Then
			sb.Append(pFormat(3, "l_sort_str := 'ORDER BY " & pkAliasColumns.ToString.Replace("'", "''") & " ASC ';", 2))
		Else
			sb.Append(pFormat(3, "l_sort_str := ' ';", 1))
		End If

		sb.Append(pFormat(2, "END IF;", 2))

		sb.Append(pFormat(2, "-- Calculate the rows to be included in the list", 1))
		sb.Append(pFormat(2, "-- before geting the list.", 1))
		' Row window for the page: page 3 with batch 10 gives end 30 and start 30 - 9 = 21, so
		' rows 21 to 30 are returned.
		sb.Append(pFormat(2, "l_end_gen_row_num := p_page_number * p_batch_size;", 1))
		sb.Append(pFormat(2, "l_start_gen_row_num := l_end_gen_row_num - (p_batch_size-1);", 2))

		'Run the query
		sb.Append(pFormat(2, "-- Run the query", 1))
		' Three-level query: the innermost select applies from, join, where and sort, the middle
		' level numbers the sorted rows with ROWNUM, and the outer level keeps the page window.
		' Oracle's ROWNUM cannot be filtered with ">=" above 1 at the level that assigns it, hence
		' the extra level.
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, Join(CType(queryFieldNames.ToArray(GetType(String)), String()), " || ") & " ||", 1))
		sb.Append(pFormat(3, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(4, Join(CType(queryFieldNames.ToArray(GetType(String)), String()), " || ") & " || ' ' ||", 1))
		sb.Append(pFormat(4, "', ROWNUM LANRODEX_ROW_NUMBER ' ||", 1))
		sb.Append(pFormat(4, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(5, Join(CType(queryInnerFieldNames.ToArray(GetType(String)), String()), " || ") & " || ' ' ||", 1))
		sb.Append(pFormat(5, "'FROM ' ||", 1))
		sb.Append(pFormat(6, "l_from_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_join_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_where_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_sort_str || ' ' ||", 1))
		sb.Append(pFormat(4, "') ' || l_alias_str || ' ' ||", 1))
		sb.Append(pFormat(3, "') ' || l_alias_str || ' ' ||", 1))
		' The window bounds are bind variables supplied by USING, in the same order as the
		' placeholders.
		sb.Append(pFormat(3, "'WHERE LANRODEX_ROW_NUMBER >= :l_start_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'AND LANRODEX_ROW_NUMBER <= :l_end_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'ORDER BY LANRODEX_ROW_NUMBER'", 1))
		sb.Append(pFormat(3, "USING", 1))
		sb.Append(pFormat(4, "l_start_gen_row_num,", 1))
		sb.Append(pFormat(4, "l_end_gen_row_num;", 1))

		' Invalid paging still opens p_list, with the inner column list and an always-false
		' filter, so callers get an empty cursor of the expected shape.
		sb.Append(pFormat(1, "ELSE", 1))
		sb.Append(pFormat(2, "-- If page number and batch size are not valid numbers", 1))
		sb.Append(pFormat(2, "-- return an empty result set", 1))
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, Join(CType(queryInnerFieldNames.ToArray(GetType(String)), String()), " || ") & " || ' ' ||", 1))
		sb.Append(pFormat(3, "'FROM ' || l_from_str || ' ' ||", 1))
		sb.Append(pFormat(3, "'WHERE 1=2';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds DeleteRecords, which deletes the rows matching a caller-supplied condition with
	''' dynamic SQL and reports how many were removed.
	''' </summary>
	Friend Function GenerateDeleteList(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDeleteList
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim aliasName As String = RDbAdapterUtils.EncodeIdentifier(TableDefinition.TableAliasName, AdapterMetaData.SQLAdapterType.Oracle)

		Dim sb As New System.Text.StringBuilder
		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Deletes the set of rows from the " & tableName & " table", 1))
			sb.Append(pFormat(0, "-- that match the specified search criteria.", 1))
			sb.Append(pFormat(0, "-- Returns the number of rows deleted as an output parameter.", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE DeleteRecords", 0))
		sb.Append(pFormat(0, "(", 1))

		sb.Append(pFormat(1, "p_where_str NVARCHAR2,", 1))

		sb.Append(pFormat(1, "p_num_deleted OUT NUMBER", 1))

		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If

		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))

		'generated variables
		sb.Append(pFormat(1, "l_where_str VARCHAR2(32000);", 1))
		sb.Append(pFormat(1, "l_query_str VARCHAR2(32000);", 1))

		sb.Append(pFormat(0, "BEGIN", 1))

		sb.Append(pFormat(1, "-- Initialize the where string", 1))
		sb.Append(pFormat(1, "l_where_str := ' ';", 1))
		sb.Append(pFormat(1, "IF p_where_str IS NOT NULL", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_where_str := ' WHERE ' || p_where_str;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		' The count is reset before the delete so it reads 0 if EXECUTE IMMEDIATE raises.
		sb.Append(pFormat(1, "p_num_deleted := 0;", 2))

		'Run the delete command
		sb.Append(pFormat(1, "-- Set up the query string", 1))
		sb.Append(pFormat(1, "l_query_str :=", 1))
		' The alias follows the table name, so the caller's where text can refer to columns as
		' alias.col. A NULL p_where_str leaves the filter blank and the DELETE applies to every
		' row.
		sb.Append(pFormat(2, "'DELETE " & tableName.Replace("'", "''") & " " & aliasName & "' ||", 1))
		sb.Append(pFormat(2, "l_where_str || ' ';", 2))
		sb.Append(pFormat(1, "-- Run the query", 1))
		sb.Append(pFormat(1, "EXECUTE IMMEDIATE l_query_str;", 2))
		sb.Append(pFormat(1, "-- Return the number of rows affected to the output parameter", 1))
		' sql%rowcount here refers to the EXECUTE IMMEDIATE DELETE just run.
		sb.Append(pFormat(1, "p_num_deleted := sql%rowcount;", 2))
		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds DrillDown, a paged dynamic query where the caller supplies the select lists.
	''' p_select_str is used for the two outer levels, p_select_str_b for the innermost, and
	''' p_is_distinct switches the innermost to DISTINCT.
	''' </summary>
	Friend Function GenerateDrillDown(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDrillDown
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim aliasName As String = RDbAdapterUtils.EncodeIdentifier(TableDefinition.TableAliasName, AdapterMetaData.SQLAdapterType.Oracle)

		Dim sb As New System.Text.StringBuilder(1024000)
		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Returns a query result from table " & tableName, 1))
			sb.Append(pFormat(0, "-- given the search criteria and sorting condition.", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE DrillDown", 0))
		sb.Append(pFormat(0, "(", 1))

		sb.Append(pFormat(1, "p_select_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_is_distinct INTEGER,", 1))
		sb.Append(pFormat(1, "p_select_str_b NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_join_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_where_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_sort_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_page_number INTEGER,", 1))
		sb.Append(pFormat(1, "p_batch_size INTEGER,", 1))
		sb.Append(pFormat(1, "p_total_size OUT INTEGER,", 1))

		sb.Append(pFormat(1, "p_list OUT OUTPUTCURSOR", 1))

		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If

		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		'generated variables
		sb.Append(pFormat(1, "l_query_select VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_select_b VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_from VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_where VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_from_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_alias_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_join_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_sort_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_where_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_count_query VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_end_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(1, "l_start_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(0, "BEGIN", 1))

		sb.Append(pFormat(1, "-- Set up the from string as the base table.", 1))
		' The caller's select text is used unchanged for the outer levels and for the empty-result
		' branch.
		sb.Append(pFormat(1, "l_query_select := p_select_str;", 1))
		sb.Append(pFormat(1, "l_from_str := '" & tableName.Replace("'", "''") & " " & aliasName & "';", 1))
		sb.Append(pFormat(1, "l_alias_str := '" & aliasName & "';", 2))

		sb.Append(pFormat(1, "-- Set up the join string.", 1))
		sb.Append(pFormat(1, "l_join_str := p_join_str;", 1))
		sb.Append(pFormat(1, "IF p_join_str is null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_join_str := ' ';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the where string.", 1))
		sb.Append(pFormat(1, "l_where_str := ' ';", 1))
		sb.Append(pFormat(1, "IF p_where_str is not null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_where_str := 'WHERE ' || p_where_str;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		'generate the count command
		sb.Append(pFormat(1, "-- Get the total count of rows the query will return", 1))
		sb.Append(pFormat(1, "IF p_page_number > 0 and p_batch_size >= 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		' The non-distinct count wraps the caller's select in a subquery. The distinct form uses
		' SELECT DISTINCT with an added constant column, so rows are counted after duplicates are
		' removed.
		sb.Append(pFormat(2, "IF p_is_distinct = 0", 1))
		sb.Append(pFormat(2, "THEN", 1))
		sb.Append(pFormat(3, "l_count_query := ", 1))
		sb.Append(pFormat(4, "'SELECT count(*) FROM ( SELECT ' || p_select_str || ", 1))
		sb.Append(pFormat(4, "'FROM ' || l_from_str || ' ' || l_join_str || ' ' ||", 1))
		sb.Append(pFormat(4, "l_where_str || ' ) countAlias';", 1))
		sb.Append(pFormat(2, "ELSE", 1))
		sb.Append(pFormat(3, "l_count_query := ", 1))
		sb.Append(pFormat(4, "'SELECT COUNT(*) FROM ( SELECT DISTINCT ' || p_select_str || ', 1 As count1  ' ||", 1))
		sb.Append(pFormat(4, "'FROM ' || l_from_str || ' ' || l_join_str || ' ' ||", 1))
		sb.Append(pFormat(4, "l_where_str || ' ) pass1 ';", 1))
		sb.Append(pFormat(2, "END IF;", 1))
		sb.Append(pFormat(2, "-- Run the count query", 1))
		sb.Append(pFormat(2, "EXECUTE IMMEDIATE l_count_query", 1))
		sb.Append(pFormat(2, "INTO p_total_size;", 1))
		' When paging is invalid the count query text is blanked and p_total_size is left
		' unassigned.
		sb.Append(pFormat(1, "ELSE", 1))
		sb.Append(pFormat(2, "l_count_query := ' ';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Get the list.", 1))
		sb.Append(pFormat(1, "IF p_page_number > 0 AND p_batch_size > 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "-- If the caller did not pass a sort string, use a default value", 1))
		sb.Append(pFormat(2, "IF p_sort_str IS NOT NULL", 1))
		sb.Append(pFormat(2, "THEN", 1))
		sb.Append(pFormat(3, "l_sort_str := 'ORDER BY ' || p_sort_str;", 1))
		sb.Append(pFormat(2, "ELSE", 1))
		' Without a caller sort, ORDER BY 1 sorts by the first selected column so the ROWNUM
		' numbering follows a defined order.
		sb.Append(pFormat(3, "l_sort_str := 'ORDER BY 1';", 1))
		sb.Append(pFormat(2, "END IF;", 2))

		sb.Append(pFormat(2, "-- Calculate the rows to be included in the list", 1))
		sb.Append(pFormat(2, "-- before geting the list.", 1))
		sb.Append(pFormat(2, "l_end_gen_row_num := p_page_number * p_batch_size;", 1))
		sb.Append(pFormat(2, "l_start_gen_row_num := l_end_gen_row_num - (p_batch_size-1);", 2))

		' Only the innermost level gets DISTINCT; the outer levels then number and window the
		' distinct rows.
		sb.Append(pFormat(2, "IF p_is_distinct = 0", 1))
		sb.Append(pFormat(2, "THEN", 1))
		sb.Append(pFormat(3, "l_query_select_b := p_select_str_b;", 1))
		sb.Append(pFormat(2, "ELSE", 1))
		sb.Append(pFormat(3, "l_query_select_b := 'DISTINCT ' || p_select_str_b;", 1))
		sb.Append(pFormat(2, "END IF;", 2))

		'Run the query
		sb.Append(pFormat(2, "-- Run the query", 1))
		' Same three-level ROWNUM windowing as GetList, using the caller's select text at every
		' level.
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, "l_query_select || ' ' ||", 1))
		sb.Append(pFormat(3, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(4, "l_query_select || ' ' ||", 1))
		sb.Append(pFormat(4, "', ROWNUM LANRODEX_ROW_NUMBER ' ||", 1))
		sb.Append(pFormat(4, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(5, "l_query_select_b || ' ' ||", 1))
		sb.Append(pFormat(5, "'FROM ' ||", 1))
		sb.Append(pFormat(6, "l_from_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_join_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_where_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_sort_str || ' ' ||", 1))
		sb.Append(pFormat(4, "') ' || l_alias_str || ' ' ||", 1))
		sb.Append(pFormat(3, "') ' || l_alias_str || ' ' ||", 1))
		sb.Append(pFormat(3, "'WHERE LANRODEX_ROW_NUMBER >= :l_start_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'AND LANRODEX_ROW_NUMBER <= :l_end_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'ORDER BY LANRODEX_ROW_NUMBER'", 1))
		sb.Append(pFormat(3, "USING", 1))
		sb.Append(pFormat(4, "l_start_gen_row_num,", 1))
		sb.Append(pFormat(4, "l_end_gen_row_num;", 1))

		sb.Append(pFormat(1, "ELSE", 1))
		sb.Append(pFormat(2, "-- If page number and batch size are not valid numbers", 1))
		sb.Append(pFormat(2, "-- return an empty result set", 1))
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, "l_query_select || ' ' ||", 1))
		sb.Append(pFormat(3, "'FROM ' || l_from_str || ' ' ||", 1))
		sb.Append(pFormat(3, "'WHERE 1=2';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds GetRecord, which opens a cursor on the single row whose key equals the pk_
	''' parameters. It raises an application error when zero rows or more than one row match.
	''' </summary>
	Friend Function GenerateGet(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGet
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim sb As New System.Text.StringBuilder
		Dim hasPrimaryKeyColumns As Boolean = False

		Dim selectColumnList As New System.Text.StringBuilder()
		Dim pkColumns As New System.Text.StringBuilder()
		Dim returnString As String = ""

		Dim col As ColumnDefinition
		Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod
		Dim pkWhereClause As New System.Text.StringBuilder()

		Dim i As Integer = 0
		For Each col In TableDefinition.GetColumns()
			Dim colCaption As String = col.DisplayName
			Dim encodedCaption As String = RDbAdapterUtils.EncodeIdentifier(colCaption, AdapterMetaData.SQLAdapterType.Oracle)

			Dim isPrimaryKey As Boolean = col.PrimaryKey
			Dim colDBType As String = col.DatabaseType
			Dim colLengthSet As String = col.LengthSet

			Dim sqlParamName As String = RDbAdapterUtils.GetSqlParameterName(colCaption, i, AdapterMetaData.SQLAdapterType.Oracle)

			If isPrimaryKey Then
				hasPrimaryKeyColumns = True

				If pkColumns.Length > 0 Then
					pkColumns.Append(pFormat(0, ",", 1))
				End If
				' Key parameters are collected in column order and are followed in the signature
				' by the OUT cursor.
				pkColumns.Append(pFormat(0, GetParameter("pk_", sqlParamName, "", colDBType, False), 0))

				If pkWhereClause.Length > 0 Then
					pkWhereClause.Append(pFormat(0, " AND ", 0))
				End If
				' Unlike the list procedures, this WHERE clause uses unqualified column names
				' because the table is selected without an alias.
				pkWhereClause.Append(pFormat(0, encodedCaption & " = pk_" & sqlParamName, 0))
			End If

			If selectColumnList.Length > 0 Then 'if not first column
				selectColumnList.Append(pFormat(0, ",", 1)) 'insert a comma
			End If

			Dim colTypeConversionFormatString As String = RDbAdapterUtils.GetColumnTypeConversionFormatString(col.DatabaseType, False, True, AdapterMetaData.SQLAdapterType.Oracle)
			Dim selectString As String
			If Not IsNothing(colTypeConversionFormatString) Then
				selectString = String.Format(colTypeConversionFormatString, encodedCaption) & " AS " & encodedCaption
			Else
				selectString = encodedCaption
			End If

			' Every column is selected, with the same type conversion format and "AS col" naming
			' as GetList.
			selectColumnList.Append(pFormat(2, selectString, 0))
			i = i + 1
		Next					'done creating parameters for columns and where clauses

		' Keyless tables get an empty string, since there is no key to look a row up by.
		If Not hasPrimaryKeyColumns Then	 'only process if table has primary keys
			Return sb.ToString
		End If

		Dim updatingOptimisticConcurrency As Boolean = True

		If concurrencyMethod Is Nothing OrElse concurrencyMethod.Trim() = "" Then
			updatingOptimisticConcurrency = False
		ElseIf concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "None".ToLower(System.Globalization.CultureInfo.InvariantCulture) Then
			updatingOptimisticConcurrency = False
		End If

		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Returns a specific record from the " & tableName & " table.", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE GetRecord", 0))
		sb.Append(pFormat(0, "(", 1))
		' The key parameters, then a comma, then p_cur; at least one key parameter always exists
		' by this point.
		sb.Append(pFormat(1, pkColumns.ToString, 0))
		sb.Append(pFormat(0, ",", 1))
		sb.Append(pFormat(1, "p_cur OUT OUTPUTCURSOR", 1))
		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If
		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		sb.Append(pFormat(1, "l_count INTEGER;", 1))
		sb.Append(pFormat(0, "BEGIN", 2))

		'get the row information
		sb.Append(pFormat(1, "-- Get the rowcount first and make sure ", 1))
		sb.Append(pFormat(1, "-- only one row is returned", 1))
		' Counting first lets the procedure tell "missing" from "duplicate" before opening the
		' cursor.
		sb.Append(pFormat(1, "SELECT count(*) INTO l_count", 1))
		sb.Append(pFormat(1, "FROM " & tableName, 1))
		sb.Append(pFormat(1, "WHERE " & pkWhereClause.ToString & ";", 2))

		'check the row count, handle condition when no row is returned
		sb.Append(pFormat(1, "IF l_count = 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		' -20054 signals the row is gone and -20053 signals more than one match; UpdateRecord
		' raises the same codes for the same cases.
		sb.Append(pFormat(2, "RAISE_APPLICATION_ERROR (-20054, 'The record no longer exists.');", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		'check the row count, handle the condition when more than one row is returned
		sb.Append(pFormat(1, "IF l_count > 1", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "RAISE_APPLICATION_ERROR (-20053, 'Duplicate object instances.');", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Get the row from the query.  Checksum value will be", 1))
		sb.Append(pFormat(1, "-- returned along the row data to support concurrency.", 1))
		' The cursor reuses the same key WHERE clause as the count query.
		sb.Append(pFormat(1, "OPEN p_cur", 1))
		sb.Append(pFormat(1, "FOR", 1))
		sb.Append(pFormat(1, "SELECT ", 1))
		sb.Append(pFormat(0, selectColumnList.ToString, 1))

		sb.Append(pFormat(1, "FROM " & tableName, 1))
		sb.Append(pFormat(1, "WHERE " & pkWhereClause.ToString & ";", 1))

		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString
	End Function

	Friend Function GenerateGetChecksum() As String Implements IStoredProcedureGenerator.GenerateGetChecksum
	End Function

	''' <summary>
	''' Builds UpdateRecord. Each writable non-identity column becomes a p_ parameter and a SET
	''' pair, and each key column also becomes a pk_ parameter used in the WHERE clause.
	''' </summary>
	Friend Function GenerateUpdate(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateUpdate

		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim sb As New System.Text.StringBuilder

		Dim columnArguments As New System.Text.StringBuilder()
		Dim columnValues As New System.Text.StringBuilder()
		Dim optimisticWhereClauseContent As New System.Text.StringBuilder()
		Dim whereClauseContent As New System.Text.StringBuilder()

		Dim col As ColumnDefinition
		Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod
		Dim hasPrimaryKeyColumns As Boolean = False

		Dim i As Integer = 0
		For Each col In TableDefinition.GetColumns()
			Dim colCaption As String = col.DisplayName
			Dim colDBType As String = col.DatabaseType
			Dim colLengthSet As String = col.LengthSet
			Dim isIdentity As Boolean = col.Identity
			Dim isPrimaryKey As Boolean = col.PrimaryKey
			Dim isReadOnlyColumn As Boolean = col.ReadOnlyColumn

			Dim sqlParamName As String = RDbAdapterUtils.GetSqlParameterName(colCaption, i, AdapterMetaData.SQLAdapterType.Oracle)
			'Get the correct parameter type syntax for the type of database we're using
			Dim sqlParamTypeSyntax As String = RDbAdapterUtils.GetOracleParameterType(colDBType)

			' Read-only and identity columns are excluded from both the parameters and the SET
			' list.
			If Not isReadOnlyColumn And Not isIdentity Then
				If columnArguments.Length > 0 Then
					columnArguments.Append(pFormat(0, ",", 1))
				End If
				columnArguments.Append(pFormat(1, GetParameter("p_", sqlParamName, "", sqlParamTypeSyntax, False), 0))

				If columnValues.Length > 0 Then
					columnValues.Append(pFormat(0, ",", 1))
				End If
				columnValues.Append(pFormat(3, RDbAdapterUtils.EncodeIdentifier(colCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = p_" & sqlParamName, 0))

				If optimisticWhereClauseContent.Length > 0 Then
					optimisticWhereClauseContent.Append(pFormat(0, ",", 1))
				End If
				' This fragment is assembled here but is not written into the procedure text
				' below.
				optimisticWhereClauseContent.Append(pFormat(5, RDbAdapterUtils.EncodeIdentifier(colCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = p_" & sqlParamName, 0))
			End If

			' A key column that is also writable gets both p_ and pk_ parameters. SET can then
			' change the key value while WHERE still finds the row by its old value.
			If isPrimaryKey Then	'This cell contains a primary key
				hasPrimaryKeyColumns = True

				If whereClauseContent.Length > 0 Then	'Not the first pk
					whereClauseContent.Append(pFormat(0, " and ", 0))	'put the 'and' between EACH key pair (except before first one).
				End If
				whereClauseContent.Append(pFormat(0, RDbAdapterUtils.EncodeIdentifier(colCaption, AdapterMetaData.SQLAdapterType.Oracle) & " = pk_" & sqlParamName, 0))

				If columnArguments.Length > 0 Then	'if not first column
					columnArguments.Append(pFormat(0, ",", 1)) 'insert a comma
				End If
				' The pk_ parameter follows the column's p_ parameter, so key parameters are
				' interleaved with the others in column order, not grouped at the end.
				columnArguments.Append(pFormat(0, GetParameter("pk_", sqlParamName, "", colDBType, False), 0))
			End If
			i = i + 1
		Next					'done creating parameters for columns and where clauses

		' Keyless tables get an empty string because there is no WHERE clause to target a single
		' row.
		If Not hasPrimaryKeyColumns Then	 'only process if table has primary keys
			Return sb.ToString
		End If

		Dim updatingOptimisticConcurrency As Boolean = False

		If updatingOptimisticConcurrency Then

		Else
			If Not signatureOnly Then
				sb.Append(pFormat(0, "-- Updates a record in the " & tableName & " table.", 1))
			End If
			' Both the specification and the body form share this parameter list.
			sb.Append(pFormat(0, "PROCEDURE UpdateRecord", 0))
			sb.Append(pFormat(0, "(", 1))
			sb.Append(pFormat(1, columnArguments.ToString, 1))

			If signatureOnly Then
				sb.Append(pFormat(1, ");", 1))
				Return sb.ToString
			End If
			sb.Append(pFormat(1, ")", 1))
			sb.Append(pFormat(0, "IS", 1))
			sb.Append(pFormat(0, "BEGIN", 1))
			sb.Append(pFormat(1, "-- Update the record with the passed parameters", 1))
			sb.Append(pFormat(1, "UPDATE " & tableName, 1))
			sb.Append(pFormat(1, "SET ", 1))
			sb.Append(pFormat(0, columnValues.ToString, 1))
			' Key conditions are joined with lowercase "and" and compare the columns with the pk_
			' parameters.
			sb.Append(pFormat(1, "WHERE " & whereClauseContent.ToString & ";", 2))
			'Make sure that only one record is affected
			sb.Append(pFormat(1, "-- Make sure only one record is affected", 1))
			' sql%rowcount is read right after the UPDATE. 0 raises -20054 and more than 1 raises
			' -20053, matching GetRecord.
			sb.Append(pFormat(1, "IF sql%rowcount = 0", 1))
			sb.Append(pFormat(1, "THEN", 1))
			sb.Append(pFormat(2, "RAISE_APPLICATION_ERROR (-20054, 'The record no longer exists.');", 1))
			sb.Append(pFormat(1, "END IF;", 1))
			sb.Append(pFormat(1, "IF sql%rowcount > 1", 1))
			sb.Append(pFormat(1, "THEN", 1))
			sb.Append(pFormat(2, "RAISE_APPLICATION_ERROR (-20053, 'Duplicate object instances.');", 1))
			sb.Append(pFormat(1, "END IF;", 2))

			sb.Append(pFormat(0, "END;", 1))
		End If

		Return sb.ToString

	End Function

	''' <summary>
	''' Builds GetStats, which runs the caller's aggregate select over one page of a single column.
	''' The column is found by parsing the text inside the first parentheses of p_select_str.
	''' </summary>
	Friend Function GenerateGetStats(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGetStats
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim aliasName As String = RDbAdapterUtils.EncodeIdentifier(TableDefinition.TableAliasName, AdapterMetaData.SQLAdapterType.Oracle)

		Dim sb As New System.Text.StringBuilder()
		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Returns a query result from table " & tableName, 1))
			sb.Append(pFormat(0, "-- given the search criteria and sorting condition.", 1))
		End If
		sb.Append(pFormat(0, "PROCEDURE GetStats", 0))
		sb.Append(pFormat(0, "(", 1))

		sb.Append(pFormat(1, "p_select_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_join_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_where_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_sort_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_page_number INTEGER,", 1))
		sb.Append(pFormat(1, "p_batch_size INTEGER,", 1))

		sb.Append(pFormat(1, "p_list OUT OUTPUTCURSOR", 1))
		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If

		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		'generated variables
		sb.Append(pFormat(1, "l_query_select VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_from VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_where VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_from_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_alias_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_join_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_sort_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_where_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_stat_col VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_select_col VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_end_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(1, "l_start_gen_row_num INTEGER;", 1))
		sb.Append(pFormat(0, "BEGIN", 1))

		sb.Append(pFormat(1, "-- Extract the col only that we need to run statistics on.", 1))
		sb.Append(pFormat(1, "-- First extract the content in the function call.", 1))
		' Takes the text between the first "(" and the first ")". For "COUNT(DISTINCT T.Col)" this
		' gives "DISTINCT T.Col".
		sb.Append(pFormat(1, "l_stat_col := p_select_str;", 1))
		sb.Append(pFormat(1, "l_stat_col := SUBSTR(l_stat_col, ", 1))
		sb.Append(pFormat(4, "INSTR(l_stat_col, '(') + 1,", 1))
		sb.Append(pFormat(4, "INSTR(l_stat_col, ')') - INSTR(l_stat_col, '(') - 1);", 2))

		sb.Append(pFormat(1, "-- Then extract the column from the distinct clause.", 1))
		sb.Append(pFormat(1, "l_stat_col := LTRIM(RTRIM(l_stat_col));", 1))
		' A leading "DISTINCT " (case-insensitive) is removed, so "DISTINCT T.Col" becomes
		' "T.Col".
		sb.Append(pFormat(1, "IF INSTR(UPPER(l_stat_col), 'DISTINCT ') = 1", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_stat_col := SUBSTR(l_stat_col, INSTR(l_stat_col, ' ') + 1, LENGTH(l_stat_col));", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Get the select column name without alias.", 1))
		' Drops the qualifier up to the first ".", so "T.Col" gives "Col". A name without a dot is
		' kept whole because INSTR returns 0.
		sb.Append(pFormat(1, "l_select_col := SUBSTR(l_stat_col, INSTR(l_stat_col, '.') + 1, LENGTH(l_stat_col));", 2))

		sb.Append(pFormat(1, "-- Set up the from string as the base table.", 1))
		sb.Append(pFormat(1, "l_query_select := p_select_str;", 1))
		sb.Append(pFormat(1, "l_from_str := '" & tableName.Replace("'", "''") & " " & aliasName & "';", 1))
		sb.Append(pFormat(1, "l_alias_str := '" & aliasName & "';", 2))

		sb.Append(pFormat(1, "-- Set up the join string.", 1))
		sb.Append(pFormat(1, "l_join_str := p_join_str;", 1))
		sb.Append(pFormat(1, "IF p_join_str is null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_join_str := ' ';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the where string.", 1))
		sb.Append(pFormat(1, "l_where_str := ' ';", 1))
		sb.Append(pFormat(1, "IF p_where_str is not null", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_where_str := 'WHERE ' || p_where_str;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Get the list.", 1))
		' Unlike GetList and DrillDown there is no count or p_total_size; only the page cursor is
		' produced.
		sb.Append(pFormat(1, "IF p_page_number > 0 AND p_batch_size > 0", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "-- If the caller did not pass a sort string, use a default value", 1))
		sb.Append(pFormat(2, "IF p_sort_str IS NOT NULL", 1))
		sb.Append(pFormat(2, "THEN", 1))
		sb.Append(pFormat(3, "l_sort_str := 'ORDER BY ' || p_sort_str;", 1))
		sb.Append(pFormat(2, "ELSE", 1))
		sb.Append(pFormat(3, "l_sort_str := 'ORDER BY 1';", 1))
		sb.Append(pFormat(2, "END IF;", 2))

		sb.Append(pFormat(2, "-- Calculate the rows to be included in the list", 1))
		sb.Append(pFormat(2, "-- before geting the list.", 1))
		sb.Append(pFormat(2, "l_end_gen_row_num := p_page_number * p_batch_size;", 1))
		sb.Append(pFormat(2, "l_start_gen_row_num := l_end_gen_row_num - (p_batch_size-1);", 2))

		'Run the query
		sb.Append(pFormat(2, "-- Run the query", 1))
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		' The innermost level selects the bare column from the aliased table, the middle level
		' re-selects the qualified column with ROWNUM, and the outer level applies the caller's
		' aggregate to the page window.
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, "l_query_select || ' ' ||", 1))
		sb.Append(pFormat(3, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(4, "l_stat_col || ' ' ||", 1))
		sb.Append(pFormat(4, "', ROWNUM LANRODEX_ROW_NUMBER ' ||", 1))
		sb.Append(pFormat(4, "'FROM ( SELECT ' ||", 1))
		sb.Append(pFormat(5, "l_select_col || ' ' ||", 1))
		sb.Append(pFormat(5, "'FROM ' ||", 1))
		sb.Append(pFormat(6, "l_from_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_join_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_where_str || ' ' ||", 1))
		sb.Append(pFormat(6, "l_sort_str || ' ' ||", 1))
		sb.Append(pFormat(4, "') ' || l_alias_str || ' ' ||", 1))
		sb.Append(pFormat(3, "') ' || l_alias_str || ' ' ||", 1))
		sb.Append(pFormat(3, "'WHERE LANRODEX_ROW_NUMBER >= :l_start_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'AND LANRODEX_ROW_NUMBER <= :l_end_gen_row_num ' ||", 1))
		sb.Append(pFormat(3, "'ORDER BY LANRODEX_ROW_NUMBER'", 1))
		sb.Append(pFormat(3, "USING", 1))
		sb.Append(pFormat(4, "l_start_gen_row_num,", 1))
		sb.Append(pFormat(4, "l_end_gen_row_num;", 1))

		sb.Append(pFormat(1, "ELSE", 1))
		sb.Append(pFormat(2, "-- If page number and batch size are not valid numbers", 1))
		sb.Append(pFormat(2, "-- return an empty result set", 1))
		sb.Append(pFormat(2, "OPEN p_list", 1))
		sb.Append(pFormat(2, "FOR", 1))
		sb.Append(pFormat(2, "'SELECT ' ||", 1))
		sb.Append(pFormat(3, "l_query_select || ' ' ||", 1))
		sb.Append(pFormat(3, "'FROM ' || l_from_str || ' ' ||", 1))
		sb.Append(pFormat(3, "'WHERE 1=2';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString

	End Function

	''' <summary>
	''' Builds Export, which returns CSV text as one cursor: a header row selected FROM DUAL, then
	''' UNION ALL the data rows. Each row is one concatenated string joined by p_separator_str.
	''' Columns with an explicit foreign key and DisplayAs names add LEFT OUTER JOINs to the parent
	''' table plus that parent's display columns.
	''' </summary>
	Friend Function GenerateExport(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateExport
		Dim tableName As String = RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), AdapterMetaData.SQLAdapterType.Oracle)
		Dim aliasName As String = RDbAdapterUtils.EncodeIdentifier(TableDefinition.TableAliasName, AdapterMetaData.SQLAdapterType.Oracle)

		Dim sb As New System.Text.StringBuilder(1024000)
		Dim titleColumnLists As System.Collections.ArrayList
		Dim selectColumnLists As System.Collections.ArrayList

		Dim col As ColumnDefinition
		Dim colType As BaseClasses.Data.BaseColumn.ColumnTypes
		Dim isExportColumn As Boolean
		Dim fieldListIndex As Integer
		Dim firstTitleColumn As Boolean
		Dim firstSelColumn As Boolean
		Dim strvar As String
		Dim columnTitleList As New Text.StringBuilder
		Dim colSelectList As New Text.StringBuilder
		Dim colAliasPrefix As String
		Dim colTitleString As String = ""
		Dim colSelectString As String = ""
		Dim selectFormat As String
		Dim fromString As String
		Dim whereClause As String = ""
		Dim tableJoinString As String = ""

		isExportColumn = True
		Dim performFormatting As Boolean = False

		' Starts as "table alias"; join clauses for foreign-key display columns are appended in
		' the loop.
		fromString = tableName & " " & aliasName

		For Each col In TableDefinition.GetColumns()
			Dim daCaption As String = col.DisplayName
			Dim daColumnType As String = col.Type
			Dim daColumnDbType As String = col.DatabaseType
			Dim colSqlDbType As System.TypeCode = BaseClasses.Data.DataTypes.OracleDbTypeToSystemTypeCode(daColumnDbType)
			Dim daColumnTitleString As String = col.DisplayName
			Dim foreignTable As String = ""
			Dim foreignColumn As String = ""
			Dim exportColumnAlias As String = ""
			' The column type string is matched to the ColumnTypes enum case-insensitively with
			' spaces turned into underscores; Enum.Parse throws if no member matches.
			colType = System.Enum.Parse(GetType(BaseClasses.Data.BaseColumn.ColumnTypes), daColumnType.Replace(" ", "_"), True)

			' Only the first explicit foreign key is used. Within it, the last column whose Name
			' equals this column's DisplayName sets the parent table, parent column and DisplayAs
			' list.
			If col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
				'for export the object list parent table join is always outer join
				Dim fk As ForeignKey = col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)(0)
				For Each fkColumn As ForeignKeyColumn In fk.Columns
					If fkColumn.Name.Equals(col.DisplayName) Then
						foreignTable = fk.ParentTable
						foreignColumn = fkColumn.ParentName
						exportColumnAlias = fkColumn.DisplayAs
					End If
				Next
			End If

			' The join alias is t plus the running join counter, taken before the counter is
			' increased, so the prefix matches the alias of the join built for this column.
			colAliasPrefix = " t" & CStr(fieldListIndex) & "."
			colTitleString = ""
			colSelectString = ""
			tableJoinString = ""
			' Columns whose type the adapter does not treat as exportable get no title and no
			' value.
			isExportColumn = BaseClasses.Data.BaseColumn.IsColumnValuesExportable(colType, daColumnDbType, AdapterMetaData.SQLAdapterType.Oracle)

			If isExportColumn Then
				' If the first exported title starts with "ID" in any case, it is prefixed with X.
				' For example "Id" becomes "XId".
				If columnTitleList.Length = 0 AndAlso Not IsNothing(daColumnTitleString) AndAlso daColumnTitleString.Length > 1 AndAlso daColumnTitleString.Substring(0, 2).ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("ID") Then
					daColumnTitleString = "X" & daColumnTitleString
				End If

				' Titles after the first are preceded by the separator parameter. The select list
				' gets a separator that is quoted for its second level of literal nesting.
				If columnTitleList.Length > 0 Then
					columnTitleList.Append(pFormat(0, "p_separator_str ||", 1))
					colSelectList.Append(pFormat(0, "''' || p_separator_str || ''' ||' || ", 1))
				End If
				' Single quotes are doubled for the PL/SQL literal, and double quotes are doubled
				' and the title wrapped in them for CSV, so Name"1 becomes "Name""1".
				daColumnTitleString = daColumnTitleString.Replace("'", "''")
				daColumnTitleString = daColumnTitleString.Replace("""", """""")
				daColumnTitleString = """" & daColumnTitleString & """"

				columnTitleList.Append(pFormat(4, "'" & daColumnTitleString & "' || ", 0))
				Dim baseColumnName As Object = RDbAdapterUtils.CleanSQLIdentifierForStoredProcedure(daCaption, AdapterMetaData.SQLAdapterType.Oracle)
				strvar = String.Format("{0}.{1}", aliasName, baseColumnName)

				'Make selection criteria by data type
				If BaseClasses.Data.DataTypes.IsTypeCodeDateTime(colSqlDbType) Then
					selectFormat = "NVL(TO_NCHAR({0}, 'mm/dd/yyyy hh24:mi'), '')"
					performFormatting = True
				ElseIf BaseClasses.Data.DataTypes.IsTypeCodeString(colSqlDbType) Then
					selectFormat = "'""' || REPLACE(NVL(TO_NCHAR({0}), ''), '""', '""""') || '""' "
					performFormatting = True
				ElseIf BaseClasses.Data.DataTypes.IsTypeCodeNumeric(colSqlDbType) Then
					selectFormat = "NVL({0}, '')"
				Else
					selectFormat = "'""' || NVL({0}, '') || '""'"
				End If
				' The expression is itself put inside a PL/SQL string literal, so its quotes are
				' doubled again and a " || " is appended to chain the next item.
				selectFormat = "'" & selectFormat.Replace("'", "''") & " || "
				colSelectList.Append(pFormat(4, String.Format(selectFormat, strvar), 0))

				' Join columns are added only when the foreign key names both a parent table and
				' DisplayAs columns.
				If foreignTable.Length > 0 AndAlso exportColumnAlias.Length > 0 Then
					If tableJoinString.Length > 0 Then
						tableJoinString &= ","
					End If

					tableJoinString &= "LEFT OUTER JOIN " & RDbAdapterUtils.EncodeIdentifier(TableNamingManager.GetTableNameFromTableUniqueName(foreignTable), AdapterMetaData.SQLAdapterType.Oracle) & " t" & CStr(fieldListIndex) & " ON (" & strvar & " = " & colAliasPrefix & RDbAdapterUtils.EncodeIdentifier(foreignColumn, AdapterMetaData.SQLAdapterType.Oracle) & ")"
					fieldListIndex = fieldListIndex + 1
					' DisplayAs is a comma-separated list of parent column names; each is compared
					' exactly, with no trimming, against the parent columns.
					Dim exportedColumns() As String = exportColumnAlias.Split(","c)

					'get the object list's parent
					Dim foreignTableDefintion As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(foreignTable)
					Dim parentCol As ColumnDefinition
					Dim parentColFieldType As String
					Dim parentColCaption As String
					Dim parentColDisplayCaption As String
					Dim parentColDatabaseType As String
					Dim parentColSqlDbType As System.TypeCode
					Dim parentColType As BaseClasses.Data.BaseColumn.ColumnTypes
					Dim parentColumnName As String

					For Each parentCol In foreignTableDefintion.GetColumns

						parentColFieldType = parentCol.Type
						parentColDatabaseType = parentCol.DatabaseType
						parentColCaption = parentCol.DisplayName

						' Parent titles combine the already-quoted child title with the parent
						' column name. For example, a child titled "Cust" and a parent column Name
						' give Cust" Name before the quoting below.
						parentColDisplayCaption = daColumnTitleString & " " & parentCol.DisplayName
						parentColSqlDbType = BaseClasses.Data.DataTypes.SqlDbTypeToSystemTypeCode(parentColDatabaseType)
						parentColType = System.Enum.Parse(GetType(BaseClasses.Data.BaseColumn.ColumnTypes), parentColFieldType.Replace(" ", "_"), True)
						isExportColumn = BaseClasses.Data.BaseColumn.IsColumnValuesExportable(parentColType, parentColDatabaseType, AdapterMetaData.SQLAdapterType.Oracle)
						If isExportColumn Then

							Dim i As Integer
							For i = 0 To UBound(exportedColumns)
								If parentColCaption.Equals(exportedColumns(i)) Then
									' Separators inside the foreign-key group are literal commas
									' rather than p_separator_str.
									If colTitleString.Length > 0 Then
										colTitleString &= pFormat(0, "',' ||", 1)
										colSelectString &= pFormat(0, "'','' ||' ||", 1)
									End If
									parentColDisplayCaption = DBDeploymentTools.replaceCharByString(parentColDisplayCaption, "'"c, "''")
									parentColDisplayCaption = DBDeploymentTools.replaceCharByString(parentColDisplayCaption, """"c, """""")
									parentColDisplayCaption = """" & parentColDisplayCaption & """"

									colTitleString &= pFormat(4, "'" & parentColDisplayCaption.Replace("'", "''") & "' || ", 0)
									parentColumnName = RDbAdapterUtils.EncodeIdentifier(parentColCaption, AdapterMetaData.SQLAdapterType.Oracle)
									If BaseClasses.Data.DataTypes.IsTypeCodeDateTime(parentColSqlDbType) Then
										selectFormat = "NVL(TO_NCHAR({0}, 'mm/dd/yyyy hh24:mi'), '')"
										performFormatting = True
									ElseIf BaseClasses.Data.DataTypes.IsTypeCodeString(parentColSqlDbType) Then
										selectFormat = "'""' || REPLACE(NVL(TO_NCHAR({0}), ''), '""', '""""') || '""' "
										performFormatting = True
									ElseIf BaseClasses.Data.DataTypes.IsTypeCodeNumeric(parentColSqlDbType) Then
										selectFormat = "NVL({0}, '')"
									Else
										selectFormat = "'""' || NVL({0}, '') || '""'"
									End If
									selectFormat = "'" & selectFormat.Replace("'", "''") & " || "
									' Parent values are read through the join alias prefix (for
									' example " t0.") rather than the base table alias.
									colSelectString &= pFormat(4, String.Format(selectFormat, colAliasPrefix & parentColumnName), 0)
								End If
							Next
						End If
					Next
				End If

				' When display columns were added, they follow the column's own value after
				' another separator, and the join is added to the FROM text only then.
				If colTitleString.Length > 0 Then
					columnTitleList.Append(pFormat(0, "p_separator_str ||", 1))
					colSelectList.Append(pFormat(0, "''' || p_separator_str || ''' ||' ||", 1))

					'add the foreign key display fields
					columnTitleList.Append(colTitleString)
					colSelectList.Append(colSelectString)

					fromString &= " " & tableJoinString
				End If
			End If

		Next

		' whereClause is still empty here, so the generated WHERE starts as a blank and the
		' caller's condition, if any, is prefixed with 'WHERE '.
		Dim whereSeparatorString As String = "' AND '"
		If whereClause.Length = 0 Then
			whereSeparatorString = "'WHERE '"
			whereClause = "' '"
		End If

		' Terminators close the last open concatenation in each list, so neither list ends with a
		' dangling ||.
		columnTitleList.Append("' ';")
		colSelectList.Append("'' '''")

		titleColumnLists = New System.Collections.ArrayList
		selectColumnLists = New System.Collections.ArrayList
		' Title text is split at "||\r\n" and select text at "|| \r\n" into variables within the
		' 32676 limit; as in GetList, the returned contents are in the same order as the names.
		Dim titleColumnContent As ArrayList = DBDeploymentTools.SplitString(columnTitleList.ToString, 32676, "||" & vbCrLf, "||" & vbCrLf, "l_title_str", titleColumnLists)
		Dim selectColumnContent As ArrayList = DBDeploymentTools.SplitString(colSelectList.ToString, 32676, "|| " & vbCrLf, "|| " & vbCrLf, "l_select_str", selectColumnLists)

		Dim titleColumnEntry As String
		Dim titleContentPiece As String
		Dim selectColumnEntry As String
		Dim selectContentPiece As String

		If Not signatureOnly Then
			sb.Append(pFormat(0, "-- Returns the query result set in a CSV format", 1))
			sb.Append(pFormat(0, "-- so that the data can be exported to a CSV file", 1))
		End If

		sb.Append(pFormat(0, "PROCEDURE Export", 0))
		sb.Append(pFormat(0, "(", 1))

		sb.Append(pFormat(1, "p_separator_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_title_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_select_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_join_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_where_str NVARCHAR2,", 1))
		sb.Append(pFormat(1, "p_num_exported OUT INTEGER,", 1))

		sb.Append(pFormat(1, "p_list OUT OUTPUTCURSOR", 1))
		If signatureOnly Then
			sb.Append(pFormat(1, ");", 1))
			Return sb.ToString
		End If

		sb.Append(pFormat(1, ")", 1))
		sb.Append(pFormat(0, "IS", 1))
		'generated variables
		For Each titleColumnEntry In titleColumnLists
			sb.Append(pFormat(1, titleColumnEntry & " VARCHAR2(32676);", 1))
		Next
		For Each selectColumnEntry In selectColumnLists
			sb.Append(pFormat(1, selectColumnEntry & " VARCHAR2(32676);", 1))
		Next

		sb.Append(pFormat(1, "l_from_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_join_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_where_str VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_select VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_union VARCHAR2(32676);", 1))
		sb.Append(pFormat(1, "l_query_from VARCHAR2(32676);", 1))
		sb.Append(pFormat(0, "BEGIN", 1))

		sb.Append(pFormat(1, "-- Set up the title string from the column names.  Excel ", 1))
		sb.Append(pFormat(1, "-- will complain if the first column value is ID. So wrap", 1))
		sb.Append(pFormat(1, "-- the value with """".", 1))
		firstTitleColumn = True
		' With a caller title, the first chunk gets p_title_str followed by a carriage return and
		' the rest are emptied, so the generated header is replaced.
		For Each titleColumnEntry In titleColumnLists
			If firstTitleColumn Then
				sb.Append(pFormat(1, titleColumnEntry & " := p_title_str || chr(13);", 1))
				firstTitleColumn = False
			Else
				sb.Append(pFormat(1, titleColumnEntry & " := '';", 1))
			End If
		Next
		' Only when no title is passed do the chunk variables receive the generated title
		' expression.
		sb.Append(pFormat(1, "IF p_title_str IS NULL", 1))
		sb.Append(pFormat(1, "THEN", 1))
		For Each titleColumnEntry In titleColumnLists
			sb.Append(pFormat(2, titleColumnEntry & " := ", 1))
			titleContentPiece = CStr(titleColumnContent(titleColumnLists.IndexOf(titleColumnEntry)))
			sb.Append(pFormat(0, titleContentPiece, 1))
		Next
		titleColumnEntry = CStr(titleColumnLists(0))
		sb.Append(pFormat(1, "END IF;", 2))
		' The first title chunk is checked for a leading ID. If found, the text before the first
		' comma is wrapped in double quotes.
		sb.Append(pFormat(1, "IF SUBSTR(" & titleColumnEntry & ", 1, 2) = 'ID'", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, titleColumnEntry & " := ", 1))
		sb.Append(pFormat(3, "'""' || ", 1))
		sb.Append(pFormat(3, "SUBSTR(" & titleColumnEntry & ", 1, INSTR(" & titleColumnEntry & ", ',')-1) || ", 1))
		sb.Append(pFormat(3, "'""' || ", 1))
		sb.Append(pFormat(3, "SUBSTR(" & titleColumnEntry & ", INSTR(" & titleColumnEntry & ", ','), LENGTH(" & titleColumnEntry & ")); ", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the select string", 1))
		firstSelColumn = False
		For Each selectColumnEntry In selectColumnLists
			If firstSelColumn Then
				sb.Append(pFormat(1, selectColumnEntry & " := p_select_str || ' + chr(13)';", 1))
				firstSelColumn = False
			Else
				sb.Append(pFormat(1, selectColumnEntry & " := p_select_str;", 1))
			End If
		Next
		' Only when no select string is passed do the select chunks receive the generated
		' per-column expressions.
		sb.Append(pFormat(1, "IF p_select_str IS NULL", 1))
		sb.Append(pFormat(1, "THEN", 1))
		For Each selectColumnEntry In selectColumnLists
			sb.Append(pFormat(2, selectColumnEntry & " := ", 1))
			selectContentPiece = selectColumnContent(selectColumnLists.IndexOf(selectColumnEntry)) & ";"
			sb.Append(pFormat(0, selectContentPiece, 1))
		Next
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the from string (with table alias) and the join string", 1))
		' The FROM text, with the base alias and any LEFT OUTER JOINs, is stored as one quoted
		' literal.
		sb.Append(pFormat(1, "l_from_str := '" & fromString.Replace("'", "''") & "';", 2))
		sb.Append(pFormat(1, "l_join_str := p_join_str;", 1))
		sb.Append(pFormat(1, "IF p_join_str IS NULL", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_join_str := ' ';", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Set up the where string", 1))
		sb.Append(pFormat(1, "l_where_str := ", 0))
		sb.Append(pFormat(0, whereClause & ";", 1))
		sb.Append(pFormat(1, "IF p_where_str IS NOT NULL", 1))
		sb.Append(pFormat(1, "THEN", 1))
		sb.Append(pFormat(2, "l_where_str := l_where_str || " & whereSeparatorString & " || p_where_str;", 1))
		sb.Append(pFormat(1, "END IF;", 2))

		sb.Append(pFormat(1, "-- Construct the query string.  Append the result set with the title.", 1))
		sb.Append(pFormat(1, "l_query_select := ", 1))
		' With any date or string column, the header literal is wrapped in TO_NCHAR; otherwise it
		' is selected as a plain literal.
		If performFormatting Then
			sb.Append(pFormat(3, "'SELECT TO_NCHAR(''';", 1))
			sb.Append(pFormat(1, "l_query_union := ", 1))
			sb.Append(pFormat(3, "''') FROM DUAL UNION ALL ' ||", 1))
		Else
			sb.Append(pFormat(3, "'SELECT ''';", 1))
			sb.Append(pFormat(1, "l_query_union := ", 1))
			sb.Append(pFormat(3, "''' FROM DUAL UNION ALL ' ||", 1))
		End If
		sb.Append(pFormat(3, "'SELECT ';", 1))
		sb.Append(pFormat(1, "l_query_from := ", 1))
		sb.Append(pFormat(3, "' FROM ' || l_from_str || ' ' || l_join_str || ' ' ||", 1))
		sb.Append(pFormat(3, "l_where_str;", 2))

		'Now generate the query
		sb.Append(pFormat(1, "-- Run the query", 1))
		sb.Append(pFormat(1, "OPEN p_list", 1))
		sb.Append(pFormat(1, "FOR", 1))
		' The final statement joins the header select, the title chunks, the UNION ALL, the data
		' select chunks and FROM/join/where into one dynamic query for p_list.
		sb.Append(pFormat(1, "(l_query_select || " & Join(CType(titleColumnLists.ToArray(GetType(String)), String()), " || ") & " || l_query_union || " & Join(CType(selectColumnLists.ToArray(GetType(String)), String()), " || ") & "|| l_query_from);", 2))
		sb.Append(pFormat(0, "END;", 1))

		Return sb.ToString

	End Function
#End Region

	'Helper function used in creating SPROC parameters
	Private Function GetParameter(ByVal paramPrefix As String, ByVal columnName As String, ByVal paramSuffix As String, ByVal columnDbType As String, ByVal isOutput As Boolean) As String
		' Example: ("p_", "Order Id", "_out", "NUMBER", True) gives "p_Order_Id_out OUT NUMBER".
		' With an empty prefix the name is encoded instead of having spaces replaced. A Nothing
		' column name yields "".
		Dim returnString As String = ""
		If Not IsNothing(columnName) Then
			If paramPrefix = "" Then
				columnName = RDbAdapterUtils.EncodeIdentifier(columnName, AdapterMetaData.SQLAdapterType.Oracle)
			Else
				columnName = columnName.Replace(" ", "_")
			End If
			returnString = paramPrefix & columnName & paramSuffix
			If isOutput Then
				returnString = returnString & " OUT"
			End If
			returnString = returnString & " " & columnDbType
		End If

		Return returnString
	End Function

End Class
End Namespace
