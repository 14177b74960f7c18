' Answers schema questions about tables and columns for the XSLT code generator, and builds Entity
' Framework names and parse-expression fragments for generated code. Nearly every method finds the
' table through Common.SchemaMgr.GetCurrentlyLinkedTableDefinition and the column through
' GetColumnByAnyName, then reads one property of the column definition, so results always reflect
' the schema that is linked now. The foreign-key lookups turn a bad name or a failed lookup into
' an empty string or False. The type and key checks and several EF helpers instead rethrow the
' failure as a new exception naming the item. The EF helpers build on one another: GetEFColumnType
' feeds the parse helpers, and the eager-load and expanded-name helpers reuse the table-name and
' foreign-key lookups above them.
#Region " Imports "

Imports System.IO
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI
Imports GalvaVik.Layout
Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey
Imports System.Reflection.Assembly
Imports System.Management
Imports BaseClasses
Imports GalvaVik.Extension

#End Region

Namespace Designer.CodeGenerator

    Partial Public Class XSLTCodeGenFunctions

#Region " Column Property Checks "

        ''' <summary>
        ''' True when the column's designer-level Type is the text "Credit Card Date". Any failure,
        ''' including an unknown table or column, is rethrown as a new exception naming
        ''' table.column, so a bad name never comes back as a quiet False.
        ''' </summary>
        Public Function IsCreditCardDateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                Return colDef.Type = "Credit Card Date"

            Catch e As Exception
                Throw New Exception("Failed to get the IsCreditCardDateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Unlike the credit card check, this reads DatabaseType, the server's own type name, so it
        ''' matches only a column whose stored type is literally "hierarchyid". Failures are
        ''' rethrown with table.column in the message.
        ''' </summary>
        Public Function IsHierarachyIDColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                Return colDef.DatabaseType = "hierarchyid"

            Catch e As Exception
                Throw New Exception("Failed to get the IsHierarachyIDColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' The foreign-key lookups from here share one rule. A null or empty table or column name,
        ''' or any exception while resolving them, yields an empty string (or False) instead of an
        ''' error, so templates can call them on every column without guarding first.
        ''' </summary>
        Public Function GetForeignKeyName(ByVal tableName As String, ByVal columnName As String) As String
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return ""
            End If

            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                Return colDef.InUsedFKName(Common.SchemaMgr)

            Catch e As Exception
                Return ""
            End Try
        End Function

        Public Function IsForeignKeyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return False
            End If

            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                ' Only explicit foreign keys count: the column is a foreign key when GetInUsedFKs
                ' returns at least one key of type Explicit for it.
                Return colDef.GetInUsedFKs(Common.SchemaMgr, False, ForeignKey.ForeignKeyType.Explicit).Count > 0

            Catch e As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the table that the column's in-use foreign key points to.
        ''' GetEFColumnNameExpandedToDisplay passes this as the table for the referenced column.
        ''' </summary>
        Public Function GetForeignKeyTable(ByVal tableName As String, ByVal columnName As String) As String
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return ""
            End If

            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                Return colDef.InUsedFKTable(Common.SchemaMgr)

            Catch e As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Returns the referenced key column of the in-use foreign key. The expanded EF name uses
        ''' this when it wants the key rather than the display column.
        ''' </summary>
        Public Function GetForeignKeyColumn(ByVal tableName As String, ByVal columnName As String) As String
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return ""
            End If

            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)

                Return colDef.InUsedFKColumn(Common.SchemaMgr)

            Catch e As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Unlike the other checks, the column name is compared with = against the names
        ''' GetPrimaryColumns lists and is not resolved through GetColumnByAnyName, so it must match
        ''' that list's spelling. A composite key gives True for each of its columns, and a table
        ''' with no primary columns gives False.
        ''' </summary>
        Public Function IsPrimaryKeyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim priCols As ArrayList = tblDef.GetPrimaryColumns()
                For Each colName As String In priCols
                    If colName = columnName Then Return True
                Next
                Return False

            Catch e As Exception
                Throw New Exception("Failed to get the Primary Key for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Decides whether a column's declared length exceeds a field limit taken from the
        ''' template. Val reads the leading number of fieldMaxStr, and the word "max" stands for no
        ''' limit. Example: fieldMaxStr "50" with LengthSet "4000" gives 4000 &gt; 50, so True; with
        ''' fieldMaxStr "max" nothing is ever greater.
        ''' </summary>
        Public Function IsColGreaterThanFldMaxLength(ByVal tableName As String, ByVal columnName As String, ByVal fieldMaxStr As String) As Boolean
            Dim fieldMaxLength As Integer = CInt(Val(fieldMaxStr))
            ' InvariantCultureIgnoreCase accepts "MAX" or "Max" too. Val gives 0 for that text,
            ' which this line then overrides.
            If fieldMaxStr.Equals("max", StringComparison.InvariantCultureIgnoreCase) Then fieldMaxLength = Integer.MaxValue

            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)
                Dim columnLength As Integer
                Try
                    ' Fix truncates before the narrowing conversion. A length too large for
                    ' Integer overflows CInt and is taken as Integer.MaxValue, which exceeds any
                    ' numeric limit but not "max".
                    columnLength = CInt(Fix(Val(colDef.LengthSet)))
                Catch e As Exception
                    columnLength = Integer.MaxValue
                End Try

                ' A blank LengthSet means no declared length, so the answer is False even though
                ' Val reads it as 0.
                If colDef.LengthSet.Trim <> "" AndAlso columnLength > fieldMaxLength Then Return True

            Catch e As Exception
                Throw New Exception("Failed to determine the greater of the column Length and the FieldMaxLength for" & tableName & "." & columnName & ".")

            End Try
            Return False
        End Function

        ''' <summary>
        ''' Has no Try block, so an unknown table or column surfaces as whatever the schema lookup
        ''' raises, not as a wrapped exception.
        ''' </summary>
        Public Function IsComputedColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)
            Return colDef.ComputedInDataBase
        End Function

        ''' <summary>
        ''' Chooses the column to show for a foreign key. The in-use display-as (DFKA) text is
        ''' returned when it is present and does not begin with "=" after trimming; otherwise the
        ''' referenced key column is returned. Example: DFKA "CompanyName" returns "CompanyName",
        ''' while an empty DFKA or one beginning with "=" returns the key column.
        ''' </summary>
        Public Function GetForeignKeyColumnDisplay(ByVal tableName As String, ByVal columnName As String) As String
            Try
                If tableName = "" OrElse columnName = "" Then
                    Return ""
                End If

                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)
                If colDef.InUseDFKA(Common.SchemaMgr) Is Nothing OrElse colDef.InUseDFKA(Common.SchemaMgr) = "" Then
                    Return colDef.InUsedFKColumn(Common.SchemaMgr)
                ElseIf colDef.InUseDFKA(Common.SchemaMgr).Trim.StartsWith("=") Then
                    Return colDef.InUsedFKColumn(Common.SchemaMgr)
                Else
                    Return colDef.InUseDFKA(Common.SchemaMgr)
                End If

            Catch e As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty string unless the column's ApplyDFKA flag is set. Unlike
        ''' GetForeignKeyColumnDisplay, the DFKA text is returned as it stands even when it begins
        ''' with "=". Only a null or empty DFKA falls back to the referenced key column.
        ''' </summary>
        Public Function GetForeignKeyColumnDisplayAs(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)
                If Not colDef.ApplyDFKA Then
                    Return ""
                End If
                If colDef.InUseDFKA(Common.SchemaMgr) Is Nothing OrElse colDef.InUseDFKA(Common.SchemaMgr) = "" Then
                    Return colDef.InUsedFKColumn(Common.SchemaMgr)
                Else
                    Return colDef.InUseDFKA(Common.SchemaMgr)
                End If

            Catch e As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Finds the column that a page control is bound to and returns its display name. The
        ''' component definition is read from the page's XML file in cbfFolder, and the control's
        ''' compositor is fetched by name. QueryWizardFieldStep.GetSelectedTableDefAndColDef then
        ''' fills pmtblDef and pmcolDef through ByRef arguments. There is no Try block, so a failure
        ''' at any step reaches the caller.
        ''' </summary>
        Public Function GetForeignKeyColumnIndexField(ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal ctrlName As String) As String
            Dim relativecbfPath As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cdf As ComponentDefinition = GetCBF(relativecbfPath)

            Dim tblDef As BaseClasses.Data.TableDefinition = CacheUtils.GetTableDefinitionLoader("primary").GetTableDefinition(tableName)
            Dim tblD As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Dim compositor As ComponentAttributeGroup = cdf.GetCompositor(ctrlName, False)

            Dim pmtblDef As XmlTableDefinition = Nothing
            Dim pmcolDef As ColumnDefinition = Nothing
            DesignerUI.QueryWizardFieldStep.GetSelectedTableDefAndColDef(pmtblDef, pmcolDef, compositor, Common.SchemaMgr)
            Return pmcolDef.DisplayName
        End Function

        ''' <summary>
        ''' Derives a class name from a layout file path by dropping the folder and extension and
        ''' turning hyphens into underscores. Example: "Pages/Show-Customers-Table.xml" gives
        ''' "Show_Customers_Table".
        ''' </summary>
        Public Function GetClassFromLayoutFile(ByVal fileName As String) As String
            Dim className As String = System.IO.Path.GetFileNameWithoutExtension(fileName)
            Return className.Replace("-", "_")
        End Function

        ''' <summary>
        ''' Returns the qualified record class name. The generated data-access namespace is joined
        ''' directly, with no separator added here. A null, empty or whitespace-only name returns an
        ''' empty string, as in the three name helpers that follow.
        ''' </summary>
        Public Function GetRecordClassName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Return ApplicationFunctions.GetGeneratedDataAccessNameSpace & NamingPolicy.GetRecordClassName(tableName)
            End If
        End Function

        Public Function GetTableClassName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Return ApplicationFunctions.GetGeneratedDataAccessNameSpace & NamingPolicy.GetTableAccessClassName(tableName)
            End If
        End Function

        ''' <summary>
        ''' Example: "Order Details" gives "Order_Details". Only spaces are replaced; other
        ''' characters stay as they are.
        ''' </summary>
        Public Function GetTableNameWithoutSpace(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Return tableName.Replace(" ", "_")
            End If
        End Function

        ''' <summary>
        ''' GetEFTableName, and through it the eager-load includes, get their table names from here.
        ''' </summary>
        Public Function GetTableName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Return NamingPolicy.GetTableName(tableName)
            End If
        End Function

        ''' <summary>
        ''' The address, from a page in a table's folder, of the table's page of a page type (its layout name, such as
        ''' "Show{SEP}{TABLE_NAME}{SEP}Table"): named for the table, as the page types name the pages they make for a
        ''' table (PredefinedPageManger.SetupDefaultLocation, SetupDefaultTableProperties), in the folder its page
        ''' definition is in (whichever run of the Application Wizard put it there), else in the folder the wizard's
        ''' option gives now (GetFinalDirectoryName).
        ''' </summary>
        Public Function GetTablePageURL(ByVal tableName As String, ByVal pageLayoutName As String) As String
            Dim tableDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            ' When the application's original version is below 10.0.0, page-name parts are joined
            ' with nothing, otherwise with "-". So "Show{SEP}{TABLE_NAME}{SEP}Table" becomes
            ' "Show{TABLE_NAME}Table" or "Show-{TABLE_NAME}-Table" before the table name is filled
            ' in.
            Dim separator As String = If(AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0), "", "-")
            Dim pageName As String = AppWizardUtils.GetPageName(pageLayoutName.Replace("{SEP}", separator), tableDef.TableName)
            ' Searches every folder under the application directory for the page's definition
            ' file. With several matches the first one returned is used, and Directory.GetFiles
            ' gives no ordering guarantee.
            Dim found As String() = Directory.GetFiles(SharedUtils.GetApplicationDirectory(), pageName & ".xml", SearchOption.AllDirectories)
            ' Only the name of the match's immediate folder is kept. Example: a match in
            ' <app>/Customers/P.xml gives "../Customers/P.aspx".
            Return "../" & If(found.Length > 0, Path.GetFileName(Path.GetDirectoryName(found(0))), PredefinedPageManger.GetFinalDirectoryName(tableDef)) & "/" & pageName & ".aspx"
        End Function

        ''' <summary>
        ''' Returns the table name for a passed in TableUniqueName.
        ''' TableUniqueName includes table name and schema name.
        ''' </summary>
        ''' <param name="tableUniqueName">TableUniqueName of a table.</param>
        ''' <returns>Table name of the given TableUniqueName.</returns>
        Public Function GetTableDisplayText(ByVal tableUniqueName As String) As String
            Dim tableText As String = TableNamingManager.GetTableNameFromTableUniqueName(tableUniqueName)
            Return EscapeQuotes(tableText)
        End Function


#End Region

#Region "EntityFramework"

        ''' <summary>
        ''' Each GetEF helper from here on first checks the GenerateEntityFramework option and
        ''' returns an empty string when it is off. The model name comes from the database name of
        ''' the table's connection, so all tables on one database share one model. A failed lookup
        ''' is rethrown naming the table.
        ''' </summary>
        Public Function GetEFModelName(ByVal tableName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Dim strModelName As String
                Try
                    Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    strModelName = NamingPolicy.GetEntityFrameworkModelName(tblDef.Connection.DatabaseName)
                Catch e As Exception
                    Throw New Exception("Failed to get the entity framework model name for " & tableName)
                End Try
                Return strModelName
            End If
        End Function

        ''' <summary>
        ''' Not gated by the Entity Framework option, unlike its neighbours. It returns the same
        ''' database name that GetEFModelName passes to the naming policy.
        ''' </summary>
        Public Function GetDataBaseName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Dim strDBName As String
                Try
                    Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    strDBName = tblDef.Connection.DatabaseName
                Catch e As Exception
                    Throw New Exception("Failed to get the DataBase Name")
                End Try
                Return strDBName
            End If
        End Function

        ''' <summary>
        ''' The context name is the table's connection name, so tables on one connection share one
        ''' context.
        ''' </summary>
        Public Function GetEFContextName(ByVal tableName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Dim strContext As String
                Try
                    Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    strContext = tblDef.ConnectionName
                Catch e As Exception
                    Throw New Exception("Failed to get the entity framework context name for " & tableName)
                End Try
                Return strContext
            End If
        End Function

        ''' <summary>
        ''' Builds a chain of EF .Include calls for eager loading of related tables. Each explicit
        ''' foreign key of the table is walked column by column. A column adds an include only when
        ''' it has a non-empty ForeignKeyColumnDisplay. Example: Orders with display columns on
        ''' CustomerID and EmployeeID gives .Include("Customers").Include("Employees"), with the
        ''' names rendered by GetEFTableName.
        ''' </summary>
        Public Function GetEFEagerLoadIncludes(ByVal tableName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Dim strFKIncludes As String
                Try
                    strFKIncludes = ""

                    Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    Dim fks As ArrayList = tblDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)

                    For Each fk As ForeignKey In fks
                        For Each fkcol As ForeignKeyColumn In fk.Columns
                            Dim fkColDef As ColumnDefinition = tblDef.GetColumnByAnyName(fkcol.Name)
                            If Not IsNothing(fkColDef) AndAlso Not IsNothing(fkColDef.ForeignKeyColumnDisplay) AndAlso fkColDef.ForeignKeyColumnDisplay.Length > 0 Then

                                Dim fktb As String = fkColDef.ForeignKeyTable
                                ' A foreign key back to the same table gets "2" appended before
                                ' naming. So a self-reference such as Employees.ManagerID is named
                                ' from Employees2, not from the table itself.
                                If fktb = tableName Then fktb = fktb & "2"
                                ' The doubled quotes put literal quote marks in the text, giving
                                ' .Include("Name").
                                Dim include As String = ".Include(""" & GetEFTableName(fktb) & """)"
                                ' Several columns of one key, or several keys to one table, would
                                ' repeat the same include. The Contains check on the accumulated
                                ' string adds each include once.
                                If Not strFKIncludes.Contains(include) Then
                                    strFKIncludes = strFKIncludes & include
                                End If
                            End If
                        Next
                    Next

                Catch e As Exception
                    Throw New Exception("Failed to get the entity framework eager includes for " & tableName)
                End Try

                Return strFKIncludes
            End If
        End Function

        ''' <summary>
        ''' Follows the same rules as GetTableName but returns an empty string when Entity Framework
        ''' generation is off.
        ''' </summary>
        Public Function GetEFTableName(ByVal tableName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            Else
                Return GetTableName(tableName)
            End If
        End Function

        ''' <summary>
        ''' A null or blank column name gives an empty string; tableName is not read.
        ''' </summary>
        Public Function GetEFColumnName(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            If columnName Is Nothing OrElse columnName.Trim = "" Then
                Return ""
            Else
                Dim fieldName As String = ""
                Return fieldName
            End If
        End Function

        ''' <summary>
        ''' Calls the display variant with ToDisplayString False, so a foreign-key column expands to
        ''' the referenced key column rather than its display column.
        ''' </summary>
        Public Function GetEFColumnNameExpanded(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Return GetEFColumnNameExpandedToDisplay(tableName, columnName, False)
        End Function

        ''' <summary>
        ''' Expands a column into an EF member path. A foreign-key column becomes the navigation
        ''' reference from GetEFForeignKeyTableReference, a dot, and then the name of a column in
        ''' the referenced table; any other column goes straight to GetEFColumnName. ToDisplayString
        ''' picks the referenced column: the display column when True (the default) and the key
        ''' column when False.
        ''' </summary>
        Public Function GetEFColumnNameExpandedToDisplay(ByVal tableName As String, ByVal columnName As String, Optional ByVal ToDisplayString As Boolean = True) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            ' The 0/1 flags only mark a null or blank argument; either one gives an empty string.
            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            End If

            ' IsForeignKeyColumn swallows lookup errors and returns False, so an unknown column
            ' takes the plain-column branch instead of failing.
            If IsForeignKeyColumn(tableName, columnName) Then
                Dim fkcol As String

                Dim fk As String = GetEFForeignKeyTableReference(tableName, columnName)

                If ToDisplayString Then
                    fkcol = GetEFColumnName(GetForeignKeyTable(tableName, columnName), GetForeignKeyColumnDisplay(tableName, columnName))
                Else
                    fkcol = GetEFColumnName(GetForeignKeyTable(tableName, columnName), GetForeignKeyColumn(tableName, columnName))
                End If
                Return fk & "." & fkcol
            Else
                Return GetEFColumnName(tableName, columnName)
            End If

        End Function

        ''' <summary>
        ''' Maps the column's database type to a .NET type name for the table's server type. Any
        ''' "Object" in the result is replaced by "Binary", the name the parse helpers below test
        ''' for. Example: a type mapped to "Int32" stays "Int32", and one mapped to "Object" becomes
        ''' "Binary". Failures are rethrown naming only the table.
        ''' </summary>
        Public Function GetEFColumnType(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            Else
                Dim csType As String
                Try
                    Dim tblDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(columnName)
                    csType = DataTypes.DbTypeToSystemTypeString(colDef.DatabaseType, colDef.TableDef.Connection.TypeOfServer).Replace("Object", "Binary")
                Catch e As Exception
                    Throw New Exception("Failed to get the entity framework column type for " & tableName)
                End Try
                Return csType
            End If
        End Function

        ''' <summary>
        ''' Returns the opening part of an expression that converts a string value to the column's
        ''' type; the value follows, then GetEFBasicParseSuffix. Numeric, date and Boolean types
        ''' give the type name plus ".Parse(", for example "Int32.Parse(" closed by ")". Guid opens
        ''' a constructor and Binary opens a BinaryColumn.ParseVal call, in C# or VB syntax per the
        ''' code language. Any other type, String included, gives an empty string.
        ''' </summary>
        Public Function GetEFBasicParseFunction(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            Else
                Dim prefix As String = GetEFColumnType(tableName, columnName)
                Dim suffix As String
                Select Case prefix
                    Case "Int64", "Int32", "Int16", "UInt64", "UInt32", "UInt16", "Byte", "SByte"
                        suffix = ".Parse("
                    Case "Decimal", "Double", "Single"
                        suffix = ".Parse("
                    Case "DateTime"
                        suffix = ".Parse("
                    Case "Boolean"
                        suffix = ".Parse("
                    Case "Guid"
                        ' The Guid and Binary branches return at once because their text does not
                        ' start with the type name, which the concatenation at the end would add.
                        If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                            Return "new Guid("
                        Else
                            Return "New Guid("
                        End If
                    Case "Binary"
                        If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                            Return "(byte[])BinaryColumn.ParseVal(null, "
                        Else
                            ' The VB form opens a CType whose closing ", Byte())" comes from
                            ' GetEFBasicParseSuffix, so the two must change together.
                            Return "CType(BinaryColumn.ParseVal(Nothing, "
                        End If
                    Case Else
                        Return ""
                End Select
                Return prefix & suffix
            End If
        End Function

        Public Function GetEFBasicParsePrefix(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            End If

            Return ""
        End Function

        ''' <summary>
        ''' Closes what GetEFBasicParseFunction opened. String gets nothing, Binary gets the
        ''' remaining ParseVal arguments (and, in VB, the CType target), and every other type gets a
        ''' single ")". Example in C#: "(byte[])BinaryColumn.ParseVal(null, " + value + ",
        ''' TypeCode.Object, null)".
        ''' </summary>
        Public Function GetEFBasicParseSuffix(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            Else
                Dim csType As String = GetEFColumnType(tableName, columnName)
                Select Case csType
                    Case "String"
                        Return ""
                    Case "Binary"
                        If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                            Return ", TypeCode.Object, null)"
                        Else
                            Return ", TypeCode.Object, Nothing), Byte())"
                        End If
                End Select

                Return ")"
            End If
        End Function

        ''' <summary>
        ''' Picks the ParseVal function of the column class that matches the column's kind. The
        ''' checks run in a fixed order and the first True wins, so a column matching several kinds
        ''' gets the earliest; credit card date is tested before credit card number. When none
        ''' matches, the empty fallback is returned.
        ''' </summary>
        Public Function GetEFParseFunction(ByVal tableName As String, ByVal columnName As String) As String
            If Not AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) Then
                Return ""
            End If

            Dim ntable As Integer = If(tableName Is Nothing OrElse tableName.Trim = "", 1, 0)
            Dim ncol As Integer = If(columnName Is Nothing OrElse columnName.Trim = "", 1, 0)
            If ntable = 1 OrElse ncol = 1 Then
                Return ""
            Else
                ' GetEFColumnType runs first and throws for a table or column it cannot resolve,
                ' so such names fail here before any kind check. IsCreditCardDateColumn also
                ' rethrows rather than returning False.
                Dim csType As String = GetEFColumnType(tableName, columnName)

                If IsNumberColumn(tableName, columnName) Then Return "NumberColumn.ParseVal"
                If IsCurrencyColumn(tableName, columnName) Then Return "CurrencyColumn.ParseVal"
                If IsPercentageColumn(tableName, columnName) Then Return "PercentageColumn.ParseVal"
                If IsDateColumn(tableName, columnName) Then Return "DateColumn.ParseVal"
                If IsCreditCardDateColumn(tableName, columnName) Then Return "CreditCardDateColumn.ParseVal"
                If IsCreditCardColumn(tableName, columnName) Then Return "CreditCardNumberColumn.ParseVal"
                If IsEmailColumn(tableName, columnName) Then Return "EmailColumn.ParseVal"
                If IsUrlColumn(tableName, columnName) Then Return "UrlColumn.ParseVal"
                If IsUsaPhoneNumberColumn(tableName, columnName) Then Return "UsaPhoneNumberColumn.ParseVal"
                If IsStateColumn(tableName, columnName) Then Return "UsaStateColumn.ParseVal"
                If IsUsaZipCodeColumn(tableName, columnName) Then Return "UsaZipCodeColumn.ParseVal"
                If IsCountryColumn(tableName, columnName) Then Return "CountryColumn.ParseVal"
                If IsBinaryColumn(tableName, columnName) Then Return "BinaryColumn.ParseVal"
            End If

            ' fallback, which probably works for strings
            Return ""
        End Function

#End Region

    End Class
End Namespace
