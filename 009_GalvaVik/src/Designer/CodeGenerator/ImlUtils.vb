' Turns the where-clause entries of a query definition into lines of VB or C# source text that
' build data filters, and works out default display-width and maximum-length strings for columns
' from their type. ParseQueryDefIntoFilterConstructors walks each clause in turn. It expands a
' clause that has an Origin into six bounding-box conditions, maps the operator text to a
' comparison-operator name, and picks a filter constructor template by operand type and by whether
' the column is a key or a number. URL operands are queued separately and wrapped in a WhereClause
' block that is appended after the other lines. The bracket helpers split "[alias].[field]"
' strings; a value with two "].[" separators is treated as a named-query reference, and its first
' segment is dropped. The boolean-literal helpers read the shared CodeLanguage value, which
' ParseQueryDefIntoFilterConstructors sets before it uses them, so any other caller must set it
' first.
Imports System
Imports System.Globalization
Imports System.Management
Imports GalvaVik.Designer.CodeGeneration.Utils
#If Not VersaTile
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
#End If

Namespace Designer.CodeGenerator
''' <summary>
''' All members are Shared, so the class holds no per-instance state; the only state is the language
''' field below.
''' </summary>
Friend Class ImlUtils
	''' <summary>
	''' One process-wide value behind CodeLanguage, read by the GetWCTrueFalse and
	''' GetWCTrueFalseWithComma overloads when they choose between VB and C# literal spelling.
	''' </summary>
	Private Shared _codeLang As CodeLanguage
	''' <summary>
	''' Setting this changes the output of every later boolean-literal helper call, whoever makes
	''' it.
	''' </summary>
	Friend Shared Property CodeLanguage() As CodeLanguage
		Get
			Return _codeLang
		End Get
		Set(ByVal Value As CodeLanguage)
			_codeLang = Value
		End Set
	End Property

	''' <summary>
	''' Maps "Yes" to True and "No" to False, spelled for the current language ("True"/"true",
	''' "False"/"false"). Any other value, including Nothing or "", recurses with "Yes" or "No"
	''' chosen by defaultVal. For example, Nothing with defaultVal True under CSharp gives "true".
	''' </summary>
	Friend Shared Function GetWCTrueFalse(ByVal compareDFKAVal As String, ByVal defaultVal As Boolean) As String
		If compareDFKAVal = "Yes" Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return "True"
				Case CodeLanguage.CSharp
					Return "true"
				Case CodeLanguage.JScript
			End Select
		ElseIf compareDFKAVal = "No" Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return "False"
				Case CodeLanguage.CSharp
					Return "false"
				Case CodeLanguage.JScript
			End Select
		Else
			' The recursive call passes a recognised value, so it resolves in a single extra step.
			If defaultVal Then
				Return GetWCTrueFalse("Yes", defaultVal)
			Else
				Return GetWCTrueFalse("No", defaultVal)
			End If
		End If
	End Function

	''' <summary>
	''' Like GetWCTrueFalse, but prefixes ", " so the result can be appended directly as a trailing
	''' call argument. Any value other than "Yes" or "No" gives "", so no extra argument is emitted
	''' and the called method's own overload applies.
	''' </summary>
	Friend Shared Function GetWCTrueFalseWithComma(ByVal compareDFKAVal As String) As String
		If (compareDFKAVal = "Yes") Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return ", True"
				Case CodeLanguage.CSharp
					Return ", true"
				Case CodeLanguage.JScript
			End Select
		ElseIf compareDFKAVal = "No" Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return ", False"
				Case CodeLanguage.CSharp
					Return ", false"
				Case CodeLanguage.JScript
			End Select
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Same mapping as the two-argument overload, but an unrecognised value gives "" instead of
	''' falling back to a default.
	''' </summary>
	Friend Shared Function GetWCTrueFalse(ByVal compareDFKAVal As String) As String
		If (compareDFKAVal = "Yes") Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return "True"
				Case CodeLanguage.CSharp
					Return "true"
				Case CodeLanguage.JScript
			End Select
		ElseIf (compareDFKAVal = "No") Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return "False"
				Case CodeLanguage.CSharp
					Return "false"
				Case CodeLanguage.JScript
			End Select
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Comma-prefixed form with a default: a value other than "Yes" or "No" becomes ", True" or ",
	''' False" (cased for the language) according to defaultVal, through one recursive call.
	''' </summary>
	Friend Shared Function GetWCTrueFalseWithComma(ByVal compareDFKAVal As String, ByVal defaultVal As Boolean) As String
		If compareDFKAVal = "Yes" Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return ", True"
				Case CodeLanguage.CSharp
					Return ", true"
				Case CodeLanguage.JScript
			End Select
		ElseIf compareDFKAVal = "No" Then
			Select Case _codeLang
				Case CodeLanguage.VB
					Return ", False"
				Case CodeLanguage.CSharp
					Return ", false"
				Case CodeLanguage.JScript
			End Select
		Else
			If defaultVal Then
				Return GetWCTrueFalseWithComma("Yes", defaultVal)
			Else
				Return GetWCTrueFalseWithComma("No", defaultVal)
			End If
		End If
	End Function

	''' <summary>
	''' Returns an ArrayList of generated source statements, one string per entry, with duplicates
	''' suppressed by AddFilter. When forCreatingWC is True, URL operands become query-string
	''' lookups in a trailing WhereClause block, and formulas are emitted as EvaluateFormula(...,
	''' false). When it is False, URL operands become ParameterValueFilter lines, and formulas omit
	''' the second argument.
	''' </summary>
	Friend Shared Function ParseQueryDefIntoFilterConstructors(ByVal queryDef As QueryDefinition, ByVal codeLang As CodeLanguage, Optional ByVal forCreatingWC As Boolean = True) As ArrayList
		' Maps each table alias to the access-type name from NamingPolicy; it is used to name the
		' table in the generated CreateInstance calls.
		Dim mapTableAliasToUniqueName As New Hashtable(10)
		' Maps each table alias to the table's unique name; the SortedList enumerates the aliases
		' in sorted key order.
		Dim mapTableAliasToTableDef As SortedList = queryDef.GetAllTableAliases()
		Dim finalFilterLines As New ArrayList
		Dim columns As Hashtable
		Dim latColUniqName As String = Nothing
		Dim lngColUniqName As String = Nothing
		Dim geoTableAliasName As String = Nothing
		Dim tableAliasUniqNameHt As SortedList

		Dim rowLines As Integer
		Dim schema As SchemaManager = Common.SchemaMgr
		Dim tableAlias As String
		Dim geoLookupLines As ArrayList = New ArrayList
		Dim singleTab As String = "    "
		' Sets the shared language so that the GetWCTrueFalse helpers called further down spell
		' their literals for the same language as the templates.
		ImlUtils.CodeLanguage = codeLang
		For Each tableAlias In mapTableAliasToTableDef.Keys
			Dim tableUniqueName As String = CStr(mapTableAliasToTableDef(tableAlias))
			Dim tableAccessTypeName As String = NamingPolicy.GetTableAccessTypeName(tableUniqueName)
			mapTableAliasToUniqueName.Add(tableAlias, tableAccessTypeName)
			' Each lookup is retried on later tables while it still yields Nothing, and
			' geoTableAliasName is reassigned on each attempt. The alias therefore follows the
			' table of the most recent lookup, not necessarily the table that supplied the column
			' name.
			If IsNothing(latColUniqName) Then
				latColUniqName = XSLTCodeGenFunctions.GetTableLatitudeColumnName(tableUniqueName)
				geoTableAliasName = NamingPolicy.GetTableAliasName(tableUniqueName)
			End If
			If IsNothing(lngColUniqName) Then
				lngColUniqName = XSLTCodeGenFunctions.GetTableLongitudeColumnName(tableUniqueName)
				geoTableAliasName = NamingPolicy.GetTableAliasName(tableUniqueName)
			End If
		Next

		' Each value is a Hashtable keyed by strings such as "TableAlias", "Field" and "Operator";
		' Nothing entries are skipped.
		tableAliasUniqNameHt = queryDef.whereClauses
		For Each columns In tableAliasUniqNameHt.GetValueList()
			rowLines = 1
			If Not IsNothing(columns) Then
				Dim tableAlias2, field2, operator2, type2, value2, geoOrigin2, geoRadius2, compareDFKAVal As String
				Dim tableUniqueName As String
				Dim tableAccessTypeName As String
				Dim tableName As String
				Dim fieldAccessDotName As String
				Dim ignoreBlankStringDefined As String
				tableAlias2 = CStr(columns("TableAlias"))
				field2 = CStr(columns("Field"))
				operator2 = CStr(columns("Operator"))
				type2 = CStr(columns("Operand.Type"))
				value2 = CStr(columns("Operand.Value"))
				geoOrigin2 = CStr(columns("Origin"))
				geoRadius2 = CStr(columns("Radius"))
				compareDFKAVal = CStr(columns("CompareDFKA"))
				ignoreBlankStringDefined = CStr(columns("IgnoreBlankString"))
				' A clause with an Origin is expanded into six generated conditions; every other
				' clause gives one pass of the inner loop.
				If IsNothing(geoOrigin2) Then
					rowLines = 1
				Else
					rowLines = 6
				End If
				For i As Integer = 1 To rowLines
					' In geo mode, each pass overwrites the clause's own field, operator and
					' operand with those of the pass. Passes 1 and 2 require latitude and
					' longitude to be non-null. Passes 3 to 6 bound latitude by the north and
					' south edges and longitude by the west and east edges. For example, with
					' Origin "O" and Radius "5", pass 3 gives latitude <= the formula
					' BoundingBoxEdge(O, 5, "north").
					If Not IsNothing(geoOrigin2) Then
						Dim uniqueLatFieldName As String = "[" & geoTableAliasName & "].[" & latColUniqName & "]"
						Dim uniqueLngFieldName As String = "[" & geoTableAliasName & "].[" & lngColUniqName & "]"

						tableAlias2 = geoTableAliasName
						Select Case i
							Case 1
								field2 = uniqueLatFieldName
								operator2 = "IS NOT NULL"
							Case 2
								field2 = uniqueLngFieldName
								operator2 = "IS NOT NULL"

							Case 3
								field2 = uniqueLatFieldName
								operator2 = "<="
								type2 = "Formula"
								value2 = "BoundingBoxEdge(" & geoOrigin2 & ", " & geoRadius2 & ", ""north"")"
							Case 4
								field2 = uniqueLatFieldName
								operator2 = ">="
								type2 = "Formula"
								value2 = "BoundingBoxEdge(" & geoOrigin2 & ", " & geoRadius2 & ", ""south"")"
							Case 5
								field2 = uniqueLngFieldName
								operator2 = ">="
								type2 = "Formula"
								value2 = "BoundingBoxEdge(" & geoOrigin2 & ", " & geoRadius2 & ", ""west"")"
							Case 6
								field2 = uniqueLngFieldName
								operator2 = "<="
								type2 = "Formula"
								value2 = "BoundingBoxEdge(" & geoOrigin2 & ", " & geoRadius2 & ", ""east"")"
						End Select
					End If
					Dim tableDefinitionCode As String
					Dim filterFieldName As String
					Dim filterComparisonType As String
					Dim filterComparisonValue As String
					Dim origTableName As String
					Dim finalFunctionCode As String
					Dim pageParamColAliasName As String
					' Resolves the table unique name through the alias; in geo mode the alias is
					' geoTableAliasName from the first loop.
					tableUniqueName = CStr(mapTableAliasToTableDef(tableAlias2))

					' field2 is expected in "[alias].[column]" form; the text between the first
					' "[" and the first "].[" is resolved to a table name.
					origTableName = TableNamingManager.GetTableNameFromTableUniqueName(ExtractTableAliasFromOperandValue(field2))
					fieldAccessDotName = BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(ConvertClauseFieldToUniqueFieldName(field2))
					tableName = TableNamingManager.GetTableNameFromTableUniqueName(CStr(mapTableAliasToUniqueName(tableAlias2)))

					' Builds a source expression that, at run time, fetches the filtered column
					' object by its "Table.Field" name. The C# form uses verbatim @ strings.
					Select Case codeLang
						Case CodeLanguage.VB
							tableDefinitionCode = _
							 "BaseClasses.Data.BaseTable.CreateInstance(""" & tableName & """)" _
							 & ".TableDefinition.ColumnList.GetByUniqueName(""" _
							 & fieldAccessDotName _
							 & """)"
						Case CodeLanguage.CSharp
							tableDefinitionCode = _
							 "BaseClasses.Data.BaseTable.CreateInstance(@""" & tableName & """)" _
							 & ".TableDefinition.ColumnList.GetByUniqueName(@""" _
							 & fieldAccessDotName _
							 & """)"
					End Select
					' Null tests become = or != against an empty value with the operand type
					' cleared. Because type2 is Nothing, later branches substitute the language's
					' null string as the comparison value.
					Select Case BaseClasses.Utils.StringUtils.InvariantUCase(operator2)
						Case "IS NULL", "NULL"
							operator2 = "="
							value2 = ""
							type2 = Nothing
						Case "IS NOT NULL", "NOT NULL"
							operator2 = "!="
							value2 = ""
							type2 = Nothing
					End Select
					' Captured before any operand rewriting, so the digit test further down sees
					' the raw operand (for example 42) rather than a quoted literal or an
					' expression.
					filterComparisonValue = value2
					' Matched case-insensitively; an empty operator is treated as equality.
					Select Case operator2.ToLower(CultureInfo.InvariantCulture)
						Case "=", ""
							filterComparisonType = "EqualsTo"
						Case "!="
							filterComparisonType = "Not_Equals"
						Case ">"
							filterComparisonType = "Greater_Than"
						Case "<"
							filterComparisonType = "Less_Than"
						Case ">="
							filterComparisonType = "Greater_Than_Or_Equal"
						Case "<="
							filterComparisonType = "Less_Than_Or_Equal"
						Case "contains"
							filterComparisonType = "Contains"
						Case "like"
							filterComparisonType = "Like"
						Case "not like"
							filterComparisonType = "Not_Like"
						Case "does not contain"
							filterComparisonType = "Not_Contains"
						Case "like start_with"
							filterComparisonType = "Starts_With"
						Case "like end_with"
							filterComparisonType = "Ends_With"
					End Select
					' The mapped name is checked against the runtime enum. If ToComparisonOperator
					' throws, for example on an unmatched operator, EqualsTo is used.
					Try
						filterComparisonType = BaseClasses.Data.BaseFilter.ToComparisonOperator(filterComparisonType).ToString()
					Catch
						filterComparisonType = BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo.ToString()
					End Try
					' A CurrentRecord operand is processed from here on as a Field operand whose
					' value is CurrentRow.
					Select Case type2
						Case OperandValueType.CurrentRecord.ToString()
							type2 = OperandValueType.Field.ToString()
							value2 = "CurrentRow"
					End Select
					' A Field operand valued LoggedInUserID becomes a SignedInUserFilter on the
					' column. Its last argument comes from CompareDFKA, with False as the default.
					If type2 = OperandValueType.Field.ToString() AndAlso value2 = "LoggedInUserID" Then
						Select Case codeLang
							Case CodeLanguage.VB
								AddFilter( _
								 finalFilterLines, "filter.AddFilter(" _
								  & String.Format( _
										"New BaseClasses.Data.SignedInUserFilter({0}, New BaseClasses.Data.IdentifierAliasInfo(""{1}"", Nothing), BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, False) & ")", _
										 tableDefinitionCode, _
										 origTableName, _
										 filterComparisonType _
										 ) _
								  & ")" _
								 )
							Case CodeLanguage.CSharp
									 AddFilter( _
							   finalFilterLines, _
								  "filter.AddFilter(" _
								  & String.Format( _
										"new BaseClasses.Data.SignedInUserFilter({0}, new BaseClasses.Data.IdentifierAliasInfo(@""{1}"", null), BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, False) & ")", _
										 tableDefinitionCode, _
										 origTableName, _
										 filterComparisonType _
										 ) _
								  & ");" _
										 )
						End Select
					ElseIf type2 = OperandValueType.URL.ToString Then
						' Doubling quotes keeps the parameter name valid inside both a VB string
						' literal and a C# verbatim @ literal. In this branch the code goes to
						' geoLookupLines, not to finalFilterLines, and is emitted at the end
						' inside the WhereClause block.
						If forCreatingWC Then
							value2 = value2.Replace("""", """""")
							' Reads the EncryptURL option from the application settings. When it
							' is on, the generated code decrypts the query-string value through
							' the page's Decrypt and checks it for blank again before it ANDs it
							' into wc. The four-space singleTab builds the nesting indentation of
							' the emitted lines.
							If CBool(AppInfoSettings.Current.GetOptionValue("EncryptURL", "GeneralAppOptions/Security", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then
								Dim recIDCode As String = ""
								Select Case codeLang
									Case CodeLanguage.CSharp
										geoLookupLines.Add( _
											String.Format("recID = this.Page.Request.QueryString[@""{0}""];", value2) & vbNewLine _
											& singleTab & singleTab & singleTab & "if((recID != null) && (recID.Trim() != """")) {" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "recID = ((BaseApplicationPage)(this.Page)).Decrypt(recID);" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "if((recID != null) && (recID.Trim() != """")) {" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & singleTab & String.Format("wc.iAND({0}, BaseFilter.ComparisonOperator." & filterComparisonType & ", recID" & GetWCTrueFalseWithComma(compareDFKAVal) & ");", tableDefinitionCode) & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "}" & vbNewLine _
											& singleTab & singleTab & singleTab & "}" _
										)
									Case CodeLanguage.VB
										geoLookupLines.Add( _
											String.Format("recID = Me.Page.Request.QueryString(""{0}"")", value2) & vbNewLine _
											& singleTab & singleTab & singleTab & "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "recID = (DirectCast(Me.Page, BaseApplicationPage)).Decrypt(recID)" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & singleTab & String.Format("wc.iAND({0}, BaseFilter.ComparisonOperator." & filterComparisonType & ", recID" & GetWCTrueFalseWithComma(compareDFKAVal) & ")", tableDefinitionCode) & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "End If" & vbNewLine _
											& singleTab & singleTab & singleTab & "End If" _
										)
									Case CodeLanguage.JScript
								End Select
							Else
								' Unencrypted variant: the generated code reads the parameter and
								' ANDs it into wc only when the parameter is present and not
								' blank.
								Dim recIDCode As String = ""
								Select Case codeLang
									Case CodeLanguage.CSharp
										geoLookupLines.Add( _
											String.Format("recID = this.Page.Request.QueryString[@""{0}""];", value2) & vbNewLine _
											& singleTab & singleTab & singleTab & "if((recID != null) && (recID.Trim() != """")) {" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & String.Format("wc.iAND({0}, BaseFilter.ComparisonOperator." & filterComparisonType & ", recID" & GetWCTrueFalseWithComma(compareDFKAVal) & ");", tableDefinitionCode) & vbNewLine _
											& singleTab & singleTab & singleTab & "}" _
										)
									Case CodeLanguage.VB
										geoLookupLines.Add( _
											String.Format("recID = Me.Page.Request.QueryString(""{0}"")", value2) & vbNewLine _
											& singleTab & singleTab & singleTab & "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & String.Format("wc.iAND({0}, BaseFilter.ComparisonOperator." & filterComparisonType & ", recID" & GetWCTrueFalseWithComma(compareDFKAVal) & ")", tableDefinitionCode) & vbNewLine _
											& singleTab & singleTab & singleTab & singleTab & "End If" _
										)
								End Select
							End If
						Else
							' Without WhereClause generation, the URL parameter name is passed to
							' a ParameterValueFilter, together with False and an alias info built
							' from an empty name.
							value2 = value2.Replace("""", """""")
							Select Case codeLang
								Case CodeLanguage.VB
									AddFilter(finalFilterLines, _
										"filter.AddFilter(" & String.Format("New BaseClasses.Data.ParameterValueFilter({0}, ""{1}"", BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False, New BaseClasses.Data.IdentifierAliasInfo(""{3}"", Nothing))", tableDefinitionCode, value2, filterComparisonType, "") & ")")
								Case CodeLanguage.CSharp
									AddFilter(finalFilterLines, _
										"filter.AddFilter(" & String.Format("new BaseClasses.Data.ParameterValueFilter({0}, @""{1}"", BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false, new BaseClasses.Data.IdentifierAliasInfo(@""{3}"", null))", tableDefinitionCode, value2, filterComparisonType, "") & ");")
							End Select
						End If
					Else
						' The remaining operand types rewrite value2 into the source expression
						' that the filter template will hold as its comparison value.
						Select Case type2
							Case OperandValueType.Field.ToString
								Select Case value2
									Case "CurrentRow", "CurrentRow()"
										value2 = """TODO"""
								End Select
							' Doubles embedded quotes and then wraps the text. C# adds @ so that
							' doubling stays the escape. For example, He said "hi" becomes "He
							' said ""hi""" in VB and @"He said ""hi""" in C#.
							Case OperandValueType.TextConstant.ToString
								Select Case codeLang
									Case CodeLanguage.VB
										value2 = value2.Replace("""", """""")
										value2 = """" & value2 & """"
									Case CodeLanguage.CSharp
										value2 = value2.Replace("""", """""")
										value2 = """" & value2 & """"
										value2 = "@" & value2
									Case CodeLanguage.JScript
								End Select
							' Multi-line formulas are first joined into one line so that they fit
							' in a single string literal passed to EvaluateFormula.
							Case OperandValueType.Formula.ToString
								value2 = XSLTCodeGenFunctions.ConcatLinesIntoOne(value2)
								If forCreatingWC Then
									value2 = "EvaluateFormula(""" & value2 & """, false)"
								Else
									value2 = "EvaluateFormula(""" & value2 & """)"
								End If

							' A UniqueField operand is used as written.
							Case OperandValueType.UniqueField.ToString

							' Splits the operand into the table alias, the column alias and the
							' column's unique name. value2 becomes code that fetches that column
							' through the alias's access-type name, and pageParamColAliasName
							' feeds the join filter below.
							Case OperandValueType.PageParameter.ToString
								Dim pageParamTabName As String = ExtractTableAliasFromOperandValue(value2)
								pageParamColAliasName = ExtractUniqueFieldValueAliasFromOperandValue(value2)
								Dim pageParamUniqueColName As String = ExtractUniqueFieldValueFromOperandValue(value2)

								Select Case codeLang
									Case CodeLanguage.VB
										value2 = String.Format("BaseClasses.Data.BaseTable.CreateInstance(""{0}"").TableDefinition.ColumnList.GetByUniqueName(""{1}"")", mapTableAliasToUniqueName(pageParamTabName), BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(pageParamUniqueColName))
									Case CodeLanguage.CSharp
										value2 = String.Format("BaseClasses.Data.BaseTable.CreateInstance(@""{0}"").TableDefinition.ColumnList.GetByUniqueName(@""{1}"")", mapTableAliasToUniqueName(pageParamTabName), BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(pageParamUniqueColName))
								End Select
						End Select
						Dim filterCode As String
						Dim filterTemplate As String
						' A page-parameter operand produces a ColumnJoinFilter that compares the
						' filtered column with the other column, each with its own alias info.
						If (type2 IsNot Nothing) AndAlso type2.Equals(OperandValueType.PageParameter.ToString) Then
							Select Case codeLang
								Case CodeLanguage.VB
									filterTemplate = "New BaseClasses.Data.ColumnJoinFilter({0}, New BaseClasses.Data.IdentifierAliasInfo(""{1}"", Nothing), {2}, New BaseClasses.Data.IdentifierAliasInfo(""{3}"", Nothing),  BaseClasses.Data.BaseFilter.ComparisonOperator.{4}, False)"
								Case CodeLanguage.CSharp
									filterTemplate = "new BaseClasses.Data.ColumnJoinFilter({0}, new BaseClasses.Data.IdentifierAliasInfo(@""{1}"", null), {2}, new BaseClasses.Data.IdentifierAliasInfo(@""{3}"", null),  BaseClasses.Data.BaseFilter.ComparisonOperator.{4}, false)"
							End Select
							filterCode = String.Format(filterTemplate, tableDefinitionCode, origTableName, value2, TableNamingManager.GetTableNameFromTableUniqueName(pageParamColAliasName), filterComparisonType)
						Else
							' Any other operand produces a ColumnValueFilter. The column
							' definition from the schema decides whether the column is a foreign
							' key and of type Number, and together with the digit test this picks
							' the default for the CompareDFKA argument.
							Dim origTableDef As XmlTableDefinition = schema.GetCurrentlyLinkedTableDefinition(tableUniqueName)
							Dim origFieldName As String = CType(ExtractFieldValueFromOperandValue(field2), String)
							Dim fieldDef As ColumnDefinition = origTableDef.GetColumnByAnyName(origFieldName)
							Dim filterFieldIsForeignKey As Boolean = (fieldDef.ForeignKeyName <> "")
							Dim filterFieldIsNumber As Boolean = fieldDef.Type.Equals("Number")
							' Removes every digit and tests for an empty remainder. So "123"
							' counts as a number, while "12a" and "-5" do not, and an empty value
							' (as left by a null test) also counts as a number.
							Dim filterCompValIsNumber As Boolean = filterComparisonValue.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "") = ""
							Dim columnValueFilterTemplate As String
							Dim columnValueFilterCncTemplate As String
							Dim columnValueFilterExactNilTemplate As String
							Dim columnValueFilterTextTemplate As String
							Dim columnValueFilterTextCncTemplate As String
							Dim columnValueFilterNumTextTemplate As String
							Dim columnValueFilterEmptyTemplate As String
							Dim columnValueFilterEmptyCncTemplate As String
							Dim columnValueFilterKeyTextTemplate As String
							Dim columnValueFilterDefaultTemplate As String
							Dim filterCompValCode As String

							' Numeric key compared with an all-digit value: the CompareDFKA
							' argument defaults to False.
							If filterFieldIsForeignKey AndAlso filterFieldIsNumber AndAlso filterCompValIsNumber Then
								columnValueFilterTemplate = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, False) & ")"
								columnValueFilterCncTemplate = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, False) & ")"
								Select Case codeLang
									Case CodeLanguage.VB
										columnValueFilterExactNilTemplate = columnValueFilterTemplate
									Case CodeLanguage.CSharp
										columnValueFilterExactNilTemplate = columnValueFilterCncTemplate
								End Select
								' A cleared type means a null test, so the language's null string
								' becomes the comparison value.
								If Not type2 Is Nothing Then
									filterCompValCode = value2
								Else
									filterCompValCode = CodeGenUtils.GetNullString(codeLang)
								End If
								filterCode = String.Format(columnValueFilterExactNilTemplate, tableDefinitionCode, filterCompValCode, filterComparisonType)
							ElseIf filterFieldIsForeignKey AndAlso filterFieldIsNumber AndAlso Not filterCompValIsNumber Then
								columnValueFilterTextTemplate = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, True) & ")"
								columnValueFilterTextCncTemplate = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, True) & ")"
								Select Case codeLang
									Case CodeLanguage.VB
										columnValueFilterNumTextTemplate = columnValueFilterTextTemplate
									Case CodeLanguage.CSharp
										columnValueFilterNumTextTemplate = columnValueFilterTextCncTemplate
								End Select
								If Not type2 Is Nothing Then
									filterCompValCode = value2
								Else
									filterCompValCode = CodeGenUtils.GetNullString(codeLang)
								End If
								filterCode = String.Format(columnValueFilterNumTextTemplate, tableDefinitionCode, filterCompValCode, filterComparisonType)
							ElseIf filterFieldIsForeignKey AndAlso Not filterFieldIsNumber Then
								columnValueFilterEmptyTemplate = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, True) & ")"
								columnValueFilterEmptyCncTemplate = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, " & ImlUtils.GetWCTrueFalse(compareDFKAVal, True) & ")"
								Select Case codeLang
									Case CodeLanguage.VB
										columnValueFilterKeyTextTemplate = columnValueFilterEmptyTemplate
									Case CodeLanguage.CSharp
										columnValueFilterKeyTextTemplate = columnValueFilterEmptyCncTemplate
								End Select
								If Not type2 Is Nothing Then
									filterCompValCode = value2
								Else
									filterCompValCode = CodeGenUtils.GetNullString(codeLang)
								End If
								filterCode = String.Format(columnValueFilterKeyTextTemplate, tableDefinitionCode, filterCompValCode, filterComparisonType)
							Else
								Select Case codeLang
									Case CodeLanguage.VB
										columnValueFilterDefaultTemplate = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False)"
									Case CodeLanguage.CSharp
										columnValueFilterDefaultTemplate = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false)"
								End Select
								If Not type2 Is Nothing Then
									filterCompValCode = value2
								Else
									filterCompValCode = CodeGenUtils.GetNullString(codeLang)
								End If
								filterCode = String.Format("" _
									& columnValueFilterDefaultTemplate _
								 , tableDefinitionCode _
								 , filterCompValCode _
								 , filterComparisonType _
									)
							End If
						End If
						' With IgnoreBlankString "Yes", a formula filter is wrapped so that it is
						' added only when the formula does not evaluate to an empty string. The
						' generated code then evaluates the formula twice, once in the test and
						' once inside the filter.
						If type2 = OperandValueType.Formula.ToString AndAlso ignoreBlankStringDefined = "Yes" Then
							Select Case codeLang
								Case CodeLanguage.VB
									filterCode = "If " + value2 + " <> """" Then filter.AddFilter(" + filterCode + ")"
								Case CodeLanguage.CSharp
									filterCode = "if (" + value2 + " != """")filter.AddFilter(" + filterCode + ");"
								Case CodeLanguage.JScript
							End Select
						Else
							Select Case codeLang
								Case CodeLanguage.VB
									filterCode = "filter.AddFilter(" & filterCode & ")"
								Case CodeLanguage.CSharp
									filterCode = "filter.AddFilter(" & filterCode & ");"
							End Select
						End If
						' AddFilter drops an exact duplicate, so clauses that generate identical
						' text give one statement.
						AddFilter(finalFilterLines, filterCode)
					End If
				Next
			End If
		Next

		' After every clause has been processed, any queued URL lookups are emitted in this order:
		' the declarations of wc and recID, then the lookup blocks that assign recID and call
		' wc.iAND, then the merge into whereClause. The generated code assumes a whereClause
		' variable is in scope.
		If (Not geoLookupLines Is Nothing) AndAlso (geoLookupLines.Count > 0) Then
			Select Case codeLang
				Case CodeLanguage.VB
					AddFilter( _
					 finalFilterLines _
					 , "Dim wc As WhereClause = New WhereClause" + vbNewLine _
					   + singleTab + singleTab + singleTab _
					   + "Dim recID As String = """"" _
					)
					' AddRange does not suppress duplicates, unlike AddFilter.
					finalFilterLines.AddRange(geoLookupLines)
					AddFilter(finalFilterLines, "whereClause.iAND(wc)")
				Case CodeLanguage.CSharp
					AddFilter( _
					 finalFilterLines _
					 , "WhereClause wc = new WhereClause();" + vbNewLine _
					   + singleTab + singleTab + singleTab _
					   + "string recID = """";" _
					)
					finalFilterLines.AddRange(geoLookupLines)
					AddFilter(finalFilterLines, "whereClause.iAND(wc);")
			End Select

		End If

		Return finalFilterLines
	End Function

	''' <summary>
	''' Appends only if no equal string is present yet. ArrayList.Contains compares with Equals, so
	''' this is a value comparison of the text, done by a linear scan.
	''' </summary>
	Private Shared Sub AddFilter(ByVal list As ArrayList, ByVal filterContent As String)
		If Not list.Contains(filterContent) Then
			list.Add(filterContent)
		End If
	End Sub


	''' <summary>
	''' For each clause whose operand is a Formula, emits one statement that sets
	''' whereClause.RunQuery to false when the formula evaluates to "--PLEASE_SELECT--" or
	''' "--ANY--". Clauses of other operand types add nothing.
	''' </summary>
	Friend Shared Function ParseQueryDefIntoFormulaResultChecking(ByVal queryDef As QueryDefinition, ByVal codeLang As CodeLanguage) As ArrayList
		Dim finalFilterLines As New ArrayList
		Dim columns As Hashtable
		Dim tableAliasUniqNameHt As SortedList

		tableAliasUniqNameHt = queryDef.whereClauses
		For Each columns In tableAliasUniqNameHt.GetValueList()
			If Not IsNothing(columns) Then
				Dim type2, value2 As String
				type2 = CStr(columns("Operand.Type"))
				value2 = CStr(columns("Operand.Value"))
				' The joining and wrapping happen for every clause; only Formula clauses use the
				' result.
				value2 = XSLTCodeGenFunctions.ConcatLinesIntoOne(value2)
				value2 = "EvaluateFormula(""" & value2 & """, false)"
				Select Case type2
					Case OperandValueType.Formula.ToString
							Dim filterCode As String
						' Every language other than CSharp gets the VB syntax.
						If codeLang = CodeLanguage.CSharp Then
								filterCode = "         if (" + value2 + " == ""--PLEASE_SELECT--"" || " + value2 + " == ""--ANY--"") whereClause.RunQuery = false;"
						Else
								filterCode = "         If (" + value2 + " = ""--PLEASE_SELECT--"" OrElse " + value2 + " = ""--ANY--"") Then whereClause.RunQuery = False"
						End If
						finalFilterLines.Add(filterCode)
				End Select
			End If
		Next
		Return finalFilterLines
	End Function

	''' <summary>
	''' Returns the text between the first character and the first "].[", so "[Orders].[Total]"
	''' gives "Orders". The input needs at least one separator; without one, Substring gets a
	''' negative length and throws.
	''' </summary>
	Friend Shared Function ExtractTableAliasFromOperandValue(ByVal clauseOperandValue As String) As String
		Dim result As String

		result = clauseOperandValue.Substring(1, clauseOperandValue.IndexOf("].[") - 1)

		Return result
	End Function

	''' <summary>
	''' Turns "[T].[C]" into "T.C". When a second separator exists, the leading named-query segment
	''' is dropped first, so "[Q].[T].[C]" also gives "T.C".
	''' </summary>
	Friend Shared Function ConvertClauseFieldToUniqueFieldName( _
	 ByVal clauseField As String _
	) As String
		Dim result As String
		Dim field As String
		Dim tableName As String
		Dim columnName As String

		field = clauseField
		Dim valueToCheck As Integer = field.IndexOf("].[")
		' Searches again past the first separator; the +2 offset keeps the "[" that opens the next
		' segment.
		If field.IndexOf("].[", valueToCheck + "].[".Length) > 0 Then
			field = field.Substring(valueToCheck + 2)
			valueToCheck = field.IndexOf("].[")
		End If
		tableName = field.Substring(1, valueToCheck - 1)
		columnName = field.Substring(valueToCheck + 3)
		' Removes the closing "]" that is left on the column part.
		columnName = columnName.Substring(0, columnName.Length - 1)
		result = tableName & "." & columnName

		Return result
	End Function

	''' <summary>
	''' Returns the first bracketed segment after any named-query prefix is dropped: "[Q].[T].[C]"
	''' and "[T].[C]" both give "T". A value with no separator gives "".
	''' </summary>
	Friend Shared Function ExtractUniqueFieldValueAliasFromOperandValue( _
	 ByVal clauseOperandValue As String _
	) As String
		Dim result As String

		Dim field As String

		field = clauseOperandValue
		If IsFromNamedQuery(clauseOperandValue) Then
			field = clauseOperandValue.Substring( _
			 clauseOperandValue.IndexOf("].[") + 2 _
			)
		End If
		Dim tableAlias As String
		tableAlias = ""
		Dim valueToCheck As Integer = field.IndexOf("].[")
		If valueToCheck > 0 Then
			tableAlias = field.Substring(1, valueToCheck - 1)
		End If

		result = tableAlias

		Return result
	End Function

	''' <summary>
	''' Gives "T.C" for "[T].[C]" (also after a named-query prefix is dropped). A single bracketed
	''' name such as "[C]" just loses its outer brackets and gives "C".
	''' </summary>
	Friend Shared Function ExtractUniqueFieldValueFromOperandValue( _
	 ByVal clauseOperandValue As String _
	) As String
		Dim result As String
		Dim workStr1 As String

		workStr1 = clauseOperandValue
		If IsFromNamedQuery(clauseOperandValue) Then
			workStr1 = clauseOperandValue.Substring( _
			 clauseOperandValue.IndexOf("].[") + 2 _
			)
		End If
		Dim valueToCheck As Integer = workStr1.IndexOf("].[")
		If valueToCheck > 0 Then
			Dim workStr2 As String
			Dim workStr3 As String

			workStr2 = workStr1.Substring(1, valueToCheck - 1)
			workStr3 = workStr1.Substring(valueToCheck + 3)
			workStr1 = workStr2 & "." _
			 & workStr3.Substring(0, workStr3.Length - 1)
		Else
			workStr1 = workStr1.Substring(1, workStr1.Length - 2)
		End If
		result = workStr1

		Return result
	End Function

	''' <summary>
	''' Returns only the column part: "[T].[C]" and "[Q].[T].[C]" give "C", and "[C]" also gives
	''' "C".
	''' </summary>
	Friend Shared Function ExtractFieldValueFromOperandValue( _
	 ByVal clauseOperandValue As String _
	) As String
		Dim result As String
		Dim workStr1 As String
		workStr1 = clauseOperandValue
		If IsFromNamedQuery(clauseOperandValue) Then
			workStr1 = clauseOperandValue.Substring( _
			 clauseOperandValue.IndexOf("].[") + 2 _
			)
		End If
		Dim valueToCheck As Integer = workStr1.IndexOf("].[")
		If valueToCheck > 0 Then
			Dim workStr3 As String
			workStr3 = workStr1.Substring(valueToCheck + 3)
			workStr1 = workStr3.Substring(0, workStr3.Length - 1)
		Else
			workStr1 = workStr1.Substring(1, workStr1.Length - 2)
		End If

		result = workStr1

		Return result
	End Function

	''' <summary>
	''' Like ExtractTableAliasFromOperandValue, but it drops the named-query prefix first, so
	''' "[Q].[T].[C]" gives "T"; it needs a separator in the remaining text.
	''' </summary>
	Friend Shared Function ExtractFieldTableAliasFromOperandValue( _
	 ByVal clauseOperandValue As String _
	) As String
		Dim result As String

		Dim workStr1 As String

		workStr1 = clauseOperandValue
		If IsFromNamedQuery(clauseOperandValue) Then
			workStr1 = clauseOperandValue.Substring( _
			 clauseOperandValue.IndexOf("].[") + 2 _
			)
		End If
		workStr1 = workStr1.Substring(1, workStr1.IndexOf("].[") - 1)

		result = workStr1

		Return result
	End Function

	''' <summary>
	''' True only when "].[" occurs at least twice, as in "[Q].[T].[C]"; "[T].[C]", a name with no
	''' separator, and Nothing all give False.
	''' </summary>
	Friend Shared Function IsFromNamedQuery( _
	 ByVal clauseOperandValue As String _
	) As Boolean
		If clauseOperandValue Is Nothing Then
			Return False
		End If
		Dim firstIndex As Integer
		Dim secondIndex As Integer
		firstIndex = clauseOperandValue.IndexOf("].[")
		If firstIndex < 0 Then
			Return False
		End If
		secondIndex = clauseOperandValue.IndexOf("].[", firstIndex + 1)
		If secondIndex < 0 Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Returns a width as text, chosen by the column's Type, or Nothing when no positive numeric
	''' width results. Only the part of LengthSet before any "." is used, so "10.2" counts as 10.
	''' </summary>
	Friend Shared Function CalculateDefaultVisibleWidth(ByVal column As ColumnDefinition) As String
		Dim num As String = Nothing
		Dim i As Integer
		Dim lenValue As String = Nothing


		' Len of Nothing is 0, so a missing LengthSet leaves lenValue as Nothing. That fails
		' IsNumeric and sends the length-based cases to their fallbacks.
		If Len(column.LengthSet) > 0 Then
			i = column.LengthSet.IndexOf("."c)

			If (i < 0) Then
				lenValue = column.LengthSet
			Else
				lenValue = column.LengthSet.Substring(0, i)
			End If
		End If

		Select Case column.Type
			Case "Boolean"
				num = "5"       ' false or true
			Case "Credit Card Date", "Date"
				num = "20"      ' 01/23/2005
			Case "Workflow ID", "User ID"
				num = "15"       ' 6789
			Case "Number", "Latitude", "Longitude"
				' Fixed widths come from the OLE DB integer size. Any other numeric type adds 4
				' plus a quarter of the length, capped at 20. CInt rounds halves to even, so a
				' length of 18 gives 18+4+4 = 26, which is capped to 20.
				Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
					Case System.Data.OleDb.OleDbType.BigInt, _
							System.Data.OleDb.OleDbType.UnsignedBigInt
						num = "25"      ' 8 bytes, range -9223372036854775808 to +9223372036854775807
					Case System.Data.OleDb.OleDbType.Integer, _
							System.Data.OleDb.OleDbType.UnsignedInt
						num = "14"      ' 4 bytes, range -2147483648 to +2147483647
					Case System.Data.OleDb.OleDbType.SmallInt, _
							System.Data.OleDb.OleDbType.UnsignedSmallInt
						num = "7"       ' 2 bytes, range -32768 to +32767 
					Case System.Data.OleDb.OleDbType.TinyInt, _
							System.Data.OleDb.OleDbType.UnsignedTinyInt
						num = "4"       ' 1 bytes, range -128 to +127
					Case Else
						' add additional width for each comma
						If IsNumeric(lenValue) Then _
							num = CStr(Math.Min(20, CInt(lenValue) + 4 + CInt(CDbl(lenValue) / 4)))
				End Select
			' For example, a length of 10 gives 10+7+CInt(2.5) = 10+7+2 = 19, below the cap of 20.
			Case "Currency", "Percentage"
				If IsNumeric(lenValue) Then _
					num = CStr(Math.Min(20, CInt(lenValue) + 7 + CInt(CDbl(lenValue) / 4)))
			Case "Credit Card Number"
				num = "20"      ' 1234-5678-9012-3456
			Case "Unique Identifier"
				num = "40"      ' 6A1EBEA7-22D9-4B47-B2DA-8176671909A9
			Case "USA State"
				num = "20"      ' New Jersey
			' The declared length, capped at 40 when SharedUtils.IsModernFamily is true and at 50
			' otherwise; a non-numeric length gives 20. For example, a length of 255 gives 40 or
			' 50.
			Case "String", "Country", "File", "Password", _
				 "USA Phone Number", "USA Zip Code"
				If IsNumeric(lenValue) Then
					If SharedUtils.IsModernFamily() Then
						num = CStr(Math.Min(40, CInt(lenValue)))
					Else
						num = CStr(Math.Min(50, CInt(lenValue)))
					End If
				Else
					num = "20"
				End If
			Case "Email"
				If IsNumeric(lenValue) Then
					If SharedUtils.IsModernFamily() Then
						num = CStr(Math.Min(40, CInt(lenValue)))
					Else
						num = CStr(Math.Min(50, CInt(lenValue)))
					End If
				Else
					num = "20"
				End If
			' URLs get a higher cap of 120 characters.
			Case "Web Url"
				If IsNumeric(lenValue) Then
					num = CStr(Math.Min(120, CInt(lenValue)))
				Else
					num = "20"
				End If
			' Same 40 or 50 cap as strings; a zero result is turned into Nothing by the final
			' check.
			Case "Very Large String"
				If SharedUtils.IsModernFamily() Then
					num = CStr(Math.Min(40, CLng(lenValue)))
				Else
					num = CStr(Math.Min(50, CLng(lenValue)))
				End If
			Case Else
				' Leave default
				num = Nothing
		End Select
		' Only a positive numeric result is returned. "0" and Nothing both give Nothing, which
		' lets the caller leave the setting unset.
		If IsNumeric(num) AndAlso CDbl(num) > 0 Then
			Return num
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Same type dispatch as CalculateDefaultVisibleWidth, but it uses lower bounds instead of
	''' caps: numeric types get at least 20, and text types get their declared length with a floor
	''' of 1. For example, Currency with a length of 30 gives 30+7+CInt(7.5) = 45, and Max(20, 45) =
	''' 45.
	''' </summary>
	Friend Shared Function CalculateDefaultMaxLength(ByVal column As ColumnDefinition) As String
		Dim num As String = Nothing
		Dim ilen As Integer
		Dim lenValue As String = Nothing


		If Len(column.LengthSet) > 0 Then
			ilen = column.LengthSet.IndexOf("."c)

			If (ilen < 0) Then
				lenValue = column.LengthSet
			Else
				lenValue = column.LengthSet.Substring(0, ilen)
			End If
		End If

		Select Case column.Type
			Case "Boolean"
				num = "5"       ' false or true
			Case "Credit Card Date", "Date"
				' Dates allow 30 characters here, against a display width of 20.
				num = "30"
			Case "Workflow ID", "User ID"
				num = "15"       ' 6789
			Case "Number", "Latitude", "Longitude"
				Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
					Case System.Data.OleDb.OleDbType.BigInt, _
							System.Data.OleDb.OleDbType.UnsignedBigInt
						num = "25"      ' 8 bytes, range -9223372036854775808 to +9223372036854775807
					Case System.Data.OleDb.OleDbType.Integer, _
							System.Data.OleDb.OleDbType.UnsignedInt
						num = "14"      ' 4 bytes, range -2147483648 to +2147483647
					Case System.Data.OleDb.OleDbType.SmallInt, _
							System.Data.OleDb.OleDbType.UnsignedSmallInt
						num = "7"       ' 2 bytes, range -32768 to +32767 
					Case System.Data.OleDb.OleDbType.TinyInt, _
							System.Data.OleDb.OleDbType.UnsignedTinyInt
						num = "4"       ' 1 bytes, range -128 to +127
					Case Else
						' add additional width for each comma
						If IsNumeric(lenValue) Then _
							num = CStr(Math.Max(20, CInt(lenValue) + 4 + CInt(CDbl(lenValue) / 4)))
				End Select
			Case "Currency", "Percentage"
				If IsNumeric(lenValue) Then _
					num = CStr(Math.Max(20, CInt(lenValue) + 7 + CInt(CDbl(lenValue) / 4)))
			Case "Credit Card Number"
				num = "20"      ' 1234-5678-9012-3456
			Case "Unique Identifier"
				num = "40"      ' 6A1EBEA7-22D9-4B47-B2DA-8176671909A9
			Case "USA State"
				' The declared length, at least 1.
				num = CStr(Math.Max(1, CInt(lenValue)))
			Case "String", "Country", "File", "Password", _
				 "USA Phone Number", "USA Zip Code"
				If IsNumeric(lenValue) Then
					' Unlike the width calculation, the declared length is not capped, so 255
					' stays 255.
					num = CStr(Math.Max(1, CInt(lenValue)))
				Else
					num = "20"
				End If
			Case "Email"
				If IsNumeric(lenValue) Then
					num = CStr(Math.Max(1, CInt(lenValue)))
				Else
					num = "20"
				End If
			Case "Web Url"
				If IsNumeric(lenValue) Then
					num = CStr(Math.Max(1, CInt(lenValue)))
				Else
					num = "20"
				End If
			Case "Very Large String"
				num = CStr(Math.Max(1, CInt(lenValue)))
			Case Else
				' Leave default
				num = Nothing
		End Select
		' As with the width, a non-positive or missing value gives Nothing.
		If IsNumeric(num) AndAlso CDbl(num) > 0 Then
			Return num
		End If
		Return Nothing
	End Function

End Class

End Namespace
