' Produces fragments of C# or VB source text for generated pages. The small underscore-prefixed
' token methods return the language-specific spelling of literals, null tests and If/Then/Else
' scaffolding, and each one checks AppInfoSettings.Current.GetCodeLanguageFromString on every
' call. The report, Word and export builders share one pattern: load the component definition file
' of a show-table page, walk the table's non-binary columns, and scan the definition's attribute
' groups for a control that sits inside a given container and is bound to that table and column.
' The Excel helpers combine the token methods with GetFieldDataString and GetExcelXmlWriterType
' and append to a StringBuilder supplied by the caller, so the generated statements follow the
' target language. Several methods also read the currently linked schema definition for the
' primary key, the virtual table type and the server type.
Imports System.Xml
Imports System.Xml.Xpath
Imports System.Xml.Xsl
Imports GalvaVik.Designer
Imports GalvaVik.iTextSharp.text.pdf
Imports GalvaVik.Designer.Layout
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.SchemaManager
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Datasource
Imports System.Web.UI

Namespace Designer.CodeGenerator
    Partial Public Class XSLTCodeGenFunctions

        ''' <summary>
        ''' Decides whether checksum code may be generated for a table. The table needs a primary
        ''' key and must not be virtual. SQL Server and Azure connections always qualify. Any other
        ''' connection is asked once whether it generates stored procedures, and the answer is
        ''' remembered per connection name in one of two lists. Any exception returns False.
        ''' </summary>
        Public Function SupportsCheckSum(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = _
                    SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                ' A table without a primary key, or a virtual table, is rejected before the server
                ' type is looked at.
                If Not tableDefinition.HasPrimayKey OrElse tableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                    Return False
                End If
                ' By default we enable the checksum functionality only for SQLServer.
                If tableDefinition.Connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER OrElse tableDefinition.Connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER OrElse tableDefinition.Connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE Then
                    Return True
                End If
                ' The cached answers are keyed by connection name. A second table on the same
                ' connection is decided by one of these two lookups, so
                ' ShouldGenerateStoreProcedures below runs at most once per connection for this
                ' instance.
                If Me.canGenerateStoredProcedureList.Contains(tableDefinition.ConnectionName) Then
                    Return True
                End If
                If Me.cannotGenerateStoredProcedureList.Contains(tableDefinition.ConnectionName) Then
                    Return False
                End If
                ' Only the first call for a connection reaches this query. Its answer is stored in
                ' exactly one of the lists, and the lookups above are checked before each Add, so
                ' a name is never added twice.
                If tableDefinition.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures) Then
                    Me.canGenerateStoredProcedureList.Add(tableDefinition.ConnectionName, "")
                    Return True
                End If
                Me.cannotGenerateStoredProcedureList.Add(tableDefinition.ConnectionName, "")
                Return False
            Catch ex As Exception
                ' An exception from the schema lookup or from the connection checks is swallowed
                ' and reported as no checksum support.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the name of the property that generated code uses to identify a record. The test
        ''' matches the one in SupportsCheckSum: no primary key or a virtual table gives
        ''' "UniqueName", otherwise "InternalName". There is no Try here, so a failed lookup
        ''' propagates to the caller.
        ''' </summary>
        Public Function GetUniqueNameOrInternalName(ByVal tablename As String) As String

            Dim mainTableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
            If Not mainTableDef.HasPrimayKey OrElse mainTableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                Return "UniqueName"
            Else
                Return "InternalName"
            End If

        End Function

        ''' <summary>
        ''' Rewrites the type-ahead separator pattern only for Microsoft Access connections and only
        ''' when it is exactly "[^a-zA-Z0-9]". That pattern becomes "[!a-zA-Z0-9]", which is the
        ''' negated character list syntax Access uses in LIKE. Any other pattern or server type is
        ''' returned unchanged.
        ''' </summary>
        Public Function GetServerSpecificWordSeparators(ByVal TableName As String, ByVal AutoTypeAheadWordSeparators As String) As String
            Dim tableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = _
                 SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)

            If tableDefinition.Connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS And _
                AutoTypeAheadWordSeparators = "[^a-zA-Z0-9]" AndAlso AutoTypeAheadWordSeparators.Contains("^") Then
                Return AutoTypeAheadWordSeparators.Replace("^", "!")
            End If

            Return AutoTypeAheadWordSeparators
        End Function

        ''' <summary>
        ''' Empties the shared cachedColCodeName collection. Because it is Shared, the clear applies
        ''' to every instance of the class.
        ''' </summary>
        Friend Shared Sub ClearCache()
            cachedColCodeName.Clear()
        End Sub

        ''' <summary>
        ''' Generate search for() only if on an Responsive-enabled app and only on device-specific layouts.
        ''' </summary>
        Public Function ShouldGenerateSearchForCode(masterLayout As String, styleName As String) As Boolean
            ' The option is always read at the Large device size, whichever small layout is being
            ' generated, so one setting governs every device-specific layout.
            If Not IsModernFamily() OrElse GetDeviceSize(masterLayout) = Cdf.Constants.DeviceSizeEnum.Large Then
                Return False
            End If
            Return CBool(AppInfoSettings.Current.GetOptionValue("GenerateSearchForCode", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
        End Function

        ''' <summary>
        ''' Emits one report.AddColumn call for each non-binary column that has a matching control
        ''' inside insideControl, in the table's column order; columns with no matching control are
        ''' left out. Example in C# with entity framework off: class OrdersTable, code name Total,
        ''' width 80 and justification J produce `report.AddColumn(OrdersTable.Total.Name, J,
        ''' "${Total}", J, 80);` followed by a newline.
        ''' </summary>
        Public Function GetAddColumnForReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            ' The definition file is the page name with ".xml" appended, combined with cbfFolder.
            Dim showTableCBFFullPath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")
            Dim cDef As Cdf.ComponentDefinition = GetCBF(showTableCBFFullPath)
            Dim colCodeNames As Hashtable
            Dim sb As Text.StringBuilder

            ' Two views of the same table are needed. The loader's definition supplies the column
            ' list and the code identifiers. The linked schema definition maps each column to the
            ' UniqueName that controls store in their Field attribute.
            Dim tableLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableName)
            Dim linkedTableDef As SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            ' The identifiers are keyed by the column object itself, so the lookup below indexes
            ' with baseCol rather than with a name.
            colCodeNames = NamingPolicy.GetColumnIdentifiers(tableDef)
            sb = New Text.StringBuilder

            Dim baseCol As BaseClasses.Data.BaseColumn
            Dim linkedCol As SchemaManagement.ColumnDefinition
            For Each baseCol In tableDef.ColumnList
                If Not baseCol.IsColumnValueTypeBinary Then
                    Try
                        Dim colName As String = baseCol.InternalName
                        Dim colTableName As String = baseCol.PhysicalTableDefinition.Name
                        Dim colCodeName As String = CStr(colCodeNames(baseCol))
                        Dim colWidth As Integer = GetColumnWidth(colTableName, colName)
                        Dim colJustification As String = GetJustification(colTableName, colName)
                        ' A fresh enumerator over every attribute group is taken for each column,
                        ' so the work grows as columns times groups.
                        Dim ade As IEnumerator = cDef.subComponentAttributeGroups.GetEnumerator
                        linkedCol = linkedTableDef.GetColumnByAnyName(colName)
                        While ade.MoveNext
                            Dim de As DictionaryEntry = CType(ade.Current, DictionaryEntry)
                            Dim cag As Cdf.ComponentAttributeGroup = CType(de.Value, Cdf.ComponentAttributeGroup)
                            Dim sInsideControl As String = Nothing
                            Dim field As String = Nothing
                            Dim sGridTable As String = Nothing
                            ' The attributes are read in a nested way: Table is read only when
                            ' Field exists, and InsideControl only when Table exists. A group
                            ' missing Field therefore fails the checks below even if its other
                            ' attributes match.
                            If cag.IsAttributePresent("Field") Then
                                field = cag.GetAttribute("Field")
                                If cag.IsAttributePresent("Table") Then
                                    sGridTable = cag.GetAttribute("Table")
                                    If cag.IsAttributePresent("InsideControl") Then
                                        sInsideControl = cag.GetAttribute("InsideControl")
                                    End If
                                End If
                            End If
                            If IsNothing(sInsideControl) Then
                                Continue While
                            End If
                            If IsNothing(sGridTable) Then
                                Continue While
                            End If
                            If IsNothing(field) Then
                                Continue While
                            End If
                            ' Groups in other containers are skipped. Inside the container, the
                            ' first group whose Table equals the table name and whose Field equals
                            ' the column's UniqueName is emitted. Exit While then ends the scan,
                            ' so a column appears at most once even when several controls are
                            ' bound to it.
                            If sInsideControl.Equals(insideControl) Then
                                If Not sGridTable.Equals(tableDef.Name) Then
                                    Continue While
                                End If
                                If Not field.Equals(linkedCol.UniqueName) Then
                                    Continue While
                                End If
                                ' With the entity framework option, the header is the column
                                ' display name as a quoted literal, escaped through EscapeQuotes,
                                ' and the placeholder uses baseCol.Name. Without it, the header is
                                ' the generated class's column Name property and the placeholder
                                ' uses the code identifier.
                                If CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) Then
                                    Dim colDisplayName As String = GetColumnDisplayName(sGridTable, field)
                                    sb.Append("                 report.AddColumn(""" + EscapeQuotes(colDisplayName) + """, " + colJustification + ", ""$" + "{" + baseCol.Name + "}" + """, " + colJustification + ", " + colWidth.ToString + ")")
                                Else
                                    sb.Append("                 report.AddColumn(" + tableSafeClassName + "." + colCodeName + ".Name, " + colJustification + ", ""$" + "{" + colCodeName + "}" + """, " + colJustification + ", " + colWidth.ToString + ")")
                                End If

                                ' The semicolon is added only for C#; in VB the line break alone
                                ' ends the statement.
                                If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                                    sb.Append(";")
                                End If

                                sb.AppendLine()
                                Exit While
                            End If
                        End While
                        ade.Reset()
                    Catch ex As Exception
                        ' A failure on any column aborts the whole method with a generic message,
                        ' and the caught exception is not passed on as the inner exception.
                        Throw New Exception("Failed to generate AddColumn function-calls for report buttons!")
                    End Try
                End If
            Next baseCol
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Follows the same column scan as GetAddColumnForReport, but emits wordDoc.AddColumn
        ''' calls. It uses Word justification values, has no placeholder argument and no entity
        ''' framework branch. Its attributes are read independently rather than nested, but a group
        ''' still has to carry all three attributes to match.
        ''' </summary>
        Public Function GetAddColumnForWordReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            Dim showTableCBFFullPath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")
            Dim cDef As Cdf.ComponentDefinition = GetCBF(showTableCBFFullPath)
            Dim colCodeNames As Hashtable
            Dim sb As Text.StringBuilder

            Dim tableLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableName)
            Dim linkedTableDef As SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            colCodeNames = NamingPolicy.GetColumnIdentifiers(tableDef)
            sb = New Text.StringBuilder

            Dim baseCol As BaseClasses.Data.BaseColumn
            Dim linkedCol As SchemaManagement.ColumnDefinition
            For Each baseCol In tableDef.ColumnList
                If Not baseCol.IsColumnValueTypeBinary Then

                    Try
                        Dim colName As String = baseCol.InternalName
                        Dim colTableName As String = baseCol.PhysicalTableDefinition.Name
                        Dim colCodeName As String = CStr(colCodeNames(baseCol))
                        Dim colWidth As Integer = GetColumnWidth(colTableName, colName)
                        ' Justification comes from the Word-specific lookup, and the resulting
                        ' value is written twice in each generated call.
                        Dim colJustification As String = GetJustificationForWord(colTableName, colName)
                        Dim ade As IEnumerator = cDef.subComponentAttributeGroups.GetEnumerator
                        linkedCol = linkedTableDef.GetColumnByAnyName(colName)
                        While ade.MoveNext
                            Dim de As DictionaryEntry = CType(ade.Current, DictionaryEntry)
                            Dim cag As Cdf.ComponentAttributeGroup = CType(de.Value, Cdf.ComponentAttributeGroup)
                            Dim sInsideControl As String = Nothing
                            Dim field As String = Nothing
                            Dim sGridTable As String = Nothing
                            If cag.IsAttributePresent("Table") Then
                                sGridTable = cag.GetAttribute("Table")
                            End If
                            If cag.IsAttributePresent("InsideControl") Then
                                sInsideControl = cag.GetAttribute("InsideControl")
                            End If
                            If cag.IsAttributePresent("Field") Then
                                field = cag.GetAttribute("Field")
                            End If

                            ' The nested checks require, in order, a matching container, the
                            ' table's name and the column's UniqueName. The first group that
                            ' passes all three is emitted and ends the scan for this column.
                            If Not IsNothing(sInsideControl) Then
                                If sInsideControl.Equals(insideControl) Then
                                    If Not IsNothing(sGridTable) Then
                                        If sGridTable.Equals(tableDef.Name) Then
                                            If Not IsNothing(field) Then
                                                If field.Equals(linkedCol.UniqueName) Then
                                                    ' Example in VB: class OrdersTable, code name Total,
                                                    ' width 80 and Word justification J produce
                                                    ' `wordDoc.AddColumn(OrdersTable.Total.Name,J,J,
                                                    ' 80)` with no trailing semicolon.
                                                    sb.Append("                 wordDoc.AddColumn(" + tableSafeClassName + "." + colCodeName + ".Name," + colJustification + "," + colJustification + ", " + colWidth.ToString + ")")
                                                    If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                                                        sb.Append(";")
                                                    End If
                                                    sb.AppendLine()
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End While
                        ade.Reset()
                    Catch ex As Exception
                        Throw New Exception("Failed to generate AddColumn function-calls for report buttons!")
                    End Try
                End If
            Next baseCol
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Collects FieldValue controls inside insideControl whose InsideItemTemplate is "true";
        ''' the Type match ignores case through UCase, and the flag match through LCase. Only one or
        ''' two matches produce output; zero or three and more return an empty string. Example:
        ''' fields A and B with controls C1 and C2 give
        ''' "A{LANRODEX_FIELD_SEP}B{LANRODEX_FIELD_CTRL_SEP}C1{LANRODEX_CTRL_SEP}C2".
        ''' </summary>
        Public Function GetColumnNameWithPossibleDupValues(ByVal showTablePageWithoutExt As String, ByVal insideItemTemplate As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            Dim showTableCBFFullPath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithoutExt + ".xml")
            Dim cDef As Cdf.ComponentDefinition = GetCBF(showTableCBFFullPath)
            Dim ade As IEnumerator = cDef.subComponentAttributeGroups.GetEnumerator
            Dim de As DictionaryEntry
            ' These are parallel lists: entry i of each comes from the same control. Either entry
            ' is Nothing when that control lacks the Field or the Name attribute.
            Dim columnNames As New List(Of String)
            Dim controlNames As New List(Of String)
            ' Unlike the column builders, this loop visits every group and collects all matches,
            ' in the collection's enumeration order.
            While ade.MoveNext
                de = CType(ade.Current, DictionaryEntry)
                Dim cag As Cdf.ComponentAttributeGroup = CType(de.Value, Cdf.ComponentAttributeGroup)
                Dim sType As String = Nothing
                Dim sInsideControl As String = Nothing
                Dim sInsideItemTemplate As String = Nothing
                Dim field As String = Nothing
                Dim sControlName As String = Nothing
                Dim sColumnName As String = Nothing
                If cag.IsAttributePresent("Type") Then
                    sType = cag.GetAttribute("Type")
                End If
                If cag.IsAttributePresent("InsideControl") Then
                    sInsideControl = cag.GetAttribute("InsideControl")
                End If
                If cag.IsAttributePresent("Field") Then
                    field = cag.GetAttribute("Field")
                End If
                If cag.IsAttributePresent("Name") Then
                    sControlName = cag.GetAttribute("Name")
                End If
                If cag.IsAttributePresent("InsideItemTemplate") Then
                    sInsideItemTemplate = cag.GetAttribute("InsideItemTemplate")
                End If
                ' The container comparison is a case-sensitive Equals, while Type and
                ' InsideItemTemplate are compared after case folding.
                If Not IsNothing(sInsideControl) Then
                    If sInsideControl.Equals(insideControl) Then
                        If Not IsNothing(sType) Then
                            If UCase(sType).Equals("FIELDVALUE") Then
                                If Not IsNothing(sInsideItemTemplate) Then
                                    If LCase(sInsideItemTemplate).Equals("true") Then
                                        columnNames.Add(field)
                                        controlNames.Add(sControlName)
                                    End If
                                End If
                            End If

                        End If

                    End If
                End If
            End While
            ' A single match, field A with control C1, gives "A{LANRODEX_FIELD_CTRL_SEP}C1". The
            ' field names always come first, separated from the control names by that marker.
            If columnNames.Count = 1 Then
                Return columnNames(0) + "{LANRODEX_FIELD_CTRL_SEP}" + controlNames(0)
            ElseIf columnNames.Count = 2 Then
                Return columnNames(0) + "{LANRODEX_FIELD_SEP}" + columnNames(1) + "{LANRODEX_FIELD_CTRL_SEP}" + controlNames(0) + "{LANRODEX_CTRL_SEP}" + controlNames(1)
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Emits the elements of a column-reference array, one "Class.CodeName," line per matched
        ''' non-binary column, then a final null or Nothing element and the closing brace. The
        ''' returned text contains no opening brace. Matching follows the same container, table and
        ''' UniqueName rules as the report builders.
        ''' </summary>
        Public Function GetAddColumnForExport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
            Dim showTableCBFFullPath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")
            Dim cDef As Cdf.ComponentDefinition = GetCBF(showTableCBFFullPath)
            Dim colCounter As Integer
            Dim colCodeNames As Hashtable
            Dim sb As Text.StringBuilder

            Dim tableLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableName)
            Dim linkedTableDef As SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            colCodeNames = NamingPolicy.GetColumnIdentifiers(tableDef)
            sb = New Text.StringBuilder

            colCounter = 0
            Dim baseCol As BaseClasses.Data.BaseColumn
            Dim linkedCol As SchemaManagement.ColumnDefinition
            For Each baseCol In tableDef.ColumnList
                If Not baseCol.IsColumnValueTypeBinary Then

                    Try
                        Dim colName As String = baseCol.InternalName
                        Dim colTableName As String = baseCol.PhysicalTableDefinition.Name
                        Dim colCodeName As String = CStr(colCodeNames(baseCol))
                        Dim colWidth As Integer = GetColumnWidth(colTableName, colName)
                        Dim ade As IEnumerator = cDef.subComponentAttributeGroups.GetEnumerator
                        linkedCol = linkedTableDef.GetColumnByAnyName(colName)
                        While ade.MoveNext
                            Dim de As DictionaryEntry = CType(ade.Current, DictionaryEntry)
                            Dim cag As Cdf.ComponentAttributeGroup = CType(de.Value, Cdf.ComponentAttributeGroup)
                            Dim sInsideControl As String = Nothing
                            Dim field As String = Nothing
                            Dim sGridTable As String = Nothing
                            If cag.IsAttributePresent("Table") Then
                                sGridTable = cag.GetAttribute("Table")
                            End If
                            If cag.IsAttributePresent("InsideControl") Then
                                sInsideControl = cag.GetAttribute("InsideControl")
                            End If
                            If cag.IsAttributePresent("Field") Then
                                field = cag.GetAttribute("Field")
                            End If

                            If Not IsNothing(sInsideControl) Then
                                If sInsideControl.Equals(insideControl) Then
                                    If Not IsNothing(sGridTable) Then
                                        If sGridTable.Equals(tableDef.Name) Then
                                            If Not IsNothing(field) Then
                                                If field.Equals(linkedCol.UniqueName) Then
                                                    ' Example in C#: class OrdersTable with matched code
                                                    ' names Id and Total gives "OrdersTable.Id,",
                                                    ' "OrdersTable.Total," and then "null};". The
                                                    ' trailing null element lets every real element end
                                                    ' with a comma.
                                                    sb.Append("             " + tableSafeClassName + "." + colCodeName)
                                                    ' VB needs a line continuation after the comma
                                                    ' because the element list spans several lines.
                                                    If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
                                                        sb.Append(", _ ")
                                                    Else
                                                        sb.Append(",")
                                                    End If
                                                    sb.AppendLine()
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End While
                        colCounter = colCounter + 1
                        ade.Reset()

                    Catch ex As Exception
                        Throw New Exception("Failed to generate AddColumn function-call for the ExportCSV button!")
                    End Try
                End If
            Next baseCol

            ' The closing element and brace are appended even when no column matched, so the
            ' result is never empty.
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                sb.Append("             null};")
            Else
                sb.Append("             Nothing}")
            End If

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Boolean literals in the target language's casing: lowercase for C#, capitalized for VB.
        ''' </summary>
        Public Function _BoolValue(ByVal b As Boolean) As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                If b Then
                    Return "true"
                Else
                    Return "false"
                End If
            Else
                If b Then
                    Return "True"
                Else
                    Return "False"
                End If
            End If
        End Function

        ''' <summary>
        ''' Ends a generated statement. C# gets ";" plus CRLF, VB gets only CRLF. The Excel helpers
        ''' below append it after every statement they write.
        ''' </summary>
        Public Function _EndOfLineAndNewLine() As String
            Dim ls As String = ""
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                ls = ";"
            End If
            ls += vbCrLf
            Return ls
        End Function

        ''' <summary>
        ''' A not-null test suffix, appended directly after an expression and carrying its own
        ''' leading space: "x != null" in C#, "x IsNot Nothing" in VB.
        ''' </summary>
        Public Function _NotNothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return " != null"
            End If
            Return " IsNot Nothing"
        End Function

        ''' <summary>
        ''' The is-null counterpart of _NotNothing, also with a leading space: " == null" in C# and
        ''' " Is Nothing" in VB.
        ''' </summary>
        Public Function _IsNothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return " == null"
            End If
            Return " Is Nothing"
        End Function

        Public Function _NotEqual() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return " != null"
            End If
            Return " Is Nothing"
        End Function

        ''' <summary>
        ''' The bare null literal, used as a cell value when a generated row has no data.
        ''' </summary>
        Public Function _Nothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return "null"
            End If
            Return "Nothing"
        End Function

        Public Function _Not() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                'This can also be translated as ! before the object.
                Return ""
            End If
            ' VB keywords are case-insensitive, so the lowercase "not" is accepted in generated VB
            ' code.
            Return "not"
        End Function


        ''' <summary>
        ''' _If, _Then, _Else and _EndOfIf form one template: _If + condition + _Then + body + _Else
        ''' + body + _EndOfIf. In C# the opening parenthesis is here and the closing one is in
        ''' _Then, so these two must always be used as a pair.
        ''' </summary>
        Public Function _If() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return "if ("
            End If
            Return "If "
        End Function

        ''' <summary>
        ''' Closes the block opened by _Then or _Else and adds a line break. C# example: "if (" +
        ''' "record.Qty.HasValue" + "){" ... "}else{" ... "}". VB example: "If record.Qty.HasValue
        ''' Then" ... "Else " ... "End If".
        ''' </summary>
        Public Function _EndOfIf() As String
            Dim ls As String = ""
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                ls = "}"
            Else
                ls = "End If"
            End If
            ls += vbCrLf
            Return ls
        End Function

        ''' <summary>
        ''' Short-circuit conjunction in both languages, padded with spaces so it can join two
        ''' conditions directly.
        ''' </summary>
        Public Function _AndAlso() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return " && "
            End If
            Return " AndAlso "
        End Function

        ''' <summary>
        ''' In C# this closes the condition's parenthesis and opens the block; in VB it adds "
        ''' Then". Both end with a line break.
        ''' </summary>
        Public Function _Then() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return "){" + vbCrLf
            End If
            Return " Then" + vbCrLf
        End Function

        ''' <summary>
        ''' Closes the true branch and opens the false branch on a new line.
        ''' </summary>
        Public Function _Else() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                Return "}else{" + vbCrLf
            End If
            Return "Else " + vbCrLf
        End Function

        'Get Excel column width, right now cannot share same logic as PDF. Could be differences
        'between screen print width and document width
        Public Function GetExcelColumnWidth(ByRef baseCol As BaseClasses.Data.BaseColumn) As Integer
            ' Fixed widths chosen by value type: Boolean 60, String 110, DateTime 50, and the
            ' listed numeric types 60. Types not listed, such as Int16, Byte or Single, fall
            ' through to 50. ByRef is not used to change the column.
            Select Case baseCol.ColumnValueType
                Case TypeCode.Boolean         ' Boolean Field
                    Return 60
                Case TypeCode.String           ' Text Fields
                    Return 110
                Case TypeCode.DateTime        ' Date
                    Return 50
                Case TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Double, TypeCode.Decimal
                    Return 60
                Case Else
                    Return 50
            End Select
        End Function

        Public Function GetExcelXmlWriterType(ByRef baseCol As BaseClasses.Data.BaseColumn) As String

            ' Maps a value type to a DataType member name used in generated Excel calls. Boolean,
            ' and every type not listed (for example Int16 or Single), is written as "String". The
            ' listed integer and decimal types become "Number".
            Select Case baseCol.ColumnValueType
                Case TypeCode.Boolean        ' Boolean Field
                    Return "String"
                Case TypeCode.DateTime        ' Date
                    Return "DateTime"
                Case TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Double, TypeCode.Decimal
                    Return "Number"
                Case Else
                    'Not handled or cannot handle
                    Return "String"
            End Select

        End Function

        ''' <summary>
        ''' Builds the expression that reads propName from the generated record variable. The type
        ''' decision uses the linked schema column's database type, not baseCol's value type.
        ''' Strings are used as is, date-times are formatted, and anything else gets ToString().
        ''' Example: propName OrderDate with the default "s" gives record.OrderDate.ToString("s"),
        ''' the sortable .NET date pattern.
        ''' </summary>
        Public Function GetFieldDataString(ByRef baseCol As BaseClasses.Data.BaseColumn, _
                ByVal propName As String, Optional ByVal format As String = "s") As String
            Dim tableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(baseCol.TableDefinition.Name)
            Dim linkedColumnDef As SchemaManagement.ColumnDefinition = _
                tableDefinition.GetColumnByAnyName(baseCol.InternalName)
            Dim fieldString As String

            If linkedColumnDef.IsDatabaseTypeString Then
                fieldString = "record." & propName
            ElseIf linkedColumnDef.IsDatabaseTypeDateTime Then
                fieldString = "record." & propName & ".ToString(""" & format & """)"
            Else
                fieldString = "record." & propName & ".ToString()"
            End If
            Return fieldString

        End Function

        Public Function GetFieldDataStringForReport(ByRef baseCol As BaseClasses.Data.BaseColumn, ByVal propName As String) As String
            ' Reports use the "g" format instead, the culture's general short date and short time.
            Return GetFieldDataString(baseCol, propName, "g")
        End Function

        ''' <summary>
        ''' Writes one cell statement for a value that is never null. C# passes "columnCounter++",
        ''' which hands over the counter's current value and then increments it. VB has no ++, so it
        ''' emits "columnCounter += 1" first and then passes the new value. Example in C#:
        ''' `exportData.AddCellToExcelRow( columnCounter++, DataType.Number,
        ''' record.Total.ToString());`.
        ''' </summary>
        Public Sub AddNotNullDataToExcel(ByRef sb As Text.StringBuilder, ByRef baseCol As BaseClasses.Data.BaseColumn, ByVal propName As String)
            Dim excelColumnVariableName As String = "columnCounter++"
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
                excelColumnVariableName = "columnCounter"
                sb.Append("                    columnCounter += 1" & _EndOfLineAndNewLine)
            End If
            Dim excelDataType As String = GetExcelXmlWriterType(baseCol)
            Dim fieldString As String = GetFieldDataString(baseCol, propName)
            sb.Append("                    exportData.AddCellToExcelRow( " & excelColumnVariableName & ", DataType." & excelDataType & ", " & _
                fieldString & ")" & _EndOfLineAndNewLine)
        End Sub

        ''' <summary>
        ''' String columns, judged by the linked schema database type, are written directly. Other
        ''' types are wrapped in a HasValue test: the present branch writes propName.Value, and the
        ''' else branch writes the null literal with the same data type.
        ''' </summary>
        Public Sub AddNullableDataToExcel(ByRef sb As Text.StringBuilder, ByRef baseCol As BaseClasses.Data.BaseColumn, ByVal propName As String)
            Dim tableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = _
                SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(baseCol.TableDefinition.Name)
            Dim linkedColumnDef As SchemaManagement.ColumnDefinition = _
                tableDefinition.GetColumnByAnyName(baseCol.InternalName)
            ' Both branches of the generated If use the same counter expression, and only one
            ' branch runs for each row, so the C# counter advances exactly once per cell.
            Dim excelColumnVariableName As String = "columnCounter++"
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
                excelColumnVariableName = "columnCounter"
                sb.Append("                    columnCounter += 1" & _EndOfLineAndNewLine)
            End If
            Dim excelDataType As String
            Dim fieldString As String
            If linkedColumnDef.IsDatabaseTypeString Then
                fieldString = GetFieldDataString(baseCol, propName)
                sb.Append("                    exportData.AddCellToExcelRow( " & excelColumnVariableName & ", DataType.String, " & _
                    fieldString & ")" & _EndOfLineAndNewLine)
            Else
                excelDataType = GetExcelXmlWriterType(baseCol)
                sb.Append("                        " & _If() & " record." & propName & ".HasValue" & _Then)
                ' Appending ".Value" unwraps the nullable before GetFieldDataString adds
                ' formatting. Example: Qty of type Int32 gives record.Qty.Value.ToString() with
                ' DataType.Number.
                fieldString = GetFieldDataString(baseCol, propName & ".Value")
                sb.Append("                            exportData.AddCellToExcelRow( " & excelColumnVariableName & _
                    ", DataType." & excelDataType & ", " & fieldString & ")" & _EndOfLineAndNewLine)

                sb.Append("                        " & _Else)
                sb.Append("                            exportData.AddCellToExcelRow( " & excelColumnVariableName & _
                    ", DataType." & excelDataType & ", " & _Nothing & ")" & _EndOfLineAndNewLine)
                sb.Append("                        " & _EndOfIf)
            End If
        End Sub

        ''' <summary>
        ''' Guards the cell with a not-null test on the referenced object propNameRef. For
        ''' non-string columns it also tests propName's HasValue. The else branch and the closing
        ''' End If or brace are written after either branch, so both paths yield a complete If/Else
        ''' block.
        ''' </summary>
        Public Sub AddForeignKeyDataToExcel(ByRef sb As Text.StringBuilder, ByRef baseCol As BaseClasses.Data.BaseColumn, _
                ByVal propName As String, ByVal propNameRef As String)
            Dim fieldString As String
            ' The default "String" stays in effect for string columns, so their null cell in the
            ' else branch is also typed String.
            Dim excelDataType As String = "String"
            Dim excelColumnVariableName = "columnCounter++"
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
                excelColumnVariableName = "columnCounter"
                sb.Append("                    columnCounter += 1" & _EndOfLineAndNewLine)
            End If

            ' This helper chooses its path by baseCol's value type, unlike AddNullableDataToExcel,
            ' which uses the linked schema's database type.
            If baseCol.IsColumnValueTypeString Then
                sb.Append("                    " & _If() & "record." & propNameRef & _NotNothing() & _Then)
                fieldString = GetFieldDataString(baseCol, propName)
                sb.Append("                    exportData.AddCellToExcelRow( " & excelColumnVariableName & ", DataType.String, " & _
                    fieldString & ")" & _EndOfLineAndNewLine)
            Else
                ' For non-string columns the mapped type is used in both the present branch and
                ' the null branch, so both cells in the generated block share one data type.
                excelDataType = GetExcelXmlWriterType(baseCol)
                sb.Append("                    " & _If() & "record." & propNameRef & _NotNothing() & _AndAlso & _
                    " record." & propName & ".HasValue" & _Then)
                fieldString = GetFieldDataString(baseCol, propName)
                sb.Append("                    exportData.AddCellToExcelRow( " & excelColumnVariableName & ", DataType." & excelDataType & ", " & _
                    fieldString & ")" & _EndOfLineAndNewLine)
            End If
            sb.Append("                    " & _Else)
            sb.Append("                    exportData.AddCellToExcelRow(" & excelColumnVariableName & ", DataType." & excelDataType & ", " & _
                _Nothing & ")" & _EndOfLineAndNewLine)

            sb.Append("                    " & _EndOfIf)
        End Sub
    End Class
End Namespace
