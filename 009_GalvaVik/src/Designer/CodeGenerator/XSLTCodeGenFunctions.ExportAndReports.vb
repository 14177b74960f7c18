' Generates source-code text, in C# or Visual Basic depending on the application's code-language
' setting, that export and report handlers use to write table columns to Excel workbooks, reports
' and CSV files. The three Get functions share one pattern. Each loads the page's component
' definition XML from the CBF folder, the table definition from the "primary" loader and the
' linked XML table definition. Then, for each non-binary column, it scans the definition's
' attribute groups for one whose InsideControl, Table and Field match the requested container,
' table and column. Only matched columns produce output, in table column order. The Add helpers
' append per-column null-guarded If/Else fragments to a caller's StringBuilder, and
' GetFormatForExcelExport picks the Excel format string that GetAddColumnForExcelExport writes.
Imports System.Text
Imports ComponentFactory.Krypton.Toolkit
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports GalvaVik.Runtime
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.Web.UI.WebControls
Imports GalvaVik.Globalization
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer.CodeGenerator
Partial Public Class XSLTCodeGenFunctions

    'This function is called from AdditionalScripts.xslt, in the generated .aspx.vb and pageCode files.
    'It will generate the AddData function-calls for the ExportExcel button ButtonDownloadToExcel_Click function
    '   when the control is inside a Table
    '   when the control is inside a Pane other than Filter Pane
    '   when the control is inside LookupContainer
    Public Function GetAddCellToExcelRow(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String


        ' The component definition file is the page name with its extension plus ".xml", combined
        ' with the CBF folder; the other two generators build the same path the same way.
        Dim filePath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")
        Dim cdf As ComponentDefinition
        ' GetCBF parses that file into a ComponentDefinition whose subComponentAttributeGroups
        ' dictionary is scanned below, once per column.
        cdf = GetCBF(filePath)

        'table def, column associated with the same table over runs
        Dim tableDef As BaseClasses.Data.TableDefinition
        ' Both this runtime definition and the schema-manager XML definition below are looked up
        ' by the same tableName. The runtime one drives column iteration and supplies Name for the
        ' match, and the XML one supplies each column's UniqueName to compare with the Field
        ' attribute.
        Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
        tableDef = loader.GetTableDefinition(tableName)

        'pick up the table.def for accessing the column info.
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        table = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

        'Get the list of projected names for all columns
        Dim colProjNameMap As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)

        'Accumulate result in this stringbuilder
        Dim result As StringBuilder = New StringBuilder()

        ' Columns are visited in table order, so the generated calls follow that order however the
        ' attribute groups are arranged in the definition; binary columns are never exported.
        For Each column As BaseClasses.Data.BaseColumn In tableDef.ColumnList
            If column.IsColumnValueTypeBinary Then
                Continue For
            End If
            Try
                ' The projected identifier is only a starting value; when a group matches, it is
                ' replaced by the Entity Framework display name before any code is written.
                Dim colName As String = CType(colProjNameMap(column), String)
                ' A new enumerator is taken for every column, so the scan costs columns times
                ' groups and each column sees every group from the start.
                Dim CompAttrGroups As IEnumerator = cdf.subComponentAttributeGroups.GetEnumerator()

                ' If the column has no entry in the linked XML definition, colDef is Nothing and
                ' the UniqueName comparison throws, which is reported through the generic
                ' exception below.
                Dim colDef As ColumnDefinition = table.GetColumnByAnyName(column.InternalName)
                While CompAttrGroups.MoveNext()
                    ' Each dictionary entry's Value must be a ComponentAttributeGroup; any other
                    ' value makes the cast throw.
                    Dim de As DictionaryEntry = CType(CompAttrGroups.Current, DictionaryEntry)
                    Dim CompAttrgroup As ComponentAttributeGroup = CType(de.Value, ComponentAttributeGroup)

                    ' These are reset for every group so values read from a previous group never
                    ' carry into the match test.
                    Dim inside As String = Nothing
                    Dim field As String = Nothing
                    Dim _table As String = Nothing

                    'In the .cbf file, get the field and table for this column
                    '     Field="InvoiceType" InsideControl="AboveGrid" PreprocessingTreatmentType="None" Table="INVOICE" />
                    If (CompAttrgroup.IsAttributePresent("Field")) Then

                        ' Attributes are read nested here: Table is read only when Field exists,
                        ' and InsideControl only when both exist, so a group missing either one
                        ' leaves inside as Nothing and is skipped.
                        field =
                            CompAttrgroup.GetAttribute("Field", Nothing)


                        If (CompAttrgroup.IsAttributePresent("Table")) Then

                            _table = CompAttrgroup.GetAttribute("Table", Nothing)

                            If (CompAttrgroup.IsAttributePresent("InsideControl")) Then
                                inside =
                                    CType(CompAttrgroup.GetAttribute("InsideControl", Nothing),
                                          String)
                            End If
                        End If
                    End If

                    ' Groups with no InsideControl are ignored entirely, as are groups placed in
                    ' any other container than insideControl.
                    If Not IsNothing(inside) Then

                        If (IsNothing(_table)) Then
                            Continue While
                        End If
                        If (IsNothing(field)) Then
                            Continue While
                        End If

                        ' String.Equals is ordinal and case-sensitive, so "AboveGrid" in the
                        ' definition will not match a requested "abovegrid".
                        If inside.Equals(insideControl) Then
                            If (_table.Equals(tableDef.Name) AndAlso field.Equals(colDef.UniqueName)) Then
                                colName = GetEFColumnNameExpandedToDisplay(_table, field, True)
                                ' Three cases: a required column that is not a foreign key is
                                ' written without a null guard, a foreign key is written through
                                ' its referenced table and base column, and every other column
                                ' gets the nullable form.
                                If GetColumnNotNull(_table, field) AndAlso Not IsForeignKeyColumn(_table, field) Then
                                    AddNotNullDataToExcel(result, column, colName)
                                ElseIf IsForeignKeyColumn(_table, field) Then
                                    ' The referenced table and the key's base column are passed so
                                    ' the Excel helper formats the key by the base column's type
                                    ' rather than the local column's.
                                    Dim otherForeignTable As String = GetEFForeignKeyTableReference(_table, field)
                                    Dim fkBaseCol As BaseColumn = GetForeignKeyBaseColumn(_table, field)
                                    AddForeignKeyDataToExcel(result, fkBaseCol, colName, otherForeignTable)
                                Else
                                    AddNullableDataToExcel(result, column, colName)
                                End If
                                ' Puts each column's generated call on its own line.
                                result.AppendLine()
                                ' Only the first matching group counts for a column, so repeated
                                ' entries for the same field still produce a single call.
                                Exit While 'The column found, exit the loop
                            End If
                        End If
                    End If
                End While
                CompAttrGroups.Reset()
            Catch ex As Exception
                ' The original exception is not attached as an inner exception, so only this
                ' message reaches the caller, and one failing column stops generation for the
                ' whole table.
                Throw New Exception("Fail to generate AddData function-calls for report buttons!")
            End Try
        Next

        ' An empty string is returned when no column matches.
        Return result.ToString()
    End Function

    'This function is called from DataSourceField.xslt, in the generated .aspx.vb and pageCode files.
    'It will generate the AddData function-calls for the ExportExcel button ButtonDownloadToExcel_Click function
    '   when the control is inside a Table
    '   when the control is inside a Pane other than Filter Pane
    Public Function GetAddColumnForExcelExport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
        Dim filePath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")

        Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
        Dim cdf As ComponentDefinition = GetCBF(filePath)

        'table def, column associated with the same table over runs
        Dim tableDef As BaseClasses.Data.TableDefinition
        tableDef = loader.GetTableDefinition(tableName)

        'pick up the table.def for accessing the column info.
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        table = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

        'Get the list of projected names for all columns
        Dim colProjNameMap As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)

        'Accumulate result in this stringbuilder
        Dim result As StringBuilder = New StringBuilder()
        ' Generation-time counter used only for Visual Basic output; it counts matched columns
        ' only, skipping binary and unmatched ones.
        Dim columnIndex As Integer = 0
        For Each column As BaseClasses.Data.BaseColumn In tableDef.ColumnList
            If column.IsColumnValueTypeBinary Then
                Continue For
            End If

            Try
                ' The internal name locates the column in the linked XML definition, while
                ' propName starts as the projected identifier used by the non-Entity Framework
                ' branch.
                Dim colName As String = column.InternalName
                Dim _tableName As String = column.PhysicalTableDefinition.Name
                Dim propName As String = CType(colProjNameMap(column), String)
                Dim CompAttrGroups As IEnumerator = cdf.subComponentAttributeGroups.GetEnumerator()

                Dim colDef As ColumnDefinition = table.GetColumnByAnyName(colName)
                While CompAttrGroups.MoveNext()
                    Dim de As DictionaryEntry = CType(CompAttrGroups.Current, DictionaryEntry)
                    Dim CompAttrgroup As ComponentAttributeGroup = CType(de.Value, ComponentAttributeGroup)

                    Dim _table As String = Nothing
                    Dim field As String = Nothing
                    Dim inside As String = Nothing


                    ' Unlike GetAddCellToExcelRow, Table, InsideControl and Field are read
                    ' independently, but the checks below still require all three before a group
                    ' can match.
                    If (CompAttrgroup.IsAttributePresent("Table")) Then
                        _table = CompAttrgroup.GetAttribute("Table", Nothing)
                    End If

                    If (CompAttrgroup.IsAttributePresent("InsideControl")) Then
                        inside = CompAttrgroup.GetAttribute("InsideControl", Nothing)
                    End If

                    If (CompAttrgroup.IsAttributePresent("Field")) Then

                        field = CompAttrgroup.GetAttribute("Field", Nothing)
                    End If


                    If Not IsNothing(inside) Then


                        If (IsNothing(_table)) Then
                            Continue While
                        End If

                        If (IsNothing(field)) Then
                            Continue While
                        End If

                        If inside.Equals(insideControl) Then
                            If (_table.Equals(tableDef.Name) AndAlso field.Equals(colDef.UniqueName)) Then
                                ' The format is derived from the local column even for foreign
                                ' keys; GetFormatForExcelExport returns "Default" for expandable
                                ' non-composite keys.
                                Dim _format As String = GetFormatForExcelExport(column)

                                'Additional data
                                If (AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Global.GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then
                                    ' For Entity Framework output, a foreign key's data type and
                                    ' column width come from the key's base column, while the
                                    ' format string above still comes from the local column.
                                    Dim warningColumn = column
                                    If (IsForeignKeyColumn(_table, field)) Then
                                        warningColumn = GetForeignKeyBaseColumn(_table, field)
                                    End If
                                    ' The returned text is appended after "DataType." as a member
                                    ' name, and the width is emitted as an integer literal.
                                    Dim dataType As String = GetExcelXmlWriterType(warningColumn)
                                    Dim columnWidth As Integer = GetExcelColumnWidth(warningColumn)
                                    ' The header text written into the workbook is the column's
                                    ' display name, replacing the projected identifier.
                                    propName = GetColumnDisplayName(_table, field)
                                    If (AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp) Then
                                        ' C# output numbers columns at run time with
                                        ' columnCounter++, so the generated method must provide a
                                        ' columnCounter variable.
                                        result.Append("             excelReport.AddColumnToExcelBook(columnCounter++, """ & propName & """, DataType." & dataType & ", " & columnWidth & ", """ & EscapeQuotes(_format) & """);")
                                    Else
                                        ' Visual Basic has no postfix increment, so the index is
                                        ' fixed at generation time: the first matched column gets
                                        ' 1, the second 2, and so on.
                                        columnIndex += 1
                                        result.Append("             excelReport.AddColumnToExcelBook(" & columnIndex.ToString & ", """ & propName & """, DataType." & dataType & ", " & columnWidth & ", """ &
                                                  EscapeQuotes(_format) & """)")
                                    End If
                                ElseIf (AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp) Then
                                    ' Without Entity Framework, the column is referenced as a
                                    ' member of the table class, for example
                                    ' OrdersTable.CustomerID, with the format escaped to sit
                                    ' inside a quoted literal.
                                    result.Append("             data.ColumnList.Add(new ExcelColumn(" & tableSafeClassName & "." & propName & ", """ &
                                                  EscapeQuotes(_format) & """));")
                                Else
                                    result.Append("             data.ColumnList.Add(New ExcelColumn(" & tableSafeClassName & "." & propName & ", """ &
                                                  EscapeQuotes(_format) & """))")
                                End If
                                result.AppendLine()

                                ' Only the first matching group per column is used.
                                Exit While 'The column found, exit the loop

                            End If
                        End If
                    End If
                End While
                CompAttrGroups.Reset()
            Catch ex As Exception
                ' Any failure aborts generation for the whole table, and only this message is
                ' kept.
                Throw New Exception("Failed to generate AddColumn function-call for the ExportExcel button!")
            End Try
        Next
        ' The result holds one statement per matched column, each on its own line, or is empty
        ' when nothing matches.
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Chooses the Excel format text for a column from its linked XML column definition. The
    ''' foreign-key test runs first, so an expandable non-composite key gets "Default" whatever its
    ''' type. After that, the Date, Number, Currency and Percentage types are mapped, and every
    ''' other type falls back to "Default".
    ''' </summary>
    Public Function GetFormatForExcelExport(ByRef baseCol As BaseColumn) As String
        Dim format As String
        Dim result As String
        Dim tableName As String = baseCol.TableDefinition.Name
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        table = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
        Dim colName = baseCol.InternalName
        Dim colDef As ColumnDefinition = table.GetColumnByAnyName(colName)
        ' The stored format is read for every column, but only the Number and Currency branches
        ' use it; a Nothing format on those types makes the string calls throw.
        format = colDef.Format
        Dim fieldType = colDef.Type
        If baseCol.TableDefinition.IsExpandableNonCompositeForeignKey(baseCol) Then
            result = "Default"
        ElseIf fieldType.Equals("Date") Then
            result = "Short Date"
        ElseIf fieldType.Equals("Number") Then
            ' The database type is mapped to an OleDb type for the table's server kind, which
            ' separates integer storage from decimal or floating storage.
            Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(colDef.DatabaseType, colDef.TableDef.Connection.TypeOfServer)
                Case OleDb.OleDbType.TinyInt, OleDb.OleDbType.SmallInt, OleDb.OleDbType.Integer, OleDb.OleDbType.BigInt,
                     OleDb.OleDbType.UnsignedTinyInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedInt, OleDb.OleDbType.UnsignedBigInt
                    ' Integer types
                    If format.StartsWith("D") Then
                        'Need to make it equal to the number of digits
                        'i.e D5 ==> 00000 
                        'just need to add as many zeros as the number after D
                        '  e.g D5 then we need to add 5 zeros 
                        Dim digitLength As Integer = CInt(format.Substring(1))
                        ' Example: format "D5" gives Substring(1) = "5", the loop runs five times
                        ' and yields "00000", padding integers to five digits. "D0" yields an
                        ' empty string, and a bare "D" or a non-numeric suffix makes CInt throw.
                        Dim digitCounter As Integer = 0
                        Dim digitFormat As String = ""
                        While digitCounter < digitLength
                            digitFormat += "0"
                            digitCounter += 1
                        End While
                        result = digitFormat
                    Else
                        ' Integer columns with any other format, including an empty one, are shown
                        ' as whole numbers with "0".
                        result = "0"
                    End If

                Case Else

                    ' Non-integer numbers keep a custom pattern only when it begins with "00":
                    ' "00.00" passes through unchanged, while "N2" becomes "Standard".
                    If format.StartsWith("00") Then
                        result = format
                    Else
                        result = "Standard"
                    End If
            End Select
        ElseIf fieldType.Equals("Currency") Then
            ' A blank or all-space format and a plain "C" in either case both give "Currency". Any
            ' other value, such as "#,##0.00", is returned untrimmed as the Excel format.
            If Not format.Trim() = "" Then
                If format.Trim().Equals("C", System.StringComparison.InvariantCultureIgnoreCase) Then
                    result = "Currency"
                Else
                    result = format
                End If
            Else
                result = "Currency"
            End If
        ElseIf fieldType.Equals("Percentage") Then
            ' Percentage columns ignore their stored format and use "Standard".
            result = "Standard"
        Else
            'In Excel sheet there can be only one format for a given column of the sheet.
            ' So in a collection any format which is assigned to first row element will 
            ' be picked up from the CBF file and used for the entire column data formating.
            '
            ' So, for the text fields with default format, we need to use a format 
            ' specifier which is appropriate for any data it holds.  e.g. Caption field 
            ' of a task list project
            result = "Default"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Appends a guarded AddData call for a foreign-key column in the target language, using the
    ''' _If, _Then, _Else and _EndOfIf helpers. propNameRef names the record's reference property,
    ''' propName the key value, and baseCol the key's base column, which decides the guard and the
    ''' formatting. Each emitted call ends with justificationEnd and nothing more, so that text must
    ''' close the call. Both branches fill ${colName}, the false branch with an empty string, so the
    ''' report placeholder is always replaced.
    ''' </summary>
    Public Sub AddForeignKeyFieldData(ByRef sb As StringBuilder, ByRef baseCol As BaseClasses.Data.BaseColumn, colName As String, propName As String, propNameRef As String, justificationEnd As String)
        ' If Not IsNothing(record.XXX) AndAlso Not IsNothing(record.XXXReference) then
        '	 report.AddData("${XXX}", record.ToFormatString(TestRecord.AXXX), <justification>DataLineEnd.StandardLineEndCentered)
        ' Else 
        '	 report.AddData("${XXX}", "", <justification>DataLineEnd.StandardLineEndCentered)
        ' end if
        If baseCol.IsColumnValueTypeString() Then
            ' For string-valued keys only the reference is tested; other keys also require the key
            ' property itself to be non-Nothing before it is formatted.
            sb.Append("                             " + _If() + "record." + propNameRef + _NotNothing() + _Then())
        Else
            sb.Append("                             " + _If() + "record." + propNameRef + _NotNothing() + _AndAlso() + "record." + propName + _NotNothing() + _Then())
        End If
        Dim fieldDataString = GetFieldDataStringForReport(baseCol, propName)
        sb.Append("                                 report.AddData(""${" + colName + "}"", " + fieldDataString + ", " + justificationEnd)
        sb.Append("                             " + _Else())
        sb.Append("                                 report.AddData(""${" + colName + "}"", """", " + justificationEnd)
        sb.Append("                             " + _EndOfIf())
    End Sub

    ''' <summary>
    ''' Emits the AddData call for a column that may be null, keyed in the report by ${Name} of
    ''' baseCol. Whether a guard is emitted depends on the linked XML column definition's database
    ''' type, not on baseCol's value type.
    ''' </summary>
    Public Sub AddNullableFieldData(ByRef sb As StringBuilder, ByRef baseCol As BaseColumn, propName As String, justificationEnd As String)
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        table = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(baseCol.TableDefinition.Name)
        Dim colDef As ColumnDefinition = table.GetColumnByAnyName(baseCol.InternalName)
        Dim fieldData As String
        If Not colDef.IsDatabaseTypeString Then
            ' Non-string values are treated as nullable value types. The guard tests both Nothing
            ' and HasValue, and the formatted value is read through .Value, for example
            ' record.Amount.Value.
            sb.Append("                             " + _If() + "record." + propName + _NotNothing() + _AndAlso() + "record." + propName + ".HasValue" + _Then())
            fieldData = GetFieldDataStringForReport(baseCol, propName + ".Value")
            sb.Append("                                 report.AddData(""${" + baseCol.Name + "}"", " + fieldData + ", " + justificationEnd)
            sb.Append("                             " + _Else())
            sb.Append("                                 report.AddData(""${" + baseCol.Name + "}"", """", " + justificationEnd)
            sb.Append("                             " + _EndOfIf())

        Else
            ' String columns are written unguarded through GetFieldDataString with "s", which
            ' leaves any null handling to the generated expression.
            fieldData = GetFieldDataString(baseCol, propName, "s")
            sb.Append("                                 report.AddData(""${" + baseCol.Name + "}"", " + fieldData + ", " + justificationEnd)
        End If

    End Sub

    ''' <summary>
    ''' CSV counterpart of AddForeignKeyFieldData: same guard, but each branch emits one
    ''' WriteColumnDataToCSV call ended by _EndOfLineAndNewLine. The Boolean argument is True only
    ''' when the key's base column holds strings, and the fallback always writes an empty value with
    ''' False.
    ''' </summary>
    Public Sub AddForeignKeyFieldDataToCSV(ByRef sb As StringBuilder, ByRef baseCol As BaseClasses.Data.BaseColumn, colName As String, propName As String, propNameRef As String)
        ' If Not IsNothing(record.XXX) AndAlso Not IsNothing(record.XXXReference) Then
        '     exportData.WriteColumnDataToCSV(<value>, true)
        ' Else 
        '     exportData.WriteColumnDataToCSV("", false)
        ' end if
        If baseCol.IsColumnValueTypeString() Then
            sb.Append("                        " + _If() + "record." + propNameRef + _NotNothing() + _Then())
        Else
            sb.Append("                        " + _If() + "record." + propNameRef + _NotNothing() + _AndAlso() + "record." + propName + _NotNothing() + _Then())
        End If
        Dim fieldDataString = GetFieldDataStringForReport(baseCol, propName)
        sb.Append("                            exportData.WriteColumnDataToCSV(" + fieldDataString + ", " + _BoolValue(baseCol.IsColumnValueTypeString()) + ")" + _EndOfLineAndNewLine())
        sb.Append("                        " + _Else())
        sb.Append("                            exportData.WriteColumnDataToCSV("""", " + _BoolValue(False) + ")" + _EndOfLineAndNewLine())
        sb.Append("                        " + _EndOfIf())
    End Sub

    ''' <summary>
    ''' Unlike AddNullableFieldData, the string test here uses baseCol's own value type rather than
    ''' the XML column definition, so the two may choose differently for the same column.
    ''' </summary>
    Public Sub AddNullableFieldDataToCSV(ByRef sb As StringBuilder, ByRef baseCol As BaseColumn, propName As String)
        ' For string fields
        '   exportData.WriteColumnDataToCSV(<formattedValue>, true)
        ' For other fields
        '   If Not IsNothing(record.XXX) AndAlso record.XXX.HasValue then
        '     exportData.WriteColumnDataToCSV(<value>, false)
        '	Else
        '     exportData.WriteColumnDataToCSV("", false)
        '	EndIf

        If baseCol.IsColumnValueTypeString() Then
            Dim fieldData = GetFieldDataString(baseCol, propName, "s")
            sb.Append("                        exportData.WriteColumnDataToCSV(" + fieldData + ", " + _BoolValue(True) + ")" + _EndOfLineAndNewLine())
        Else
            ' Non-string values get the same Nothing and HasValue guard as the report version, and
            ' the empty fallback keeps the column count of the CSV row unchanged.
            sb.Append("                        " + _If() + "record." + propName + _NotNothing() + _AndAlso() + "record." + propName + ".HasValue" + _Then())
            Dim fieldData = GetFieldDataStringForReport(baseCol, propName + ".Value")
            sb.Append("                            exportData.WriteColumnDataToCSV(" + fieldData + ", " + _BoolValue(False) + " )" + _EndOfLineAndNewLine())
            sb.Append("                        " + _Else())
            sb.Append("                            exportData.WriteColumnDataToCSV( """", " + _BoolValue(False) + ")" + _EndOfLineAndNewLine())
            sb.Append("                        " + _EndOfIf())
        End If
    End Sub

    'This function is called from AdditionalScriptsForGrid.xslt, in the generated .aspx.vb and pageCode files.
    'It will generate the AddData function-calls for the Report button ButtonDownloadToPDF_Click and ButtonDownloadToText_Click functions
    '   when the control is inside a Table
    '   when the control is inside a Pane other than Filter Pane
    Public Function GetAddDataForReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String
        Dim filePath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt + ".xml")
        Dim cdf As ComponentDefinition = GetCBF(filePath)

        Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")

        'table def, column associated with the same table over runs
        Dim tableDef As BaseClasses.Data.TableDefinition
        tableDef = loader.GetTableDefinition(tableName)

        'pick up the table.def for accessing the column info.
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        table = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

        'Get the list of projected names for all columns
        Dim colProjNameMap As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDef)

        'Accumulate result in this stringbuilder
        Dim result As StringBuilder = New StringBuilder()

        For Each column As BaseClasses.Data.BaseColumn In tableDef.ColumnList
            If column.IsColumnValueTypeBinary Then
                Continue For
            End If
            Try
                Dim colName As String = column.InternalName
                Dim _tableName As String = column.PhysicalTableDefinition.Name
                Dim propName As String = CType(colProjNameMap(column), String)
                ' Width and justification are looked up by the column's physical table and
                ' internal name. The justification text is prefixed to the line-end text in every
                ' AddData call emitted for this column.
                Dim fieldWidth As Integer = GetColumnWidth(_tableName, colName)
                Dim justification As String = GetJustification(_tableName, colName)
                Dim CompAttrGroups As IEnumerator = cdf.subComponentAttributeGroups.GetEnumerator()

                Dim colDef As ColumnDefinition = table.GetColumnByAnyName(colName)
                While CompAttrGroups.MoveNext()
                    Dim de As DictionaryEntry = CType(CompAttrGroups.Current, DictionaryEntry)
                    Dim CompAttrgroup As ComponentAttributeGroup = CType(de.Value, ComponentAttributeGroup)

                    Dim inside As String = Nothing
                    Dim field As String = Nothing
                    Dim _table As String = Nothing
                    ' Reset per group together with the other attributes, so a FieldMaxLength from
                    ' an earlier group is never reused.
                    Dim _fieldmaxlength As String = Nothing

                    'In the .cbf file, get the field and table for this column
                    '     Field="InvoiceType" InsideControl="AboveGrid" PreprocessingTreatmentType="None" Table="INVOICE" />

                    'Get the FieldMaxLength property of a column in the cbf file
                    If CompAttrgroup.IsPropertyExists("FieldMaxLength", False) Then

                        ' A FieldMaxLength of "default", compared with SameStrings, is replaced by
                        ' the text of GetFieldMaxLengthForWebPage's value.
                        _fieldmaxlength = CompAttrgroup.GetPropertyString("FieldMaxLength", False, Nothing)
                        If (SameStrings(_fieldmaxlength, "default")) Then
                            _fieldmaxlength = GetFieldMaxLengthForWebPage().ToString()
                        End If

                    End If

                    If (CompAttrgroup.IsAttributePresent("Table")) Then
                        _table = CompAttrgroup.GetAttribute("Table", Nothing)
                    End If

                    If (CompAttrgroup.IsAttributePresent("InsideControl")) Then
                        inside = CompAttrgroup.GetAttribute("InsideControl", Nothing)
                    End If

                    If (CompAttrgroup.IsAttributePresent("Field")) Then

                        field = CompAttrgroup.GetAttribute("Field", Nothing)
                    End If

                    ' The line end is computed only for the matching group. When that group has no
                    ' FieldMaxLength property, GetReportDataLineEnd receives Nothing.
                    Dim reportDataLineEnd As String
                    If Not IsNothing(inside) Then


                        If (IsNothing(_table)) Then
                            Continue While
                        End If

                        If (IsNothing(field)) Then
                            Continue While
                        End If
                        If inside.Equals(insideControl) Then
                            If (_table.Equals(tableDef.Name) AndAlso field.Equals(colDef.UniqueName)) Then

                                'The ReportDataLineEnd value is taken from the FieldMaxLength value.
                                reportDataLineEnd = GetReportDataLineEnd(_fieldmaxlength)
                                'Additional data
                                If (AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Global.GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then
                                    'Need to add the alias to the columns which have duplicate names
                                    propName = GetEFColumnNameExpandedToDisplay(_table, field, True)
                                    ' Required columns that are not foreign keys are written
                                    ' directly. Because And evaluates both operands,
                                    ' IsForeignKeyColumn is called even when the column is
                                    ' nullable.
                                    Dim fieldData As String
                                    If GetColumnNotNull(_table, field) And Not IsForeignKeyColumn(_table, field) Then
                                        fieldData = GetFieldDataStringForReport(column, propName)
                                        ' Entity Framework output keys the placeholder by
                                        ' column.Name, while the non-Entity Framework branch below
                                        ' keys it by the projected propName.
                                        result.Append("                             report.AddData(""${" & column.Name & "}"", " & fieldData & ", " & justification &
                                              reportDataLineEnd)
                                    Else
                                        Dim propNameRef As String = propName
                                        If IsForeignKeyColumn(_table, field) Then
                                            Dim otherForeignTable As String = GetEFForeignKeyTableReference(_table, field)
                                            Dim fkBaseCol As BaseColumn = GetForeignKeyBaseColumn(_table, field)
                                            ' The referenced table name serves as the reference
                                            ' property, and justification plus line end form the
                                            ' single terminator that the helper appends after each
                                            ' call.
                                            AddForeignKeyFieldData(result, fkBaseCol, column.Name, propName, otherForeignTable, justification + reportDataLineEnd)
                                        Else
                                            AddNullableFieldData(result, column, propName, justification + reportDataLineEnd)
                                        End If
                                    End If
                                Else
                                        ' Without Entity Framework, a null foreign key prints
                                        ' empty. Otherwise the display-as text from the table
                                        ' class's GetDFKA is printed when the key is expandable
                                        ' non-composite, the _DFKA test passes and
                                        ' IsApplyDisplayAs is set; in every other case
                                        ' record.Format is used.
                                        If IsForeignKeyColumn(_table, field) Then
                                            result.Append("                             " + _If() + "BaseClasses.Utils.MiscUtils.IsNull(record." + propName + ")" + _Then())
                                            result.Append("                                 report.AddData(""${" + propName + "}"", """"," + justification + reportDataLineEnd)
                                            result.Append("                             " + _Else())
                                            If AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then
                                                ' Both variables are declared inside the generated
                                                ' Else block, so each foreign-key column gets its
                                                ' own block scope and repeated names across columns
                                                ' do not clash.
                                                result.Append("                                 Boolean _isExpandableNonCompositeForeignKey" + _EndOfLineAndNewLine())
                                                result.Append("                                 String _DFKA = """"" + _EndOfLineAndNewLine())
                                            Else
                                                result.Append("                                 Dim _isExpandableNonCompositeForeignKey as Boolean" + _EndOfLineAndNewLine())
                                                result.Append("                                 Dim _DFKA as String = """"" + _EndOfLineAndNewLine())
                                            End If

                                            ' Whether the key is expandable non-composite is
                                            ' decided in the generated code at run time, through
                                            ' the table class's Instance, not at generation time.
                                            result.Append("                                 _isExpandableNonCompositeForeignKey = " & tableSafeClassName & ".Instance.TableDefinition.IsExpandableNonCompositeForeignKey(" &
                                                          tableSafeClassName & "." & propName & ")" + _EndOfLineAndNewLine())
                                            result.Append("                                 _DFKA = " & tableSafeClassName & ".GetDFKA(record." & propName & ".ToString(), " & tableSafeClassName & "." & propName & "," & _Nothing() + ")" + _EndOfLineAndNewLine())
                                            result.Append("                                 " + _If() + "_isExpandableNonCompositeForeignKey" + _AndAlso() + " (" +
                                                _Not() + " _DFKA " +
                                                _NotEqual() + ") " +
                                                _AndAlso() + " " + tableSafeClassName + "." + propName + ".IsApplyDisplayAs" + _Then())
                                            result.Append("                                     report.AddData(""${" & propName & "}"", _DFKA," & justification &
                                            reportDataLineEnd)
                                            result.Append("                                 " + _Else())
                                            result.Append("                                     report.AddData(""${" & propName & "}"", record.Format(" & tableSafeClassName & "." & propName & "), " & justification &
                                            reportDataLineEnd)
                                            result.Append("                                 " + _EndOfIf())
                                            result.Append("                             " + _EndOfIf())
                                        Else
                                            ' Columns that are not foreign keys are formatted by
                                            ' the record's own Format for the table class's column
                                            ' member.
                                            result.Append("                             report.AddData(""${" & propName & "}"", record.Format(" & tableSafeClassName & "." & propName & "), " & justification &
                                                              reportDataLineEnd)
                                        End If
                                End If
                                ' Only the first matching group per column produces output.
                                Exit While 'The column found, exit the loop

                            End If
                        End If
                    End If
                End While
                CompAttrGroups.Reset()
            Catch ex As Exception
                ' Any failure stops generation for the whole table, and only this message reaches
                ' the caller.
                Throw New Exception("Fail to generate AddData function-calls for report buttons!")
            End Try
        Next
        ' Empty when no column of the table matches a group inside insideControl.
        Return result.ToString()
    End Function

End Class
End Namespace
