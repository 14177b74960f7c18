' Renders a table control's markup and generates VB or C# filter-building code from a query
' definition. RenderPrimaryTag writes the control's begin and end tags, wraps them in an Ajax
' update panel when allowed, and calls RenderChildTags for the content between. RenderChildTags
' copies layout text through and groups consecutive template elements into one repeater component.
' The shared ParseQueryDefIntoFilterConstructors turns each where clause into generated statements
' and returns them as a list of code lines. The Extract and Convert helpers split the bracketed
' "[Alias].[Field]" or "[Query].[Alias].[Field]" strings that the clauses carry.
#Region "Using statements"

Imports System.Management
Imports System.Web.UI
Imports System.Xml
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

#End Region

Namespace Designer.MigrationCodeGenerator

	''' <summary>
	''' Component for a table control in generated page markup; all rendering is driven by the
	''' inherited cdfAttributes, uiWriter and layout element.
	''' </summary>
	Class ImlTableComponent
		Inherits ImlComponent


#Region "Private Fields"

		Dim tableAccessTypeName As String = ""
		Dim tableAccessClassName As String = ""
		Dim table As String = ""
		Dim noOfBeginTagsRendered As Integer = 0

#End Region

#Region "Internal Constructors"

		'
		' Called when a new instance is being generated.
		'
		Friend Sub New()
			' Records the base class name for the generated control, so each new instance starts
			' with the table-control base.
			BaseClassType = "TableControl"
		End Sub

#End Region


#Region "Overrides"

		''' <summary>
		''' Writes nothing at all, not even an update panel, unless the component has a Table
		''' attribute or a TableName property.
		''' </summary>
		Protected Overrides Sub RenderPrimaryTag()
			If Not Me.cdfAttributes.IsAttributePresent("Table") AndAlso Not Me.cdfAttributes.IsPropertyExists("TableName", False) Then

				' Basically when there are no columns on the table control,
				' we have nothing to render.

				Exit Sub

			End If

			' Read once here and tested again after the end tag, so the decision to open a panel
			' and the decision to close it use the same value.
			Dim allowSmoothPanelUpdate As Boolean = Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)

			' A panel opens only when the application-wide SmoothPanelUpdate option is on (default
			' False) and the component's own SmoothPanelUpdate value is not "false" in any letter
			' case.
			If CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False)) Then
				If allowSmoothPanelUpdate AndAlso Not BaseClasses.Utils.StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("false")) Then
					RenderStartAjaxUpdatePanel()
				End If
			End If

			' Note that AddIdAndRunat MUST be the first ProcessAttribute call.
			Me.AddIdAndRunat(Me.controlId)

			' Writes the remaining primary-tag attributes except those in Exclusions, after the id
			' and runat pair.
			ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)

			' NOTE: the CR is written by the parent, before we were called
			' indenting by hand now

			Me.uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() & ":" & _
				NamingPolicy.GetControlClassName(ComponentName), True)
			' Child markup is indented one level deeper than the control tag; the decrement after
			' RenderChildTags restores the level before the end tag is written.
			Me.uiWriter.Indent += 1
			RenderChildTags()
			Me.uiWriter.Indent -= 1

			Me.uiWriter.RenderEndTag(True)
			Me.uiWriter.WriteLine()
			Me.uiWriter.Indent -= 1


			' Does this need to be wrapped in an ajax panel?
			If CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False)) Then
				If allowSmoothPanelUpdate AndAlso Not BaseClasses.Utils.StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("false")) Then
					RenderEndAjaxUpdatePanel()
				End If
			End If

		End Sub

		''' <summary>
		''' Closes the ContentTemplate and asp:UpdatePanel elements. Nothing is written when the
		''' Ajax license feature is off or the framework is 1.0 or 1.1.
		''' </summary>
		Protected Overrides Sub RenderEndAjaxUpdatePanel()
			If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) = False Then
				Exit Sub
			End If

			If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
				Exit Sub ' no updatepanels on asp.net 1.0
			Else
				If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_1 Then

				Else
					' Each closing tag goes on its own line, and indent is reduced once per closed
					' element.
					Me.uiWriter.WriteLine()
					Me.uiWriter.WriteEndTag("ContentTemplate")

					Me.uiWriter.WriteLine()
					Me.uiWriter.Indent -= 1
					Me.uiWriter.WriteEndTag("asp:UpdatePanel")
					Me.uiWriter.Indent -= 1
					Me.uiWriter.WriteLine()
				End If
			End If
		End Sub

		''' <summary>
		''' Walks the layout element's child nodes in document order. Runs of template elements are
		''' collected into one repeater, which is flushed when other content interrupts the run or
		''' the walk ends.
		''' </summary>
		Protected Overrides Sub RenderChildTags()
			Me.uiWriter.Indent += 1

			' Holds the repeater for the current run of template elements; Nothing means no run is
			' open.
			Dim currentRepeater As ImlTableRepeaterComponent = Nothing

			For Each childNode As XmlNode In Me.InstanceLayoutElement.ChildNodes
				If TypeOf childNode Is XmlText Then

					Dim xmlText As XmlText = CType(childNode, XmlText)
					Dim str As String = xmlText.Value

					' Text that is a valid template delimiter, such as whitespace between
					' templates, keeps the run open. That text is written right away, ahead of the
					' repeater's later output.
					If Not IsNothing(currentRepeater) AndAlso Not _
						ImlTableRepeaterComponent.IsValidTemplateDelimiter(str) Then

						currentRepeater.RenderTags(Me.uiWriter)

						currentRepeater = Nothing
					End If

					' Text nodes are copied to the output unchanged, whether or not they closed a
					' repeater.
					Me.uiWriter.Write(str)

				ElseIf TypeOf childNode Is XmlElement Then

					Dim childElement As XmlElement = CType(childNode, XmlElement)
					Select Case childElement.LocalName
						Case "ITEMTEMPLATE", _
								"ALTERNATINGITEMTEMPLATE", _
								"SEPARATORTEMPLATE", _
								"HEADERTEMPLATE", _
								"FOOTERTEMPLATE"

							' The repeater is created lazily on the first template of a run. For
							' example, HEADERTEMPLATE followed by ITEMTEMPLATE gives one repeater
							' holding two templates, and a later run gets a fresh repeater with
							' the same name.
							If IsNothing(currentRepeater) Then
								currentRepeater = New ImlTableRepeaterComponent(ComponentName, ImlBasePanelComponent.GetRepeaterName(ComponentName))
								currentRepeater.InitializeState(Nothing, Me.InstanceDefinition)
							End If

							currentRepeater.AddTemplate(childElement)
						Case Else
							' Any other element ends the open run first, so the repeater's output
							' comes before this child's markup.
							If Not IsNothing(currentRepeater) Then
								currentRepeater.RenderTags(Me.uiWriter)

								currentRepeater = Nothing
							End If

							' Other elements are rendered by the child component mapped to that
							' layout element.
							Dim childComponent As ImlComponent = Me.GetChildByLayoutElement(childElement)
							childComponent.RenderTags(Me.uiWriter)
					End Select

				End If
			Next

			' Flushes a run of templates that reaches the end of the child list.
			If Not IsNothing(currentRepeater) Then
				currentRepeater.RenderTags(Me.uiWriter)
				currentRepeater = Nothing
			End If

			Me.uiWriter.Indent -= 1
		End Sub

#End Region

#Region "Shared Methods"

		''' <summary>
		''' Returns generated statements, one list entry each, in codeLang syntax. They add filters
		''' to a variable named filter and, for direct links, to whereClause. With forCreatingWC
		''' True, direct-link operands become runtime query-string reads on a WhereClause; with
		''' False they become ParameterValueFilter objects.
		''' </summary>
		Friend Shared Function ParseQueryDefIntoFilterConstructors(ByVal queryDef As QueryDefinition, ByVal codeLang As CodeLanguage, Optional ByVal forCreatingWC As Boolean = True) As ArrayList

			' Keys are the query's table aliases and values are the table access type names that
			' NamingPolicy derives from each alias's table.
			Dim tableNameToTableAccessTypeName As New Hashtable(10)
			Dim queryTableAliasToTableName As SortedList = queryDef.GetAllTableAliases()
			Dim filterConstructors As New ArrayList()
			Dim whereClauseGetValues As New ArrayList()
			' Four spaces per level, used to lay out the multi-line blocks built for direct-link
			' operands.
			Dim indent As String = "    "
			Dim schemaMgr As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
			Dim constraints As SortedList

			Dim code_GetColumnFromUniqueX As String
			Dim code_MakeFilter As String
			Dim operatorType As String
			Dim tableAlias As String
			Dim tableName As String
			Dim tableAccessTypeName As String
			Dim fieldTableAlias As String
			Dim fieldOperandValue As String
			Dim uniqueTableName As String
			Dim operandTableUniqueFieldValueAlias As String

			' Tracks whether the generated code has already declared filter2. The first
			' foreign-key, non-number clause declares it, and later ones only reassign it, so the
			' variable is declared once.
			Dim createNewColumnFilter As Boolean = False

			Dim filter As String ' one line of the generated filter code

			Dim key, value As String

			' Fill the hashtable with the table access type names
			For Each key In queryTableAliasToTableName.Keys
				value = CStr(queryTableAliasToTableName(key))
				tableAccessTypeName = NamingPolicy.GetTableAccessTypeName(value)
				tableNameToTableAccessTypeName.Add(key, tableAccessTypeName)
			Next

			'
			' Parse the whereclause (if it exists) into filter construction statements
			'
			constraints = queryDef.whereClauses
			Dim clause As Hashtable
			' Clauses are visited in the sorted list's key order, and Nothing entries are skipped.
			For Each clause In constraints.GetValueList()
				If Not IsNothing(clause) Then
					Dim columnValue, operatorValue, operandTypeString, operandValueString As String
					tableAlias = CStr(clause("TableAlias"))
					columnValue = CStr(clause("Field"))
					operatorValue = CStr(clause("Operator"))
					operandTypeString = CStr(clause("Operand.Type"))
					operandValueString = CStr(clause("Operand.Value"))

					' The clause alias is resolved to its table here, and that table's linked
					' schema definition is used for the column lookup below.
					uniqueTableName = CStr(queryTableAliasToTableName(tableAlias))
					' For a clause field "[Orders].[ID]", the helper yields "Orders" before the
					' table-name conversion. A named-query field "[Q].[Orders].[ID]" also yields
					' "Orders".
					fieldTableAlias = TableNamingManager.GetTableNameFromTableUniqueName(ImlTableComponent.ExtractFieldTableAliasFromOperandValue(columnValue))
					fieldOperandValue = BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(ImlTableComponent.ConvertClauseFieldToUniqueFieldName(columnValue))
					' The table name used in the generated CreateInstance call comes from the
					' access type name of the clause's alias.
					tableName = TableNamingManager.GetTableNameFromTableUniqueName(CStr(tableNameToTableAccessTypeName(tableAlias)))


					' Builds the expression that fetches the filtered column at runtime. C# gets
					' verbatim @ strings, and any other language leaves the variable unset.
					Select Case codeLang
						Case CodeLanguage.VB
							code_GetColumnFromUniqueX = "BaseClasses.Data.BaseTable.CreateInstance(""" + tableName + """).TableDefinition.ColumnList.GetByUniqueName(""" + fieldOperandValue + """)"
						Case CodeLanguage.CSharp
							code_GetColumnFromUniqueX = "BaseClasses.Data.BaseTable.CreateInstance(@""" + tableName + """).TableDefinition.ColumnList.GetByUniqueName(@""" + fieldOperandValue + """)"
					End Select

					' Null tests become plain equality or inequality with an empty operand and no
					' operand type. They then take the value-filter path, where the operand is
					' rendered with GetNullString.
					Select Case BaseClasses.Utils.StringUtils.InvariantUCase(operatorValue)
						Case "IS NULL", "NULL"
							operatorValue = "="
							operandValueString = ""
							operandTypeString = Nothing
						Case "IS NOT NULL", "NOT NULL"
							operatorValue = "!="
							operandValueString = ""
							operandTypeString = Nothing
					End Select

					' Keeps the raw operand, before any quoting below, for the digits-only test on
					' foreign-key columns.
					Dim valuesForUserFilter As String
					valuesForUserFilter = operandValueString

					' Maps the operator text, compared in lowercase, to comparison operator names,
					' so "like start_with" becomes Starts_With. Unknown text passes through
					' unchanged and is checked by the Try below.
					Select Case operatorValue.ToLower(System.Globalization.CultureInfo.InvariantCulture)
						Case "=", ""
							operatorType = "EqualsTo"
						Case "!="
							operatorType = "Not_Equals"
						Case ">"
							operatorType = "Greater_Than"
						Case "<"
							operatorType = "Less_Than"
						Case ">="
							operatorType = "Greater_Than_Or_Equal"
						Case "<="
							operatorType = "Less_Than_Or_Equal"
						Case "contains", "like"
							operatorType = "Contains"
						Case "does not contain", "not like"
							operatorType = "Not_Contains"
						Case "like start_with"
							operatorType = "Starts_With"
						Case "like end_with"
							operatorType = "Ends_With"
						Case Else
							operatorType = operatorValue
					End Select

					' ToComparisonOperator validates the name. Any text it rejects falls back to
					' EqualsTo instead of failing generation.
					Try
						operatorType = BaseClasses.Data.BaseFilter.ToComparisonOperator(operatorType).ToString()
					Catch
						operatorType = BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo.ToString()
					End Try

					' A User operand is rewritten as SignedInUser with value CurrentRow. Because
					' that value is not LoggedInUserID, the clause goes to the general branch
					' below.
					Select Case operandTypeString
						Case OperandValueType.User.ToString()
							operandTypeString = OperandValueType.SignedInUser.ToString()
							operandValueString = "CurrentRow"
						Case Else
							'do nothing
					End Select

					' The signed-in user's ID is not written into the generated code; a
					' SignedInUserFilter is built from the column, alias and operator only.
					If operandTypeString = OperandValueType.SignedInUser.ToString() AndAlso operandValueString = "LoggedInUserID" Then
						Select Case codeLang
							Case CodeLanguage.VB
								filterConstructors.Add("filter.AddFilter(" + String.Format("New BaseClasses.Data.SignedInUserFilter({0}, New BaseClasses.Data.IdentifierAliasInfo(""{1}"", Nothing), BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False)", code_GetColumnFromUniqueX, fieldTableAlias, operatorType) + ")")
							Case CodeLanguage.CSharp
								filterConstructors.Add("filter.AddFilter(" + String.Format("new BaseClasses.Data.SignedInUserFilter({0}, new BaseClasses.Data.IdentifierAliasInfo(@""{1}"", null), BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false)", code_GetColumnFromUniqueX, fieldTableAlias, operatorType) + ");")

						End Select

					ElseIf operandTypeString = OperandValueType.SimpleDirectLink.ToString() Then
						' For a SimpleDirectLink operand, the operand value is treated as a
						' query-string key.
						If forCreatingWC Then

							' Doubles embedded quotes so the key can sit inside a VB string
							' literal or a C# verbatim literal, both of which escape a quote as
							' two quotes.
							operandValueString = operandValueString.Replace("""", """""") 'VB closing text delim

							' With the EncryptURL option on, the generated code decrypts the
							' query-string value through the page's Decrypt method before
							' filtering. Missing or blank values skip the wc.iAND call both before
							' and after decryption.
							Dim operandKeyWithSecurity As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("EncryptURL", "GeneralAppOptions/Security", False))
							If operandKeyWithSecurity Then
								Select Case codeLang
									Case CodeLanguage.CSharp
										whereClauseGetValues.Add("recID = this.Page.Request.QueryString[@""" & operandValueString & """];" + vbCrLf + _
													  indent + indent + indent + _
													  "if((recID != null) && (recID.Trim() != """")) {" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "recID = ((BaseApplicationPage)(this.Page)).Decrypt(recID);" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "if((recID != null) && (recID.Trim() != """")) {" + vbCrLf + _
													  indent + indent + indent + indent + indent + _
													  "wc.iAND(" + code_GetColumnFromUniqueX + ", BaseFilter.ComparisonOperator." + operatorType + ", recID);" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "}" + vbCrLf + _
													  indent + indent + indent + "}")
									Case CodeLanguage.VB

										whereClauseGetValues.Add("recID = Me.Page.Request.QueryString(""" & operandValueString & """)" + vbCrLf + _
													  indent + indent + indent + _
													  "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "recID = (DirectCast(Me.Page, BaseApplicationPage)).Decrypt(recID)" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" + vbCrLf + _
													  indent + indent + indent + indent + indent + _
													  "wc.iAND(" + code_GetColumnFromUniqueX + ", BaseFilter.ComparisonOperator." + operatorType + ", recID)" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "End If" + vbCrLf + _
													  indent + indent + indent + "End If")
								End Select
							Else
								Select Case codeLang
									Case CodeLanguage.CSharp

										whereClauseGetValues.Add("recID = this.Page.Request.QueryString[@""" & operandValueString & """];" + vbCrLf + _
													  indent + indent + indent + _
													  "if((recID != null) && (recID.Trim() != """")) {" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "wc.iAND(" + code_GetColumnFromUniqueX + ", BaseFilter.ComparisonOperator." + operatorType + ", recID);" + vbCrLf + _
													  indent + indent + indent + "}")
									Case CodeLanguage.VB
										whereClauseGetValues.Add("recID = Me.Page.Request.QueryString(""" & operandValueString & """)" + vbCrLf + _
													  indent + indent + indent + _
													  "If Not recID Is Nothing AndAlso recID.Trim <> """" Then" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "wc.iAND(" + code_GetColumnFromUniqueX + ", BaseFilter.ComparisonOperator." + operatorType + ", recID)" + vbCrLf + _
													  indent + indent + indent + indent + _
													  "End If")
								End Select
							End If
						Else
							' Without the WhereClause path, the key goes into a
							' ParameterValueFilter with an empty alias instead.
							Select Case codeLang
								Case CodeLanguage.VB
									operandValueString = operandValueString.Replace("""", """""") 'VB closing text delim
									filterConstructors.Add("filter.AddFilter(" + String.Format("New BaseClasses.Data.ParameterValueFilter({0}, ""{1}"", BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False, New BaseClasses.Data.IdentifierAliasInfo(""{3}"", Nothing))", code_GetColumnFromUniqueX, operandValueString, operatorType, "") + ")")
								Case CodeLanguage.CSharp
									operandValueString = operandValueString.Replace("""", """""") 'CS text delims
									filterConstructors.Add("filter.AddFilter(" + String.Format("new BaseClasses.Data.ParameterValueFilter({0}, @""{1}"", BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false, new BaseClasses.Data.IdentifierAliasInfo(@""{3}"", null))", code_GetColumnFromUniqueX, operandValueString, operatorType, "") + ");")
							End Select
						End If

					Else

						' General branch: turns the operand into a code expression according to
						' its type, then builds a join or value filter.
						If operandTypeString = OperandValueType.SignedInUser.ToString() Then
							Select Case operandValueString
								Case "CurrentRow", "CurrentRow()"
									operandValueString = """" + "TODO" + """"

							End Select

						ElseIf operandTypeString = OperandValueType.SimpleString.ToString() Then
							Select Case codeLang
								Case CodeLanguage.VB
									operandValueString = operandValueString.Replace("""", """""") 'VB closing text delim
									operandValueString = """" + operandValueString + """"
								Case CodeLanguage.CSharp
									operandValueString = operandValueString.Replace("""", """""") 'CS text delims
									operandValueString = """" + operandValueString + """"
									operandValueString = "@" + operandValueString
							End Select
						ElseIf operandTypeString = OperandValueType.Null.ToString() Then

						ElseIf operandTypeString = OperandValueType.Field.ToString() Then
							Dim operandTableAlias As String = ExtractTableAliasFromOperandValue(operandValueString)
							operandTableUniqueFieldValueAlias = ExtractUniqueFieldValueAliasFromOperandValue(operandValueString)
							Dim operandTableUniqueFieldValue As String = ExtractUniqueFieldValueFromOperandValue(operandValueString)

							Select Case codeLang
								Case CodeLanguage.VB
									operandValueString = String.Format("BaseClasses.Data.BaseTable.CreateInstance(""{0}"").TableDefinition.ColumnList.GetByUniqueName(""{1}"")", tableNameToTableAccessTypeName(operandTableAlias), BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(operandTableUniqueFieldValue))
								Case CodeLanguage.CSharp
									operandValueString = String.Format("BaseClasses.Data.BaseTable.CreateInstance(@""{0}"").TableDefinition.ColumnList.GetByUniqueName(@""{1}"")", tableNameToTableAccessTypeName(operandTableAlias), BaseClasses.Data.BaseTableNamingManager.GetTableAndFieldNameFromTableUniqueName(operandTableUniqueFieldValue))
							End Select

						End If

						' A field compared with a field becomes a ColumnJoinFilter that carries
						' both sides' aliases.
						If Not operandTypeString Is Nothing AndAlso _
									operandTypeString.Equals(OperandValueType.Field.ToString()) Then 'a join

							Select Case codeLang
								Case CodeLanguage.VB
									code_MakeFilter = "New BaseClasses.Data.ColumnJoinFilter({0}, New BaseClasses.Data.IdentifierAliasInfo(""{1}"", Nothing), {2}, New BaseClasses.Data.IdentifierAliasInfo(""{3}"", Nothing), " & _
													  " BaseClasses.Data.BaseFilter.ComparisonOperator.{4}, False)"
								Case CodeLanguage.CSharp
									code_MakeFilter = "new BaseClasses.Data.ColumnJoinFilter({0}, new BaseClasses.Data.IdentifierAliasInfo(@""{1}"", null), {2}, new BaseClasses.Data.IdentifierAliasInfo(@""{3}"", null), " & _
													  " BaseClasses.Data.BaseFilter.ComparisonOperator.{4}, false)"
							End Select

							filter = String.Format(code_MakeFilter, code_GetColumnFromUniqueX, fieldTableAlias, operandValueString, _
													operandTableUniqueFieldValueAlias, operatorType)

						Else

							Dim columnOnFilter As SchemaManagement.ColumnDefinition

							' RULE: valueForOperand comes from the second part of expression.
							' For strings,..x LIKE 'this%'. this will be the valueForOperand.
							' For Fields..x LIKE [Table].[Field]. [Table].[Field] will be the valueForOperand
							' So we get the column object (actually Name) from the valueForOperand
							' Then we know all the columns that have names & pkid's.

							Dim xmlTableDefOnFilter As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(uniqueTableName)
							' The column is looked up by the clause's field name in the linked
							' definition of the clause alias's table.
							Dim columnNameOnFilter As String = ExtractFieldValueFromOperandValue(columnValue)
							columnOnFilter = xmlTableDefOnFilter.GetColumnByAnyName(columnNameOnFilter)
							Dim isFieldNameOnFilterFK As Boolean = columnOnFilter.ForeignKeyName <> ""
							Dim isFieldNameOnFilterIDField As Boolean = columnOnFilter.Type.Equals("Number")
							' True when the raw operand holds only digits: removing every digit
							' must leave an empty string. "42" gives true, "12a" leaves "a" and
							' gives false, and an empty operand from a null test gives true.
							Dim admittedDateTimeOperator As Boolean = valuesForUserFilter.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "") = ""

							' A numeric foreign-key column with a digits-only operand gets a
							' single ColumnValueFilter whose last argument is False.
							If isFieldNameOnFilterFK AndAlso isFieldNameOnFilterIDField AndAlso admittedDateTimeOperator Then 'IDField so must do value filter
								Dim valueFilterFormat As String
								Select Case codeLang
									Case CodeLanguage.VB
										valueFilterFormat = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False)"
									Case CodeLanguage.CSharp
										valueFilterFormat = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false)"
								End Select
								Dim operandValueDisplayFormat As String
								If Not operandTypeString Is Nothing Then
									operandValueDisplayFormat = operandValueString
								Else
									operandValueDisplayFormat = CodeGenUtils.GetNullString(codeLang)
								End If
								filter = String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType)

							ElseIf isFieldNameOnFilterFK AndAlso isFieldNameOnFilterIDField AndAlso Not admittedDateTimeOperator Then 'IDField but (date)time operator
								Dim valueFilterFormat As String
								Select Case codeLang
									Case CodeLanguage.VB
										valueFilterFormat = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, True)"
									Case CodeLanguage.CSharp
										valueFilterFormat = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, true)"
								End Select
								Dim operandValueDisplayFormat As String
								If Not operandTypeString Is Nothing Then
									operandValueDisplayFormat = operandValueString
								Else
									operandValueDisplayFormat = CodeGenUtils.GetNullString(codeLang)
								End If
								filter = String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType)

							ElseIf isFieldNameOnFilterFK AndAlso Not isFieldNameOnFilterIDField Then ' fk but not id field, try valuefilter with 4th param true
								Dim valueFilterFormat As String
								Select Case codeLang
									Case CodeLanguage.VB
										valueFilterFormat = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, {3})"
									Case CodeLanguage.CSharp
										valueFilterFormat = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, {3})"
								End Select
								Dim operandValueDisplayFormat As String
								If Not operandTypeString Is Nothing Then
									operandValueDisplayFormat = operandValueString
								Else
									operandValueDisplayFormat = CodeGenUtils.GetNullString(codeLang)
								End If
								Dim defaultCompoundingOperator As String = "Or_Operator"
								If operatorType = "Not_Equals" OrElse operatorType = "Not_Contains" Then
									defaultCompoundingOperator = "And_Operator"
								End If
								If createNewColumnFilter = False Then
									If codeLang = CodeLanguage.CSharp Then
										filterConstructors.Add("CompoundFilter filter2 = new CompoundFilter(CompoundFilter.CompoundingOperators." & defaultCompoundingOperator & ");")
									Else
										filterConstructors.Add("Dim filter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators." & defaultCompoundingOperator & ")")
									End If

									createNewColumnFilter = True
								Else
									If codeLang = CodeLanguage.CSharp Then
										filterConstructors.Add("filter2 = new CompoundFilter(CompoundFilter.CompoundingOperators." & defaultCompoundingOperator & ");")
									Else
										filterConstructors.Add("filter2 = New CompoundFilter(CompoundFilter.CompoundingOperators." & defaultCompoundingOperator & ")")
									End If

								End If
								If codeLang = CodeLanguage.CSharp Then
									filterConstructors.Add("filter2.AddFilter(" + String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType, "true") + ");")
									filterConstructors.Add("filter2.AddFilter(" + String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType, "false") + ");")
								Else
									filterConstructors.Add("filter2.AddFilter(" + String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType, "True") + ")")
									filterConstructors.Add("filter2.AddFilter(" + String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType, "False") + ")")
								End If
								filter = "filter2"

							Else
								Dim valueFilterFormat As String
								Select Case codeLang
									Case CodeLanguage.VB
										valueFilterFormat = "New BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, False)"
									Case CodeLanguage.CSharp
										valueFilterFormat = "new BaseClasses.Data.ColumnValueFilter({0}, {1}, BaseClasses.Data.BaseFilter.ComparisonOperator.{2}, false)"
								End Select
								Dim operandValueDisplayFormat As String
								If Not operandTypeString Is Nothing Then
									operandValueDisplayFormat = operandValueString
								Else
									operandValueDisplayFormat = CodeGenUtils.GetNullString(codeLang)
								End If
								filter = String.Format(valueFilterFormat, code_GetColumnFromUniqueX, operandValueDisplayFormat, operatorType)

							End If
						End If

						' Every non-signed-in, non-direct-link clause ends as one filter.AddFilter
						' statement, with a semicolon only in C#.
						Select Case codeLang
							Case CodeLanguage.VB
								filter = "filter.AddFilter(" + filter + ")"
							Case CodeLanguage.CSharp
								filter = "filter.AddFilter(" + filter + ");"
						End Select

						filterConstructors.Add(filter)

					End If
				End If
			Next

			' prepend code for getting runtime values from query string
			If whereClauseGetValues IsNot Nothing AndAlso whereClauseGetValues.Count > 0 Then
				Select Case codeLang
					Case CodeLanguage.VB
						filterConstructors.Add("Dim wc As WhereClause = New WhereClause" + vbCrLf + _
											indent + indent + indent + "Dim recID As String = """"")
						filterConstructors.AddRange(whereClauseGetValues)
						filterConstructors.Add("whereClause.iAND(wc)")
					Case CodeLanguage.CSharp
						filterConstructors.Add("WhereClause wc = new WhereClause();" + vbCrLf + _
											indent + indent + indent + "string recID = """";")
						filterConstructors.AddRange(whereClauseGetValues)
						filterConstructors.Add("whereClause.iAND(wc);")
				End Select
				' ...and add code for appending runtime values onto WhereClause.
			End If

			Return filterConstructors
		End Function

		'Table Specific Code Gen methods go here:
		Friend Shared Function GetAdvancedFilteringTemplatePath(ByVal codeLanguage As CodeLanguage) As String
			Dim templatePath As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion().ToString() & "\UI", "CancelableEventMethod" & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, codeLanguage))
			Return templatePath
		End Function

		''' <summary>
		''' Returns the text between the first character and the first "].[". For example,
		''' "[Orders].[ID]" gives "Orders". Input without "].[" throws ArgumentOutOfRangeException.
		''' </summary>
		Friend Shared Function ExtractTableAliasFromOperandValue(ByVal clauseOperandValue As String) As String
			Dim tableName As String = clauseOperandValue.Substring(1, clauseOperandValue.IndexOf("].[") - 1)
			Return tableName
		End Function

		''' <summary>
		''' For the named-query form, skipping two characters past the first "].[" turns
		''' "[Q].[Orders].[ID]" into "[Orders].[ID]", so the same alias parse applies to both forms.
		''' </summary>
		Friend Shared Function ExtractFieldTableAliasFromOperandValue(ByVal clauseOperandValue As String) As String
			Dim tableUniqueFieldValue As String = clauseOperandValue

			If IsFromNamedQuery(clauseOperandValue) Then
				tableUniqueFieldValue = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
			End If

			Dim tableName As String = tableUniqueFieldValue.Substring(1, tableUniqueFieldValue.IndexOf("].[") - 1)
			Return tableName
		End Function

		''' <summary>
		''' Same alias parse, except that a bare "[ID]" with no "].[" returns an empty string
		''' instead of throwing.
		''' </summary>
		Friend Shared Function ExtractUniqueFieldValueAliasFromOperandValue(ByVal clauseOperandValue As String) As String
			Dim tableUniqueFieldValue As String = clauseOperandValue

			If IsFromNamedQuery(clauseOperandValue) Then
				tableUniqueFieldValue = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
			End If

			Dim tableName As String = ""

			Dim index As Integer = tableUniqueFieldValue.IndexOf("].[")
			If index > 0 Then
				tableName = tableUniqueFieldValue.Substring(1, index - 1)
			End If

			Return tableName
		End Function

		''' <summary>
		''' Returns "Alias.Field". For "[Orders].[ID]", the separator is found at 7, the alias is
		''' "Orders" and the field is "ID]" with its last character dropped, which gives
		''' "Orders.ID". A bare "[ID]" gives "ID".
		''' </summary>
		Friend Shared Function ExtractUniqueFieldValueFromOperandValue(ByVal clauseOperandValue As String) As String
			Dim tableUniqueFieldValue As String = clauseOperandValue

			If IsFromNamedQuery(clauseOperandValue) Then
				tableUniqueFieldValue = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
			End If

			Dim index As Integer = tableUniqueFieldValue.IndexOf("].[")
			If index > 0 Then
				Dim tableName As String = tableUniqueFieldValue.Substring(1, index - 1)
				Dim fieldValue As String = tableUniqueFieldValue.Substring(index + 3)
				tableUniqueFieldValue = tableName + "." + fieldValue.Substring(0, fieldValue.Length - 1)
			Else
				tableUniqueFieldValue = tableUniqueFieldValue.Substring(1, tableUniqueFieldValue.Length - 2)
			End If

			Return tableUniqueFieldValue
		End Function

		''' <summary>
		''' Returns only the field part. Both "[Orders].[ID]" and "[ID]" give "ID", and named-query
		''' input is first reduced to the two-part form.
		''' </summary>
		Friend Shared Function ExtractFieldValueFromOperandValue(ByVal clauseOperandValue As String) As String
			Dim tableUniqueFieldValue As String = clauseOperandValue

			If IsFromNamedQuery(clauseOperandValue) Then
				tableUniqueFieldValue = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
			End If

			Dim index As Integer = tableUniqueFieldValue.IndexOf("].[")
			Dim fieldValue As String
			If index > 0 Then
				fieldValue = tableUniqueFieldValue.Substring(index + 3)
				fieldValue = fieldValue.Substring(0, fieldValue.Length - 1)
			Else
				fieldValue = tableUniqueFieldValue.Substring(1, tableUniqueFieldValue.Length - 2)
			End If
			Return fieldValue
		End Function

		''' <summary>
		''' True only when "].[" occurs at least twice, which means three bracketed parts such as
		''' "[Q].[Orders].[ID]". Nothing and the two-part form give False.
		''' </summary>
		Friend Shared Function IsFromNamedQuery(ByVal clauseOperandValue As String) As Boolean
			If clauseOperandValue Is Nothing Then
				Return False
			End If

			Dim index As Integer = clauseOperandValue.IndexOf("].[")
			If index < 0 Then
				Return False
			End If

			' The second search starts one character past the first match, so the same separator
			' cannot be counted twice.
			index = clauseOperandValue.IndexOf("].[", index + 1)
			If index < 0 Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Converts a clause field to "Alias.Field", dropping a leading query part.
		''' "[Q].[Orders].[ID]" and "[Orders].[ID]" both give "Orders.ID". Input without any "].["
		''' throws on the Substring call.
		''' </summary>
		Friend Shared Function ConvertClauseFieldToUniqueFieldName(ByVal clauseField As String) As String
			Dim retVal As String = clauseField
			Dim squareBracketIndex As Integer = retVal.IndexOf("].[")

			If retVal.IndexOf("].[", squareBracketIndex + "].[".Length) > 0 Then
				retVal = retVal.Substring(squareBracketIndex + 2)
				squareBracketIndex = retVal.IndexOf("].[")
			End If

			Dim tableAlias As String = retVal.Substring(1, squareBracketIndex - 1)
			Dim fieldName As String = retVal.Substring(squareBracketIndex + 3)
			fieldName = fieldName.Substring(0, fieldName.Length - 1)

			Dim newUniqueFieldName As String = tableAlias + "." + fieldName
			Return newUniqueFieldName
		End Function

#End Region

	End Class


End Namespace 'end namespace
