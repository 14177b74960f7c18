' Helper functions that generated-code templates call with a table and column name to get small
' text fragments and facts: Entity Framework casts and format calls, column code names, display
' names, types, lengths, permitted values, key column lists and record permissions. Most methods
' find the column through Common.SchemaMgr.GetCurrentlyLinkedTableDefinition and then
' GetColumnByAnyName, while some use the "primary" TableDefinitionLoader from CacheUtils instead.
' Each method handles failure in its own way: some return "" or False, and others throw a new
' Exception that carries only a message. Results with several values are joined with separator
' tokens so the caller can split them. Column code names are cached per table in
' cachedColCodeName, which persists across calls.
#Region ".NET ( System.Reflection.Obfuscation ) "
Imports System.Reflection

#End Region ' .NET ( System.Reflection.Obfuscation ) 

Imports System.Collections.Generic
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports BaseClasses.Utils
Imports System.Windows.Forms
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls

Namespace Designer.CodeGenerator

    Partial Public Class XSLTCodeGenFunctions

        '
        ' Used for id's so the col names are unique.
        '

        Public Function GetEFParsePrefix(ByVal tableName As String, ByVal columnName As String) As String
            ' When the GenerateEntityFramework option reads False, every EF helper in this file
            ' returns "", so the generated expression keeps its plain form with no cast or
            ' formatter.
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            ' A Nothing or blank name returns "" before any schema lookup, so callers may pass
            ' empty attributes without an exception.
            If (tableName Is Nothing OrElse tableName.Trim() = "") Or (columnName Is Nothing OrElse columnName.Trim() = "") Then
                Return ""
            End If
            ' Prefix and suffix together wrap an expression. For C# they give "(T)" and "", and
            ' for VB they give "CType(" and ", T)". With a type of Int32 and the expression x, C#
            ' output is "(Int32)x" and VB output is "CType(x, Int32)".
            Dim columnType As String = GetEFColumnType(tableName, columnName)
            If AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then
                Return "(" & columnType & ")"
            End If
            Return "CType("
        End Function

        ''' <summary>
        ''' Must be used together with GetEFParsePrefix. If only one side is emitted, VB output is
        ''' left with an unbalanced CType( call.
        ''' </summary>
        Public Function GetEFParseSuffix(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            If (tableName Is Nothing OrElse tableName.Trim() = "") Or (columnName Is Nothing OrElse columnName.Trim() = "") Then
                Return ""
            End If
            Dim columnType As String = GetEFColumnType(tableName, columnName)
            If AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then
                Return ""
            End If
            Return ", " & columnType & ")"
        End Function

        ''' <summary>
        ''' The checks run in a fixed order and the first match wins. A column that passes several
        ''' predicates gets the earliest one, so number comes before currency, and date comes before
        ''' credit-card date.
        ''' </summary>
        Public Function GetEFFormatFunction(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            If (tableName Is Nothing OrElse tableName.Trim() = "") Or (columnName Is Nothing OrElse columnName.Trim() = "") Then
                Return ""
            End If
            If IsNumberColumn(tableName, columnName) Then
                Return "NumberColumn.FormatVal"
            End If
            If IsCurrencyColumn(tableName, columnName) Then
                Return "CurrencyColumn.FormatVal"
            End If
            If IsPercentageColumn(tableName, columnName) Then
                Return "PercentageColumn.FormatVal"
            End If
            If IsDateColumn(tableName, columnName) Then
                Return "DateColumn.FormatVal"
            End If
            If IsCreditCardDateColumn(tableName, columnName) Then
                Return "CreditCardDateColumn.FormatVal"
            End If
            If IsCreditCardColumn(tableName, columnName) Then
                Return "CreditCardNumberColumn.FormatVal"
            End If
            If IsPasswordColumn(tableName, columnName, "Multiline") Then
                Return "PasswordColumn.FormatVal"
            End If
            If IsStateColumn(tableName, columnName) Then
                Return "UsaStateColumn.FormatVal"
            End If
            If IsBinaryColumn(tableName, columnName) Then
                Return "BinaryColumn.FormatVal"
            End If
            ' A column that matches no check gets "", so the caller emits the raw value with no
            ' FormatVal call.
            Return ""
        End Function

        Public Function GetEFValueNotNullTest(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            If (tableName Is Nothing OrElse tableName.Trim() = "") Or (columnName Is Nothing OrElse columnName.Trim() = "") Then
                Return ""
            End If
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                ' String and binary columns use the language's not-Nothing test text. Every other
                ' type gets ".HasValue", because the generated code treats those columns as
                ' nullable value types.
                If colDef.IsDatabaseTypeString Or colDef.IsDatabaseTypeBinary Then
                    Return _NotNothing()
                End If
                Return ".HasValue"
            Catch ex As Exception
                ' Any lookup failure, including an unknown table or column, is rethrown with only
                ' the table name. The inner exception is not kept.
                Throw New Exception("Failed to get the entity framework column type for " & tableName)
            End Try
        End Function

        ''' <summary>
        ''' Maps the column's ForeignKeyTable through GetEFTableName. Any failure, such as a column
        ''' that is not found, returns "" instead of throwing.
        ''' </summary>
        Public Function GetEFForeignKeyTable(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                Return GetEFTableName(colDef.ForeignKeyTable)
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Function GetEFForeignKeyTableReference(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                ' For a self-referencing key, where the column points back to its own table, "2"
                ' is appended. This keeps the reference name apart from the table's own EF name. A
                ' GetEFTableName result of "Employee" becomes "Employee2".
                If colDef.ForeignKeyTable = tableName Then
                    Return GetEFTableName(colDef.ForeignKeyTable) & "2"
                End If
                Return GetEFTableName(colDef.ForeignKeyTable)
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Finds the parent-side column shown for this foreign key. It reads the parent table name
        ''' from the column definition through SchemaMgr, loads that table from the primary loader,
        ''' and looks up the column named by GetForeignKeyColumnDisplay. Any failure along the way
        ''' returns Nothing.
        ''' </summary>
        Public Function GetForeignKeyBaseColumn(ByVal tableName As String, ByVal columnName As String) As BaseColumn
            Try
                Dim colDef As ColumnDefinition
                Dim displayColumn As String
                Dim fkTable As TableDefinition
                Dim fkTableName As String
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                colDef = xmlTable.GetColumnByAnyName(columnName)
                fkTableName = colDef(Common.SchemaMgr)
                fkTable = loader.GetTableDefinition(fkTableName)
                displayColumn = GetForeignKeyColumnDisplay(tableName, columnName)
                Return fkTable.ColumnList.GetByAnyName(displayColumn)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function GetColumnCodeName(ByVal tableName As String, ByVal columnName As String) As String
            ' A VB string comparison treats Nothing as equal to "", so both Nothing and empty
            ' names return "" here.
            If tableName = "" OrElse columnName = "" Then
                Return ""
            End If
            Dim tableCache As Hashtable
            Dim tableKey As String = tableName
            ' This is a two-level cache: table name maps to a Hashtable, and that Hashtable maps
            ' column name to code name. The inner table is filled lazily from
            ' NamingPolicy.GetColumnCodeName. Its keys are compared case-sensitively, so "Name"
            ' and "NAME" get separate entries. Nothing in this file removes entries, so a later
            ' naming change is not seen for a column already looked up.
            If Not cachedColCodeName.ContainsKey(tableKey) Then
                cachedColCodeName.Add(tableKey, New Hashtable())
            End If
            tableCache = DirectCast(cachedColCodeName(tableKey), Hashtable)
            Dim columnKey As String = columnName
            If Not tableCache.ContainsKey(columnKey) Then
                Dim codeName As String = NamingPolicy.GetColumnCodeName(tableName, columnName)
                tableCache.Add(columnKey, codeName)
            End If
            Return tableCache(columnName).ToString()
        End Function

        ''' <summary>
        ''' Compares InternalName without regard to case and returns the identifier that
        ''' NamingPolicy.GetColumnIdentifiers holds for that column object. Identifiers are computed
        ''' for the whole table on each call. The method returns "" when no column matches.
        ''' </summary>
        Public Function GetFieldNameInRecordClass(ByVal tablename As String, ByVal fieldname As String) As String
            Dim identifiers As Hashtable
            Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim table As TableDefinition = loader.GetTableDefinition(tablename)
            identifiers = NamingPolicy.GetColumnIdentifiers(table)
            For Each col As BaseColumn In table.ColumnList
                If String.Compare(col.InternalName, fieldname, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                    Dim fieldNameInRecord As String = CStr(identifiers(col))
                    Return fieldNameInRecord
                End If
            Next
            Return ""
        End Function

        Public Function GetColCodeNameReserveWords(ByVal tableName As String, ByVal columnName As String) As String
            ' Builds a VB-style name and passes it through ReservedWords.GetFinalName. If the
            ' result is still reported as reserved, "1" is appended, so a reserved name X becomes
            ' X1. The result is not cached.
            Dim codeName As String = BaseColumn.GetVbName(columnName)
            codeName = ReservedWords.Instance.GetFinalName(codeName)
            If ReservedWords.Instance.IsReserved(codeName) Then
                codeName &= CStr(1)
            End If
            Return codeName
        End Function

        Public Function GetGlobalFormat(ByVal tableName As String, ByVal columnName As String) As String
            Dim format As String = ""
            ' Empty or Nothing names, and any lookup failure, give "" instead of an exception.
            ' Callers therefore cannot tell "no format" apart from "lookup failed".
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return format
            End If
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                format = colDef.Format
            Catch ex As Exception
                format = ""
            End Try
            Return format
        End Function

        ''' <summary>
        ''' columnNames is a comma-separated list. The result is True only when every name resolves
        ''' through GetByAnyName, and the first missing name returns False. Names are not trimmed,
        ''' so "A, B" looks up " B" with its leading space. Any exception also gives False.
        ''' </summary>
        Public Function ColumnExistInTable(ByVal tableName As String, ByVal columnNames As String) As Boolean
            Dim names As String()
            Dim loader As TableDefinitionLoader
            Dim col As BaseColumn
            Dim table As TableDefinition
            Try
                If columnNames Is Nothing OrElse columnNames.Length <= 0 OrElse String.IsNullOrEmpty(tableName) Then
                    Return False
                End If
                names = Split(columnNames, ",")
                If names.Length <= 0 Then
                    Return False
                End If
                loader = CacheUtils.GetTableDefinitionLoader("primary")
                For Each colName As String In names
                    table = loader.GetTableDefinition(tableName)
                    col = table.ColumnList.GetByAnyName(colName)
                    If col Is Nothing Then
                        Return False
                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the schema's Type text. A failure is rethrown with "table.column" in the message
        ''' and the inner exception dropped.
        ''' </summary>
        Public Function GetColumnType(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                Return colDef.Type
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function GetColumnLength(ByVal tableName As String, ByVal columnName As String) As Integer
            Dim length As Integer
            ' "<?>" stays in place if the lookup fails before LengthSet is read, so the error
            ' message shows that marker instead of a length.
            Dim lengthSet As String = "<?>"
            length = 0
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                lengthSet = colDef.LengthSet
                ' A Nothing or blank LengthSet leaves the result at 0.
                If Not IsNothing(lengthSet) AndAlso lengthSet.Trim() <> "" Then
                    Try
                        ' Val reads only the leading numeric part, and Fix truncates toward zero.
                        ' "50" gives 50, "10,2" gives 10, and a non-numeric text such as "max"
                        ' gives 0.
                        length = CInt(Fix(Val(lengthSet)))
                    Catch ex As OverflowException
                        ' CInt throws OverflowException for values outside the Integer range.
                        ' Those are clamped to Integer.MaxValue, so "9999999999" gives 2147483647.
                        length = Integer.MaxValue
                    End Try
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the column length for " & tableName & "." & columnName & "." & lengthSet & ".")
            End Try
            Return length
        End Function

        ''' <summary>
        ''' Delegates to SchemaMgr. Any exception counts as not valid, so the caller falls back to a
        ''' non-rich-text editor path.
        ''' </summary>
        Public Function IsValidDataTypeForRTE(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim isValid As Boolean = True
            Try
                isValid = Common.SchemaMgr.IsValidDataTypeForRTE(tableName, columnName)
            Catch ex As Exception
                isValid = False
            End Try
            Return isValid
        End Function

        ''' <summary>
        ''' A DefaultUiName of "%LANRODEX_DEFAULT%" means no custom name was set, so the name is derived
        ''' from the database name. When the table or column comes back as Nothing, columnName is
        ''' returned unchanged.
        ''' </summary>
        Public Function GetColumnDisplayName(ByVal tableName As String, ByVal columnName As String) As String
            ' There is no Try here, so exceptions from the schema lookup reach the caller instead
            ' of being turned into a default.
            Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If xmlTable IsNot Nothing Then
                Dim colDef As ColumnDefinition = xmlTable.GetColumnByAnyName(columnName)
                If colDef IsNot Nothing Then
                    If colDef.DefaultUiName <> "%LANRODEX_DEFAULT%" Then
                        Return colDef.DefaultUiName
                    End If
                    Return CommonUtils.ConvertDBNameToUIName(colDef.DisplayName, True)
                End If
            End If
            Return columnName
        End Function

        ''' <summary>
        ''' Returns the name of the column's ColumnType enum value as text. An unknown table or
        ''' column gives "".
        ''' </summary>
        Public Function GetFieldValidationType(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim col As BaseColumn
                Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim table As TableDefinition = loader.GetTableDefinition(tableName)
                col = table.ColumnList.GetByAnyName(columnName)
                Return col.ColumnType.ToString()
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Function ColumnHasPermittedValues(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                ' A column counts as having permitted values only when its Constraint is non-blank
                ' and contains a comma. "A,B" gives True, while the single value "A" gives False.
                Return colDef.Constraint IsNot Nothing AndAlso colDef.Constraint.Trim().Length > 0 AndAlso colDef.Constraint.IndexOf(",") >= 0
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function GetColumnPermittedValues(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim colDef As ColumnDefinition
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                ' Returns the raw Constraint text, which may be Nothing or a single value. Callers
                ' should check ColumnHasPermittedValues first.
                Return colDef.Constraint
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' This and the three permission checks below return the table definition's flag. Any
        ''' failure, including an unknown table, gives False, so the generated code leaves out that
        ''' operation.
        ''' </summary>
        Public Function CanDeleteRecords(ByVal tableName As String) As Boolean
            Try
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return xmlTable.CanDeleteRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function CanCreateRecords(ByVal tableName As String) As Boolean
            Try
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return xmlTable.CanCreateRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function CanEditRecords(ByVal tableName As String) As Boolean
            Try
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return xmlTable.CanEditRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function CanViewRecords(ByVal tableName As String) As Boolean
            Try
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return xmlTable.CanViewRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each pair is child column and parent column joined by {LANRODEX_SEP_E}, and pairs are joined
        ''' by {LANRODEX_SEP}, e.g. "OrderID{LANRODEX_SEP_E}ID{LANRODEX_SEP}LineNo{LANRODEX_SEP_E}No". Any failure,
        ''' including an unknown key name, is rethrown as a general Exception without the inner one.
        ''' </summary>
        Public Function GetForeignKeyColumns(ByVal tableName As String, ByVal foreignKeyName As String) As String
            Dim columns As String
            Dim fk As SchemaManagement.ForeignKey
            Dim separator As String
            Dim xmlTable As XmlTableDefinition
            Try
                xmlTable = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                ' GetInUsedFK selects the key by name among the keys SchemaMgr reports as in use.
                fk = xmlTable.GetInUsedFK(Common.SchemaMgr, foreignKeyName)
                columns = ""
                separator = ""
                For Each fkCol As SchemaManagement.ForeignKeyColumn In fk.Columns
                    ' The separator is empty before the first pair, so the result has tokens only
                    ' between pairs and none at the start or end.
                    columns = columns & separator & fkCol.Name & "{LANRODEX_SEP_E}" & fkCol.ParentName
                    separator = "{LANRODEX_SEP}"
                Next
                Return columns
            Catch ex As Exception
                Throw New Exception("Failed to get the foreign key columns type for " & tableName & " foreign key" & foreignKeyName & ".")
            End Try
        End Function

        ''' <summary>
        ''' For each explicit in-use foreign key on the column, emits code that fetches the parent
        ''' record and adds it to the collection named by variablesStr, keyed by its TableCodeName.
        ''' A composite key emits one block per key column. Keys whose parent is foreignKeyTableName
        ''' are skipped, and the _If, _Then and _EndOfIf helpers supply the keyword syntax of the
        ''' target language.
        ''' </summary>
        Public Function GenerateForeignKeysCodeForPopulateMethod(ByVal tableName As String, ByVal columnName As String, ByVal foreignKeyTableName As String, ByVal variablesStr As String, ByVal param As String) As String
            Dim result As String = Nothing
            Dim colDef As ColumnDefinition
            Dim fks As ArrayList
            Dim code As String
            Dim xmlTable As XmlTableDefinition
            Dim parentColCodeName As String
            Try
                xmlTable = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                colDef = xmlTable.GetColumnByAnyName(columnName)
                fks = colDef.GetInUsedFKs(Common.SchemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                code = ""
                For Each fk As SchemaManagement.ForeignKey In fks
                    For Each fkCol As SchemaManagement.ForeignKeyColumn In fk.Columns
                        parentColCodeName = NamingPolicy.GetColumnCodeName(fk.ParentTable, fkCol.ParentName)
                        If Not StringUtils.InvariantEquals(fk.ParentTable, foreignKeyTableName, False) Then
                            ' The leading spaces are fixed indentation for the generated source.
                            ' param is inserted verbatim as the GetRecord argument, and "false" is
                            ' literal text in the output.
                            code = code & "                                              recs = " & fk.ParentTable & "Table.GetRecord(" & param & ", false)" & _EndOfLineAndNewLine()
                            code = code & "                                              " & _If() & "recs" & _NotNothing() & _Then() & vbCrLf
                            If AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then
                                code = code & "                                                  " & variablesStr & ".Add(recs.TableAccess.TableDefinition.TableCodeName, recs)" & _EndOfLineAndNewLine()
                            Else
                                code = code & "                                                  " & variablesStr & ".Add(recs.TableAccess.TableDefinition.TableCodeName, recs)" & _EndOfLineAndNewLine()
                            End If
                            code = code & "                                              " & _EndOfIf()
                        End If
                    Next
                Next
                ' On any exception the empty Catch leaves result as Nothing. This differs from "",
                ' which means the lookup worked but no block was emitted.
                result = code
            Catch ex As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Key column names joined by {LANRODEX_SEP}, e.g. "A{LANRODEX_SEP}B". A table without primary
        ''' columns gives "".
        ''' </summary>
        Public Function GetPrimaryKeyColumns(ByVal tableName As String) As String
            Dim columns As String
            Dim separator As String
            Dim xmlTable As XmlTableDefinition
            Try
                xmlTable = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                columns = ""
                separator = ""
                ' The columns are joined in the order that GetPrimaryColumns returns them.
                For Each colName As String In xmlTable.GetPrimaryColumns()
                    columns = columns & separator & colName
                    separator = "{LANRODEX_SEP}"
                Next
                Return columns
            Catch ex As Exception
                Throw New Exception("Failed to get the primary key columns for " & tableName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Returns the code name of the first primary column that equals neither columnOne nor
        ''' columnTwo, ignoring case. With keys A, B, C and arguments "a" and "B", the result is
        ''' "C". If every key matches, or the table has none, the result is "". A Nothing argument
        ''' throws, and that exception is rethrown with the generic message.
        ''' </summary>
        Public Function GetPrimaryKey(ByVal tableName As String, ByVal columnOne As String, ByVal columnTwo As String) As String
            Try
                Dim primaryKey As String
                Dim separator As String
                Dim xmlTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                primaryKey = ""
                separator = ""
                For Each colName As String In xmlTable.GetPrimaryColumns()
                    Dim codeName As String = NamingPolicy.GetColumnCodeName(tableName, colName)
                    If Not codeName.ToLower().Equals(columnOne.ToLower()) AndAlso Not codeName.ToLower().Equals(columnTwo.ToLower()) Then
                        Return codeName
                    End If
                Next
                Return primaryKey
            Catch ex As Exception
                Throw New Exception("Failed to get the primary key columns for " & tableName & ".")
            End Try
        End Function

        Public Function GetForeignKeyColumnName(ByVal childTable As String, ByVal foreignKeyName As String) As String
            ' Only the first column of the key is read, so the other columns of a composite key
            ' are ignored. There is no Try, so a failure in the lookup reaches the caller.
            Dim fk As SchemaManagement.ForeignKey = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(childTable).GetInUsedFK(Common.SchemaMgr, foreignKeyName)
            Return DirectCast(fk.Columns(0), SchemaManagement.ForeignKeyColumn).Name
        End Function

        Public Function GetForeignKeyParentColumnName(ByVal childTable As String, ByVal foreignKeyName As String) As String
            ' Parent-side counterpart of GetForeignKeyColumnName. It also reads only the first key
            ' column.
            Dim fk As SchemaManagement.ForeignKey = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(childTable).GetInUsedFK(Common.SchemaMgr, foreignKeyName)
            Return DirectCast(fk.Columns(0), SchemaManagement.ForeignKeyColumn).ParentName
        End Function

        ''' <summary>
        ''' Splits at the last space into expression and direction: "Name DESC" gives
        ''' "Name{LANRODEX_SEP}DESC" and "First Name ASC" gives "First Name{LANRODEX_SEP}ASC". Text with no
        ''' inner space gives "", and Nothing throws.
        ''' </summary>
        Public Function GetSortPair(ByVal txt As String) As String
            Dim pos As Integer
            Dim lastPos As Integer = 0
            txt = txt.Trim()
            If txt.Length = 0 Then
                Return ""
            End If
            ' Each search starts one character past the last space found, so after the loop
            ' lastPos holds the index of the final space. In "First Name ASC" the spaces are at 5
            ' and 10, so lastPos ends at 10. Trim has already removed any space at index 0, so a
            ' space at index 0 cannot occur here.
            Do
                pos = txt.IndexOf(" ", lastPos + 1)
                If pos > 0 Then
                    lastPos = pos
                End If
            Loop While pos >= 0
            ' lastPos is still 0 when the text has no space, so a single word such as "Name" has
            ' no direction and gives "".
            If lastPos = 0 Then
                Return ""
            End If
            ' The direction part is the text from the last space onward, trimmed. In the traced
            ' example this splits into "First Name" and "ASC".
            Return txt.Substring(0, lastPos).Trim() & "{LANRODEX_SEP}" & txt.Substring(lastPos).Trim()
        End Function

        Public Shared Function HasLinkedTables() As Boolean
            Try
                ' The result is True when SchemaMgr reports at least one linked table. Any
                ' exception counts as having no linked tables.
                Dim tables As List(Of XmlTableDefinition) = Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                If tables.Count > 0 Then
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        Public Shared Function ShouldImportDataAccess() As Boolean
            ' Generated code imports the data access layer only when linked tables exist and no
            ' data access namespace is being generated. In every other case the result is False.
            If HasLinkedTables() AndAlso Not ApplicationFunctions.ShouldGenerateDataAccessNameSpace() Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
