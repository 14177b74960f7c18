' Generates fragments of VB or C# source text for report exports, query filters and sort orders,
' and answers questions about page controls, all read from component definition XML files. Each
' public method loads a definition through GetCBF, either from a folder plus page name or from a
' layout path whose ".html" is swapped for ".xml". It then finds attribute groups or compositors
' by control, table and field name and appends code lines to a string. The selected code language
' from AppInfoSettings decides keywords and whether a line ends in ";". The only shared state
' touched is the designer's current database connection, which GenerateOrderByByTBF switches and
' then restores.
#Region "Imports statements"

Imports System.Management
Imports System.Text
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Security.Cryptography

Imports BaseClasses.Data.SqlBuilder
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

#End Region

Namespace Designer.CodeGenerator

    Partial Public Class XSLTCodeGenFunctions

        ''' <summary>
        ''' For every non-binary column of tableName, searches the definition's attribute groups for
        ''' the first whose InsideControl equals insideControl, whose Table equals the table
        ''' definition's name and whose Field equals the column's unique name, and emits CSV export
        ''' code for that column. Columns with no matching group add nothing, so the output lists
        ''' only the fields placed inside that control. An empty table or no matches gives an empty
        ''' string.
        ''' </summary>
        Public Function GetAddDataForCSVReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            ' The definition file name is the page name with ".xml" appended, so "ShowOrders.aspx"
            ' is read from "ShowOrders.aspx.xml" in cbfFolder.
            Dim cbfFullPath = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFullPath)

            Dim tableDef As BaseClasses.Data.TableDefinition
            ' Two views of the same table are needed: the "primary" loader's definition supplies
            ' the column list and code identifiers, and the linked schema definition supplies each
            ' column's unique name for matching against the Field attribute.
            Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            tableDef = loader.GetTableDefinition(tableName)

            Dim xmlTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            ' Holds the default code identifier per column; a match below overwrites the local
            ' copy with the expanded display name.
            Dim columnIdentifiers As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)
            Dim result As New StringBuilder()

            For Each column As BaseColumn In tableDef.ColumnList
                ' Binary columns get no CSV call at all.
                If Not column.IsColumnValueTypeBinary Then
                    Try
                        Dim fieldName As String = column.InternalName
                        Dim tabName As String = column.PhysicalTableDefinition.Name
                        Dim identifiedName As String = columnIdentifiers(column)
                        ' A new enumerator is taken per column, so every column scans the whole
                        ' attribute group table from its start.
                        Dim AttributeGroupsEnumerator As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator
                        Dim columnDef As SchemaManagement.ColumnDefinition = xmlTableDef.GetColumnByAnyName(fieldName)
                        While AttributeGroupsEnumerator.MoveNext()
                            Dim entry As DictionaryEntry = CType(AttributeGroupsEnumerator.Current, DictionaryEntry)
                            Dim cag As Cdf.ComponentAttributeGroup = CType(entry.Value, Cdf.ComponentAttributeGroup)
                            Dim insideControlAttrValue As String = Nothing
                            Dim bcfFieldAttrribute As String = Nothing
                            Dim bcfTableAttribute As String = Nothing
                            Dim fieldMaxLength As String = Nothing
                            If cag.IsPropertyExists("FieldMaxLength", False) Then
                                fieldMaxLength = cag.GetPropertyString("FieldMaxLength", False, Nothing)
                                If SameStrings(fieldMaxLength, "default") Then
                                    fieldMaxLength = GetFieldMaxLengthForWebPage.ToString
                                End If
                            End If
                            ' Each missing attribute leaves its variable Nothing, which the checks
                            ' below rely on.
                            If cag.IsAttributePresent("Table") Then
                                bcfTableAttribute = cag.GetAttribute("Table", Nothing)
                            End If
                            If cag.IsAttributePresent("InsideControl") Then
                                insideControlAttrValue = cag.GetAttribute("InsideControl", Nothing)
                            End If
                            If cag.IsAttributePresent("Field") Then
                                bcfFieldAttrribute = cag.GetAttribute("Field", Nothing)
                            End If
                            ' Groups without InsideControl are ignored; groups that have it but
                            ' lack Table or Field are also skipped, so the Equals calls below
                            ' never run on Nothing.
                            If Not IsNothing(insideControlAttrValue) Then
                                If IsNothing(bcfTableAttribute) Then
                                    Continue While
                                End If
                                If IsNothing(bcfFieldAttrribute) Then
                                    Continue While
                                End If
                                ' String.Equals here is an ordinal, case-sensitive comparison, so
                                ' "Orders" and "orders" do not match.
                                If insideControlAttrValue.Equals(insideControl) Then
                                    If Not bcfTableAttribute.Equals(tableDef.Name) Then Continue While
                                    If Not bcfFieldAttrribute.Equals(columnDef.UniqueName) Then Continue While
                                    ' From here on the emitted code uses the expanded display name
                                    ' for this table and field instead of the default identifier.
                                    identifiedName = GetEFColumnNameExpandedToDisplay(bcfTableAttribute, bcfFieldAttrribute, True)
                                    ' Only a column that is both not-null and not a foreign key
                                    ' gets a direct WriteColumnDataToCSV call; the second argument
                                    ' is a boolean literal saying whether the column holds
                                    ' strings. Because VB "And" does not short-circuit,
                                    ' IsForeignKeyColumn is evaluated even when GetColumnNotNull
                                    ' is false.
                                    If GetColumnNotNull(bcfTableAttribute, bcfFieldAttrribute) And Not IsForeignKeyColumn(bcfTableAttribute, bcfFieldAttrribute) Then
                                        Dim fieldExpr As String = GetFieldDataStringForReport(column, identifiedName)
                                        result.Append("                        exportData.WriteColumnDataToCSV(" & fieldExpr & ", " & _BoolValue(column.IsColumnValueTypeString) & ")" & _EndOfLineAndNewLine())
                                    Else
                                        Dim fieldExpr As String = identifiedName 'lazy loading
                                        ' Foreign keys and nullable columns are delegated to
                                        ' helpers that append their own lines to result; the
                                        ' foreign-key helper also receives the referenced table
                                        ' and its target column.
                                        If IsForeignKeyColumn(bcfTableAttribute, bcfFieldAttrribute) Then
                                            Dim targetTableFK As String = GetEFForeignKeyTableReference(bcfTableAttribute, bcfFieldAttrribute)
                                            Dim targetColumn As BaseColumn = GetForeignKeyBaseColumn(bcfTableAttribute, bcfFieldAttrribute)
                                            AddForeignKeyFieldDataToCSV(result, targetColumn, column.Name, identifiedName, targetTableFK)
                                        Else
                                            AddNullableFieldDataToCSV(result, column, identifiedName)
                                        End If
                                    End If
                                    ' Stops after the first matching group, so a column yields at
                                    ' most one CSV write even when several groups name it.
                                    Exit While
                                End If
                            End If

                        End While
                        AttributeGroupsEnumerator.Reset()
                    Catch ex As Exception
                        ' Any failure on any column aborts the whole generation with this generic
                        ' message; the underlying exception is not attached as an inner exception.
                        Throw New Exception("Fail to generate AddData function-calls for report buttons!")
                    End Try
                End If
            Next

            Return result.ToString
        End Function
        ''' <summary>
        ''' Builds the tail of a generated AddData call: an optional max-length argument, the
        ''' closing parenthesis, ";" for C#, and CRLF. "default" gives ", " plus the web page
        ''' default length; "40" gives ", 40)"; Nothing, "0", "-3", "4.5", "+40" or non-numeric text
        ''' give just ")".
        ''' </summary>
        Public Function GetReportDataLineEnd(ByVal fieldMaxLength As String) As String
            Dim result As String = ""
            If Not IsNothing(fieldMaxLength) Then
                If SameStrings(fieldMaxLength, "default") Then
                    result = ", " & GetFieldMaxLengthForWebPage.ToString
                ElseIf IsNumeric(fieldMaxLength) Then
                    ' IsNumeric accepts decimal and signed text, so "." and "+" are excluded
                    ' before Convert.ToInt32; a value beyond the Int32 range makes Convert.ToInt32
                    ' throw an OverflowException to the caller.
                    If Not fieldMaxLength.Contains(".") AndAlso Not fieldMaxLength.Contains("+") AndAlso Convert.ToInt32(fieldMaxLength) > 0 Then
                        result &= ", " & fieldMaxLength
                    End If
                End If
            End If
            result &= ")" 'there might be a parameter next
            ' C# statements need a terminator; in VB the line break ends the statement.
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                result &= ";"
            End If
            result &= vbCrLf
            Return result
        End Function
        ''' <summary>
        ''' Uses the same group matching as the CSV method but emits one wordDoc.AddData call per
        ''' matched column, passing the column's name, the record's formatted value, a justification
        ''' from GetJustificationForWord and an optional max length. Unlike the CSV method it keeps
        ''' the default identifier from the naming policy and has no foreign-key or nullable
        ''' branches. Unmatched or binary columns produce nothing.
        ''' </summary>
        Public Function GetAddDataForWordReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            Dim cbfFullPath = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFullPath)

            Dim tableDef As BaseClasses.Data.TableDefinition
            Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            tableDef = loader.GetTableDefinition(tableName)

            Dim xmlTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            Dim columnIdentifiers As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)
            Dim result As New StringBuilder()

            For Each column As BaseColumn In tableDef.ColumnList
                If Not column.IsColumnValueTypeBinary Then
                    Try
                        Dim fieldName As String = column.InternalName
                        Dim justification As String
                        Dim tabName As String = column.PhysicalTableDefinition.Name
                        Dim identifiedName As String = columnIdentifiers(column)
                        Dim pColumnWidth As Integer = GetColumnWidth(tabName, fieldName)
                        ' The justification text is appended verbatim as the third AddData
                        ' argument, so it must already be valid code in the target language.
                        justification = GetJustificationForWord(tabName, fieldName)
                        Dim AttributeGroupsEnumerator As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator
                        Dim columnDef As SchemaManagement.ColumnDefinition = xmlTableDef.GetColumnByAnyName(fieldName)
                        While AttributeGroupsEnumerator.MoveNext()
                            Dim entry As DictionaryEntry = CType(AttributeGroupsEnumerator.Current, DictionaryEntry)
                            Dim cag As Cdf.ComponentAttributeGroup = CType(entry.Value, Cdf.ComponentAttributeGroup)
                            Dim insideControlAttrValue As String = Nothing
                            Dim bcfFieldAttrribute As String = Nothing
                            Dim bcfTableAttribute As String = Nothing
                            Dim fieldMaxLength As String = Nothing
                            If cag.IsPropertyExists("FieldMaxLength", False) Then
                                fieldMaxLength = cag.GetPropertyString("FieldMaxLength", False, Nothing)
                                If SameStrings(fieldMaxLength, "default") Then
                                    fieldMaxLength = GetFieldMaxLengthForWebPage.ToString
                                End If
                            End If
                            If cag.IsAttributePresent("Table") Then
                                bcfTableAttribute = cag.GetAttribute("Table", Nothing)
                            End If
                            If cag.IsAttributePresent("InsideControl") Then
                                insideControlAttrValue = cag.GetAttribute("InsideControl", Nothing)
                            End If
                            If cag.IsAttributePresent("Field") Then
                                bcfFieldAttrribute = cag.GetAttribute("Field", Nothing)
                            End If
                            If Not IsNothing(insideControlAttrValue) Then

                                ' These nested checks match the Continue While guards of the CSV
                                ' method: InsideControl, then Table, then Field, each tested for
                                ' Nothing before Equals.
                                If insideControlAttrValue.Equals(insideControl) Then
                                    If Not IsNothing(bcfTableAttribute) Then
                                        If bcfTableAttribute.Equals(tableDef.Name) Then
                                            If Not IsNothing(bcfFieldAttrribute) Then
                                                If bcfFieldAttrribute.Equals(columnDef.UniqueName) Then
                                                    ' For tableSafeClassName "OrdersTable" and
                                                    ' identifier "OrderDate" this writes
                                                    ' "wordDoc.AddData(OrdersTable.OrderDate.Name,
                                                    ' record.Format(OrdersTable.OrderDate)," followed by
                                                    ' the justification, leaving the call open for the
                                                    ' optional length.
                                                    result.Append("wordDoc.AddData(" & tableSafeClassName & "." & identifiedName & ".Name, record.Format(" & tableSafeClassName & "." & identifiedName & ")," & justification)
                                                    ' Same rule as GetReportDataLineEnd: a whole
                                                    ' positive number such as "30" becomes ", 30", while
                                                    ' zero, negative, decimal or "+"-signed values add
                                                    ' no argument.
                                                    If Not IsNothing(fieldMaxLength) Then
                                                        If SameStrings(fieldMaxLength, "default") Then
                                                            result.Append("," & GetFieldMaxLengthForWebPage.ToString)
                                                        ElseIf IsNumeric(fieldMaxLength) Then
                                                            If Not fieldMaxLength.Contains(".") AndAlso Not fieldMaxLength.Contains("+") AndAlso Convert.ToInt32(fieldMaxLength) > 0 Then
                                                                result.Append(", " & fieldMaxLength)
                                                            End If
                                                        End If

                                                    End If
                                                    result.Append(")") 'there might be a parameter next
                                                    If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                                                        result.Append(";")
                                                    End If
                                                    result.AppendLine()
                                                    ' Only the first matching group is used per column.
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                    End If


                                End If
                            End If

                        End While
                        AttributeGroupsEnumerator.Reset()
                    Catch ex As Exception
                        Throw New Exception("Fail to generate AddData function-calls for report buttons!")
                    End Try
                End If
            Next

            Return result.ToString
        End Function

        ''' <summary>
        ''' Returns a comma-separated list of the FieldFilter compositors whose
        ''' OnlyDisplayMatchableValues property is true, for example "CityFilter,StateFilter". A
        ''' missing definition gives an empty string, and an exception stops the scan but still
        ''' returns the names gathered up to that point.
        ''' </summary>
        Public Function GetResultSetFilters(ByVal layoutFilePath As String) As String
            Dim cbf As Cdf.ComponentDefinition
            ' The layout path is resolved against the application directory, and every ".html" in
            ' it is then replaced by ".xml" to find the definition file.
            Dim cbfFullPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            'Make Visual Basic Case sensitive on File Names
            cbfFullPath = cbfFullPath.Replace(".html", ".xml")
            cbf = GetCBF(cbfFullPath)
            Dim toBeOnlyMatchableFields As New List(Of String)
            Try
                If Not IsNothing(cbf) Then
                    Dim compositors() As Cdf.ComponentAttributeGroup = cbf.GetCompositors("")
                    Dim compo As Cdf.ComponentAttributeGroup
                    For Each compo In compositors
                        If compo.Type = "FieldFilter" Then
                            ' The property defaults to "false" when absent; Convert.ToBoolean
                            ' accepts "True" or "false" in any case, while any other text throws
                            ' FormatException, which ends the loop through the empty Catch.
                            If (Convert.ToBoolean(compo.GetPropertyString("OnlyDisplayMatchableValues", True, "false"))) Then
                                toBeOnlyMatchableFields.Add(compo.Name)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            Return String.Join(",", toBeOnlyMatchableFields.ToArray())
        End Function

        ''' <summary>
        ''' Emits one orderBy.Add line per sort item for the control's compositor. Sort items
        ''' written on the compositor win; otherwise defaults come from
        ''' PageBuilderQueryPanel.GetOrderBy for the compositor's own table. Class and column code
        ''' names are built from the tableName argument, not from the compositor's table. Any
        ''' exception is swallowed and the lines built so far, or an empty string, are returned.
        ''' </summary>
        Public Function GenerateOrderByByTBF(ByVal controlName As String, ByVal tableName As String, ByVal layoutFilePath As String) As String
            Dim cbf As Cdf.ComponentDefinition
            Dim cbfFullPath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            'Make Visual Basic Case sensitive on File Names
            cbfFullPath = cbfFullPath.Replace(".html", ".xml")
            cbf = GetCBF(cbfFullPath)
            Dim result As String = ""
            Try

                If Not IsNothing(cbf) Then
                    Dim compo As Cdf.ComponentAttributeGroup = cbf.GetCompositor(controlName, True)
                    If (compo IsNot Nothing) Then
                        Dim tmp As String

                        Dim orderBys() As Cdf.Generated.OrderByType
                        ' An empty OrderBys array is treated like a missing one and falls back to
                        ' the defaults.
                        If compo.OrderBys IsNot Nothing AndAlso compo.OrderBys.Length > 0 Then
                            orderBys = compo.OrderBys
                        Else
                            'Same code copied from PageBuilderQueryPanel.cs:GetQueryResultTabs
                            'can't simply use the code in XSLTCodeGenFunction.cs:GetDefaultOrderByCode 
                            '  because that can't handle the big union case. (conceptually it should)

                            Dim overrideDBConnection As BaseClasses.Configuration.DatabaseConnection = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection
                            Dim xmlTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(compo.TableName)
                            ' The designer's shared connection is switched to the linked table's
                            ' database only for the GetOrderBy call, so the default order is read
                            ' from the database that owns compo.TableName. The value saved just
                            ' before is put back in the Finally block, even when GetOrderBy throws.
                            MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection = xmlTableDef.Connection
                            Try
                                orderBys = PageBuilderQueryPanel.GetOrderBy(compo, compo.TableName, "")
                            Finally
                                MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection = overrideDBConnection
                            End Try
                        End If

                        Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
                        ' When no sort items exist at all the result is empty, so no orderBy.Add
                        ' lines are generated.
                        If orderBys Is Nothing Then
                            Return ""
                        End If
                        For Each order As Cdf.Generated.OrderByType In orderBys
                            ' Each line is indented 14 spaces; a column "OrderDate" with direction
                            ' Desc ends in ", OrderByItem.OrderDir.Desc)", with the direction's
                            ' text used as the enum member name.
                            tmp = "              orderBy.Add(" & GetTableClassName(tableName) & "." & GetColumnCodeName(tableName, order.ColumnName) & ", OrderByItem.OrderDir." & order.Direction & ")"
                            If codeLang = CodeLanguage.CSharp Then
                                tmp &= ";"
                            End If
                            tmp &= vbCrLf
                            result &= tmp
                        Next
                    End If
                End If


            Catch ex As Exception

            End Try
            ' Lines are concatenated in the order the sort items appear, which is the order they
            ' are added at runtime.
            Return result
        End Function

        ''' <summary>
        ''' An explicit "true" or "false" attribute value wins; anything else, including Nothing or
        ''' an empty string, falls back to the IncrementDecrementButton application option, which
        ''' itself defaults to True.
        ''' </summary>
        Public Function ShouldGenerateUpDownButtons(ByVal attval As String) As Boolean

            If StringUtils.InvariantEquals(attval, "true", True) Then
                Return True
            ElseIf StringUtils.InvariantEquals(attval, "false", True) Then
                Return False
            End If

            Return AppInfoSettings.Current.GetOptionBoolean("IncrementDecrementButton", "GeneralAppOptions/WebPageOptions/PageControls", True)
        End Function


        ''' <summary>
        ''' True only when the panel type looked up from the style is exactly "Edit Multiple
        ''' Records". Unlike the two checks below, an empty or Nothing style is passed straight to
        ''' GetPanelType.
        ''' </summary>
        Public Function IsEditableTable(ByVal panelStyle As String) As Boolean
            Dim paneltype As String = CacheUtils.GetPanelType(panelStyle)

            ' Please be careful in changing the name of the panel "Edit Multiple Records"
            If paneltype = "Edit Multiple Records" Then
                Return True
            End If

            Return False

        End Function

        Public Function IsGalleryTable(ByVal panelStyle As String) As Boolean
            ' Empty or Nothing styles are answered False without a panel type lookup.
            If String.IsNullOrEmpty(panelStyle) Then
                Return False
            End If

            Dim paneltype As String = CacheUtils.GetPanelType(panelStyle)

            ' Please be careful in changing the name of the panel
            If paneltype = "Show Gallery" Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only for the exact panel type "View And Edit Multiple Records"; empty or Nothing
        ''' styles give False.
        ''' </summary>
        Public Function IsManyToManyPanel(ByVal panelStyle As String) As Boolean
            If String.IsNullOrEmpty(panelStyle) Then
                Return False
            End If

            Dim paneltype As String = CacheUtils.GetPanelType(panelStyle)

            If paneltype = "View And Edit Multiple Records" Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Finds the compositor named controlName, or failing that "_" plus controlName, and
        ''' returns the raw value of the first property whose name ends in "CommandName", in the
        ''' order GetPropertyNames lists them. No compositor, no such property, or any exception
        ''' gives an empty string.
        ''' </summary>
        Public Function GetCommandName(ByVal controlName As String, ByVal layoutFile As String, ByVal cbfFile As String) As String
            Dim result As String = ""

            Try
                Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFile)
                If Not IsNothing(cbf) Then
                    Dim compo As Cdf.ComponentAttributeGroup
                    ' When neither name exists, compo keeps its default Nothing and the If below
                    ' skips the search.
                    If cbf.IsCompositorExisting(controlName) Then
                        compo = cbf.GetCompositor(controlName, False)
                    ElseIf cbf.IsCompositorExisting("_" & controlName) Then
                        compo = cbf.GetCompositor("_" & controlName, False)
                    End If

                    If compo IsNot Nothing Then
                        Dim propSuffix As String = "CommandName"
                        For Each propName As String In compo.GetPropertyNames()
                            ' EndsWith here is case-sensitive, so "SaveButtonCommandName" matches
                            ' while "SaveButtonCommandname" does not.
                            If propName.EndsWith(propSuffix) Then
                                Dim commandNameProp As Cdf.PassthroughValue
                                commandNameProp = compo.GetProperty(propName, False)
                                If Not IsNothing(commandNameProp) Then
                                    Dim commandNameValue As String = commandNameProp.GetRawValue()
                                    Return commandNameValue
                                End If
                            End If
                        Next propName
                    End If
                End If
            Catch ex As Exception
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Returns the Type attribute of the compositor named controlName, or of "_" plus
        ''' controlName when the first is missing or has no Type; otherwise an empty string.
        ''' </summary>
        Public Function GetControlType(ByVal controlName As String, ByVal cbfFile As String) As String
            Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFile)
            Dim controlType As String = ""

            Try
                If Not IsNothing(cbf) Then
                    Dim compositor As Cdf.ComponentAttributeGroup = cbf.GetCompositor(controlName, True)
                    If compositor IsNot Nothing AndAlso compositor.IsAttributePresent("Type") Then
                        controlType = compositor.GetAttribute("Type", Nothing)
                    Else
                        compositor = cbf.GetCompositor("_" & controlName, True)
                        If compositor IsNot Nothing AndAlso compositor.IsAttributePresent("Type") Then
                            controlType = compositor.GetAttribute("Type", Nothing)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' If an exception occurs and the definition itself is of type "Pagination", the
                ' PageSize and TotalItems controls report no type; for other controls whatever was
                ' found before the failure is returned.
                If cbf.GetSelfAttribute("Type", Nothing).Equals("Pagination", StringComparison.InvariantCulture) Then
                    If controlName.Equals("PageSize", StringComparison.InvariantCulture) OrElse controlName.Equals("TotalItems", StringComparison.InvariantCulture) Then
                        controlType = ""
                    End If
                End If
            End Try
            Return controlType
        End Function

        ''' <summary>
        ''' Builds the body of a generated method that returns a WhereClause for the control's query
        ''' definition. An empty layout path, which marks the application level, or a query with no
        ''' filter constructors yields just a return of Nothing or null. Otherwise it declares an
        ''' AND CompoundFilter and a WhereClause, appends the filter constructor lines and formula
        ''' checks, adds the filter to the clause and returns it.
        ''' </summary>
        Public Function GetQueryDefinitionCode(ByVal layoutFilePath As String, ByVal controlName As String) As String
            Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()

            ' Indentation unit of four spaces; the first generated line gets none, later lines get
            ' two or three units.
            Dim leadSpaceOffset As String = "    "
            If layoutFilePath Is Nothing OrElse layoutFilePath = "" Then 'Application level
                If codeLang = CodeLanguage.VB Then
                    Return "Return Nothing"
                ElseIf codeLang = CodeLanguage.CSharp
                    Return "return null;"
                End If
            End If

            Dim cbfFullPath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            'Make Visual Basic Case sensitive on File Names
            cbfFullPath = cbfFullPath.Replace(".html", ".xml")

            Try

                Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFullPath)
                ' Any failure from loading the definition onward, including a missing control,
                ' surfaces as the generic exception in the Catch below.
                Dim qd As Cdf.ComponentDefinitionTypes.QueryDefinition = cbf.GetCompositor(controlName, False).GetQueryDefinition()

                Dim result As New StringBuilder(200)

                ' Each entry is one line of generated code; entries starting with the language's
                ' comment prefix are comment lines and are indented differently below.
                Dim strFilterConstructors As ArrayList = ImlUtils.ParseQueryDefIntoFilterConstructors(qd, codeLang, True)
                If strFilterConstructors Is Nothing OrElse strFilterConstructors.Count = 0 Then
                    If codeLang = CodeLanguage.VB Then
                        Return "Return Nothing"
                    ElseIf codeLang = CodeLanguage.CSharp
                        Return "return null;"
                    End If
                End If
                If codeLang = CodeLanguage.VB Then
                    result.Append("Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)")
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append("Dim whereClause As WhereClause = New WhereClause()")
                    result.Append(vbCrLf)
                ElseIf codeLang = CodeLanguage.CSharp
                    result.Append("CompoundFilter filter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, null);")
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append("WhereClause whereClause = new WhereClause();")
                    result.Append(vbCrLf)
                End If
                result.Append(vbCrLf)

                Dim cmtPrefix As String = CodeGenUtils.GetCommentPrefix(codeLang)


                For Each constructorString As String In strFilterConstructors
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)

                    If (constructorString.StartsWith(cmtPrefix)) Then
                        result.Append(constructorString)
                        result.Append(vbCrLf)
                    Else
                        If (codeLang = CodeLanguage.VB) Then
                            result.Append(leadSpaceOffset) 'filter constructor strings from NameUtils come with 4 spaces (only for VB?!)
                            result.Append(constructorString)
                        ElseIf codeLang = CodeLanguage.CSharp
                            result.Append(leadSpaceOffset)
                            result.Append(constructorString)
                        End If
                        result.Append(vbCrLf)
                    End If
                Next

                ' Formula comparison code is appended exactly as returned, with no added
                ' indentation.
                Dim formulaOperandComparisonResults As ArrayList = ImlUtils.ParseQueryDefIntoFormulaResultChecking(qd, codeLang)

                For Each code As String In formulaOperandComparisonResults
                    result.Append(code)
                    result.Append(vbCrLf)
                Next
                ' The closing statements are indented 12 spaces and preceded by a blank line, in
                ' the same shape for both languages.
                If codeLang = CodeLanguage.VB Then
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append("whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)")
                    result.Append(vbCrLf)
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(("Return whereClause"))
                    result.Append(vbCrLf)
                ElseIf codeLang = CodeLanguage.CSharp
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append("whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator);")
                    result.Append(vbCrLf)
                    result.Append(vbCrLf)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(leadSpaceOffset)
                    result.Append(("return whereClause;"))
                    result.Append(vbCrLf)
                End If

                Return result.ToString()

            Catch ex As Exception
                ' The original exception is dropped; callers see only this message.
                Throw New Exception("Failed to generate the query definition code.")
            End Try

        End Function

    End Class

End Namespace
