' Builds SQL text for the Access, SQL Server, Oracle and MySQL adapter types from columns, tables,
' filters and plain values, and fills commands with parameters for inserts, updates and deletes.
' Low-level helpers (GetPrepend/GetAppend, CleanSQLIdentifier, EncodeIdentifier and the operand
' Encode overloads) supply quoting and literal text. Higher-level builders such as the column
' Encode, EncodeSQLInsert, EncodeSQLUpdate, EncodeCountQuery and EncodeDeleteQuery combine them
' through the Friend format-string constants. Parameter names come from GetSqlParameterPrefix plus
' GetSqlParameterName, keyed on each column's ColumnList index, so SQL text and parameter objects
' built in separate methods must use the same naming. Every member is Shared and no state is kept
' between calls; adapter exceptions and reader rows are also converted here.
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports System.Text
Imports System.Globalization

Namespace Data.SqlProvider
	''' <summary>
	'''  Contains methods used to convert column definitions, filters and other custom-made types to SQL query clauses.
	''' </summary>
	''' <remarks></remarks>
	Public Class RDbAdapterUtils
		''' <summary>
		''' Slots are the opening quote, the cleaned name and the closing quote; on SQL Server the
		''' name Order becomes [Order].
		''' </summary>
		Friend Const SQLIdentifier As String = "{0}{1}{2}"
		''' <summary>
		''' Owner and object name each get their own quotes, for example dbo and T on SQL Server
		''' give [dbo].[T].
		''' </summary>
		Friend Const SQLIdentifierWithOwner As String = "{0}{1}{2}.{3}{4}{5}"
		''' <summary>
		''' Joins a qualifier to a name with a dot: table alias and column in the column Encode,
		''' owner and table in the table Encode overloads.
		''' </summary>
		Friend Const SQLQualifiedIdentifier As String = "{0}.{1}"
		''' <summary>
		''' Generic function wrapper chosen by GetSQLQualifiedIdentifierWithOperator, so MAX and
		''' [T].[A] give MAX([T].[A]).
		''' </summary>
		Friend Const SQLQualifiedIdentifierWithOperator As String = "{0}({1})"
		''' <summary>
		''' Access form for the empty-string-to-null operation: {1} appears twice, so with IIF and X
		''' the result is IIF(X = '', null, X).
		''' </summary>
		Friend Const SQLQualifiedIdentifierWithAccessCaseOperator As String = "{0}({1} = '', null, {1})"
		''' <summary>
		''' Standard form for the same operation: with CASE and X it yields (CASE When X = '' Then
		''' null Else X End).
		''' </summary>
		Friend Const SQLQualifiedIdentifierWithStandardCaseOperator As String = "({0} When {1} = '' Then null Else {1} End)"
		''' <summary>
		''' Appends an output alias after an expression, e.g. SUM([T].[A]) AS [Total].
		''' </summary>
		Friend Const SQLIdentifierAliased As String = "{0} AS {1}"
		Friend Const SQLExpressionWithOperator As String = "{0}({1})"
		''' <summary>
		''' Table identifier followed by its alias, separated by a space; EncodeFromClause fills it.
		''' </summary>
		Friend Const SQLFromExpression As String = "{0} {1}"
		''' <summary>
		''' Marker table alias: when the alias info carries it, the column Encode skips the table
		''' qualifier and all operator wrapping and emits the bare quoted column. EncodeDeleteQuery
		''' sets it on its filter because its DELETE FROM text names the table with no alias.
		''' </summary>
		Friend Const SQLDoNotUseTableAlias As String = "_LANRODEX_DO_NOT_USE_TABLE_ALIAS_"

		''' <summary>
		''' Filled by GetColumnAlias with a running counter, e.g. index 3 gives COL_3.
		''' </summary>
		Protected Const SQLUniqueColumnAlias As String = "COL_{0}"
		''' <summary>
		''' Slots are table, column list, output clause (SQL Server OUTPUT INSERTED...), value list
		''' and returning clause (Oracle RETURNING ... INTO ...). The output clause sits between the
		''' column list and VALUES, and the returning clause comes last.
		''' </summary>
		Friend Const SQLInsertExpression As String = "INSERT INTO {0} ({1}) {2} VALUES({3}) {4}"
		''' <summary>
		''' Used by EncodeSQLInsert only for SQL Server when no column made it into the statement;
		''' the output and returning clauses keep their slots.
		''' </summary>
		Friend Const SQLInsertDefaultsExpression As String = "INSERT INTO {0} {1} DEFAULT VALUES {2}"
		'+Parameter 0 - Table name
		'+Parameter 1 - Concatenation of fields to be updated
		'+Parameter 2 - List of primary keys to use.
		Friend Const SQLUpdateExpression As String = "UPDATE {0} SET {1} WHERE {2}"
		'+Parameter 0 - Table name
		'+Parameter 1 - WHERE clause - optional. If doesn't exist use empty string.
		Friend Const SQLDeleteExpression As String = "DELETE FROM {0} {1}"
		'+Parameter 0 - FROM clause 
		'+Parameter 1 - WHERE clause - optional. If doesn't exist use empty string.
		Friend Const SQLCountQueryExpression As String = "  SELECT COUNT(*) FROM {0} {1} "
		''' <summary>
		''' Counts distinct rows by wrapping SELECT DISTINCT in a derived table; {3} is the alias
		''' that the derived table needs.
		''' </summary>
		Friend Const SQLDistinctCountQueryExpression As String = " SELECT COUNT(*) FROM ( SELECT DISTINCT {0} FROM {1} {2} ) {3} "

		Friend Const SQLGeneralOnePassRecordValuesQueryExpression As String = "SELECT {0} {1} FROM {2} {3} {4} {5}"
		''' <summary>
		''' Combines two queries with UNION, which removes duplicate rows, and selects {0} from the
		''' result under alias {3}.
		''' </summary>
		Friend Const SQLGeneralRecordValuesUnionQuery As String = "SELECT {0} FROM ( {1} UNION {2} ) {3}"
		'+Parameter 0 - Select clause 
		'+Parameter 1 - Selected columns aliases or '.*' for all columns
		'+Parameter 2 - Query constructed by the inner count query.
		'+Parameter 3 - Query subquery alias - optional. If doesn't exist use empty string.
		'+Parameter 4 - Where clause - optional. If doesn't exist use empty string.
		'+Parameter 5 - Order clause 
		Friend Const SQLGeneralSubRecordValuesQuery As String = "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}"
		''' <summary>
		''' Sub-record query with a TOP ({0}) row limit; the {1} slot sits between TOP(...) and the
		''' select list.
		''' </summary>
		Friend Const SQLCEGeneralSubRecordValuesQuery As String = "SELECT TOP ({0}){1} {2} FROM ( {3} ) {4} {5} {6}"

		Public Shared ReadOnly MAX_INITIAL_RESULTLIST_ALLOCATION As Integer = 10000

		''' <summary>
		''' Closing identifier quote per adapter; it must pair with GetPrepend. Access and SQL
		''' Server share brackets, Oracle uses a double quote and MySQL a backtick. The Other type
		''' throws NotImplementedException, so every identifier-encoding path in this class fails
		''' for it.
		''' </summary>
		Public Shared Function GetAppend(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access, AdapterMetaData.SQLAdapterType.SQLServer
					Return "]"
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return """"
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "`"
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Returns True only when the working selection has statistics operations, the requested
		''' selection has none, and every working column with no operation is present in the
		''' GroupBy. Example: working {Region, SUM(Amount)}, requested {Region, Amount} and GROUP BY
		''' Region give True. Dropping Region from the GroupBy gives False. A working selection made
		''' only of aggregates returns True without consulting gBy.
		''' </summary>
		Public Shared Function IsFromDataSource(ByVal finalWorkingSelection As SqlBuilderColumnSelection, _
				ByVal finalRequestedSelection As SqlBuilderColumnSelection, _
				ByVal gBy As GroupBy) As Boolean
			'query is not a grouping query
			If Not finalWorkingSelection.IsHasStatisticsOperations() Then
				' No aggregate in the working selection means this cannot be a grouping query.
				Return False
			End If

			'query is a grouping query
			'outputs cannot have a statistic operation
			If finalRequestedSelection.IsHasStatisticsOperations() Then ' continue to inspect requested output
				' The requested output must be free of aggregates for the grouped working
				' selection to stand in for it.
				Return False
			End If

			'final shaped output to be used in SQL query does not have a statistics selected when working selection have it
			'Possibly this is a grouping query
			Dim nonStatColumns As New List(Of SqlBuilderColumnOperation)
			' Only columns whose operation is None are gathered; columns carrying any other
			' operation, including Upper, Lower or Negate, are not checked against the GroupBy.
			For Each colSel As SqlBuilderColumnOperation In finalWorkingSelection.Items
				If colSel.Operation = SqlBuilderColumnOperation.OperationType.None Then
					nonStatColumns.Add( colSel )
				End If
			Next
			' Plain columns exist, so they must all be grouped; a missing or empty GroupBy cannot
			' cover them.
			If (nonStatColumns.Count > 0) Then ' continue to inspect requested output
				Dim inBy As Boolean
				If (gBy Is Nothing OrElse gBy.Items Is Nothing OrElse gBy.Items.Length = 0) Then
					Return False
				End If
				For Each nonStatCol As SqlBuilderColumnOperation In nonStatColumns
					inBy = False
					' The first plain column not found by GetColumn ends the search with False.
					If (gBy.GetColumn( nonStatCol.Column ) Is Nothing) Then
						Return False
					End If
				Next
			End If
			' Reached when every plain column is grouped, or when there were no plain columns at
			' all.
			Return True
		End Function

		''' <summary>
		''' Opening identifier quote, matched with GetAppend; for Oracle and MySQL the opening and
		''' closing characters are the same.
		''' </summary>
		Public Shared Function GetPrepend(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access, AdapterMetaData.SQLAdapterType.SQLServer
					Return "["
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return """"
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "`"
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Maps an operation to the SQL function word that the column Encode and
		''' ToCaseInsensitiveSql put in front of a parenthesised operand. Access gets LCASE, UCASE
		''' and IIF where the others get LOWER, UPPER and CASE. Unknown operations throw
		''' ArgumentException.
		''' </summary>
		Public Shared Function Encode(ByVal operation As SqlBuilderColumnOperation.OperationType, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case operation
				Case SqlBuilderColumnOperation.OperationType.Average
					Return "AVG"
				Case SqlBuilderColumnOperation.OperationType.Count
					Return "COUNT"

				Case SqlBuilderColumnOperation.OperationType.Lower
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							Return "LCASE"
						Case Else
							Return "LOWER"
					End Select

				Case SqlBuilderColumnOperation.OperationType.Max
					Return "MAX"
				Case SqlBuilderColumnOperation.OperationType.Min
					Return "MIN"
				' Empty text, so wrapped in the generic template it would give just (x); the
				' column Encode handles None before reaching this.
				Case SqlBuilderColumnOperation.OperationType.None
					Return ""
				Case SqlBuilderColumnOperation.OperationType.Sum
					Return "SUM"

				Case SqlBuilderColumnOperation.OperationType.Upper
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							Return "UCASE"
						Case Else
							Return "UPPER"
					End Select

				' Used as the prefix of the generic "{0}({1})" template, so negating [T].[A]
				' yields -1 * ([T].[A]).
				Case SqlBuilderColumnOperation.OperationType.Negate
					Return "-1 * "

				' These two words are the exact keys GetSQLQualifiedIdentifierWithOperator looks
				' for to pick the IIF or CASE template, so they must stay in step.
				Case SqlBuilderColumnOperation.OperationType.EmptyStrToNull
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							Return "IIF"
						Case Else
							Return "CASE"
					End Select

				Case Else
					Throw New System.ArgumentException("operation")
			End Select
		End Function

		''' <summary>
		''' True for the five aggregates and also for Upper and Lower; Negate, EmptyStrToNull and
		''' None give False.
		''' </summary>
		Public Shared Function IsGroupOpertaion(ByVal operation As SqlBuilderColumnOperation.OperationType) As Boolean
			Select Case operation
				Case SqlBuilderColumnOperation.OperationType.Average, _
						SqlBuilderColumnOperation.OperationType.Count, _
						SqlBuilderColumnOperation.OperationType.Max, _
						SqlBuilderColumnOperation.OperationType.Min, _
						SqlBuilderColumnOperation.OperationType.Sum, _
						SqlBuilderColumnOperation.OperationType.Upper, _
						SqlBuilderColumnOperation.OperationType.Lower
					Return True
				Case Else
					Return False
			End Select
		End Function

		''' <summary>
		''' Wraps the cleaned name in the adapter's quotes: a]b on SQL Server becomes [a]]b], while
		''' on MySQL Name becomes `Name`.
		''' </summary>
		Public Shared Function EncodeIdentifier(ByVal name As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Return String.Format(SQLIdentifier, GetPrepend(adapterType), CleanSQLIdentifier(name, adapterType), GetAppend(adapterType))
		End Function

		''' <summary>
		''' A Nothing or zero-length owner falls back to the single-name form. A whitespace-only
		''' owner has Length &gt; 0, so it still produces an owner part.
		''' </summary>
		Public Shared Function EncodeIdentifier(ByVal owner As String, ByVal name As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			If IsNothing(owner) OrElse owner.Length <= 0 Then
				Return EncodeIdentifier(name, adapterType)
			End If
			Return String.Format(SQLIdentifierWithOwner, GetPrepend(adapterType), CleanSQLIdentifier(owner, adapterType), GetAppend(adapterType), GetPrepend(adapterType), CleanSQLIdentifier(name, adapterType), GetAppend(adapterType))
		End Function

		''' <summary>
		''' SQL Server and Access double every closing bracket, so a name containing ] cannot end
		''' the bracketed identifier early. Oracle and MySQL names are returned unchanged, and Other
		''' throws.
		''' </summary>
		Public Shared Function CleanSQLIdentifier(ByVal name As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Access
					'+ Escape the SQLServer "]" character in the input name.
					Return name.Replace("]", "]]")
				Case AdapterMetaData.SQLAdapterType.Oracle
					'+ Currently the Oracle provider does not clean the SQL identifiers. Therefore, for Oracle, to avoid 
					'+ the Oracle identifier limitations of 30 characters in length, the input name should be shortened
					'+ at the place where we have all the required information to do so correctly (i.e. in the code where
					'+ the table or column names are created.
					Return name
				Case AdapterMetaData.SQLAdapterType.MySQL
					'+ Currently the MySQL provider does not clean the SQL identifiers.
					Return name
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Runs the bracket escaping first and then, for SQL Server and Access, doubles single
		''' quotes. For example O'Neil] becomes O''Neil]], which fits inside a single-quoted SQL
		''' string literal.
		''' </summary>
		Public Shared Function CleanSQLIdentifierForStoredProcedure( _
				ByVal name As String, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType _
			) As String

			Dim escapedName As String = _
				RDbAdapterUtils.CleanSQLIdentifier(name, adapterType)

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Access
					Return escapedName.Replace("'", "''")

				Case AdapterMetaData.SQLAdapterType.Oracle

					Return escapedName

				Case AdapterMetaData.SQLAdapterType.MySQL

					Return escapedName

				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Same quoting as EncodeIdentifier but with the stored-procedure cleaning; a'b on SQL
		''' Server becomes [a''b].
		''' </summary>
		Public Shared Function EncodeIdentifierForStoredProcedure( _
				ByVal name As String, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType _
			) As String

			Return String.Format( _
				SQLIdentifier, _
				GetPrepend(adapterType), _
				CleanSQLIdentifierForStoredProcedure(name, adapterType), _
				GetAppend(adapterType))
		End Function

		''' <summary>
		''' Builds the select-list text for one column. It picks the column part (alias or
		''' InternalName) and qualifies it with a table alias unless the marker alias is set. It
		''' then applies any Oracle type cast, the operation, DISTINCT and Oracle AVG rounding, and
		''' appends the output alias. Example on SQL Server: InternalName Amount, PhysicalTableAlias
		''' T, operation Sum and output alias Total give SUM([T].[Amount]) AS [Total].
		''' </summary>
		Public Shared Function Encode(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal operation As SqlBuilderColumnOperation.OperationType, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Dim identifier As String = ""
			Dim identifierColumn As String

			' A non-blank CurrentColumnAlias replaces the column's InternalName as the column
			' part.
			If Not aliasInfo Is Nothing AndAlso Not aliasInfo.CurrentColumnAlias Is Nothing AndAlso aliasInfo.CurrentColumnAlias.Trim <> "" Then
				identifierColumn = EncodeIdentifier(aliasInfo.CurrentColumnAlias, adapterType)
			Else
				identifierColumn = EncodeIdentifier(col.InternalName, adapterType)
			End If
			identifier = identifierColumn

			' With no alias info at all the column is still qualified, using its
			' PhysicalTableAlias; only the marker alias suppresses qualification and operators.
			If (aliasInfo Is Nothing OrElse aliasInfo.CurrentTableAlias <> SQLDoNotUseTableAlias) Then
				Dim identifierTable As String
				If Not aliasInfo Is Nothing AndAlso Not aliasInfo.CurrentTableAlias Is Nothing AndAlso aliasInfo.CurrentTableAlias.Trim <> "" Then
					identifierTable = EncodeIdentifier(aliasInfo.CurrentTableAlias, adapterType)
				Else
					identifierTable = EncodeIdentifier(col.PhysicalTableAlias, adapterType)
				End If

				Dim convertedQualifiedIdentifier As String = Nothing
				Dim qualifiedIdentifier As String = Nothing

				' COUNT over a Star column: the format string "*" has no placeholders, so it
				' returns "*" and the result is COUNT(*). No type cast or DISTINCT applies in this
				' branch.
				If (col.ColumnType = BaseColumn.ColumnTypes.Star AndAlso operation = SqlBuilderColumnOperation.OperationType.Count) Then
					qualifiedIdentifier = String.Format("*", identifierTable, identifierColumn)
					Dim opStr As String = Encode(operation, adapterType)
					Dim encodeString As String = GetSQLQualifiedIdentifierWithOperator(opStr)
					If Not IsNothing(convertedQualifiedIdentifier) Then
						identifier = convertedQualifiedIdentifier
					Else
						identifier = qualifiedIdentifier
					End If
					identifier = String.Format(encodeString, opStr, identifier)
				Else
					' Non-Nothing only for Oracle BINARY_FLOAT, BINARY_DOUBLE and XMLTYPE. With
					' includeTableName True the string has table and column slots, e.g.
					' CAST("T"."F" AS NUMBER).
					Dim convertColTypeString As String = GetColumnTypeConversionFormatString( _
								col.DbDataType, _
								True, _
								True, _
								adapterType)

					If Not IsNothing(convertColTypeString) Then
						convertedQualifiedIdentifier = String.Format(convertColTypeString, identifierTable, identifierColumn)
					End If

					qualifiedIdentifier = String.Format(SQLQualifiedIdentifier, identifierTable, identifierColumn)

					' Without an operation, a column alias forces the plain qualified name and
					' skips the cast; otherwise the cast form is used when present.
					If operation = SqlBuilderColumnOperation.OperationType.None Then
						If Not (aliasInfo Is Nothing) AndAlso Not aliasInfo.CurrentColumnAlias Is Nothing AndAlso aliasInfo.CurrentColumnAlias.Trim() <> "" Then
							identifier = qualifiedIdentifier
						ElseIf Not IsNothing(convertedQualifiedIdentifier) Then
							identifier = convertedQualifiedIdentifier
						Else
							identifier = qualifiedIdentifier
						End If
					Else
						' The function word also selects the template, so EmptyStrToNull on SQL
						' Server gives the CASE form and on Access the IIF form.
						Dim opStr As String = Encode(operation, adapterType)
						Dim encodeString As String = GetSQLQualifiedIdentifierWithOperator(opStr)

						If Not IsNothing(convertedQualifiedIdentifier) Then
							identifier = convertedQualifiedIdentifier
						Else
							identifier = qualifiedIdentifier
						End If
						' DISTINCT goes inside the parentheses, giving COUNT(DISTINCT [T].[Id]).
						If col.SetDistinct Then
							identifier = "DISTINCT " & identifier
						End If
						identifier = String.Format(encodeString, opStr, identifier)

						' Oracle averages are wrapped, e.g. ROUND(AVG("T"."P"), 5), limiting the
						' result to five decimal places.
						If (adapterType = AdapterMetaData.SQLAdapterType.Oracle And operation = SqlBuilderColumnOperation.OperationType.Average) Then
							identifier = "ROUND(" & identifier & ", 5)"
						End If
					End If
				End If
			End If

			'+ Add column aliases only if requested 
			If (Not (aliasInfo Is Nothing) AndAlso Not aliasInfo.ColumnOutputAlias Is Nothing AndAlso aliasInfo.ColumnOutputAlias.Trim() <> "") Then
				' The output alias is added last, after all wrapping, and also when the marker
				' alias left a bare column.
				identifier = String.Format(SQLIdentifierAliased, identifier, EncodeIdentifier(aliasInfo.ColumnOutputAlias, adapterType))
			End If
			Return identifier
		End Function

		''' <summary>
		''' Encodes each of owner and name only when non-blank, then joins them with a dot, e.g. dbo
		''' and Orders give [dbo].[Orders]. FindTableName starts as "" rather than Nothing, so the
		''' IsNothing test on it passes in every case and the choice rests on the owner. With no
		''' owner the result is just the encoded name, or "" when the name is blank too.
		''' </summary>
		Public Shared Function Encode(ByVal tableDef As TableDefinition, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Dim FindString As String = ""
			Dim FindTableOwner As String = Nothing
			If Not tableDef Is Nothing AndAlso Not tableDef.Owner Is Nothing AndAlso tableDef.Owner.Trim() <> "" Then
				FindTableOwner = EncodeIdentifier(tableDef.Owner, adapterType)
			End If

			Dim FindTableName As String = ""
			If Not tableDef Is Nothing AndAlso Not tableDef.Name Is Nothing AndAlso tableDef.Name.Trim() <> "" Then
				FindTableName = EncodeIdentifier(tableDef.Name, adapterType)
			End If

			If IsNothing(FindTableOwner) AndAlso Not IsNothing(FindTableName) Then
				FindString = FindTableName
			ElseIf Not IsNothing(FindTableOwner) AndAlso Not IsNothing(FindTableName) Then
				FindString = String.Format(SQLQualifiedIdentifier, FindTableOwner, FindTableName)
			End If

			Return FindString

		End Function

		''' <summary>
		''' Same as the TableDefinition overload but from strings. VB string comparison treats
		''' Nothing as equal to "", so a Nothing owner or table name fails the first test and Trim
		''' is never called on it.
		''' </summary>
		Public Shared Function Encode(ByVal owner As String, ByVal tableName As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Dim FindString As String = ""
			Dim FindTableOwner As String = Nothing
			If owner <> "" AndAlso owner.Trim() <> "" Then
				FindTableOwner = EncodeIdentifier(owner, adapterType)
			End If

			Dim FindTableName As String = ""
			If tableName <> "" AndAlso tableName.Trim() <> "" Then
				FindTableName = EncodeIdentifier(tableName, adapterType)
			End If

			If IsNothing(FindTableOwner) AndAlso Not IsNothing(FindTableName) Then
				FindString = FindTableName
			ElseIf Not IsNothing(FindTableOwner) AndAlso Not IsNothing(FindTableName) Then
				FindString = String.Format(SQLQualifiedIdentifier, FindTableOwner, FindTableName)
			End If

			Return FindString

		End Function

		''' <summary>
		''' Date-to-text function name per adapter; Oracle and MySQL get an empty name and Other
		''' throws.
		''' </summary>
		Public Shared Function GetDateToStringFunction(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return "FORMAT"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return "CONVERT"
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return ""
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return ""
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Text-to-date function name; ConvertStringToDateSQL builds calls with it and
		''' IsDateConversionExpression recognises them by the same name, so both change together.
		''' </summary>
		Public Shared Function GetStringToDateFunction(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return "CDATE"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return "CONVERT"
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return "TO_DATE"
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "STR_TO_DATE"
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Wraps already formatted date text in the adapter's conversion call, e.g.
		''' CONVERT(DateTime, 'v', 21) on SQL Server or TO_DATE('v','YYYY-MM-DD HH24:MI:SS') on
		''' Oracle. The value is placed between quotes without escaping, so callers pass text
		''' produced by Encode(Date). Only SQL Server reacts to timeOnly, switching the target type
		''' to Time.
		''' </summary>
		Public Shared Function ConvertStringToDateSQL(ByVal finalValue As String, ByVal adapterType As AdapterMetaData.SQLAdapterType, ByVal timeOnly As Boolean) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return String.Format("{0}('{1}')", _
						GetStringToDateFunction(adapterType), _
						finalValue)

				Case AdapterMetaData.SQLAdapterType.SQLServer

					' The style number from GetSQLFormatSpecifier is passed unquoted as CONVERT's
					' third argument.
					If timeOnly Then
						Return String.Format("{0}(Time, '{1}', {2})", _
						GetStringToDateFunction(adapterType), _
						finalValue, _
						GetSQLFormatSpecifier(adapterType))
					Else
						Return String.Format("{0}(DateTime, '{1}', {2})", _
						GetStringToDateFunction(adapterType), _
						finalValue, _
						GetSQLFormatSpecifier(adapterType))
					End If

				Case AdapterMetaData.SQLAdapterType.Oracle
					Return String.Format("{0}('{1}','{2}')", _
						GetStringToDateFunction(adapterType), _
						finalValue, _
						GetSQLFormatSpecifier(adapterType))

				Case AdapterMetaData.SQLAdapterType.MySQL
					Return String.Format("{0}('{1}','{2}')", _
						GetStringToDateFunction(adapterType), _
						finalValue, _
						GetSQLFormatSpecifier(adapterType))
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		''' <summary>
		''' Checks for the text-to-date function name followed by "(" case-insensitively. On SQL
		''' Server any CONVERT( expression matches, whatever its target type. Nothing or blank input
		''' gives False.
		''' </summary>
		Public Shared Function IsDateConversionExpression(ByVal sqlExpression As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As Boolean
			If (sqlExpression Is Nothing OrElse sqlExpression.Trim() = "") Then
				Return False
			End If

			Dim dateToStringPrefix As String = String.Concat( _
					GetStringToDateFunction(adapterType), _
					"(")

			Return sqlExpression.StartsWith(dateToStringPrefix, StringComparison.InvariantCultureIgnoreCase)
		End Function

		''' <summary>
		''' .NET format strings used to render Date values before conversion. SQL Server keeps
		''' milliseconds, which matches style 21, while the others stop at seconds; Other and
		''' unknown types get "".
		''' </summary>
		Public Shared Function GetOdbcCanonicalDateFormatSpecifier(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access, _
					AdapterMetaData.SQLAdapterType.Oracle, _
					AdapterMetaData.SQLAdapterType.MySQL

					Return "yyyy-MM-dd HH:mm:ss"

				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return "yyyy-MM-dd HH:mm:ss.fff"

				Case AdapterMetaData.SQLAdapterType.Other
					' do some default
					Return ""

				Case Else
					Return ""

			End Select
		End Function

		''' <summary>
		''' Database-side counterpart of the .NET format above. SQL Server uses the style number 21,
		''' and Oracle and MySQL use their own pattern syntax for the same layout. The Access entry
		''' is not used by ConvertStringToDateSQL, whose Access call takes a single argument.
		''' </summary>
		Public Shared Function GetSQLFormatSpecifier(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return "yyyy-MM-dd HH:mm:ss"

				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return "21"

				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "%Y-%m-%d %H:%i:%s"

				Case AdapterMetaData.SQLAdapterType.Oracle
					Return "YYYY-MM-DD HH24:MI:SS"

				Case AdapterMetaData.SQLAdapterType.Other
					' do some default
					Return ""

				Case Else
					Return ""

			End Select
		End Function


		''' <summary>
		''' Makes the given SQL expression command case-insensitive.
		''' </summary>
		''' <param name="sqlExpression">The expression to be converted.</param>
		''' <param name="adapterType">The database adapter type.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function ToCaseInsensitiveSql(ByVal sqlExpression As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			' Nothing is rejected outright, while an empty string fails the length check below.
			If (IsNothing(sqlExpression)) Then
				Throw New ArgumentNullException("sqlExpression")
			End If

			If (Len(sqlExpression) < 1) Then
				Throw New ArgumentOutOfRangeException("sqlExpression", sqlExpression, Nothing)
			End If

			' Only the inspected copy is changed; the result either returns sqlExpression
			' untouched or wraps the original in the upper-case function. For example [T].[Name]
			' becomes UPPER([T].[Name]), or UCASE(...) on Access.
			Dim canonicalSql As String = sqlExpression

			' One pair of outer parentheses is removed so a parenthesised literal such as ('abc')
			' is inspected as 'abc'.
			If (canonicalSql.StartsWith("(", StringComparison.InvariantCulture) _
					AndAlso canonicalSql.EndsWith(")", StringComparison.InvariantCulture)) Then
				canonicalSql = canonicalSql.Substring(1, canonicalSql.Length() - 2)
			End If

			'+The Operations Upper(..) and Lower(..) should not be invoked on the filter 
			'+values if the values are Empty or Null. Including this more refined filter condition.
			If (StringUtils.InvariantUCase(canonicalSql) = "NULL" _
					OrElse canonicalSql.Equals("N''") _
					OrElse canonicalSql.Equals("''") _
					OrElse IsNumeric(canonicalSql) _
					OrElse IsDateConversionExpression(canonicalSql, adapterType)) Then
				'+ The values is NULL
				Return sqlExpression
			ElseIf (canonicalSql.StartsWith("N'", StringComparison.InvariantCulture) _
					AndAlso canonicalSql.EndsWith("'", StringComparison.InvariantCulture)) Then
				' Substring(2, Length - 3) drops the leading N' and the trailing quote, so
				' N'12-34' is inspected as 12-34. When lower- and upper-casing give the same text
				' there is nothing to fold, and the literal is returned as is.
				Dim untypedCanonicalSql As String _
						= canonicalSql.Substring(2, canonicalSql.Length() - 3)

				If (String.Equals(StringUtils.InvariantLCase(untypedCanonicalSql), StringUtils.InvariantUCase(untypedCanonicalSql))) Then
					Return sqlExpression
				End If
			ElseIf (canonicalSql.StartsWith("0x", StringComparison.InvariantCulture)) Then
				' Hexadecimal literals are returned unwrapped.
				Return sqlExpression
			ElseIf (canonicalSql.StartsWith("'", StringComparison.InvariantCulture) _
					AndAlso (sqlExpression.EndsWith("'")) _
					AndAlso String.Equals(StringUtils.InvariantLCase(canonicalSql), StringUtils.InvariantUCase(canonicalSql))) Then
				' A quoted literal with no letters that change case, such as '2024' or '#', is
				' returned unwrapped. The comparison is made on the whole literal including its
				' quotes.
				Return sqlExpression
			End If

			'+ Return the original expression converted to upper.
			Return String.Format( _
				"{0}({1})", _
				Encode(SqlBuilderColumnOperation.OperationType.Upper, adapterType), _
				sqlExpression)

		End Function

		''' <summary>
		''' Len of Nothing is 0, so both Nothing and "" become the unquoted keyword NULL. Otherwise
		''' single quotes are doubled, so O'Neil becomes 'O''Neil', and SQL Server may add the N
		''' prefix.
		''' </summary>
		Public Shared Function Encode(ByVal operand As String, ByVal encodeAsUnicode As Boolean, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			If Len(operand) < 1 Then
				Return "NULL"
			End If

			Dim encodedOperand As String = "'" & operand.Replace("'", "''") & "'"

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer
					If encodeAsUnicode Then
						encodedOperand = "N" & encodedOperand
					End If

					' Line breaks are cut out of the literal and rejoined with CHAR calls. For
					' example a CrLf b (Unicode) gives N'a'+CHAR(13)+CHAR(10)+N'b'. vbCrLf is
					' replaced first so a pair becomes one CHAR(13)+CHAR(10) step instead of two
					' separate pieces.
					If encodedOperand.IndexOfAny(vbCrLf.ToCharArray) >= 0 Then
						'+ Construct the SQL expression so that new lines are generated with CHAR(13) and CHAR(10).
						If encodeAsUnicode Then
							encodedOperand = encodedOperand.Replace(vbCrLf, "'+CHAR(13)+CHAR(10)+N'")
							encodedOperand = encodedOperand.Replace(vbCr, "'+CHAR(13)+N'")
							encodedOperand = encodedOperand.Replace(vbLf, "'+CHAR(10)+N'")
						Else
							encodedOperand = encodedOperand.Replace(vbCrLf, "'+CHAR(13)+CHAR(10)+'")
							encodedOperand = encodedOperand.Replace(vbCr, "'+CHAR(13)+'")
							encodedOperand = encodedOperand.Replace(vbLf, "'+CHAR(10)+'")
						End If
						' A leading break leaves an empty N'' piece followed by +, and a trailing
						' break leaves +N''; both are trimmed. The non-Unicode form is not
						' trimmed, and its empty '' pieces add nothing to the concatenation.
						If encodedOperand.StartsWith("N''+", StringComparison.InvariantCulture) Then
							encodedOperand = encodedOperand.Substring("N''+".Length)
						End If
						If encodedOperand.EndsWith("+N''", StringComparison.InvariantCulture) Then
							encodedOperand = encodedOperand.Substring(0, encodedOperand.Length - "+N''".Length)
						End If
					End If

				' These adapters keep the plain quoted literal; line breaks stay inside it and
				' encodeAsUnicode is ignored.
				Case AdapterMetaData.SQLAdapterType.Access, _
					AdapterMetaData.SQLAdapterType.Oracle, _
					AdapterMetaData.SQLAdapterType.MySQL, _
					AdapterMetaData.SQLAdapterType.Other

				Case Else
					Throw New System.ArgumentException("adapterType")
			End Select

			Return encodedOperand
		End Function

		''' <summary>
		''' Formats the date with the adapter's canonical .NET pattern in the invariant culture,
		''' then wraps it with ConvertStringToDateSQL.
		''' </summary>
		Public Shared Function Encode(ByVal operand As Date, ByVal adapterType As AdapterMetaData.SQLAdapterType, Optional ByVal timeOnly As Boolean = False) As String

			Const OLE_MIN_DATE_STRING As String = "0001-01-01 00:00:00.000"
			Const OLE_MINDATE_VAR As String = "1753-01-01 00:00:00.000"

			Dim finalValue As String
			Dim canonicalDateFormat As String = GetOdbcCanonicalDateFormatSpecifier(adapterType)

			finalValue = operand.ToString(canonicalDateFormat, CultureInfo.InvariantCulture)

			' Only the SQL Server pattern ends in .fff, so only there does Date.MinValue render as
			' OLE_MIN_DATE_STRING and get swapped for OLE_MINDATE_VAR. For the other adapters the
			' minimum date text has no milliseconds and passes through unchanged.
			If (finalValue = OLE_MIN_DATE_STRING) Then
				finalValue = OLE_MINDATE_VAR
			End If

			Return ConvertStringToDateSQL(finalValue, adapterType, timeOnly)
		End Function

		''' <summary>
		''' Invariant-culture digits; the adapter type does not affect the result.
		''' </summary>
		Public Shared Function Encode(ByVal operand As Int64, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Return operand.ToString(CultureInfo.InvariantCulture)
		End Function

		''' <summary>
		''' NaN becomes NULL; other values use the round-trip "R" format in the invariant culture,
		''' so a decimal point is used whatever the thread culture.
		''' </summary>
		Public Shared Function Encode(ByVal operand As Double, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			If Double.IsNaN(operand) Then
				Return "NULL"
			End If

			'+ ensure that when converting the Double to a string, there will
			'+ be no loss of precision. Format Option R should guarantee that.
			Return operand.ToString("R", CultureInfo.InvariantCulture)
		End Function

		''' <summary>
		''' The custom pattern allows up to 30 fractional digits and drops trailing zeros, with no
		''' grouping or exponent, e.g. 1.500 gives 1.5 and 0.0 gives 0.
		''' </summary>
		Public Shared Function Encode(ByVal operand As Decimal, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			'+ ensure that when converting the Decimal to a string, there will
			'+ be no loss of precision.
			Return operand.ToString("0.##############################", CultureInfo.InvariantCulture)
		End Function

		''' <summary>
		''' Binary data is rendered by BinaryColumn.ToHexString; the adapter type is not consulted.
		''' </summary>
		Public Shared Function Encode(ByVal operand As Byte(), ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Return BinaryColumn.ToHexString(operand)
		End Function

		''' <summary>
		''' Uses Guid.ToByteArray, whose byte order differs from the Guid's string form in the first
		''' three groups, so the hex text does not read like the usual Guid string.
		''' </summary>
		Public Shared Function Encode(ByVal operand As System.Guid, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Return Encode(operand.ToByteArray(), adapterType)
		End Function

		''' <summary>
		''' With bEncodeOperand the raw text has its LIKE wildcards escaped in place: Access
		''' brackets them, e.g. a_b becomes a[_]b, and the others prefix a backslash, e.g. 50%_a\b
		''' becomes 50\%\_a\\b. Otherwise the operand is treated as an SQL expression and wrapped in
		''' nested Replace(...) calls. Text with no special character comes back unchanged either
		''' way.
		''' </summary>
		Public Shared Function EscapeLikeExpression(ByVal operand As String, ByVal bEncodeOperand As Boolean, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Dim escaped As String = operand
			Dim bEscapingRequired As Boolean = False

			'+ Test if the escape of any special character is necessary.
			If bEncodeOperand Then
				If adapterType = AdapterMetaData.SQLAdapterType.Access Then
					' Access also checks for [, which opens a character list in its LIKE patterns;
					' the other adapters do not check for it in this branch.
					If operand.IndexOfAny("\_%[".ToCharArray) >= 0 Then
						bEscapingRequired = True
					End If
				Else
					If operand.IndexOfAny("\_%".ToCharArray) >= 0 Then
						bEscapingRequired = True
					End If
				End If

				'+ Escaping is necessary. 
				If bEscapingRequired Then
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							'+ MsAccess escaping requires '\' character be preceeded
							'+ by another bakslash (there is no escape character - i.e. ESC)
							'+ and the ODBC underscore and percent characters to be bracketed
							'+ by an bracket
							escaped = operand.Replace(
								"[",
								"[[]")

							escaped = escaped.Replace(
								"\",
								"[\]")

							escaped = escaped.Replace(
								"_",
								"[_]")

							escaped = escaped.Replace(
								"%",
								"[%]")

						Case AdapterMetaData.SQLAdapterType.SQLServer, _
							AdapterMetaData.SQLAdapterType.Oracle, _
							AdapterMetaData.SQLAdapterType.MySQL, _
							AdapterMetaData.SQLAdapterType.Other

							'+ the ODBC wildcard characters must be preceeded by the ODBC
							'+ escape character (i.e. '\') 
							'+ See http://msdn2.microsoft.com/en-us/library/ms711683.aspx
							escaped = operand.Replace(
								"\",
								"\\")

							escaped = escaped.Replace(
								"_",
								"\_")

							escaped = escaped.Replace(
								"%",
								"\%")

						Case Else
							Throw New System.ArgumentException("adapterType")
					End Select
				End If

				Return escaped
			End If

			''+ currently not used. The operand should be encoded in all cases, so the above if statement
			''+ will always be TRUE, hence the escape wildcard characters code below (bEncodeOperand=False)
			''+ will never be executed; unless is conditioned with bEncodeOperand=False at the call place.
			''+ If used, the reasoning from the code above should be reviewed.

			'+ Test if the escape of any special character is necessary.
			If operand.IndexOfAny("\[_%".ToCharArray) >= 0 Then
				bEscapingRequired = True
			End If

			'+ Operand has to be escaped. 
			If bEscapingRequired Then
				Dim internalOperand2 As String = operand

				Select Case adapterType
					' Access has no Replace wrapping here, so escaped keeps the operand unchanged.
					Case AdapterMetaData.SQLAdapterType.Access


					Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Oracle, AdapterMetaData.SQLAdapterType.Other
						'+ The Replace function (Replace(value, existing, new)) is proper for Access, SQLServer and Oracle. The MySql is different.
						'+ Replace(...) supports replacing a back-slash with an escaped back-slash. Therefore, a back-slash is the escape character .
						If (operand.IndexOf("\") >= 0) Then
							' Each Replace wraps the previous result, so an operand containing _
							' and % becomes Replace(Replace(x, '_', '\_'), '%', '\%').
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'\'", _
																   "'\\'")
						End If

						If (operand.IndexOf("[") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																	internalOperand2, _
																	"'['", _
																	"'\['")
						End If

						If (operand.IndexOf("_") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'_'", _
																   "'\_'")
						End If

						If (operand.IndexOf("%") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'%'", _
																   "'\%'")
						End If

						escaped = internalOperand2

					Case AdapterMetaData.SQLAdapterType.MySQL
						'+ The Replace function (Replace(value, existing, new)) is not working properly for MySql.
						'+    It's unable escape back-slash with another back-slash.
						'+    Therefoere, after the special characters, which are escape characters in MySql, are replaced with a 
						'+    back-slash. The next step is to replace leading back-slashes with the double occurance of the escape.
						If (operand.IndexOf("\") >= 0) Then
							' In MySQL string literals a backslash is itself an escape, so '\\'
							' denotes one backslash and '\\\\' two.
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'\\'", _
																   "'\\\\'")
						End If

						If (operand.IndexOf("[") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																	internalOperand2, _
																	"'['", _
																	"'\['")
						End If

						If (operand.IndexOf("_") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'_'", _
																   "'\_'")
						End If

						If (operand.IndexOf("%") >= 0) Then
							internalOperand2 = String.Format("Replace({0}, {1}, {2})", _
																   internalOperand2, _
																   "'%'", _
																   "'\%'")
						End If

						escaped = internalOperand2

					Case Else
						Throw New System.ArgumentException("adapterType")
				End Select
			End If

			Return escaped
		End Function

		''' <summary>
		''' Handles only LongVarChar; any other target type throws. SQL Server and Other get Cast(x
		''' As nvarchar(4000)) and MySQL gets CAST(x As CHAR(4000)). Access and Oracle return the
		''' operand unchanged.
		''' </summary>
		Public Shared Function ExplicitlyCastExpression(ByVal operand As String, ByVal toType As System.Data.OleDb.OleDbType, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Dim castedOperation As String = operand

			Select Case toType
				Case System.Data.OleDb.OleDbType.LongVarChar
					'+ For LongVarChar the field should be casted to a large varchar.
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							'+ MsAccess convertion to a large varchar is automatically done so no cast is necessary.
						Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Other
							castedOperation = String.Format("Cast({0} As nvarchar(4000))", operand)

						Case AdapterMetaData.SQLAdapterType.Oracle
							'+ Oracle convertion to a large varchar is automatically done so no cast is necessary.
						Case AdapterMetaData.SQLAdapterType.MySQL
							castedOperation = String.Format("CAST({0} As CHAR(4000))", operand)
						Case Else
							Throw New System.ArgumentException("adapterType")
					End Select

				Case Else
					'+ This case is is unexpected
					Throw New System.ArgumentOutOfRangeException("Operation not supported.")
			End Select

			Return castedOperation
		End Function

		''' <summary>
		''' True for SQL Server and Access, False for Oracle, MySQL and Other; any other value
		''' throws.
		''' </summary>
		Public Shared Function IsEmptyStringEqualsNull(ByVal adapterType As AdapterMetaData.SQLAdapterType) As Boolean
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Access
					Return True
				Case AdapterMetaData.SQLAdapterType.Other, AdapterMetaData.SQLAdapterType.Oracle, AdapterMetaData.SQLAdapterType.MySQL
					Return False
				Case Else
					Throw New System.NotImplementedException
			End Select
		End Function

		Public Shared Function GetSqlParameterPrefix( _
				ByVal adapterType As AdapterMetaData.SQLAdapterType, _
				ByVal isPkParameter As Boolean) As String

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Access
					Return CStr(IIf(isPkParameter, "@pk_", "@p_"))
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return CStr(IIf(isPkParameter, ":pk_", ":p_"))
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return CStr(IIf(isPkParameter, "?pk_", "?p_"))
				Case Else
					Return ""
			End Select
		End Function

		''' <summary>
		''' Dispatches to the naming rules per adapter; Access shares the SQL Server rules, and
		''' Other gets "".
		''' </summary>
		Public Shared Function GetSqlParameterName( _
				ByVal name As String, _
				ByVal paramIndex As Integer, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.SQLServer, AdapterMetaData.SQLAdapterType.Access
					Return GetSQLServerParameterName(name, paramIndex)

				Case AdapterMetaData.SQLAdapterType.Oracle
					Return GetOracleParameterName(name, paramIndex)

				Case AdapterMetaData.SQLAdapterType.MySQL
					Return GetMySqlParameterName(name, paramIndex)

				Case Else
					Return ""
			End Select
		End Function

		''' <summary>
		''' Turns a column name into a parameter name body. Invalid characters become _, a leading
		''' digit gets a _ in front, runs of _ collapse, and changed names get a _pN_ suffix with
		''' the column index. Example: "Order Date" at index 3 becomes Order_Date_p3_, while Amount
		''' at index 2 stays Amount.
		''' </summary>
		Private Shared Function GetSQLServerParameterName(ByVal name As String, ByVal paramIndex As Integer) As String

			If IsNothing(name) Then
				Throw New ArgumentNullException("name")
			End If

			Dim adaptedForParameter As Boolean = False
			Dim validChars() As Char = name.Trim().ToCharArray()

			'+character "[" causes ht error when it is a paremeter name in the Button URL dialog box.
			'+    Replace any special characters with "_" .
			'+ Additional checks should be done, does string start with number etc.
			For i As Integer = 0 To validChars.Length - 1
				' Char.IsLetterOrDigit accepts Unicode letters and digits, so accented names pass
				' unchanged.
				If Not Char.IsLetterOrDigit(validChars(i)) AndAlso validChars(i) <> "_" Then
					validChars(i) = "_"c
					adaptedForParameter = True
				End If
			Next

			' Transform the response back into a string from the char() .
			Dim nameStr As String = New String(validChars)

			'+ if the param starts with a number.
			If (Char.IsDigit(nameStr(0))) Then
				'+ then add an underline as the first character.
				nameStr = "_" & nameStr
			End If

			'+ Until all existing double underlines are replaced with single underlines 
			While (nameStr.IndexOf("__", StringComparison.InvariantCulture) >= 0)
				' Replace works on non-overlapping pairs, so a___b needs two passes (a__b, then
				' a_b). Collapsing also marks the name as adapted, so a__b at index 1 ends as
				' a_b_p1_.
				nameStr = nameStr.Replace("__", "_")
				adaptedForParameter = True
			End While

			'+ In case the name contains only Non-ASCII characters, or disallowed characters only
			'+ If there is no alpha numeric character in the adapted param name
			If (nameStr.Replace("_", "").Length() < 1) Then
				'+ the weird thing is here we are not interested which adapter it is
				'+ otherwise we would insert the adapter name
				nameStr &= "Field"
			End If

			' The index suffix keeps names that clean to the same text apart: "a b" at 0 and "a-b"
			' at 1 give a_b_p0_ and a_b_p1_. A name with only invalid characters, such as %%,
			' collapses to _, gets Field and ends as _Field_p0_. An unadapted name ending in digit
			' plus _ (x1_) gets one more _ (x1__), which differs from any generated suffix.
			If (adaptedForParameter) Then
				If (Not nameStr.EndsWith("_", StringComparison.InvariantCulture)) Then
					nameStr &= "_"
				End If
				nameStr &= "p" & paramIndex & "_"
			ElseIf (nameStr.EndsWith("_", StringComparison.InvariantCulture)) Then
				'+ if the result ends with an underline and a digit
				If (Char.IsDigit(nameStr(nameStr.Length() - 2))) Then
					'+ then end the result with another underline
					nameStr &= "_"
				End If
			End If

			' Long names are cut so the index fits in 120 characters: a 130-character name at
			' index 12 keeps 118 characters plus "12".
			If nameStr.Length() > 120 Then
				nameStr = nameStr.Substring(0, 120 - paramIndex.ToString().Length)
				nameStr &= paramIndex.ToString()
			End If

			Return nameStr
		End Function

		''' <summary>
		''' Applies the SQL Server rules, then caps at 23 characters, so with the four-character
		''' :pk_ prefix the full name stays within 27. A 40-character name at index 5 keeps 22
		''' characters plus "5".
		''' </summary>
		Private Shared Function GetOracleParameterName(ByVal name As String, ByVal paramIndex As Integer) As String
			Dim nameStr As String = GetSQLServerParameterName(name, paramIndex)

			'+ Oracle identifies only the first 30 characters of parameter name.
			'+ Therefore, we will limit the parameter name to 23 characters in order 
			'+ to add the ":p_" for defined paramers or ":pk_" for primary key paramers.
			If nameStr.Length > 23 Then
				nameStr = nameStr.Substring(0, 23 - paramIndex.ToString().Length)
				nameStr &= paramIndex.ToString()
			End If

			Return nameStr
		End Function


		''' <summary>
		''' Same body as SQL Server, including its 120-character cap.
		''' </summary>
		Private Shared Function GetMySqlParameterName(ByVal name As String, ByVal paramIndex As Integer) As String
			Dim nameStr As String = GetSQLServerParameterName(name, paramIndex)

			' The characters "?pk_" or "?p_" are added to the retuned parameter name from GetSQLServerParameterName(..) .

			Return nameStr
		End Function


		''' <summary>
		''' Builds one INSERT statement and its parameters for a record, walking ColumnList by index
		''' into ColumnValues and columnsChanged. Each column is left out, bound to a parameter,
		''' given a database sequence expression with an Oracle RETURNING ... INTO output parameter,
		''' or read back through SQL Server OUTPUT INSERTED. hasIdentityColumn is only ever set to
		''' True, so callers start it at False. A Guid generated for a key is written back into
		''' recVal.
		''' </summary>
		Public Shared Sub EncodeSQLInsert( _
				ByVal myCommand As IDbCommand, _
				ByVal myConnection As IDbConnection, _
				ByVal table As TableDefinition, _
				ByVal recVal As RecordValue, _
				ByVal columnsChanged() As Boolean, _
				ByVal generationArgs As SqlGenerationArgs, _
				ByRef hasIdentityColumn As Boolean _
			)

			' Only generationArgs is checked; table, recVal and columnsChanged are used directly.
			If generationArgs Is Nothing Then
				Throw New System.ArgumentNullException("generationArgs")
			End If

			Dim adapterType As AdapterMetaData.SQLAdapterType = _
				generationArgs.Adapter.AdapterMetaData.AdapterType

			Dim col As BaseColumn
			Dim columnListStr As New StringBuilder
			Dim columnValue As Object
			Dim outputClause As New StringBuilder
			Dim parameter As IDataParameter
			Dim suggestedParameterName As String
			Dim parameterType As Object
			Dim returnClause As StringBuilder
			Dim valueListStr As New StringBuilder
			returnClause = New StringBuilder

			For Each col In table.ColumnList
				If col.IsIdentity Then
					hasIdentityColumn = True
				End If

				' The ColumnList position indexes both ColumnValues and columnsChanged, so both
				' arrays must follow ColumnList order.
				Dim colIdx As Integer = table.ColumnList.IndexOf(col)
				columnValue = recVal.ColumnValues(colIdx)
				If columnValue IsNot Nothing Then
					columnValue = col.ToDatabaseValue(DirectCast(columnValue, ColumnValue))
				End If
				Dim bColumChanged As Boolean = columnsChanged(colIdx)

				' Test if column is a primary key of GUID type
				' in such cases we will generate the SQLServer GUID
				' in the code for legacy compatibility reasons
				Dim bPkGenerated As Boolean = False
				Dim bNewSequentialId As Boolean = False


				' Guid primary keys fall into three cases. Under SQL CE with computed values
				' nothing is done here. A NEWSEQUENTIALID() default is left to the database and
				' read back through OUTPUT. A NEWID() or GENGUID() default with no value gets a
				' fresh Guid in code, stored in recVal and forced into the statement; an existing
				' value is kept.
				If col.IsPrimaryKeyElement AndAlso col.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier Then
					If (SqlProvider.GetConnectionType(myConnection) = Configuration.DatabaseConnection.ConnectionType.SQLCECLIENT AndAlso col.IsValuesComputed) Then
						'+ if sql compact, skip the auto-generated GUIDs
						'+ the value for the GUIDs is generated in the application.
					ElseIf Not IsNothing(col.DatabaseDefaultValue) AndAlso _
						(StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEWID()", StringComparison.InvariantCulture) >= 0 Or _
						StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEWSEQUENTIALID()", StringComparison.InvariantCulture) >= 0 Or _
						StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("GENGUID()", StringComparison.InvariantCulture) >= 0) Then
						' test if the GUIDS are auto-generated in the database
						' means that we don't need to generate them in the code
						If (StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEWSEQUENTIALID()", StringComparison.InvariantCulture) >= 0) Then
							bNewSequentialId = True
						ElseIf IsNothing(columnValue) OrElse columnValue.ToString() = "" Then
							columnValue = System.Guid.NewGuid()
							recVal.ColumnValues(colIdx) = col.ParseDatabaseValue(columnValue)
							bPkGenerated = True
						End If
					End If
				End If

				' Test if the value needs to be generated by the database.
				Dim isGeneratedByDB As Boolean = False
				' An identity column whose default ends in .nextval, as in an Oracle sequence, is
				' marked as generated by the database; that default text becomes the inserted
				' value.
				If col.IsIdentity _
						AndAlso Not IsNothing(col.DatabaseDefaultValue) _
						AndAlso StringUtils.InvariantLCase(col.DatabaseDefaultValue).EndsWith(".nextval", StringComparison.InvariantCulture) Then
					isGeneratedByDB = True
				End If


				' if the column value is filled in with 
				' a database default value
				' do not create an explicit parameter
				' so it will be handled as part of 
				' field having a DB default defined
				Dim bDBDefaultParameter As Boolean = False

				' An empty value with a database default and no application default leaves the
				' column out, so the database default applies.
				If IsNothing(columnValue) OrElse columnValue.ToString() = "" Then
					If Len(col.DatabaseDefaultValue) > 0 _
							AndAlso Len(col.DefaultValue) < 1 Then
						bDBDefaultParameter = True
					End If
				End If

				' do not generate a param value
				' if the column is read only
				' or it is assigned default value by the database,
				' unless the column is generated by db
				' (then we generate the parameter value
				' and introduce a "returning or output" clause)
				If Not (col.IsValuesReadOnly OrElse bDBDefaultParameter) _
						Or isGeneratedByDB Or bPkGenerated Or bNewSequentialId Then

					' The column enters the statement when it is writable and not left to a
					' database default, or when any generated flag is set; a read-only generated
					' key is therefore still listed. The name uses the column's index, the same
					' scheme as updates and key parameters.
					suggestedParameterName _
						= GetSqlParameterPrefix(adapterType, False) _
						& GetSqlParameterName( _
							col.InternalName, _
							table.ColumnList.IndexOf(col), _
							adapterType _
						)

					parameterType = SqlProvider.GetParameterType(col.DbDataType, myConnection)

					parameter = SqlProvider.GetParameter( _
						suggestedParameterName, _
						parameterType, _
						myConnection _
					)

					' A generated key only gets an output parameter that RETURNING ... INTO fills.
					' A generated non-key column and a NEWSEQUENTIALID column get no parameter at
					' all.
					If col.IsPrimaryKeyElement AndAlso isGeneratedByDB Then
						'+ Oracle Doesn't support result & output parameters in the same statement
						'+ to accomplish the return of the auto generate primary key will be used the syntax "RETURNING idColumnName INTO output_parameter;".
						parameter.Direction = ParameterDirection.Output
						myCommand.Parameters.Add(parameter)
					ElseIf Not isGeneratedByDB AndAlso Not bNewSequentialId Then
						' For an unchanged Nothing value the column formats an empty ColumnValue.
						' If that gives text, such as the column's own default, its database form
						' is sent instead of Nothing.
						If Not bColumChanged AndAlso IsNothing(columnValue) Then
							Dim colValueObj As New ColumnValue(Nothing)

							If Len(col.FormatValue(colValueObj)) > 0 Then
								columnValue = col.ToDatabaseValue(colValueObj)
							End If
						End If

						SqlProvider.SetParameterValue( _
							  parameter, _
							  parameterType, _
							  columnValue, _
							  myConnection _
						  )

						myCommand.Parameters.Add(parameter)
					End If

					'+ Serialize to append in SQL form a comma delimited set
					'+ of columns (only those included in the insert statement above).
					If Not bNewSequentialId AndAlso columnListStr.Length > 0 Then
						columnListStr.Append(",")
					End If

					Dim colIdentifier As String = ""
					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							' On Access a name containing a dot is written without brackets, so
							' a.b is emitted as a.b rather than [a.b].
							If col.InternalName.IndexOf(".", StringComparison.InvariantCulture) >= 0 Then
								colIdentifier = String.Format(SQLIdentifier, "", CleanSQLIdentifier(col.InternalName, adapterType), "")
							End If

					End Select
					If colIdentifier.Trim() = "" Then
						colIdentifier = EncodeIdentifier(col.InternalName, adapterType)
					End If

					If Not bNewSequentialId Then
						columnListStr.Append(colIdentifier)
					End If

					' The value for each listed column is the sequence expression, nothing
					' (NEWSEQUENTIALID via OUTPUT) or a parameter placeholder, matching the
					' decisions above.
					If isGeneratedByDB Then

						If valueListStr.Length > 0 Then
							valueListStr.Append(",")
						End If

						valueListStr.Append(col.DatabaseDefaultValue)

						'+ the return clause is not supported in ORACLE version 8 or less
						If col.IsPrimaryKeyElement Then

							' The first generated key starts the RETURNING clause, and each
							' further one is appended after a comma as another "col INTO param"
							' pair.
							If returnClause.Length = 0 Then
								returnClause.Append("RETURNING ")
							Else
								returnClause.Append(",")
							End If

							returnClause.Append(colIdentifier)
							returnClause.Append(" INTO ")
							returnClause.Append(suggestedParameterName)
						End If

					ElseIf bNewSequentialId Then
						If col.IsPrimaryKeyElement Then
							' The key generated by NEWSEQUENTIALID() is returned by the statement
							' itself through OUTPUT INSERTED.col.
							outputClause.Append("OUTPUT INSERTED.")
							outputClause.Append(colIdentifier)

						End If
					Else
						If valueListStr.Length > 0 Then
							valueListStr.Append(",")
						End If
						' ODBC commands use positional ? markers, so Parameters must be added in
						' the same ColumnList order as the values; both follow the same loop.
						If TypeOf myCommand Is Odbc.OdbcCommand Then
							valueListStr.Append("?")
						Else
							valueListStr.Append(suggestedParameterName)
						End If
					End If
				End If

			Next

			' if there are no columns to insert the output for SQL Server will be "INSERT INTO TableName DEFAULT VALUES".
			' the syntax with no parameters is suported only by SQL Server.
			If columnListStr.Length = 0 And adapterType = AdapterMetaData.SQLAdapterType.SQLServer Then
				' SQL Server with nothing to list uses DEFAULT VALUES and still keeps the OUTPUT
				' clause, e.g. for a NEWSEQUENTIALID key. Other adapters with an empty list get
				' the general form with empty parentheses.
				myCommand.CommandText = String.Format(SQLInsertDefaultsExpression, table.ToSQLIdentifier(generationArgs), outputClause.ToString, returnClause.ToString)
			Else
				myCommand.CommandText = String.Format(SQLInsertExpression, table.ToSQLIdentifier(generationArgs), columnListStr.ToString, outputClause.ToString, valueListStr.ToString, returnClause.ToString)
			End If

		End Sub

		''' <summary>
		''' Builds an UPDATE that sets only changed, writable, non-identity columns and identifies
		''' the row by its key. SET parameters are added during the loop and key parameters only
		''' after CommandText is set, so ODBC ? positions (SET first, WHERE last) line up with
		''' Parameters.
		''' </summary>
		Public Shared Sub EncodeSQLUpdate( _
				ByVal myCommand As IDbCommand, _
				ByVal myConnection As IDbConnection, _
				ByVal table As TableDefinition, _
				ByVal recordId As KeyValue, _
				ByVal recValue As RecordValue, _
				ByVal columnsChanged() As Boolean, _
				ByVal generationArgs As SqlGenerationArgs _
			)

			If generationArgs Is Nothing Then
				Throw New System.ArgumentNullException("generationArgs")
			End If

			Dim adapter As IRelationalDataAdapter = generationArgs.Adapter

			'+ The following code generates the parameterized SQL UPDATE statement and assigns
			'+ values from fields to the parameters of the command object
			'+ Note, code will be generated only for the columns that were changed
			Dim col As BaseColumn
			Dim colValue As Object
			Dim parameter As IDataParameter
			Dim colParamName As String
			Dim colParamType As Object
			Dim columnList As New StringBuilder
			Dim primaryKeyStr As String
			Dim columnListChanged As Boolean
			Dim columnIdx As Integer

			For Each col In table.ColumnList
				columnIdx = table.ColumnList.IndexOf(col)
				columnListChanged = columnsChanged(columnIdx)
				' Identity and read-only columns never appear in SET, even when flagged as
				' changed.
				If Not col.IsIdentity AndAlso Not col.IsValuesReadOnly Then

					If columnListChanged Then
						colValue = recValue.ColumnValues(columnIdx)
						If colValue IsNot Nothing Then
							colValue = col.ToDatabaseValue(DirectCast(colValue, ColumnValue))
						End If

						' Same prefix and index-based naming as EncodeSQLInsert, so a column has
						' the same parameter name in both statements.
						colParamName = GetSqlParameterPrefix(adapter.AdapterMetaData.AdapterType, False) & _
							GetSqlParameterName(col.InternalName, table.ColumnList.IndexOf(col), _
								adapter.AdapterMetaData.AdapterType)

						colParamType = SqlProvider.GetParameterType(col.DbDataType, myConnection)

						parameter = SqlProvider.GetParameter(colParamName, colParamType, myConnection)
						SqlProvider.SetParameterValue(parameter, colParamType, colValue, myConnection)
						myCommand.Parameters.Add(parameter)

						If columnList.Length > 0 Then
							columnList.Append(", ")
						End If
						columnList.Append(EncodeIdentifier(col.InternalName, adapter.AdapterMetaData.AdapterType))
						columnList.Append(" = ")

						If TypeOf myCommand Is Odbc.OdbcCommand Then
							columnList.Append("?")
						Else
							columnList.Append(colParamName)
						End If
					End If
				End If
			Next

			' append beginning of the WHERE clause
			columnList.Append(" ")

			' The WHERE text comes from table.DefaultKey while SetPrimaryKeyParameters reads
			' table.PrimaryKey. Both must hold the same columns in the same order for names and
			' ODBC positions to match.
			primaryKeyStr = GetPrimaryKeyString(table, adapter, myCommand)

			myCommand.CommandText = String.Format(SQLUpdateExpression, table.ToSQLIdentifier(generationArgs), columnList.ToString(), primaryKeyStr)

			' Key parameters get the pk prefix, so they never collide with SET parameters for the
			' same column.
			SetPrimaryKeyParameters(table, recordId, myCommand, myConnection, adapter.AdapterMetaData.AdapterType)
		End Sub


		Private Shared Function GetPrimaryKeyString(ByVal table As TableDefinition, ByVal adapter As IRelationalDataAdapter, ByVal myCommand As IDbCommand) As String
			Dim pkColumnStr As String = Nothing
			Dim pkColumn As BaseColumn
			Dim pk As PrimaryKey = table.DefaultKey
			Dim pkParamName As String

			For Each pkColumn In pk.Columns
				pkParamName = GetSqlParameterPrefix(adapter.AdapterMetaData.AdapterType, True) & _
					GetSqlParameterName(pkColumn.InternalName, table.ColumnList.IndexOf(pkColumn), _
						adapter.AdapterMetaData.AdapterType)

				If Not IsNothing(pkColumnStr) AndAlso pkColumnStr.Length > 0 Then
					pkColumnStr = pkColumnStr & " AND "
				End If
				pkColumnStr = pkColumnStr & EncodeIdentifier(pkColumn.InternalName, adapter.AdapterMetaData.AdapterType)
				If TypeOf myCommand Is Odbc.OdbcCommand Then
					pkColumnStr = pkColumnStr & " = ?"
				Else
					pkColumnStr = pkColumnStr & " = " & pkParamName
				End If
			Next

			Return pkColumnStr
		End Function


		''' <summary>
		''' Adds one parameter per key column, named with the pk prefix and the column's index, with
		''' its value from keyVal converted by the column's ToDatabaseValue. Nothing entries in the
		''' key's column list are skipped.
		''' </summary>
		Public Shared Sub SetPrimaryKeyParameters(ByVal table As TableDefinition, _
					ByVal keyVal As KeyValue, _
					ByVal myCommand As IDbCommand, _
					ByVal myConnection As IDbConnection, _
					ByVal adapterType As AdapterMetaData.SQLAdapterType _
				)
			Dim pkColumn As BaseColumn
			Dim pk As PrimaryKey = table.PrimaryKey
			Dim parameter As IDataParameter
			Dim pkParamName As String
			Dim parameterType As Object

			For Each pkColumn In pk.Columns
				If Not IsNothing(pkColumn) Then
					' Get the name of the parameter, based on the column name
					pkParamName = GetSqlParameterPrefix(adapterType, True) & _
						GetSqlParameterName(pkColumn.InternalName, table.ColumnList.IndexOf(pkColumn), _
							adapterType)

					parameterType = SqlProvider.GetParameterType(pkColumn.DbDataType, myConnection)

					parameter = SqlProvider.GetParameter(pkParamName, parameterType, myConnection)

					' Set the parameter value
					SqlProvider.SetParameterValue(parameter, parameterType, pkColumn.ToDatabaseValue((keyVal.GetColumnValue(pkColumn))), myConnection)

					myCommand.Parameters.Add(parameter)
				End If
			Next

		End Sub

		Public Shared Function EncodeGetSQLIdentity(ByVal adapterType As AdapterMetaData.SQLAdapterType, ByVal con As IDbConnection) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return "SELECT @@IDENTITY"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					'+ SQL Server 2000 and before have SELECT @@IDENTITY
					'+ "07." represents SQL Server 7
					'+ SQL Server 2005 and onwards have SELECT SCOPE_IDENTITY()
					Dim serverVersion As String = ""
					If TypeOf con Is SqlClient.SqlConnection Then
						Dim sqlCn As SqlClient.SqlConnection = DirectCast(con, SqlClient.SqlConnection)
						serverVersion = sqlCn.ServerVersion()
					ElseIf TypeOf con Is Odbc.OdbcConnection Then
						Dim odbcCn As Odbc.OdbcConnection = DirectCast(con, Odbc.OdbcConnection)
						serverVersion = odbcCn.ServerVersion()
					End If

					If serverVersion = "" AndAlso SqlCEProvider.IsSqlCEConnection(con) Then
						' SQL CE connections use @@IDENTITY
						Return "SELECT @@IDENTITY"
					Else
						' SQL Server 7 and SQL CE 3.5 versions use @@IDENTITY
						If (serverVersion.StartsWith("07.", StringComparison.InvariantCulture) _
							Or serverVersion.StartsWith("3.5.", StringComparison.InvariantCulture)) Then
							Return "SELECT @@IDENTITY"
						End If
						Return "SELECT SCOPE_IDENTITY()"
					End If

				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "SELECT @@IDENTITY"
				Case Else
					Throw New System.ArgumentException("Identity not supported.")

			End Select
		End Function

		''' <remarks>
		''' Maps and converts DBExceptions to ApplicationExceptions.
		''' </remarks>
		Public Shared Function ConvertDBException(ByVal con As IDbConnection, ByVal e As Exception, ByVal msg As String, ByVal adapterType As AdapterMetaData.SQLAdapterType) As Exception
			' Dispatches per adapter, returning Nothing for a Nothing exception; only Access and
			' SQL Server receive the connection, and Other throws.
			If IsNothing(e) Then
				Return Nothing
			End If

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return ConvertAccessDBException(con, e, msg)

				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return ConvertSQLServerDBException(con, e, msg)

				Case AdapterMetaData.SQLAdapterType.Oracle
					Return ConvertOracleDBException(e, msg)

				Case AdapterMetaData.SQLAdapterType.MySQL
					Return ConvertMySqlDBException(e, msg)

				Case Else
					Throw New System.ArgumentException("Unable to process database exception. Database not supported.")
			End Select

		End Function

		''' <remarks>
		''' Maps and converts DBExceptions to ApplicationExceptions.
		''' </remarks>
		Private Shared Function ConvertAccessDBException(ByVal con As IDbConnection, ByVal e As Exception, ByVal msg As String) As Exception
			' Prefixes msg to the error text and ensures a final period. When the stack trace
			' shows the failure came from OleDbConnection.Open, a configuration hint is appended.
			' The original exception becomes the inner exception.
			If IsNothing(e) Then
				Return Nothing
			End If

			'+ Expression from GetUserMessage use the System.Exception 
			Dim NewEx As Exception = Nothing

			Dim ErrMess As String = e.Message
			' A blank outer message falls back to the inner exception's message.
			If Not ErrMess Is Nothing AndAlso ErrMess.Trim() = "" AndAlso e.InnerException IsNot Nothing Then
				ErrMess = e.InnerException.Message
			End If
			Dim FullErrMessage As String = msg & ErrMess
			If Not FullErrMessage.EndsWith(".", StringComparison.InvariantCulture) Then
				FullErrMessage &= "."
			End If
			If (StringUtils.InvariantUCase(e.StackTrace).IndexOf(StringUtils.InvariantUCase("OleDbConnection.Open"), StringComparison.InvariantCulture) >= 0) Then
				Dim connectionTipMsg As String = ""

				connectionTipMsg &= vbCrLf & vbCrLf & "Please also:"
				connectionTipMsg &= vbCrLf & "Search online help for"
				connectionTipMsg &= vbCrLf & "Configure an application with Microsoft Access database for IIS 7 and up"

				' Converting an already converted message does not add the hint twice.
				If Not FullErrMessage.Contains(connectionTipMsg) Then
					FullErrMessage = FullErrMessage & connectionTipMsg
				End If
			End If
			NewEx = New Exception(FullErrMessage, e)
			Return NewEx
		End Function

		''' <summary>
		''' Classifies the error by lower-cased fragments of its message, first match wins, and
		''' pairs the matching ErrRes message with the ContactDbAdministrator text. For example
		''' "Violation of PRIMARY KEY constraint 'PK_X'" matches "key constraint", fails the unique
		''' test, then matches "primary key". Unique keys are tested before primary keys. When the
		''' LogDatabaseExceptions setting is "all", the details are also logged.
		''' </summary>
		Private Shared Function ConvertSQLServerDBException(ByVal con As IDbConnection, ByVal e As Exception, ByVal msg As String) As Exception
			If IsNothing(e) Then
				Return Nothing
			End If

			Dim newEx As Exception = Nothing
			Dim errMess As String = e.Message

			' Login failures keep the original text behind the msg prefix.
			If errMess.ToLower(CultureInfo.InvariantCulture).IndexOf("login fail", StringComparison.InvariantCulture) >= 0 Then
				newEx = New Exception(msg & e.Message, e)
			ElseIf (errMess.ToLower(CultureInfo.InvariantCulture).IndexOf("unique constraint", StringComparison.InvariantCulture) >= 0) Or (errMess.ToLower(CultureInfo.InvariantCulture).IndexOf("key constraint", StringComparison.InvariantCulture) >= 0) Then
				If (errMess.ToLower(CultureInfo.InvariantCulture).IndexOf(".uk", StringComparison.InvariantCulture) >= 0) Or (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("unique key", StringComparison.InvariantCulture) >= 0) Then
					newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_Unique) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
				ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf(".pk", StringComparison.InvariantCulture) >= 0) Or (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("primary key", StringComparison.InvariantCulture) >= 0) Then
					newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_PK) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
				Else
					newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated) & " " & e.Message & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
				End If
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("check constraint", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_Custom) & " " & e.Message & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("integrity constraint", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_FK) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("reference constraint", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_PKInUse) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("disallowed implicit conversion", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.InvalidDbOperation_ImplicitConversion) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("data would be truncated", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.InvalidDbOperation_ImplicitTruncation) & " " & RU.GetStdMsg(RU.StdMsg.ContactDbAdministrator), e)
			ElseIf (errMess.ToLower((CultureInfo.InvariantCulture)).IndexOf("not allow nulls", StringComparison.InvariantCulture) >= 0) Then
				newEx = New Exception(RU.GetErrMsg(RU.ErrRes.DbConstraintViolated_Null), e)
			ElseIf errMess.StartsWith("Concurrency Error: The record has been updated by another user.", StringComparison.InvariantCultureIgnoreCase) Then
				Dim iStartInxTab As Integer = errMess.IndexOf("Table[", StringComparison.InvariantCulture)
				Dim iEndInxTab As Integer = errMess.LastIndexOf("]", StringComparison.InvariantCulture)
				Dim tableName As String
				Dim msgError As String

				If ((iStartInxTab >= 0) AndAlso (iStartInxTab < iEndInxTab)) Then
					tableName = errMess.Substring(iStartInxTab, iEndInxTab - iStartInxTab)
					msgError = RU.GetErrMsg_DbConcurrency_Table(tableName)
				Else
					msgError = RU.GetErrMsg(RU.ErrRes.DbConcurrency)
				End If
				newEx = New Exception(msgError, e)
			ElseIf errMess.StartsWith("Concurrency Error: The record has been deleted by another user.", StringComparison.InvariantCultureIgnoreCase) Then
				Dim iStartInxTab As Integer = errMess.IndexOf("Table[", StringComparison.InvariantCulture)
				Dim iEndInxTab As Integer = errMess.LastIndexOf("]", StringComparison.InvariantCulture)
				Dim tableName As String
				Dim msgError As String

				If ((iStartInxTab >= 0) AndAlso (iStartInxTab < iEndInxTab)) Then
					tableName = errMess.Substring(iStartInxTab, iEndInxTab - iStartInxTab)
					msgError = RU.GetErrMsg_DbConcurrency_RecordDeleted_Table(tableName)
				Else
					msgError = RU.GetErrMsg(RU.ErrRes.DbConcurrency_RecordDeleted)
				End If
				newEx = New Exception(msgError, e)
			Else
				'+ Expression from GetUserMessage deal with System.Exception 
				newEx = New Exception(msg & e.Message, e)
			End If

			'+ If the logging of database exceptions is enabled
			Dim loggingLevel As String = Configuration.ApplicationSettings.Current.GetAppSetting( _
				Configuration.ApplicationSettings.ConfigurationKey.LogDatabaseExceptions)

			' String.Equals is case-sensitive here, so only the exact value "all" turns logging
			' on.
			If (String.Equals(loggingLevel, "all")) Then
				Dim originalExceptionDescription As String

				' SqlException details (class, line, number, procedure, server, source, state) are
				' listed from the exception itself or, failing that, from its inner exception.
				If (TypeOf e Is SqlClient.SqlException) Then
					Dim sqlEx As SqlClient.SqlException = DirectCast(e, SqlClient.SqlException)

					originalExceptionDescription = Join( _
							New String() { _
								sqlEx.ToString(), _
								"Exception Details:", _
								"SqlException.Class: " & sqlEx.Class, _
								"SqlException.LineNumber: " & sqlEx.LineNumber, _
								"SqlException.Number: " & sqlEx.Number, _
								"SqlException.Procedure: " & sqlEx.Procedure, _
								"SqlException.Server: " & sqlEx.Server, _
								"SqlException.Source: " & sqlEx.Source, _
								"SqlException.State: " & sqlEx.State _
							}, _
							vbCrLf)

				ElseIf ((Not IsNothing(e.InnerException)) _
						AndAlso (TypeOf e.InnerException Is SqlClient.SqlException)) Then
					Dim sqlEx As SqlClient.SqlException = DirectCast(e.InnerException, SqlClient.SqlException)

					originalExceptionDescription = Join( _
							New String() { _
								e.ToString(), _
								"InnerException Details:", _
								"SqlException.Class: " & sqlEx.Class, _
								"SqlException.LineNumber: " & sqlEx.LineNumber, _
								"SqlException.Number: " & sqlEx.Number, _
								"SqlException.Procedure: " & sqlEx.Procedure, _
								"SqlException.Server: " & sqlEx.Server, _
								"SqlException.Source: " & sqlEx.Source, _
								"SqlException.State: " & sqlEx.State _
							}, _
							vbCrLf)

				Else
					originalExceptionDescription = e.ToString()
				End If

				If (Not IsNothing(newEx)) Then
					Dim desc As String = _
						String.Format( _
							"A database error occurred.{0}{0}Exception details:{0}{1}{0}{0}Inner exception details:{0}{2}", _
							vbCrLf, _
							newEx.ToString(), _
							originalExceptionDescription)

					' Logged as a warning event together with the converted exception text.
					MiscUtils.LogApplicationEvent(desc, _
							EventLogEntryType.Warning, False)
				Else
					Dim desc As String = _
							String.Format( _
								"A database error occurred.{0}{0}Exception details:{0}{1}", _
								vbCrLf, _
								originalExceptionDescription)

					MiscUtils.LogApplicationEvent(desc, _
							EventLogEntryType.Warning, False)
				End If
			End If

			Return newEx
		End Function

		''' <remarks>
		''' Maps and converts DBExceptions to ApplicationExceptions.
		''' </remarks>
		Private Shared Function ConvertOracleDBException(ByVal e As Exception, ByVal msg As String) As Exception
			' Same message assembly as Access: inner-message fallback, msg prefix and final
			' period, with surrounding spaces trimmed before the line breaks are rewritten.
			If IsNothing(e) Then
				Return Nothing
			End If

			Dim newEx As Exception = Nothing
			Dim errMess As String = e.Message
			If Not errMess Is Nothing AndAlso errMess.Trim() = "" AndAlso e.InnerException IsNot Nothing Then
				errMess = e.InnerException.Message
			End If

			errMess = errMess.Trim()
			errMess = errMess.Replace(vbCr, vbCrLf).Replace(vbLf, vbCrLf)

			Dim FullErrMessage As String = msg & errMess
			If Not FullErrMessage.EndsWith(".", StringComparison.InvariantCulture) Then
				FullErrMessage &= "."
			End If
			newEx = New Exception(FullErrMessage, e)

			Return newEx
		End Function

		''' <remarks>
		''' Maps and converts DBExceptions to ApplicationExceptions.
		''' </remarks>
		Private Shared Function ConvertMySqlDBException(ByVal e As Exception, ByVal msg As String) As Exception
			' Identical assembly to the Oracle converter.
			If IsNothing(e) Then
				Return Nothing
			End If

			Dim newEx As Exception = Nothing
			Dim errMess As String = e.Message

			If Not errMess Is Nothing AndAlso errMess.Trim() = "" AndAlso e.InnerException IsNot Nothing Then
				errMess = e.InnerException.Message
			End If

			errMess = errMess.Trim()
			errMess = errMess.Replace(vbCr, vbCrLf).Replace(vbLf, vbCrLf)

			Dim FullErrMessage As String = msg & errMess
			If Not FullErrMessage.EndsWith(".", StringComparison.InvariantCulture) Then
				FullErrMessage &= "."
			End If
			newEx = New Exception(FullErrMessage, e)

			Return newEx
		End Function

		''' <summary>
		''' A physical table gives its own identifier and encoded TableAliasName, while a virtual
		''' table gives its VirtualFromClauseTable identifier and alias. Both are joined by
		''' SQLFromExpression with a space.
		''' </summary>
		Public Shared Function EncodeFromClause(ByVal generationArgs As SqlGenerationArgs, ByVal table As TableDefinition) As String

			If generationArgs Is Nothing Then
				Throw New ArgumentNullException("generationArgs")
			End If
			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			Dim FromString As String = ""
			Dim FromTableStr As String
			Dim tableAliasResult As String = ""
			Dim adapterType As AdapterMetaData.SQLAdapterType

			tableAliasResult = ""

			adapterType = generationArgs.Adapter.AdapterMetaData.AdapterType

			If table.TableType <> TableDefinition.TableTypes.Virtual Then
				FromTableStr = table.ToSQLIdentifier(generationArgs)
				tableAliasResult = EncodeIdentifier(table.TableAliasName, adapterType)
			Else
				FromTableStr = table.VirtualFromClauseTable.ToSQLIdentifier(generationArgs)
				tableAliasResult = EncodeIdentifier(table.VirtualFromClauseTableAlias, adapterType)
			End If
			'+ Expression used to combine most of the SQL FROM Clauses
			FromString = String.Format(SQLFromExpression, FromTableStr, tableAliasResult)
			Return FromString
		End Function

		''' <summary>
		''' Virtual tables use TableCodeName and others TableAliasName; the result is not quoted.
		''' </summary>
		Public Shared Function GetSubQueryAlias(ByVal table As TableDefinition, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			Dim subQueryAlias As String = table.TableCodeName
			If (table.TableType <> TableDefinition.TableTypes.Virtual) Then
				subQueryAlias = table.TableAliasName
			End If

			Return subQueryAlias
		End Function

		''' <summary>
		''' Returns SELECT COUNT(*) FROM from WHERE ... or, when distinct, counts the rows of a
		''' SELECT DISTINCT derived table named subQueryAlias. The WHERE keyword is added here only
		''' for non-blank whereClause, so callers pass the bare condition.
		''' </summary>
		Public Shared Function EncodeCountQuery( _
				ByVal isDistinct As Boolean, _
				ByVal selectClause As String, _
				ByVal fromClause As String, _
				ByVal whereClause As String, _
				ByVal subQueryAlias As String, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType _
				) As String
			If (fromClause Is Nothing OrElse fromClause.Trim() = "") Then
				Throw New ArgumentNullException("fromClause")
			End If

			Dim fullWhereClause As String = ""

			If Not whereClause Is Nothing AndAlso whereClause.Trim() <> "" Then
				fullWhereClause = "WHERE " & whereClause
			End If

			If (Not isDistinct) Then
				Return String.Format(SQLCountQueryExpression, fromClause, fullWhereClause)
			End If

			Dim resultSelectClause As String = selectClause
			If (resultSelectClause Is Nothing OrElse resultSelectClause.Trim() = "") Then
				' Ideally wouldn't use '*' as in 'SELECT DISTINCT *',
				' however this should only happen when all tables/views
				' in the query do not have a primary key.  In such cases
				' Reports has determined that only disjoint joins result.
				' Therefore, 'SELECT DISTINCT *' is semantically identical
				' to 'SELECT *' in such cases.
				resultSelectClause = "*"
			End If

			Return String.Format(SQLDistinctCountQueryExpression, resultSelectClause, fromClause, fullWhereClause, subQueryAlias)
		End Function

		''' <summary>
		''' Reads rows into resultList, stopping after count rows; count 0 means no limit, because
		''' the first decrement makes it -1 and it never reaches 0. A leading IS_ROWNUM_COL column
		''' is skipped and a trailing IS_CHECKSUM_COL column becomes the CheckSumValue. The
		''' selection items must be in the reader's column order after the row-number column.
		''' </summary>
		Public Shared Sub MakeObjects(ByVal selection As SqlBuilderColumnSelection, ByVal reader As System.Data.IDataReader, ByVal resultList As ArrayList, ByVal count As Integer)
			If (count < 0) Then
				Throw New ArgumentOutOfRangeException("count")
			End If

			Dim selectedColumns As SqlBuilderColumnOperation() = selection.Items

			'Get table schema information from the reader
			Dim schemaTable As DataTable = reader.GetSchemaTable()

			'First column will tell us if there is a Rownum or not
			Dim firstColumnName As String = schemaTable.Rows(0)(0).ToString()
			' Column 0 of the schema table holds column names, so these are the reader's first and
			' last column names.
			Dim lastColumnName As String = schemaTable.Rows(schemaTable.Rows.Count - 1)(0).ToString()
			Dim bhasRownumColumn As Boolean = firstColumnName.StartsWith("IS_ROWNUM_COL")
			Dim bhasChecksumColumn As Boolean = lastColumnName.StartsWith("IS_CHECKSUM_COL")

			' One buffer is reused for every row, which is why the raw-row path below adds a Clone
			' of it.
			Dim valueBuffer(reader.FieldCount - 1) As Object
			Dim columnValuesLength As Integer
			Dim rownumOffset As Integer
			Dim iCtr As Integer

			While (reader.Read())
				rownumOffset = MiscUtils.IIff(bhasRownumColumn, 1, 0)
				Dim columnValues As New RecordValue(valueBuffer.Length() - rownumOffset)
				columnValuesLength = reader.GetValues(valueBuffer)

				' The loop ends before the checksum column when present, and selection items are
				' indexed by reader position minus the row-number offset.
				For iCtr = rownumOffset To columnValuesLength - 1 - MiscUtils.IIff(bhasChecksumColumn, 1, 0)
					Dim valObj As Object = valueBuffer(iCtr)

					' DBNull becomes Nothing before ParseDatabaseValue; the raw buffer added in
					' the RRFNIApp path keeps DBNull.
					If (IsDBNull(valObj)) Then
						valObj = Nothing
					End If

					Dim col As BaseColumn = selectedColumns(iCtr - rownumOffset).Column
					columnValues.ColumnValues((iCtr - rownumOffset)) = col.ParseDatabaseValue(valObj)
				Next

				If (bhasChecksumColumn) Then
					Dim chkSumObj As Object = valueBuffer(columnValuesLength - 1)

					If (IsDBNull(chkSumObj)) Then
						chkSumObj = Nothing
					End If

					Dim chkSumStr As String = CStr(chkSumObj)
					columnValues.CheckSumValue = New CheckSumValue(chkSumStr)
				End If

				' With RRFNIApp set, the raw object array, including any row-number and checksum
				' cells, is added instead of the RecordValue.
				If Configuration.ApplicationSettings.Current.RRFNIApp Then
					resultList.Add(valueBuffer.Clone())
				Else
					resultList.Add(columnValues)
				End If

				count -= 1

				If (count = 0) Then
					Exit While
				End If
			End While
		End Sub

		''' <summary>
		''' True only when the caller supports checksums and the table defines one.
		''' </summary>
		Public Shared Function IsChecksumEnabled(ByVal table As TableDefinition, ByVal supportsCheckSum As Boolean) As Boolean
			Dim bChecksum As Boolean = False
			If supportsCheckSum Then
				bChecksum = Not IsNothing(table.CheckSum)
			End If

			Return bChecksum
		End Function

		''' <summary>
		''' True when every primary key column is selected (UniqueName compared upper-case), since
		''' each row is then unique. Otherwise an empty selection, a virtual table or a join filter
		''' gives False. Without a join filter the code requires at least one IsUnique column, with
		''' every IsUnique column selected: unique Email and Code with only Email selected give
		''' False.
		''' </summary>
		Public Shared Function SelectedColumnsDistinct(ByVal table As TableDefinition, ByVal selection As SqlBuilderColumnSelection, ByVal filter As BaseFilter) As Boolean
			Dim bPKMatch As Boolean = table.IsHasPrimaryKey
			If bPKMatch Then
				Dim pkCol As BaseColumn
				For Each pkCol In table.PrimaryKey.Columns
					Dim bPkColFound As Boolean = False
					For Each colSelOp As SqlBuilderColumnOperation In selection.Items
						If StringUtils.InvariantUCase(colSelOp.Column.UniqueName).Equals(StringUtils.InvariantUCase(pkCol.UniqueName)) Then
							bPkColFound = True
							Exit For
						End If
					Next
					If Not bPkColFound Then
						bPKMatch = False
						Exit For
					End If
				Next
			End If

			If bPKMatch Then
				Return True
			End If

			If selection Is Nothing OrElse selection.Items.Length = 0 OrElse table.TableType = TableDefinition.TableTypes.Virtual Then
				Return False
			End If

			If (Not ContainsJoinFilter(filter)) Then
				' Determine by other means
				' In this condition, Det...Distinct returns TRUE
				' when (A) the selected items are a super-set of
				' some unique item of the table, and (B) there are no
				' selected columns which have been resolved to the
				' multi-table (e.g. view like) tables.

				Dim bUniqueMatch As Boolean = False
				Dim applicableColSel As SqlBuilderColumnOperation
				Dim applicableUniqueCol As BaseColumn

				For Each applicableUniqueCol In table.ColumnList
					If applicableUniqueCol.IsUnique Then
						bUniqueMatch = True

						Dim bColFound As Boolean = False
						For Each applicableColSel In selection.Items
							If StringUtils.InvariantUCase(applicableColSel.Column.UniqueName).Equals(StringUtils.InvariantUCase(applicableUniqueCol.UniqueName)) Then
								bColFound = True
								Exit For
							End If
						Next

						If Not bColFound Then
							bUniqueMatch = False
							Exit For
						End If
					End If
				Next

				Return bUniqueMatch
			End If

			Return False
		End Function

		''' <summary>
		''' Walks CompoundFilter children recursively and returns True at the first ColumnJoinFilter
		''' found; Nothing gives False.
		''' </summary>
		Public Shared Function ContainsJoinFilter(ByVal filter As BaseFilter) As Boolean
			If (IsNothing(filter)) Then
				Return False
			End If

			If (TypeOf filter Is ColumnJoinFilter) Then
				Return True
			End If

			If (TypeOf filter Is CompoundFilter) Then
				Dim col As CompoundFilter = CType(filter, CompoundFilter)
				Dim filterId As String

				For Each filterId In col.GetFilterIDs()
					Dim subFilter As BaseFilter = col.GetFilter(filterId)

					If (ContainsJoinFilter(subFilter)) Then
						Return True
					End If
				Next
			End If

			Return False
		End Function

		''' <summary>
		''' A primary key or any column flagged IsUnique makes this True.
		''' </summary>
		Public Shared Function TableHasUniqueColumns( _
				ByVal table As TableDefinition, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType) As Boolean

			If (table.IsHasPrimaryKey()) Then
				Return True
			End If

			For Each col As BaseColumn In table.ColumnList
				If (col.IsUnique) Then
					Return True
				End If
			Next

			Return False
		End Function

		''' <summary>
		''' Post-increments the caller's counter, so passing 0 returns COL_0 and leaves 1. Sharing
		''' one counter across a query keeps the aliases distinct.
		''' </summary>
		Public Shared Function GetColumnAlias(ByRef index As Integer) As String
			Dim aliasString As String = String.Format(SQLUniqueColumnAlias, index)
			index = index + 1
			Return aliasString
		End Function

		''' <summary>
		''' Builds a quoted header line from the resolved selection's column Names, using the
		''' current culture's list separator and doubling embedded quotes. A first name starting
		''' with ID in any case gets an x in front, so Id becomes "xId".
		''' </summary>
		Public Shared Function GenerateExportTitle(ByVal selection As SqlBuilderColumnSelection, ByVal joinList As TableJoinList, ByVal generationSql As SqlGenerationArgs) As String
			If selection Is Nothing Then
				Throw New System.ArgumentNullException("selection")
			End If

			Dim resolvedSelection As SqlBuilderColumnSelection
			resolvedSelection = CType(selection.Resolve(generationSql, joinList), SqlBuilderColumnSelection)

			Dim sbTitleLine As System.Text.StringBuilder = New System.Text.StringBuilder(1000)
			For Each sqlColumnOpertion As SqlBuilderColumnOperation In resolvedSelection.Items
				If sbTitleLine.Length > 0 Then
					sbTitleLine.Append(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator)
					sbTitleLine.Append("""")
					sbTitleLine.Append(sqlColumnOpertion.Column.Name.Replace("""", """"""))
					sbTitleLine.Append("""")
				Else
					sbTitleLine.Append("""")
					If (StringUtils.InvariantUCase(sqlColumnOpertion.Column.Name).StartsWith("ID", StringComparison.InvariantCulture)) Then
						sbTitleLine.Append(("x" & sqlColumnOpertion.Column.Name).Replace("""", """"""))
					Else
						sbTitleLine.Append(sqlColumnOpertion.Column.Name.Replace("""", """"""))
					End If
					sbTitleLine.Append("""")
				End If
			Next

			Return sbTitleLine.ToString()
		End Function

		''' <summary>
		''' Builds one SQL expression that concatenates every exportable column's text with the
		''' culture's list separator as a quoted literal. For example on SQL Server: a + ',' + b.
		''' For MySQL the same parts become CONCAT(a , ',' , b ). The separator literal is not
		''' quote-escaped.
		''' </summary>
		Public Shared Function GenerateExportSelect(ByVal selection As SqlBuilderColumnSelection, ByVal joinList As TableJoinList, ByVal generationSql As SqlGenerationArgs) As String
			If selection Is Nothing Then
				Throw New ArgumentNullException("selection")
			End If

			Dim concatOp As String = GetConcatOperator(generationSql.Adapter.AdapterMetaData.AdapterType)

			Dim resolvedSelection As SqlBuilderColumnSelection
			resolvedSelection = CType(selection.Resolve(generationSql, joinList), SqlBuilderColumnSelection)

			Dim sqlColumnOpertion As SqlBuilderColumnOperation

			Dim sqlExpPart As String
			Dim selectSQL As System.Text.StringBuilder = New System.Text.StringBuilder(100)
			Dim idx As Integer = 1
			' An operator ending in "()" names a function (MySQL CONCAT): the parts become its
			' arguments, e.g. CONCAT(a, ',', b). Any other operator is used infix.
			Dim concatFunction As Boolean = concatOp.EndsWith("()", StringComparison.InvariantCulture)
			If concatFunction Then
				concatOp = ","
			End If
			For Each sqlColumnOpertion In resolvedSelection.Items
				' A column that is not exportable adds neither an expression nor a separator.
				If (sqlColumnOpertion.Column.IsValuesExportable(generationSql.Adapter.AdapterMetaData)) Then
					If selectSQL.Length > 0 Then
						selectSQL.Append(concatOp)
						selectSQL.Append(" '" & System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator & "' ")
						selectSQL.Append(concatOp)
					End If

					' The column is first encoded like a select-list item, including any alias
					' info and operation, then wrapped as export text.
					sqlExpPart = ConstructColumnExportExpression( _
							sqlColumnOpertion.Column, _
							Encode( _
								sqlColumnOpertion.Column, _
								sqlColumnOpertion.AliasInfo, _
								sqlColumnOpertion.Operation, _
								generationSql.Adapter.AdapterMetaData.AdapterType), _
							generationSql.Adapter.AdapterMetaData.AdapterType)

					selectSQL.Append(sqlExpPart)
					selectSQL.Append(" ")
				End If
			Next

			If concatFunction Then
				Return "CONCAT(" & selectSQL.ToString() & ")"
			End If
			Return selectSQL.ToString()
		End Function

		''' <summary>
		''' Wraps an encoded column so it exports as text. Strings are quoted with inner quotes
		''' doubled and NULLs become empty, on SQL Server e.g. '"' + REPLACE(IsNULL(x, ''), '"',
		''' '""') + '"'. SQL Server dates use style 21, Oracle dates mm/dd/yyyy hh24:mi, and MySQL
		''' only maps NULL to ''. Other adapters keep the column unchanged.
		''' </summary>
		Friend Shared Function ConstructColumnExportExpression( _
				ByVal col As BaseColumn, _
				ByVal colIdentifier As String, _
				ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			Dim typeCode As TypeCode

			Dim selectSQLPart As String = "{0}"
			Dim selColIdentifier As String = colIdentifier

			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					' Access leaves numeric and date values unwrapped; only string types get
					' quoting.
					typeCode = DataTypes.OleDbTypeToSystemTypeCode(col.DbDataType)

					If DataTypes.IsTypeCodeString(typeCode) Then
						selectSQLPart = "'""' & STRREP({0}, '""', '""""') & '""' "
					Else
						'+ is numeric, date-time types
						selectSQLPart = "{0}"

					End If

				Case AdapterMetaData.SQLAdapterType.SQLServer
					typeCode = DataTypes.SqlDbTypeToSystemTypeCode(col.DbDataType)
					
					If DataTypes.IsTypeCodeDateTime(typeCode) Then
						selectSQLPart = "IsNULL(Convert(nvarchar, {0}, 21), '')"
					ElseIf DataTypes.IsTypeCodeString(typeCode) Then
						selectSQLPart = "'""' + REPLACE(IsNULL({0}, ''), '""', '""""') + '""' "
					ElseIf DataTypes.IsTypeCodeNumeric(typeCode) Then
						selectSQLPart = "IsNULL(Convert(nvarchar, {0}), '')"
					ElseIf DataTypes.IsDbTypeGuid(col.DbDataType) Then
						selectSQLPart = "IsNULL(Convert(varchar(36), {0}), '')"
					Else
						selectSQLPart = "'""' + IsNULL(Convert(nvarchar, {0}), '') + '""'"
					End If

				Case AdapterMetaData.SQLAdapterType.Oracle
					typeCode = DataTypes.OracleDbTypeToSystemTypeCode(col.DbDataType)

					If DataTypes.IsTypeCodeDateTime(typeCode) Then
						selectSQLPart = "NVL(TO_NCHAR({0}, 'mm/dd/yyyy hh24:mi'), '')"
					ElseIf DataTypes.IsTypeCodeString(typeCode) Then
						selectSQLPart = "'""' || REPLACE(NVL(TO_NCHAR({0}), ''), '""', '""""') || '""' "
					ElseIf DataTypes.IsTypeCodeNumeric(typeCode) Then
						selectSQLPart = "NVL({0}, '')"
					Else
						selectSQLPart = "'""' || NVL({0}, '') || '""'"
					End If

				Case AdapterMetaData.SQLAdapterType.MySQL
					selectSQLPart = "IFNULL({0}, '')"

				Case Else
					'+ for our reasons we will not convert the numeric and DateTime fields to varchar
					'+ we will leave it as it is (it will be converted anyway from the dataReader)

			End Select

			selColIdentifier = String.Format(selectSQLPart, colIdentifier)

			Return selColIdentifier

		End Function

		''' <summary>
		''' Builds DELETE FROM table with an optional WHERE clause. The filter used is the result of
		''' Clone() and Resolve(), not the passed object, and it must apply to this table alone. Its
		''' alias is set to the marker so column names come out unqualified. Joins collected into
		''' innerJoinSFC are not used.
		''' </summary>
		Public Shared Function EncodeDeleteQuery(ByVal table As TableDefinition, ByVal filter As BaseFilter, ByVal generationSql As SqlGenerationArgs) As String


			Dim clonedFilter As BaseFilter = filter

			If (Not IsNothing(clonedFilter)) Then
				'+ Operate on a copy
				clonedFilter = DirectCast(filter.Clone(), BaseFilter)

				clonedFilter = DirectCast( _
					clonedFilter.Resolve(), _
					BaseFilter)
			End If

			If ((Not IsNothing(clonedFilter)) AndAlso (Not clonedFilter.IsFilterForTable(table))) Then
				Throw New InvalidOperationException("Filtering multiple tables is not supported in DeleteRecords")
			End If

			Dim resultString As String
			Dim fromString As String
			Dim whereClause As String = ""

			If (Not IsNothing(clonedFilter)) Then
				clonedFilter.SetTableAlias(SQLDoNotUseTableAlias)

				Dim filterExpression As FilterExpression
				Dim innerJoinSFC As New TableJoinList


				filterExpression = clonedFilter.ToSql(generationSql, innerJoinSFC)
				whereClause = filterExpression.Expression()

				If (Not whereClause Is Nothing AndAlso whereClause.Trim() <> "") Then
					' An expression value
					whereClause = "WHERE " & whereClause
				End If
			End If

			fromString = table.ToSQLIdentifier(generationSql)
			resultString = ""
			resultString = String.Format(SQLDeleteExpression, fromString, whereClause)

			Return resultString
		End Function

		''' <summary>
		''' Returns the infix concatenation operator; for MySQL the marker CONCAT() tells
		''' GenerateExportSelect to use the function form. Other throws.
		''' </summary>
		Public Shared Function GetConcatOperator(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					Return "&"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					Return "+"
				Case AdapterMetaData.SQLAdapterType.Oracle
					Return "||"
				Case AdapterMetaData.SQLAdapterType.MySQL
					Return "CONCAT()"
				Case Else
					Throw New Exception("GetConcatOperator usupported for database type.")
			End Select
		End Function

		''' <summary>
		''' Boolean true literal: True on Access, 1 elsewhere; Other throws.
		''' </summary>
		Public Shared Function GetTrueValue(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Dim trueVal As String = ""
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					trueVal = "True"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					trueVal = "1"
				Case AdapterMetaData.SQLAdapterType.Oracle
					trueVal = "1"
				Case AdapterMetaData.SQLAdapterType.MySQL
					trueVal = "1"
				Case Else
					Throw New System.Exception("GetTrueValue: Only Access, SQL Server, Oracle, and MySQL are supported.")
			End Select
			Return trueVal
		End Function

		''' <summary>
		''' Boolean false literal: False on Access, 0 elsewhere; Other throws.
		''' </summary>
		Public Shared Function GetFalseValue(ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			Dim falseVal As String = ""
			Select Case adapterType
				Case AdapterMetaData.SQLAdapterType.Access
					falseVal = "False"
				Case AdapterMetaData.SQLAdapterType.SQLServer
					falseVal = "0"
				Case AdapterMetaData.SQLAdapterType.Oracle
					falseVal = "0"
				Case AdapterMetaData.SQLAdapterType.MySQL
					falseVal = "0"
				Case Else
					Throw New System.Exception("GetFalseValue: Only Access, SQL Server, Oracle, and MySQL are supported.")
			End Select
			Return falseVal
		End Function

		''' <summary>
		''' Appends, for each alias key, the key text as is and an ON part joining its conditions
		''' with AND, each in parentheses. On Access the whole text is wrapped after every join.
		''' From A with keys k1 and k2 this gives ((A k1 ON (c1)) k2 ON (c2)), the nesting Access
		''' needs for several joins.
		''' </summary>
		Public Shared Function GenerateJoinedFromClause(ByVal fromClause As String, ByVal joinList As TableJoinList, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String
			If (fromClause Is Nothing) Then
				Throw New System.ArgumentNullException("fromClause")
			End If

			Dim sqlExpression As New System.Text.StringBuilder(100)
			sqlExpression.Append(fromClause)

			If Not joinList Is Nothing AndAlso joinList.Count() > 0 Then
				Dim tableAlias As String
				For Each tableAlias In joinList.GetTableAliasStatmentKeys()
					If sqlExpression.Length > 0 Then
						sqlExpression.Append(" ")
					End If

					Dim joinWhereClause As New System.Text.StringBuilder(100)
					Dim joinStatmentsList As ArrayList = joinList.GetJoinStatmentsList(tableAlias)

					If Not joinStatmentsList Is Nothing Then
						Dim joinStatment As String
						For Each joinStatment In joinStatmentsList
							If Len(Trim(joinStatment)) > 0 Then
								If joinWhereClause.Length > 0 Then
									joinWhereClause.Append(" AND ")
								End If

								' A condition already starting with ( and ending with ) is
								' appended without extra parentheses.
								If (joinStatment.StartsWith("(", StringComparison.InvariantCulture) AndAlso joinStatment.EndsWith(")")) Then
									joinWhereClause.Append(joinStatment)
								Else
									joinWhereClause.Append("(")
									joinWhereClause.Append(joinStatment)
									joinWhereClause.Append(")")
								End If
							End If
						Next
					End If

					sqlExpression.Append(tableAlias)

					' A key with no non-blank condition is appended with no ON part.
					If Len(Trim(joinWhereClause.ToString())) > 0 Then
						sqlExpression.Append(" ON ")

						Dim joinWhereClauseCurrent As String = joinWhereClause.ToString()
						If (joinWhereClauseCurrent.StartsWith("(", StringComparison.InvariantCulture) AndAlso joinWhereClauseCurrent.EndsWith(")")) Then
							sqlExpression.Append(joinWhereClauseCurrent)
						Else
							sqlExpression.Append("(")
							sqlExpression.Append(joinWhereClauseCurrent)
							sqlExpression.Append(")")
						End If
					End If

					Select Case adapterType
						Case AdapterMetaData.SQLAdapterType.Access
							sqlExpression.Insert(0, "(")
							sqlExpression.Append(")")
						Case Else
					End Select

				Next
			End If
			Return sqlExpression.ToString()
		End Function

		''' <summary>
		''' Chooses the template from the word returned by Encode(operation): IIF and CASE get their
		''' empty-string templates, any other word the generic function wrapper.
		''' </summary>
		Public Shared Function GetSQLQualifiedIdentifierWithOperator(ByVal operationStr As String) As String
			Select Case operationStr
				Case "IIF"
					Return SQLQualifiedIdentifierWithAccessCaseOperator
				Case "CASE"
					Return SQLQualifiedIdentifierWithStandardCaseOperator
				Case Else
					Return SQLQualifiedIdentifierWithOperator
			End Select
		End Function

		''' <summary>
		''' Only Oracle BINARY_FLOAT, BINARY_DOUBLE and XMLTYPE get a CAST; every other case returns
		''' Nothing. includeTableName picks between a table.column pair and a single slot, and
		''' includeColumnName is not read.
		''' </summary>
		Public Shared Function GetColumnTypeConversionFormatString(ByVal dbType As String, ByVal includeTableName As Boolean, ByVal includeColumnName As Boolean, ByVal adapterType As AdapterMetaData.SQLAdapterType) As String

			If (adapterType = AdapterMetaData.SQLAdapterType.Oracle) Then
				Select Case dbType
					Case "BINARY_FLOAT", "BINARY_DOUBLE"
						If (includeTableName) Then
							Return "CAST({0}.{1} AS NUMBER)"
						Else
							Return "CAST({0} AS NUMBER)"
						End If
					Case "XMLTYPE"
						If (includeTableName) Then
							Return "CAST({0}.{1} AS VARCHAR2(4000))"
						Else
							Return "CAST({0} AS VARCHAR2(4000))"
						End If
					Case Else
						Return Nothing
				End Select
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Maps the same Oracle types as the casts above to their cast targets; any other type name
		''' is returned unchanged.
		''' </summary>
		Public Shared Function GetOracleParameterType(ByVal dbType As String) As String
			Select Case dbType
				Case "BINARY_FLOAT", "BINARY_DOUBLE"
					Return "NUMBER"
				Case "XMLTYPE"
					Return "VARCHAR2"
				Case Else
					Return dbType
			End Select
		End Function

	End Class

End Namespace
