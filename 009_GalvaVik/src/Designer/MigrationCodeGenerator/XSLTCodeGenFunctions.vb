' Supplies generation-time helpers that answer questions about tables, columns, layout component
' files and application options, and that return fragments of VB or C# source text. Column facts
' come from two schema views: SchemaMgr's currently linked XmlTableDefinition (type, format, keys,
' permissions) and the "primary" TableDefinitionLoader's BaseClasses TableDefinition, whose
' columns NamingPolicy maps to generated identifiers. Code fragments are shaped by
' AppInfoSettings.Current's code language, which is read again on each call. The report, Word and
' export builders walk a table's columns, find the matching attribute group in a cached component
' definition from GetCBF, and concatenate one generated statement per match. An instance also
' keeps per-run state: hashtables of processed and collected controls, tab containers, used items
' and per-connection stored-procedure answers, which persist until cleared or until a new instance
' is made.
Imports System.Management
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System.IO
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace Designer.MigrationCodeGenerator

    ''' <summary>
    ''' All the generation time functions that are needed for the Data Update leg.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class XSLTCodeGenFunctions


#Region "Functions common to all legs"

#Region "Object Properties and Variables"
        ''' <summary>
        ''' Connection names already known to generate stored procedures. Together with the next
        ''' list it lets SupportsCheckSum ask each connection only once per instance. Only the keys
        ''' matter; every value stored is an empty string.
        ''' </summary>
        Private canGenerateStoredProcedureList As New System.Collections.Hashtable(5)
        ''' <summary>
        ''' Connection names known not to generate stored procedures. A connection name is added to
        ''' exactly one of the two lists, the first time SupportsCheckSum meets it.
        ''' </summary>
        Private cannotGenerateStoredProcedureList As New System.Collections.Hashtable(5)
        ''' <summary>
        ''' Backing field for TabContainerList. Keys are tab container names in invariant upper
        ''' case. The constructor replaces the Nothing start value with an empty table, so
        ''' ShouldProcessTabContainer can rely on it.
        ''' </summary>
        Private _TabContainerList As Hashtable = Nothing
        ''' <summary>
        ''' Items recorded through AddToHasBeenUsedList, keyed by the exact string and therefore
        ''' case-sensitive, unlike the control caches. They stay until ClearHasBeenUsedList runs.
        ''' </summary>
        Private hasBeenUsedHT As New Hashtable
#End Region


        ''' <summary>
        ''' Turns the width that AppWizardUtils reports for a column into a banded report column
        ''' width. Any failure, including an unknown table or column, is rethrown as a new exception
        ''' that names the table and field but drops the original exception.
        ''' </summary>
        Public Function GetColumnWidth(ByVal TableName As String, ByVal FieldName As String) As Integer

            Try

                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Dim fWidth As Single
                fWidth = AppWizardUtils.GetColumnWidth(tableDefinition, FieldName, SchemaMgr)

                ' The bands: up to 15 gives 15, from over 15 to 20 is kept, from over 20 to 30 is
                ' scaled by 0.8, from over 30 to 40 by 0.7, from over 40 to 50 by 0.6, and
                ' anything wider is capped at 30. Examples: 10 gives 15, 18 gives 18, 25 gives 20,
                ' 45 gives 27 and 80 gives 30. The mapping is not monotonic, so 20 gives 20 but 21
                ' gives about 16.8.
                If fWidth <= 15 Then
                    fWidth = 15
                ElseIf fWidth <= 20 Then
                    fWidth = fWidth * 1
                ElseIf fWidth <= 30 Then
                    fWidth = fWidth * 0.8F
                ElseIf fWidth <= 40 Then
                    fWidth = fWidth * 0.7F
                ElseIf fWidth <= 50 Then
                    fWidth = fWidth * 0.6F
                Else
                    fWidth = 30
                End If

                ' CType from Single to Integer rounds to the nearest whole number, with ties going
                ' to the even number. So 28 * 0.8 = 22.4 gives 22, and 35 * 0.7, about 24.5, gives
                ' 24.
                GetColumnWidth = CType(fWidth, Integer)

            Catch ex As Exception
                Throw New Exception("Failed to get the Justification for " & TableName & "." & FieldName & ".")
            End Try

        End Function

        ''' <summary>
        ''' Returns the justification as source text for the generated report code, not as an enum
        ''' value. The text is emitted verbatim into calls such as report.AddColumn, so it must name
        ''' an enum member that exists in the generated project.
        ''' </summary>
        Public Function GetJustification(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim j As TableProperties.JustificationChoices = AppWizardUtils.GetJustification(tableDefinition, columnName, SchemaMgr)
                Select Case j
                    Case TableProperties.JustificationChoices.Left
                        Return "ReportEnum.Align.Left"
                    Case TableProperties.JustificationChoices.Center
                        Return "ReportEnum.Align.Center"
                    Case TableProperties.JustificationChoices.Right
                        Return "ReportEnum.Align.Right"
                End Select
            Catch ex As Exception
                Throw New Exception("Failed to get the Justification for " & tableName & "." & columnName & ".")
            End Try
            ' Reached when the justification is none of Left, Center or Right, so any other enum
            ' value is emitted as left alignment.
            Return "ReportEnum.Align.Left"
        End Function

        ''' <summary>
        ''' Same lookup as GetJustification, but it emits Alignment.* members for the Word document
        ''' builder instead of ReportEnum.Align.* members.
        ''' </summary>
        Public Function GetJustificationForWord(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim j As TableProperties.JustificationChoices = AppWizardUtils.GetJustification(tableDefinition, columnName, SchemaMgr)
                Select Case j
                    Case TableProperties.JustificationChoices.Left
                        Return "Alignment.Left"
                    Case TableProperties.JustificationChoices.Center
                        Return "Alignment.Center"
                    Case TableProperties.JustificationChoices.Right
                        Return "Alignment.Right"
                End Select
            Catch ex As Exception
                Throw New Exception("Failed to get the Justification for " & tableName & "." & columnName & ".")
            End Try
            Return "Alignment.Left"
        End Function

        ''' <summary>
        ''' Returns the column's DefaultUiName as generated source text. With RemoveEqual set, a
        ''' value beginning with "=" is an expression and is returned without the leading "=" and
        ''' spaces, for example "= GetLabel()" gives GetLabel(). Any other value is wrapped in
        ''' double quotes as a string literal, for example Customer Name gives "Customer Name". With
        ''' RemoveEqual cleared, the raw stored value is returned.
        ''' </summary>
        Public Function GetDefaultUiName(ByVal TableName As String, ByVal FieldName As String, Optional ByVal RemoveEqual As Boolean = True) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                _colDef = tableDefinition.GetColumnByAnyName(FieldName)


                If RemoveEqual Then
                    If _colDef.DefaultUiName.Trim.StartsWith("=") Then
                        ' TrimStart strips every leading "=" and space in any mix, so " = =Total"
                        ' gives Total. The Trim call on the line above only decides which branch
                        ' to take.
                        Return _colDef.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim
                    Else
                        Return """" & _colDef.DefaultUiName & """"
                    End If
                Else
                    Return _colDef.DefaultUiName
                End If

            Catch ex As Exception
                Throw New Exception("Failed to get the column name for " & TableName & "." & FieldName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Returns the column's ApplyLabelText flag. A missing table or column surfaces as the
        ''' wrapped exception, not as False.
        ''' </summary>
        Public Function IsApplyLabelText(ByVal TableName As String, ByVal FieldName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition

                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                _colDef = tableDefinition.GetColumnByAnyName(FieldName)

                If _colDef.ApplyLabelText Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Throw New Exception("Failed to get the column name for " & TableName & "." & FieldName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Used to determine if the LabelText attribute should be applied to the control.
        ''' </summary>
        ''' <param name="TableName"></param>
        ''' <param name="FieldName"></param>
        ''' <returns></returns>
        ''' <remarks>Returns true if the label text is defined, false if it is not defined</remarks>
        Public Function IsLabelTextDefined(ByVal TableName As String, ByVal FieldName As String) As Boolean
            ' True only when both names are non-empty, ApplyLabelText is set, and the raw
            ' DefaultUiName starts with "=" after trimming. For example "=GetText()" gives True,
            ' while "Customer" gives False. Any exception along the way also gives False. Both
            ' IsNullOrEmpty tests are always evaluated because And does not short-circuit, which
            ' is harmless here.
            Try
                If Not String.IsNullOrEmpty(TableName) And Not String.IsNullOrEmpty(FieldName) Then
                    If IsApplyLabelText(TableName, FieldName) Then
                        Dim labelText As String
                        labelText = GetDefaultUiName(TableName, FieldName, False)
                        If labelText.Trim.StartsWith("=") Then
                            If Not StringUtils.InvariantEquals(labelText, "", False) Then
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch
                'don't care why it failed, just call it not defined
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Empty text, and text that starts with the %LANRODEX_DEFAULT% marker, both count as not
        ''' specified. text must not be Nothing, because Length is read first.
        ''' </summary>
        Public Function IsTextPropertySpecified(ByVal text As String) As Boolean
            If text.Length > 0 Then
                If text.StartsWith("%LANRODEX_DEFAULT%") Then
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Looks the column up by internal name in the given BaseClasses table, then maps the
        ''' BaseColumn object to its generated property name through the NamingPolicy hashtable,
        ''' which is keyed by column objects. Any failure, such as an unknown field, returns an
        ''' empty string instead of throwing.
        ''' </summary>
        Public Function GetColumnPropName(ByVal tableDefinition As BaseClasses.Data.TableDefinition, ByVal fieldName As String) As String
            Try
                Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim columns As Hashtable

                columns = NamingPolicy.GetColumnIdentifiers(tableDefinition)
                Dim col As BaseClasses.Data.BaseColumn
                col = CType(tableDefinition.ColumnList.GetByInternalName(fieldName), BaseClasses.Data.BaseColumn)
                Return CType(columns.Item(col), String)

            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Prefixes the column with its table alias when there is one. For example "Orders" and
        ''' "ID" give "Orders.ID", while a Nothing or empty alias gives just "ID".
        ''' </summary>
        Public Function GetColumnUniqueName(ByVal columnTableAliasName As String, ByVal columnName As String) As String
            If Not (IsNothing(columnTableAliasName)) AndAlso columnTableAliasName.Length > 0 Then
                Return columnTableAliasName & "." & columnName
            Else
                Return columnName
            End If
        End Function

        ''' <summary>
        ''' Flattens multi-line text into one line for embedding in a generated string literal.
        ''' Nothing gives an empty string. For C#, backslashes are doubled first. Each
        ''' CRLF-separated line is trimmed and quote-escaped with verbatimFlg False, and the lines
        ''' are joined with no separator. For example, in VB, two lines "a ""b""" and "  c" become a
        ''' ""b""c.
        ''' </summary>
        Public Shared Function ConcatLinesIntoOne(ByVal str As String) As String
            If str Is Nothing Then
                Return ""
            End If

            Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If codeLang = CodeLanguage.CSharp Then
                ' Backslashes are doubled before quotes are escaped. Done the other way round, the
                ' backslash that EscapeQuotes puts before each quote in C# would be doubled as
                ' well, and that would break the escape.
                str = str.Replace("\", "\\") 'escape the original backslashes
            End If

            If str.Contains(vbCrLf) = False Then 'only one line
                Return XSLTCodeGenFunctions.EscapeQuotes(str.Trim, False)
            End If

            Dim result As String = ""
            ' Only the CRLF pair splits lines, so a lone LF or CR stays inside a line.
            ' RemoveEmptyEntries drops blank lines, but a line holding only spaces survives and is
            ' trimmed to nothing.
            Dim lines() As String = str.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            For Each line As String In lines
                result &= XSLTCodeGenFunctions.EscapeQuotes(line.Trim, False)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Determines whether the table has a primary key.
        ''' </summary>
        ''' <param name="TableName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function HasPrimaryKey(ByVal TableName As String) As Boolean
            ' A missing table, or any other failure, reports False, so callers cannot tell "no
            ' primary key" apart from "table not found".
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Return tableDefinition.HasPrimayKey()
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetTableAccessClassName(ByVal TableName As String) As String
            Return NamingPolicy.GetTableAccessClassName(TableName)
        End Function

        Public Function GetClassName(ByVal TableName As String) As String
            Return NamingPolicy.GetClassName(TableName)
        End Function

        ''' <summary>
        ''' Reads the ComputedInDataBase flag inside a try block, so lookup failures become an
        ''' exception that names the table and column. Compare IsComputedColumn, which lets the
        ''' original exception through.
        ''' </summary>
        Public Function IsComputedInDataBase(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition

                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)

                Return _colDef.ComputedInDataBase

            Catch ex As Exception
                Throw New Exception("Failed to get the ComputedInDataBase flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' This check and the type checks that follow compare ColumnDefinition.Type with an exact,
        ''' case-sensitive literal such as "Country", "USA State", "Password" or "Date". A column
        ''' whose type is spelled differently, for example "country", gives False. Lookup failures
        ''' are rethrown with a message naming the flag.
        ''' </summary>
        Public Function IsCountriesColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "Country" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCountriesColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Determine whether the column is a US State (based on the Type)
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsStateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "USA State" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsStateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsCreditCardColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "Credit Card Number" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCreditCardColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsPasswordColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "Password" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsPasswordColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsUrlColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                ' A column is treated as URL-capable when it is neither Binary nor Image and its
                ' LengthSet converts to less than 100. Because And does not short-circuit, CInt
                ' runs for every column, so a LengthSet that CInt cannot convert, such as an empty
                ' string, makes the call throw the wrapped exception.
                Dim isUrl As Boolean = (Not _colDef.Type = "Binary" And Not _colDef.Type = "Image" And CInt(_colDef.LengthSet) < 100)
                Return isUrl
            Catch ex As Exception
                Throw New Exception("Failed to get the IsUrlColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function


        ''' <summary>
        ''' Determine whether the column is a date (based on the Type)
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsDateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "Date" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsDateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsByteColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                ' Matches on the database type, not on the designer Type, ignoring case. So
                ' "tinyint" and "Byte" both give True, while "smallint" gives False.
                If StringUtils.InvariantUCase(_colDef.DatabaseType) = "BYTE" Or StringUtils.InvariantUCase(_colDef.DatabaseType) = "TINYINT" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsByteColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsStringColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim isString As Boolean = False
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                ' The designer types that count as strings. Any type not in this list, including
                ' types added later, gives False unless it is added here.
                If _colDef.Type = "Country" Or _
                    _colDef.Type = "Credit Card Number" Or _
                    _colDef.Type = "Email" Or _
                    _colDef.Type = "Password" Or _
                    _colDef.Type = "String" Or _
                    _colDef.Type = "Very Large String" Or _
                    _colDef.Type = "USA Phone Number" Or _
                    _colDef.Type = "USA State" Or _
                    _colDef.Type = "USA Zip Code" Or _
                    _colDef.Type = "Web Url" Then
                    isString = True
                End If

            Catch ex As Exception
                Throw New Exception("Failed to get the IsStringColumn flag for " & tableName & "." & columnName & ".")
            End Try
            Return isString
        End Function

        ''' <summary>
        ''' Determine if the format is valid for date columns
        ''' </summary>
        ''' <param name="fx">Passed in the format</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsValidDateFormat(ByVal fx As String) As Boolean
            ' Nothing or an empty format counts as valid. Otherwise every character must be one of
            ' "/", "m", "d" or "y", compared in lower case.
            If IsNothing(fx) OrElse fx = "" Then Return True

            Dim index As Integer
            Dim hasYear As Boolean = False
            Dim chars() As Char = fx.ToCharArray
            Dim validChars As String = "/mdy"

            For ii As Integer = 0 To fx.Length - 1
                index = validChars.IndexOf(Char.ToLower(chars(ii)))
                If index < 0 Then Return False    'invalid character
                ' Index 0 of "/mdy" is the slash, so the result becomes True only when at least
                ' one "/" is present. For example "MM/dd/yyyy" gives True, while "yyyy" and
                ' "MMddyy" both give False, and "MM-dd" gives False at the "-" character.
                If index = 0 Then hasYear = True
            Next
            Return hasYear
        End Function

        ''' <summary>
        ''' Determine whether the column is a credit card date column (based on the Type)
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsCreditCardDateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                If _colDef.Type = "Credit Card Date" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCreditCardDateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function


        ''' <summary>
        ''' Get the foreign key of the column.
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetForeignKeyName(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.ForeignKeyName
            Catch ex As Exception
                Return ""
            End Try
        End Function


        ''' <summary>
        ''' Determine whether the column is a foreign key
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsForeignKeyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            ' Counts only explicit foreign keys, as returned by GetForeignKeys with
            ' ForeignKeyType.Explicit. A column that has no such keys gives False.
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Dim fks As ArrayList
                fks = _colDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                Return fks.Count > 0

            Catch ex As Exception
                Throw New Exception("Failed to get the ForeignKey Table for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function GetForeignKeyTable(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.ForeignKeyTable
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Function GetForeignKeyColumn(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.ForeignKeyColumn
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Determine whether the column is a Primary Key column.
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsPrimaryKeyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            ' The comparison with GetPrimaryColumns entries is exact and case-sensitive, so
            ' "orderid" does not match a key column named OrderID.
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columns As ArrayList
                columns = tableDefinition.GetPrimaryColumns
                For Each s As String In columns
                    If s = columnName Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Failed to get the Primary Key for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' No try block here, so a missing table or column raises whatever exception the lookup
        ''' raises, instead of the wrapped message that IsComputedInDataBase produces.
        ''' </summary>
        Public Function IsComputedColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim _colDef As ColumnDefinition
            Dim tableDefinition As XmlTableDefinition
            tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            _colDef = tableDefinition.GetColumnByAnyName(columnName)
            Return _colDef.ComputedInDataBase
        End Function


        ''' <summary>
        ''' Get the column name displayed in the table, in foreign key columns.
        ''' Usage :ForeignKeyColumnDisplay
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetForeignKeyColumnDisplay(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                ' Falls back to ForeignKeyColumn when the display setting is empty or is an "="
                ' expression. For example "=Name & Code" gives the key column, while
                ' "CustomerName" is returned as it is.
                If _colDef.ForeignKeyColumnDisplay Is Nothing OrElse _colDef.ForeignKeyColumnDisplay = "" Then
                    Return _colDef.ForeignKeyColumn
                Else
                    If _colDef.ForeignKeyColumnDisplay.Trim.StartsWith("=") Then
                        Return _colDef.ForeignKeyColumn
                    Else
                        Return _colDef.ForeignKeyColumnDisplay
                    End If
                End If

            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Function GetForeignKeyColumnDisplayAs(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)

                ' Unlike GetForeignKeyColumnDisplay, a display value that starts with "=" is
                ' returned unchanged here. The ApplyDFKA flag must be set, or the result is an
                ' empty string.
                If _colDef Is Nothing Then Return ""
                If Not _colDef.ApplyDFKA Then Return ""

                If _colDef.ForeignKeyColumnDisplay Is Nothing OrElse _colDef.ForeignKeyColumnDisplay = "" Then
                    Return _colDef.ForeignKeyColumn
                Else
                    Return _colDef.ForeignKeyColumnDisplay
                End If

            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Uses the layout file's base name, with "-" replaced by "_" so it can serve as a class
        ''' name. For example "Orders/Show-Orders.html" gives Show_Orders.
        ''' </summary>
        Public Function GetClassFromLayoutFile(ByVal fileName As String) As String
            Return System.IO.Path.GetFileNameWithoutExtension(fileName).Replace("-", "_")
        End Function

        ''' <summary>
        ''' Prepends the generated data-access namespace text to NamingPolicy's record class name. A
        ''' blank table name gives an empty string rather than a bare namespace.
        ''' </summary>
        Public Function GetRecordClassName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            End If

            Return ApplicationFunctions.GetGeneratedDataAccessNameSpace() & NamingPolicy.GetRecordClassName(tableName)
        End Function

        Public Function GetTableClassName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            End If

            Return ApplicationFunctions.GetGeneratedDataAccessNameSpace() & NamingPolicy.GetTableAccessClassName(tableName)
        End Function

        Public Function GetTableName(ByVal tableName As String) As String
            If tableName Is Nothing OrElse tableName.Trim = "" Then
                Return ""
            End If

            Return NamingPolicy.GetTableName(tableName)
        End Function

        ''' <summary>
        ''' Method used to return the table's Display Text for the Menu Box
        ''' </summary>
        ''' <param name="tableUniqueName"></param>
        ''' <returns></returns>
        Public Function GetTableDisplayText(ByVal tableUniqueName As String) As String
            ' Returns the table name from the unique name, quote-escaped for the current language,
            ' so that it can be placed inside a generated string literal.
            Dim tableName As String = TableNamingManager.GetTableNameFromTableUniqueName(tableUniqueName)
            Return EscapeQuotes(tableName)
        End Function

        ''' <summary>
        ''' Uses the BaseClasses definition from the "primary" loader, not SchemaMgr, because
        ''' NamingPolicy works on BaseColumn objects. GetByAnyName accepts any of the column's
        ''' names, and any failure gives an empty string.
        ''' </summary>
        Public Function GetColumnCodeName(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim col As BaseColumn
                Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim tableDefinition As BaseClasses.Data.TableDefinition
                tableDefinition = tableDefinitionLoader.GetTableDefinition(tableName)
                col = CType(tableDefinition.ColumnList.GetByAnyName(columnName), BaseClasses.Data.BaseColumn)
                Return NamingPolicy.GetColumnIdentifier(col)
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Matches the internal name ignoring case. For example "customerid" finds CustomerID. An
        ''' unmatched name returns an empty string. Unlike GetColumnCodeName, a failed table load is
        ''' not caught.
        ''' </summary>
        Public Function GetFieldNameInRecordClass(ByVal tablename As String, ByVal fieldname As String) As String
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tableDefinition As BaseClasses.Data.TableDefinition = tableDefinitionLoader.GetTableDefinition(tablename)
            Dim columns As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDefinition)

            For Each col As BaseClasses.Data.BaseColumn In tableDefinition.ColumnList
                If String.Compare(col.InternalName, fieldname, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                    Return CType(columns.Item(col), String)
                End If
            Next

            Return ""
        End Function


        ''' <summary>
        ''' The table name is not used. The column name is converted with GetVbName and then passed
        ''' through ReservedWords.GetFinalName. If the result is still reserved, the digit 1 is
        ''' appended as text, so a still-reserved name X becomes X1.
        ''' </summary>
        Public Function GetColCodeNameReserveWords(ByVal tableName As String, ByVal columnName As String) As String
            Dim finalName As String = BaseClasses.Data.BaseColumn.GetVbName(columnName)
            finalName = ReservedWords.Instance.GetFinalName(finalName)

            If ReservedWords.Instance.IsReserved(finalName) Then
                finalName &= 1
            End If
            Return finalName
        End Function


        'Returns the format string associated with the global format string parameter of the column    
        Public Function GetGlobalFormat(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.Format

            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Accepts a comma-separated list, and every entry must resolve through GetByAnyName.
        ''' Entries are not trimmed, so "ID, Name" looks up " Name" with a leading space. Any
        ''' exception, including an unknown table, gives False.
        ''' </summary>
        Public Function ColumnExistInTable(ByVal tableName As String, ByVal columnNames As String) As Boolean
            Try
                If columnNames Is Nothing OrElse columnNames.Length <= 0 Then
                    Return False
                End If

                Dim names As String() = Split(columnNames, ",")
                If names.Length <= 0 Then
                    Return False
                End If

                Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim col As BaseClasses.Data.BaseColumn
                Dim tableDefinition As BaseClasses.Data.TableDefinition
                For Each name As String In names
                    tableDefinition = tableDefinitionLoader.GetTableDefinition(tableName)
                    col = tableDefinition.ColumnList.GetByAnyName(name)
                    If col Is Nothing Then Return False
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetColumnType(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.Type
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Returns Length of the Column
        ''' </summary>
        ''' <param name="tableName">Table Name</param>
        ''' <param name="columnName">Column Name</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetColumnLength(ByVal tableName As String, ByVal columnName As String) As Integer
            ' Returns 0 when LengthSet is Nothing or blank. Lookup failures are rethrown with the
            ' length text appended to the message.
            Dim colLength As Integer = 0
            Dim lengthStr As String = Nothing
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                lengthStr = _colDef.LengthSet
                If Not (IsNothing(lengthStr) OrElse lengthStr.Trim = "") Then
                    Try
                        ' Val reads the leading number and stops at the first character it cannot
                        ' use, and Fix drops the fraction. So "255" gives 255, "10,2" gives 10,
                        ' "12.7" gives 12 and "abc" gives 0. A value beyond Integer range
                        ' overflows in CInt and is clamped to Integer.MaxValue.
                        colLength = CInt(Fix(Val(lengthStr)))
                    Catch ex As OverflowException
                        colLength = Integer.MaxValue
                    End Try
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the column length for " & tableName & "." & columnName & "." & lengthStr & ".")
            End Try
            Return colLength
        End Function

        ''' <summary>
        ''' Returns true if the columns is of the valid Data Type to support RTE
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsValidDataTypeForRTE(ByVal tableName As String, ByVal columnName As String) As Boolean
            ' Delegates to SchemaMgr. Any exception there counts as not valid rather than being
            ' passed to the caller.
            Dim validDataType As Boolean = True

            Try
                validDataType = SchemaMgr.IsValidDataTypeForRTE(tableName, columnName)
            Catch
                validDataType = False
            End Try

            Return validDataType
        End Function

        ''' <summary>
        ''' Get the display name for the given column.  This can be specified by the user.
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetColumnDisplayName(ByVal tableName As String, ByVal columnName As String) As String
            ' Returns the caller's column name whenever the table or column cannot be found. Only
            ' the exact %LANRODEX_DEFAULT% marker switches to a name converted from the column's
            ' database display name.
            Dim tableDefinition As XmlTableDefinition
            tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tableDefinition Is Nothing Then
                Return columnName
            End If
            Dim _colDef As ColumnDefinition
            _colDef = tableDefinition.GetColumnByAnyName(columnName)
            If _colDef Is Nothing Then
                Return columnName
            Else
                Dim displayName As String = _colDef.DefaultUiName
                ' Only the exact %LANRODEX_DEFAULT% marker triggers a name derived from the database
                ' display name. IsTextPropertySpecified, by contrast, treats any text that starts
                ' with the marker as unspecified.
                If displayName = "%LANRODEX_DEFAULT%" Then
                    Return CommonUtils.ConvertDBNameToUIName(_colDef.DisplayName, True)
                Else
                    Return displayName
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the BaseClasses ColumnType enum member's name as text. Any failure, such as an
        ''' unknown column, falls through to the empty string.
        ''' </summary>
        Public Function GetFieldValidationType(ByVal tableName As String, ByVal columnName As String) As String
            Try

                Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim tableDefinition As BaseClasses.Data.TableDefinition
                tableDefinition = tableDefinitionLoader.GetTableDefinition(tableName)

                Dim _basecol As BaseClasses.Data.BaseColumn
                _basecol = tableDefinition.ColumnList.GetByAnyName(columnName)

                Return _basecol.ColumnType.ToString()

            Catch ex As Exception
            End Try
            Return ""
        End Function

        Public Function ColumnHasPermittedValues(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                ' Permitted values are recognised only when the constraint text contains a comma.
                ' For example "Red,Green" gives True, but a single value "Red" gives False.
                If Not _colDef.Constraint Is Nothing AndAlso _colDef.Constraint.Trim.Length > 0 AndAlso _colDef.Constraint.IndexOf(",") >= 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function GetColumnPermittedValues(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim _colDef As ColumnDefinition
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                _colDef = tableDefinition.GetColumnByAnyName(columnName)
                Return _colDef.Constraint
            Catch ex As Exception
                Throw New Exception("Failed to get the column type for " & tableName & "." & columnName & ".")
            End Try
        End Function

        ''' <summary>
        ''' This check and the three Can*Records checks after it return the flag from the linked
        ''' table definition, and give False when the lookup fails.
        ''' </summary>
        Public Function CanDeleteRecords(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return tableDefinition.CanDeleteRecords
            Catch ex As Exception
                Return False
            End Try

        End Function

        Public Function CanCreateRecords(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return tableDefinition.CanCreateRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function CanEditRecords(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return tableDefinition.CanEditRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function CanViewRecords(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Return tableDefinition.CanViewRecords
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Encodes the key's column pairs as child{LANRODEX_SEP_E}parent, joined by {LANRODEX_SEP} in
        ''' fk.Columns order. Example for a two-column key:
        ''' OrderID{LANRODEX_SEP_E}ID{LANRODEX_SEP}LineNo{LANRODEX_SEP_E}Line.
        ''' </summary>
        Public Function GetForeignKeyColumns(ByVal tableName As String, ByVal foreignKeyName As String) As String
            Dim outputString As String
            Try

                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                Dim fk As ForeignKey = tableDefinition.GetForeignKey(foreignKeyName)

                outputString = ""
                Dim fkcol As ForeignKeyColumn
                Dim nextSep As String = ""
                For Each fkcol In fk.Columns
                    outputString &= nextSep & fkcol.Name & "{LANRODEX_SEP_E}" & fkcol.ParentName
                    nextSep = "{LANRODEX_SEP}"
                Next
                Return outputString

            Catch ex As Exception
                Throw New Exception("Failed to get the foreign key columns type for " & tableName & " foreign key" & foreignKeyName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Joins the primary key columns with {LANRODEX_SEP}, e.g. OrderID{LANRODEX_SEP}LineNo. A table
        ''' without primary columns gives an empty string.
        ''' </summary>
        Public Function GetPrimaryKeyColumns(ByVal tableName As String) As String
            Dim res As String
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columns As ArrayList
                Dim col As String
                res = ""
                Dim nextSep As String = ""
                columns = tableDefinition.GetPrimaryColumns
                For Each col In columns
                    res &= nextSep & col
                    nextSep = "{LANRODEX_SEP}"
                Next

                Return res
            Catch ex As Exception
                Throw New Exception("Failed to get the primary key columns for " & tableName & ".")
            End Try
        End Function


        Public Function GetForeignKeyColumnName(ByVal childTable As String, ByVal foreignKeyName As String) As String
            Dim tableDefinition As XmlTableDefinition
            tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(childTable)
            Dim key As ForeignKey = tableDefinition.GetForeignKey(foreignKeyName)

            ' Only the first column pair of the named key is used, so the other columns of a
            ' composite foreign key are ignored here. Use GetForeignKeyColumns when all of them
            ' are needed.
            Return DirectCast(key.Columns(0), ForeignKeyColumn).Name
        End Function

        Public Function GetForeignKeyParentColumnName(ByVal childTable As String, ByVal foreignKeyName As String) As String
            Dim tableDefinition As XmlTableDefinition
            tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(childTable)
            Dim key As ForeignKey = tableDefinition.GetForeignKey(foreignKeyName)

            Return DirectCast(key.Columns(0), ForeignKeyColumn).ParentName
        End Function

        ''' <summary>
        ''' Splits a sort expression at its last space and joins the two parts with {LANRODEX_SEP}.
        ''' Example: "Order Date DESC" gives Order Date{LANRODEX_SEP}DESC. txt must not be Nothing and
        ''' must not be empty after trimming, because IndexOf with start index 1 on an empty string
        ''' throws.
        ''' </summary>
        Public Function GetSortPair(ByVal txt As String) As String
            Dim pos As Integer
            Dim lastpos As Integer = 0
            txt = txt.Trim
            Do
                ' Each pass searches for the next space after the last one found, and the loop
                ' ends when IndexOf returns -1. For "Order Date DESC", lastpos goes to 5 and then
                ' to 10. Text with no inner space, such as "Name", leaves lastpos at 0 and gives
                ' an empty string.
                pos = txt.IndexOf(" ", lastpos + 1)
                If pos > 0 Then
                    lastpos = pos
                End If
            Loop While (pos >= 0)

            If lastpos = 0 Then Return ""
            Return txt.Substring(0, lastpos).Trim & "{LANRODEX_SEP}" & txt.Substring(lastpos).Trim
        End Function

        ''' <summary>
        ''' Does the app have any linked tables
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HasLinkedTables() As Boolean
            ' Shared so it can be called without an instance. A failure while reading the linked
            ' tables reports False, the same as having no linked tables.
            Try
                Dim linkedTables As List(Of XmlTableDefinition) = SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                If linkedTables.Count > 0 Then
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns true if app has linked tables and GenerateDataAccessInNameSpace option has NOT been turned on.
        ''' "Imports" code is not required if "GenerateDataAccessInNameSpace" = true  since the namspace name is global to app.
        ''' "import" code is needed only if "GenerateDataAccessInNameSpace" = false which implies that the DA classes belong to separate
        ''' tablename IDN classes.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ShouldImportDataAccess() As Boolean
            If HasLinkedTables() AndAlso (Not ApplicationFunctions.ShouldGenerateDataAccessNameSpace()) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function SupportsCheckSum(ByVal tableName As String) As Boolean
            Try
                Dim tableDefinition As XmlTableDefinition
                tableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                'check if it is virtual or does it not have primary key
                If tableDefinition.HasPrimayKey() = False OrElse tableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                    Return False
                End If
                ' Answers from the per-instance caches first. A connection's answer is fixed for
                ' the life of this object, even if the stored-procedure option changes later.
                If canGenerateStoredProcedureList.Contains(tableDefinition.ConnectionName) Then
                    Return True
                ElseIf cannotGenerateStoredProcedureList.Contains(tableDefinition.ConnectionName) Then
                    Return False
                Else
                    ' First query for this connection. The connection decides, given the
                    ' application-level stored-procedure option, and the answer is cached under
                    ' the connection name before it is returned.
                    If tableDefinition.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures) Then
                        canGenerateStoredProcedureList.Add(tableDefinition.ConnectionName, "")
                        Return True
                    Else
                        cannotGenerateStoredProcedureList.Add(tableDefinition.ConnectionName, "")
                        Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' If the table has no primary key or is virtual, use UniqueName, else use InternalName.
        ''' </summary>
        ''' <param name="tablename">Table Name</param>
        ''' <returns>The string representing column name to use</returns>
        ''' <remarks></remarks>
        Public Function GetUniqueNameOrInternalName(ByVal tablename As String) As String
            Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
            If Not tableDef.HasPrimayKey() OrElse tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                Return "UniqueName"
            End If

            Return "InternalName"
        End Function

        Public Function GetServerSpecificWordSeparators(ByVal TableName As String, ByVal AutoTypeAheadWordSeparators As String) As String
            Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            ' Rewrites only the exact default pattern "[^a-zA-Z0-9]" for Oracle, turning it into
            ' "[!a-zA-Z0-9]". Any other separator pattern, and every other server type, is
            ' returned unchanged.
            If tableDef.Connection.TypeOfServer = DatabaseConnection.ServerType.Oracle And AutoTypeAheadWordSeparators = "[^a-zA-Z0-9]" Then
                'Oracle does not support "^" hence use char "!"
                If AutoTypeAheadWordSeparators.Contains("^") = True Then
                    Return AutoTypeAheadWordSeparators.Replace("^", "!")
                End If
            End If
            Return AutoTypeAheadWordSeparators
        End Function

        ''' <summary>
        ''' Builds one report.AddColumn statement for each non-binary table column that a component
        ''' attribute group places inside the given control. The component definition is loaded from
        ''' cbfFolder plus the page name and ".xml". Columns come from the "primary" loader, while
        ''' UniqueName comes from SchemaMgr's definition of the same table.
        ''' </summary>
        Public Function GetAddColumnForReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            Dim PropName As System.Collections.Hashtable

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""

            ' The output follows the table's column order, not the order of the attribute groups
            ' in the component file. Binary-valued columns are skipped before any lookups are
            ' made.
            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList
                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try
                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    Dim columnAlign As String
                    ' Width and alignment are looked up for every column, even those that no
                    ' attribute group matches. A lookup failure aborts the whole method through
                    ' the catch block below.
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)
                    columnAlign = GetJustification(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    While attGrpEnum.MoveNext()
                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)
                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        ' Table is read only when Field is present, and InsideControl only when
                        ' Table is present. All three are required for a match anyway, so this
                        ' nesting gives the same result as reading them separately.
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                            If (gif.IsAttributePresent("Table") = True) Then
                                tableControlName = gif.GetAttribute("Table", Nothing)
                                If (gif.IsAttributePresent("InsideControl") = True) Then
                                    insideControlName = gif.GetAttribute("InsideControl", Nothing)
                                End If
                            End If
                        End If

                        ' A group matches when its InsideControl equals insideControl, its Table
                        ' equals the table name, and its Field equals the column's UniqueName.
                        ' Every comparison is exact and case-sensitive.
                        If (Not IsNothing(insideControlName)) Then
                            If (IsNothing(tableControlName)) Then
                                Continue While
                            End If

                            If (IsNothing(fieldName)) Then
                                Continue While
                            End If
                            If (insideControlName.Equals(insideControl)) Then

                                If (Not tableControlName.Equals(table.Name)) Then
                                    Continue While
                                End If

                                If (Not fieldName.Equals(colDef.UniqueName)) Then
                                    Continue While
                                End If

                                ' With the GenerateEntityFramework option on, the header is a
                                ' quoted display-name literal and the data placeholder uses
                                ' col.Name. Otherwise both come from the generated table class
                                ' property, for example
                                ' report.AddColumn(OrdersTable.OrderDate.Name,
                                ' ReportEnum.Align.Right, "${OrderDate}", ReportEnum.Align.Right,
                                ' 20).
                                Dim GenerateEntityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, False))
                                If (GenerateEntityFramework) Then
                                    Dim displayName As String = Me.GetColumnDisplayName(tableControlName, fieldName)
                                    output += "                 report.AddColumn(""" + EscapeQuotes(displayName) + """, " + columnAlign + ", ""${" + col.Name + "}"", " + columnAlign + ", " & fWidth & ")"

                                Else
                                    output += "                 report.AddColumn(" + tableSafeClassName + "." + defaultUiName + ".Name, " + columnAlign + ", ""${" + defaultUiName + "}"", " + columnAlign + ", " & fWidth & ")"
                                End If


                                If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                                    output += ";"
                                End If

                                output += ControlChars.NewLine
                                ' Stops at the first matching group, so each column produces at
                                ' most one statement even if several groups name it.
                                Exit While
                            End If
                        End If
                    End While

                    attGrpEnum.Reset()
                Catch excp As Exception
                    ' Any per-column failure replaces the original exception with this generic
                    ' message, so the failing column and the underlying cause are not reported.
                    Throw New Exception("Failed to generate AddColumn function-calls for report buttons!")
                End Try
            Next col

            Return output

        End Function

        ''' <summary>
        ''' Word counterpart of GetAddColumnForReport. It uses the same matching rules and Word
        ''' alignment names, and emits statements such as
        ''' wordDoc.AddColumn(OrdersTable.OrderDate.Name,Alignment.Left,Alignment.Left, 20).
        ''' </summary>
        Public Function GetAddColumnForWordReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            Dim PropName As System.Collections.Hashtable

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""

            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList
                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try
                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    Dim columnAlign As String
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)
                    columnAlign = GetJustificationForWord(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    While attGrpEnum.MoveNext()
                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)
                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        If (gif.IsAttributePresent("Table") = True) Then
                            tableControlName = gif.GetAttribute("Table", Nothing)
                        End If
                        If (gif.IsAttributePresent("InsideControl") = True) Then
                            insideControlName = gif.GetAttribute("InsideControl", Nothing)
                        End If
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                        End If

                        If (Not IsNothing(insideControlName)) Then
                            If insideControlName.Equals(insideControl) Then

                                If (Not IsNothing(tableControlName)) Then
                                    If tableControlName.Equals(table.Name) Then
                                        If (Not IsNothing(fieldName)) Then
                                            If (fieldName.Equals(colDef.UniqueName)) Then
                                                output += "                 wordDoc.AddColumn(" + tableSafeClassName + "." + defaultUiName + ".Name," + columnAlign + "," + columnAlign + ", " & fWidth & ")"
                                                If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                                                    output += ";"
                                                End If
                                                output += ControlChars.NewLine
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While

                    attGrpEnum.Reset()
                Catch excp As Exception
                    Throw New Exception("Failed to generate AddColumn function-calls for report buttons!")
                End Try
            Next col

            Return output

        End Function

        ''' <summary>
        ''' Emits one "Class.Property," line for each matching column, and then closes the list with
        ''' a null element and a closing brace. The opening of that initializer must therefore come
        ''' from the text around this output.
        ''' </summary>
        Public Function GetAddColumnForExport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            Dim PropName As System.Collections.Hashtable

            Dim numCols As Integer

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""
            numCols = 0

            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList

                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try
                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    While attGrpEnum.MoveNext()
                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)
                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        If (gif.IsAttributePresent("Table") = True) Then
                            tableControlName = gif.GetAttribute("Table", Nothing)
                        End If
                        If (gif.IsAttributePresent("InsideControl") = True) Then
                            insideControlName = gif.GetAttribute("InsideControl", Nothing)
                        End If
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                        End If

                        If (Not IsNothing(insideControlName)) Then
                            If insideControlName.Equals(insideControl) Then

                                If (Not IsNothing(tableControlName)) Then
                                    If tableControlName.Equals(table.Name) Then
                                        If (Not IsNothing(fieldName)) Then
                                            If (fieldName.Equals(colDef.UniqueName)) Then
                                                ' In VB each entry ends with ", _ " so the generated
                                                ' list can continue across lines. In C# it ends with
                                                ' a plain comma.
                                                output += "             " & tableSafeClassName & "." & defaultUiName
                                                If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.VB Then
                                                    output += ", _ "
                                                Else
                                                    output += ","
                                                End If
                                                output += ControlChars.NewLine
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While

                    numCols += 1

                    attGrpEnum.Reset()
                Catch excp As Exception
                    Throw New Exception("Failed to generate AddColumn function-call for the ExportCSV button!")
                End Try
            Next col

            ' The final null or Nothing element absorbs the comma left by the last entry, and the
            ' brace closes the array initializer.
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                output += "             null};"
            Else
                output += "             Nothing}"
            End If

            Return output

        End Function

        ''' <summary>
        ''' This helper and the small helpers after it return language-specific tokens, read from
        ''' the current code language on each call. They let one generator build conditions that
        ''' compile in either VB or C#.
        ''' </summary>
        Public Function _BoolValue(ByVal b As Boolean) As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                If (b) Then
                    Return "true"
                Else
                    Return "false"
                End If
            Else
                If (b) Then
                    Return "True"
                Else
                    Return "False"
                End If
            End If
        End Function

        Public Function _EndOfLineAndNewLine() As String
            Dim strEOL As String = ""
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                strEOL = ";"
            End If
            strEOL &= ControlChars.NewLine
            Return strEOL
        End Function

        Public Function _NotNothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                Return " != null"
            Else
                Return " IsNot Nothing"
            End If
        End Function

        Public Function _IsNothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                Return " == null"
            Else
                Return " Is Nothing"
            End If
        End Function

        ''' <summary>
        ''' This token is only meaningful after _Not. In C#, _Not() &amp; " x" &amp; _NotEqual()
        ''' gives " x != null". In VB it gives "not x Is Nothing", so both languages test that x is
        ''' not null.
        ''' </summary>
        Public Function _NotEqual() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                Return " != null"
            Else
                Return " Is Nothing"
            End If
        End Function

        Public Function _Nothing() As String
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                Return "null"
            Else
                Return "Nothing"
            End If
        End Function

        Public Function _Not() As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                Return ""
            Else
                Return "not"
            End If
        End Function

        ''' <summary>
        ''' Combined with _IsNothing and _Then, _If() &amp; "x" &amp; _IsNothing() &amp; _Then()
        ''' gives "if (x == null){" plus a newline in C#, and "If x Is Nothing Then" plus a newline
        ''' in VB.
        ''' </summary>
        Public Function _If() As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                Return "if ("
            Else
                Return "If "
            End If
        End Function

        ''' <summary>
        ''' In C# the "}" closes the brace left open by _Then or _Else. In VB, End If closes the If
        ''' statement.
        ''' </summary>
        Public Function _EndOfIf() As String
            Dim strEOL As String = ""
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                strEOL = "}"
            Else
                strEOL = "End If"
            End If
            strEOL &= ControlChars.NewLine
            Return strEOL
        End Function

        Public Function _AndAlso() As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                Return " && "
            Else
                Return " AndAlso "
            End If
        End Function

        Public Function _Then() As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                Return "){" & ControlChars.NewLine
            Else
                Return " Then" & ControlChars.NewLine
            End If
        End Function

        Public Function _Else() As String
            If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                Return "}else{" & ControlChars.NewLine
            Else
                Return "Else " & ControlChars.NewLine
            End If
        End Function

        ''' <summary>
        ''' Emits data.ColumnList.Add(New ExcelColumn(Class.Property, "format")) for each matching
        ''' column. The quoted format text is chosen from the column's designer type and its Format
        ''' setting, and it is quote-escaped before it is embedded in the generated string.
        ''' </summary>
        Public Function GetAddColumnForExcelExport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim PropName As System.Collections.Hashtable

            Dim numCols As Integer

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""
            numCols = 0

            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList

                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try

                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim _colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    Dim fieldType As String = _colDef.DatabaseType
                    Dim formatString As String = _colDef.Format
                    While attGrpEnum.MoveNext()
                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)
                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        If (gif.IsAttributePresent("Table") = True) Then
                            tableControlName = gif.GetAttribute("Table", Nothing)
                        End If
                        If (gif.IsAttributePresent("InsideControl") = True) Then
                            insideControlName = gif.GetAttribute("InsideControl", Nothing)
                        End If
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                        End If

                        If (Not IsNothing(insideControlName)) Then
                            If insideControlName.Equals(insideControl) Then

                                If (Not IsNothing(tableControlName)) Then
                                    If tableControlName.Equals(table.Name) Then
                                        If (Not IsNothing(fieldName)) Then
                                            If (fieldName.Equals(_colDef.UniqueName)) Then
                                                Dim rowValue As String
                                                Dim colFormatStr As String

                                                colFormatStr = GetColumnType(tableControlName, fieldName)

                                                rowValue = "" 'DEFAULT may cause problem to the next step

                                                ' Format choice: an expandable non-composite foreign
                                                ' key gives "Default", and Date gives "Short Date".
                                                ' Number depends on the OLE DB integer family, as
                                                ' shown below. Currency gives "Currency" when the
                                                ' format is blank or "C", and otherwise the format
                                                ' itself. Percentage gives "Standard", and every
                                                ' other type gives "Default".
                                                If (col.TableDefinition.IsExpandableNonCompositeForeignKey(col)) Then
                                                    rowValue = "Default"
                                                Else
                                                    If (colFormatStr.Equals("Date")) Then
                                                        rowValue = "Short Date"
                                                    ElseIf (colFormatStr.Equals("Number")) Then
                                                        Dim colOleDbType As OleDb.OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(_colDef.DatabaseType, _colDef.TableDef.Connection.TypeOfServer)
                                                        Select Case colOleDbType
                                                            ' For integer types, a "D" format becomes that many
                                                            ' zeros, so "D5" gives "00000". Any other integer
                                                            ' format gives "0". The count after "D" is parsed
                                                            ' with CInt, so it must be numeric.
                                                            Case OleDb.OleDbType.SmallInt, OleDb.OleDbType.Integer, OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedTinyInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedInt, OleDb.OleDbType.BigInt, OleDb.OleDbType.UnsignedBigInt
                                                                If formatString.StartsWith("D") Then
                                                                    Dim cnt As Integer = CInt(formatString.Substring(1))
                                                                    Dim i As Integer = 0
                                                                    Dim j As String = ""
                                                                    While (i < cnt)
                                                                        j = j + "0"
                                                                        i = i + 1
                                                                    End While
                                                                    rowValue = j
                                                                Else
                                                                    rowValue = "0"
                                                                End If
                                                            Case Else
                                                                ' Non-integer numbers keep a format that starts with
                                                                ' "00", such as "00.00". Any other format, such as
                                                                ' "N2", gives "Standard".
                                                                If formatString.StartsWith("00") Then
                                                                    rowValue = formatString
                                                                Else
                                                                    rowValue = "Standard"
                                                                End If
                                                        End Select

                                                    ElseIf (colFormatStr.Equals("Currency")) Then
                                                        If (formatString.Trim() <> "") Then
                                                            If (formatString.Trim().Equals("C", StringComparison.InvariantCultureIgnoreCase)) Then
                                                                rowValue = "Currency"
                                                            Else
                                                                rowValue = formatString
                                                            End If
                                                        Else
                                                            rowValue = "Currency"
                                                        End If
                                                    ElseIf (colFormatStr.Equals("Percentage")) Then
                                                        rowValue = "Standard"
                                                    Else
                                                        rowValue = "Default"
                                                    End If

                                                End If

                                                If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                                                    output += "             data.ColumnList.Add(new ExcelColumn(" + tableSafeClassName + "." + defaultUiName + ", """ & EscapeQuotes(rowValue) & """));"
                                                Else
                                                    output += "             data.ColumnList.Add(New ExcelColumn(" + tableSafeClassName + "." + defaultUiName + ", """ & EscapeQuotes(rowValue) & """))"
                                                End If

                                                output += ControlChars.NewLine
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While

                    attGrpEnum.Reset()
                Catch excp As Exception
                    Throw New Exception("Failed to generate AddColumn function-call for the ExportExcel button!")
                End Try
            Next col

            Return output

        End Function

        ''' <summary>
        ''' Generates the code to add data (field-value pairs) to the object passed in
        ''' to the report/word objects that are bound to them.
        ''' </summary>
        ''' <param name="tableSafeClassName"></param>
        ''' <param name="showTablePageWithExt"></param>
        ''' <param name="tableName"></param>
        ''' <param name="cbfFolder"></param>
        ''' <param name="insideControl"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAddDataForReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            ' Builds one report.AddData statement for each non-binary column matched inside the
            ' given control. It uses the same matching rules as GetAddColumnForReport. Foreign key
            ' columns get a null check and a display-as choice in the generated code, and other
            ' columns get a single formatted call.
            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            Dim PropName As System.Collections.Hashtable

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""

            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList

                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try

                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    Dim columnAlign As String
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)
                    columnAlign = GetJustification(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    While attGrpEnum.MoveNext()

                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)

                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        Dim fieldMaxLength As String = Nothing

                        ' A FieldMaxLength property of "default", compared without regard to case,
                        ' is replaced by the LimitTextOnPage option value before the line ending
                        ' is built.
                        If (gif.IsPropertyExists("FieldMaxLength", False) = True) Then
                            fieldMaxLength = gif.GetPropertyString("FieldMaxLength", False, Nothing)
                            If SameStrings(fieldMaxLength, "default") Then
                                fieldMaxLength = GetFieldMaxLength().ToString()
                            End If
                        End If

                        If (gif.IsAttributePresent("Table") = True) Then
                            tableControlName = gif.GetAttribute("Table", Nothing)
                        End If
                        If (gif.IsAttributePresent("InsideControl") = True) Then
                            insideControlName = gif.GetAttribute("InsideControl", Nothing)
                        End If
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                        End If

                        If (Not IsNothing(insideControlName)) Then
                            If (IsNothing(tableControlName)) Then
                                Continue While
                            End If

                            If (IsNothing(fieldName)) Then
                                Continue While
                            End If

                            If (insideControlName.Equals(insideControl)) Then

                                If (Not tableControlName.Equals(table.Name)) Then
                                    Continue While
                                End If

                                If (Not fieldName.Equals(colDef.UniqueName)) Then
                                    Continue While
                                End If

                                Dim reportDataLineEnd As String = Me.GetReportDataLineEnd(fieldMaxLength)

                                ' For foreign keys the generated code tests whether the record
                                ' value is null first. A null value writes an empty string.
                                ' Otherwise it computes whether the key is expandable and
                                ' non-composite and gets its display text through GetDFKA.
                                Dim bForeignKey As Boolean = IsForeignKeyColumn(tableControlName, fieldName)
                                If bForeignKey Then
                                    If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                                        output += "                             " & _If() & "record." & defaultUiName & _IsNothing() & _Then()
                                    Else
                                        output += "                             " & _If() & "IsNothing(record." & defaultUiName & ")" & _Then()
                                    End If
                                    output += "                                 report.AddData(""${" & defaultUiName & "}"", """"," & columnAlign & reportDataLineEnd
                                    output += "                             " & _Else()

                                    If (AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp) Then
                                        output += "                                 Boolean _isExpandableNonCompositeForeignKey" & _EndOfLineAndNewLine()
                                        output += "                                 String _DFKA = """"" & _EndOfLineAndNewLine()
                                    Else
                                        output += "                                 Dim _isExpandableNonCompositeForeignKey as Boolean" & _EndOfLineAndNewLine()
                                        output += "                                 Dim _DFKA as String = """"" & _EndOfLineAndNewLine()
                                    End If

                                    output += "                                 _isExpandableNonCompositeForeignKey = " & tableSafeClassName & ".Instance.TableDefinition.IsExpandableNonCompositeForeignKey(" & tableSafeClassName & "." & defaultUiName & ")" & _EndOfLineAndNewLine()
                                    'Check if dfka is nothing or ""
                                    output += "                                 _DFKA = " & tableSafeClassName & ".GetDFKA(record." & defaultUiName & ".ToString(), " & tableSafeClassName & "." & defaultUiName & "," & _Nothing() & ")" & _EndOfLineAndNewLine()

                                    ' The generated test uses the display text only when the key
                                    ' is expandable, the text is not null, and the column's
                                    ' IsApplyDisplayAs is set. Otherwise it falls back to
                                    ' record.Format of the column value.
                                    output += "                                 " & _If() & "_isExpandableNonCompositeForeignKey" & _AndAlso() & " (" & _Not() & " _DFKA " & _NotEqual() & ") " & _AndAlso() & " " & tableSafeClassName & "." & defaultUiName & ".IsApplyDisplayAs" & _Then()
                                    output += "                                     report.AddData(""${" & defaultUiName & "}"", _DFKA," & columnAlign & reportDataLineEnd
                                    output += "                                 " & _Else()

                                    output += "                                     report.AddData(""${" & defaultUiName & "}"", record.Format(" & tableSafeClassName & "." & defaultUiName & "), " & columnAlign & reportDataLineEnd
                                    output += "                                 " & _EndOfIf()
                                    output += "                             " & _EndOfIf()

                                Else
                                    output += "                             report.AddData(""${" & defaultUiName & "}"", record.Format(" & tableSafeClassName & "." & defaultUiName & "), " & columnAlign & reportDataLineEnd
                                End If

                                Exit While
                            End If
                        End If
                    End While

                    attGrpEnum.Reset()
                Catch excp As Exception
                    Throw New Exception("Fail to generate AddData function-calls for report buttons!")
                End Try
            Next col

            Return output

        End Function

        ''' <summary>
        ''' Builds the tail of a generated AddData call. Nothing gives ")". "default" appends the
        ''' LimitTextOnPage option, whose fallback is "100". A positive whole number such as "50"
        ''' gives ", 50)". C# then adds ";", and a newline always ends the text.
        ''' </summary>
        Public Function GetReportDataLineEnd(ByVal fieldMaxLength As String) As String
            Dim reportDataLineEnd As String = ""
            If Not IsNothing(fieldMaxLength) Then
                If SameStrings(fieldMaxLength, "default") Then
                    reportDataLineEnd = ", " & GetFieldMaxLength().ToString()
                Else
                    ' Rejects decimals such as "3.5", signed text such as "+5", zero and
                    ' negatives, even when IsNumeric accepts them. In those cases no length
                    ' argument is emitted and the call ends with ")".
                    If (IsNumeric(fieldMaxLength) AndAlso (fieldMaxLength.Contains(".") = False) _
                        AndAlso (fieldMaxLength.Contains("+") = False) AndAlso (Convert.ToInt32(fieldMaxLength) > 0)) Then
                        reportDataLineEnd &= ", " & fieldMaxLength
                    End If
                End If
            End If
            reportDataLineEnd &= ")"
            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                reportDataLineEnd &= ";"
            End If
            reportDataLineEnd &= ControlChars.NewLine
            Return reportDataLineEnd
        End Function

        ''' <summary>
        ''' Word counterpart of GetAddDataForReport. It emits wordDoc.AddData(Class.Property.Name,
        ''' record.Format(Class.Property), alignment), plus a positive whole-number length when one
        ''' is set, and it has no foreign key handling.
        ''' </summary>
        Public Function GetAddDataForWordReport(ByVal tableSafeClassName As String, ByVal showTablePageWithExt As String, ByVal tableName As String, ByVal cbfFolder As String, ByVal insideControl As String) As String

            Dim output As String
            Dim cbffile As String = SharedUtils.GetCombinedPath(cbfFolder, "", showTablePageWithExt & ".xml")
            Dim cbf As ComponentDefinition = Me.GetCBF(cbffile)
            Dim PropName As System.Collections.Hashtable

            Dim table As BaseClasses.Data.TableDefinition
            Dim tableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            table = tableDefinitionLoader.GetTableDefinition(tableName)
            Dim xmltable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            PropName = NamingPolicy.GetColumnIdentifiers(table)
            output = ""

            For Each col As BaseClasses.Data.BaseColumn In table.ColumnList

                If col.IsColumnValueTypeBinary Then Continue For

                Dim prop As System.Collections.DictionaryEntry

                Try

                    Dim fieldPhysicalName As String = col.InternalName
                    Dim tableName2 As String = col.PhysicalTableDefinition.Name
                    Dim defaultUiName As String = CType(PropName.Item(col), String)
                    Dim fWidth As Integer
                    Dim columnAlign As String
                    fWidth = GetColumnWidth(tableName2, fieldPhysicalName)
                    columnAlign = GetJustificationForWord(tableName2, fieldPhysicalName)

                    Dim gif As ComponentAttributeGroup
                    Dim attGrpEnum As IEnumerator = cbf.subComponentAttributeGroups.GetEnumerator()
                    Dim colDef As ColumnDefinition = xmltable.GetColumnByAnyName(fieldPhysicalName)
                    While attGrpEnum.MoveNext()

                        prop = CType(attGrpEnum.Current, System.Collections.DictionaryEntry)
                        gif = CType(prop.Value, ComponentAttributeGroup)

                        Dim insideControlName As String = Nothing
                        Dim fieldName As String = Nothing
                        Dim tableControlName As String = Nothing
                        Dim fieldMaxLength As String = Nothing

                        If (gif.IsPropertyExists("FieldMaxLength", False) = True) Then
                            fieldMaxLength = gif.GetPropertyString("FieldMaxLength", False, Nothing)
                            If SameStrings(fieldMaxLength, "default") Then
                                fieldMaxLength = GetFieldMaxLength().ToString()
                            End If
                        End If


                        If (gif.IsAttributePresent("Table") = True) Then
                            tableControlName = gif.GetAttribute("Table", Nothing)
                        End If
                        If (gif.IsAttributePresent("InsideControl") = True) Then
                            insideControlName = gif.GetAttribute("InsideControl", Nothing)
                        End If
                        If (gif.IsAttributePresent("Field") = True) Then
                            fieldName = gif.GetAttribute("Field", Nothing)
                        End If

                        If (Not IsNothing(insideControlName)) Then
                            If insideControlName.Equals(insideControl) Then

                                If (Not IsNothing(tableControlName)) Then
                                    If tableControlName.Equals(table.Name) Then
                                        If (Not IsNothing(fieldName)) Then
                                            If (fieldName.Equals(colDef.UniqueName)) Then
                                                output += "wordDoc.AddData(" + tableSafeClassName + "." + defaultUiName + ".Name, record.Format(" + tableSafeClassName + "." + defaultUiName + ")," + columnAlign
                                                If (Not IsNothing(fieldMaxLength)) Then
                                                    If SameStrings(fieldMaxLength, "default") Then
                                                        output = GetFieldMaxLength().ToString()
                                                    Else
                                                        If (IsNumeric(fieldMaxLength) AndAlso (fieldMaxLength.Contains(".") = False) _
                                                            AndAlso (fieldMaxLength.Contains("+") = False) AndAlso (Convert.ToInt32(fieldMaxLength) > 0)) Then
                                                            output &= ", " & fieldMaxLength
                                                        End If
                                                    End If
                                                End If
                                                output &= ")"
                                                If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                                                    output += ";"
                                                End If
                                                output += ControlChars.NewLine
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While

                    attGrpEnum.Reset()
                Catch excp As Exception
                    Throw New Exception("Fail to generate AddData function-calls for report buttons!")
                End Try
            Next col

            Return output

        End Function

        ''' <summary>
        ''' Generates orderBy.Add statements for the table control's sort order. It reads the
        ''' component file that matches the layout path, with ".html" turned into ".xml", and any
        ''' exception returns whatever code was built so far.
        ''' </summary>
        Public Function GenerateOrderByByTBF(ByVal controlName As String, ByVal tableName As String, ByVal layoutFilePath As String) As String
            Dim cbfFilePath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            cbfFilePath = cbfFilePath.Replace(".html", ".xml")
            Dim cbf As Cdf.ComponentDefinition = GetCBF(cbfFilePath)
            Dim attGrp As Cdf.ComponentAttributeGroup
            Dim code As String = ""
            Try
                'Get the compositor for the table
                If Not IsNothing(cbf) Then
                    attGrp = cbf.GetCompositor(controlName, True)
                    If attGrp IsNot Nothing Then
                        Dim order As String
                        Dim orderBy As Cdf.Generated.OrderByType() = Nothing
                        ' Sort entries stored on the attribute group take priority. Only when
                        ' there are none is the order computed from the query panel.
                        If attGrp.OrderBys IsNot Nothing AndAlso attGrp.OrderBys.Length > 0 Then
                            orderBy = attGrp.OrderBys
                        Else
                            ' The block editor's current connection is switched to the table's
                            ' connection for the GetOrderBy call and put back once that call
                            ' returns or throws.
                            Dim originalConn As DatabaseConnection = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection
                            Dim xmlTableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(attGrp.TableName)
                            DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection = xmlTableDef.Connection
                            Dim tbFilePath As String = ""
                            Try
                                orderBy = DesignerUI.PageBuilderQueryPanel.GetOrderBy(attGrp, attGrp.TableName, tbFilePath)
                            Finally
                                DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDBConnection = originalConn
                            End Try
                        End If
                        Dim lang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()

                        ' No sort entries from either source yields empty text, so the generated
                        ' method adds nothing to orderBy.
                        If orderBy Is Nothing Then Return ""

                        For Each pair As Cdf.Generated.OrderByType In orderBy
                            ' Each pair becomes, for example,
                            ' orderBy.Add(MyNamespace.OrdersTable.OrderDate,
                            ' OrderByItem.OrderDir.Desc), with ";" added in C#. The table class
                            ' name carries the data-access namespace prefix from
                            ' GetTableClassName.
                            order = "              orderBy.Add(" & GetTableClassName(tableName) & "." & GetColumnCodeName(tableName, pair.ColumnName) & ", OrderByItem.OrderDir." & pair.Direction & ")"
                            If lang = CodeLanguage.CSharp Then
                                order &= ";"
                            End If
                            order &= ControlChars.NewLine
                            code &= order
                        Next
                        Return code
                    End If
                End If
                Return code
            Catch ex As Exception
                Return code
            End Try
        End Function

        Public Function ShouldGenerateUpDownButtons(ByVal attval As String) As Boolean
            Return ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(attval, False)
        End Function

        ''' <summary>
        ''' Returns the raw value of the first property whose name ends with "CommandName", in the
        ''' order GetPropertyNames yields. The layoutFile argument is not used, and any failure
        ''' gives an empty string.
        ''' </summary>
        Public Function GetCommandName(ByVal controlName As String, ByVal layoutFile As String, ByVal cbfFile As String) As String
            Dim result As String = ""
            Try
                Dim tc As Cdf.ComponentDefinition = GetCBF(cbfFile)
                If Not IsNothing(tc) Then
                    Dim attGrp As Cdf.ComponentAttributeGroup = tc.GetCompositor(controlName, False)
                    Dim match As String = "CommandName"
                    For Each key As String In attGrp.GetPropertyNames
                        If key.EndsWith(match) Then
                            Dim pvalue As Cdf.PassthroughValue = attGrp.GetProperty(key, False)
                            If Not IsNothing(pvalue) Then
                                result = pvalue.GetRawValue
                                Return result
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Returns the control's Type attribute, or an empty string when it is absent. Any failure
        ''' also leaves the result empty.
        ''' </summary>
        Public Function GetControlType(ByVal controlName As String, ByVal cbfFile As String) As String
            Dim tc As Cdf.ComponentDefinition = GetCBF(cbfFile)
            Dim result As String = ""
            Try
                If Not IsNothing(tc) Then
                    Dim attGrp As Cdf.ComponentAttributeGroup = tc.GetCompositor(controlName, False)
                    If attGrp.IsAttributePresent("Type") Then
                        result = attGrp.GetAttribute("Type", Nothing)
                    End If
                End If
            Catch ex As Exception
                If String.Equals(tc.GetSelfAttribute("Type", Nothing), "Pagination", StringComparison.InvariantCulture) Then
                    If (controlName.Equals("PageSize", StringComparison.InvariantCulture) OrElse controlName.Equals("TotalItems", StringComparison.InvariantCulture)) Then
                        result = ""
                    End If
                End If
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Generates the body of a method that returns a WhereClause built from the control's query
        ''' definition. With no layout path or no filter lines, the whole body is just "Return
        ''' Nothing" in VB or "return null;" in C#.
        ''' </summary>
        Public Function GetQueryDefinitionCode(ByVal layoutFilePath As String, ByVal controlName As String) As String
            Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            Dim cbfFilePath As String
            Dim output As String
            Dim indent As String = "    "

            If layoutFilePath Is Nothing OrElse layoutFilePath = "" Then
                Select Case codeLang
                    Case CodeLanguage.VB
                        Return "Return Nothing"
                    Case CodeLanguage.CSharp
                        Return "return null;"
                End Select
            End If

            cbfFilePath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), layoutFilePath)
            cbfFilePath = cbfFilePath.Replace(".html", ".xml")

            Try
                Dim compDef As Cdf.ComponentDefinition = GetCBF(cbfFilePath)
                Dim attGrp As Cdf.ComponentAttributeGroup = compDef.GetCompositor(controlName, False)
                Dim queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = attGrp.GetQueryDefinition()
                Dim sb As New System.Text.StringBuilder(200)
                Dim foreword As String
                Dim aLine As String

                ' Each list entry is one line of generated filter code, or a comment line. An
                ' empty list means the control has no filters.
                Dim filterList As ArrayList = ImlTableComponent.ParseQueryDefIntoFilterConstructors(queryDef, codeLang, True)
                If filterList Is Nothing OrElse filterList.Count = 0 Then
                    Select Case codeLang
                        Case CodeLanguage.VB
                            Return "Return Nothing"
                        Case CodeLanguage.CSharp
                            Return "return null;"
                    End Select
                End If

                ' The first line gets no indent because the caller positions it, while later lines
                ' carry two indent units of four spaces. A blank line follows the declarations.
                Select Case codeLang
                    Case CodeLanguage.VB
                        sb.Append("Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)")
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("Dim whereClause As WhereClause = New WhereClause()")
                        sb.Append(vbCrLf)


                    Case CodeLanguage.CSharp
                        sb.Append("CompoundFilter filter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, null);")
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("WhereClause whereClause = new WhereClause();")
                        sb.Append(vbCrLf)
                End Select
                sb.Append(vbCrLf)

                foreword = CodeGenUtils.GetCommentPrefix(codeLang)

                For Each aLine In filterList
                    sb.Append(indent)
                    sb.Append(indent)
                    ' Lines that start with the language's comment prefix get two indent units,
                    ' and code lines get three.
                    If aLine.StartsWith(foreword) Then
                        sb.Append(aLine)
                        sb.Append(vbCrLf)
                    Else
                        Select Case codeLang
                            Case CodeLanguage.VB
                                sb.Append(indent)
                                sb.Append(aLine)
                            Case CodeLanguage.CSharp
                                sb.Append(indent)
                                sb.Append(aLine)
                        End Select
                        sb.Append(vbCrLf)
                    End If
                Next

                ' Closes the body by adding the compound filter to the where clause and returning
                ' it, each statement preceded by a blank line and three indent units.
                Select Case codeLang
                    Case CodeLanguage.VB
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)")
                        sb.Append(vbCrLf)
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("Return whereClause")
                        sb.Append(vbCrLf)
                    Case CodeLanguage.CSharp
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator);")
                        sb.Append(vbCrLf)
                        sb.Append(vbCrLf)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append(indent)
                        sb.Append("return whereClause;")
                        sb.Append(vbCrLf)
                End Select

                output = sb.ToString()
            Catch ex As Exception
                Throw New Exception("Failed to generate the query definition code.")
            End Try

            Return output
        End Function

        ''' <summary>
        ''' Reports whether the component file contains an upload field. The relative path is
        ''' normalised to backslashes and joined to the application directory, and a missing file
        ''' gives False. Any failure while scanning also gives False.
        ''' </summary>
        Public Function IsFileUploadControlPresent(ByVal cbfFile As String, ByVal ControlName As String) As Boolean
            If cbfFile Is Nothing OrElse cbfFile.Trim = "" Then
                Return False
            End If

            Dim appPath As String = SharedUtils.GetApplicationDirectory()

            If (appPath Is Nothing) OrElse (appPath.Trim = "") Then
                Return False
            End If

            appPath = appPath.Replace("/", "\")

            If Not (appPath.EndsWith("\")) Then
                appPath &= "\"
            End If

            cbfFile = appPath & cbfFile.Replace("/", "\")

            If Not System.IO.File.Exists(cbfFile) Then
                Return False
            End If

            Dim tc As Cdf.ComponentDefinition = GetCBF(cbfFile)
            Try
                Dim result As Boolean = False

                If Not IsNothing(tc) Then
                    For Each attGrp As Cdf.ComponentAttributeGroup In tc.GetCompositors("")
                        ' A group counts when InsideItemTemplate is "true" and FieldDisplayStyle
                        ' is "FileUpload", both compared without regard to case and surrounding
                        ' spaces.
                        If attGrp.IsAttributePresent("InsideItemTemplate") AndAlso attGrp.GetAttribute("InsideItemTemplate", Nothing).ToLowerInvariant.Trim = Boolean.TrueString.ToLowerInvariant Then
                            If attGrp.IsAttributePresent("FieldDisplayStyle") Then
                                If attGrp.GetAttribute("FieldDisplayStyle", Nothing).Trim.ToLowerInvariant = "FileUpload".Trim.ToLowerInvariant Then
                                    If Not ControlName Is Nothing AndAlso ControlName <> "" Then
                                        ' When a control name is given, the group's InsideControl
                                        ' must also match it, ignoring case. An empty name accepts
                                        ' an upload field inside any control.
                                        If Not attGrp.IsAttributePresent("InsideControl") OrElse attGrp.GetAttribute("InsideControl", Nothing).ToString.Trim.ToLowerInvariant <> ControlName.Trim.ToLowerInvariant Then
                                            Continue For
                                        End If
                                    End If

                                    Return True
                                End If
                            End If
                        End If
                    Next
                End If

                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

#Region "Sharing setup related properties and methods"
#Region "Classes and Variables"
        ''' <summary>
        ''' Creates the per-instance caches with fixed initial capacities and a 0.75 load factor.
        ''' The Is/Add methods for controls and ShouldProcessTabContainer need these tables to
        ''' exist.
        ''' </summary>
        Public Sub New()
            Me.ProcessedControlsCache = New Hashtable(100, CType(0.75, Single))
            Me.CollectedControlsCache = New Hashtable(10, CType(0.75, Single))
            Me.TabContainerList = New Hashtable(100, CType(0.75, Single))
        End Sub

        Private _ProcessedControlsCache As Hashtable
        Private _CollectedControlsCache As Hashtable

        Private Property TabContainerList() As Hashtable
            Get
                Return Me._TabContainerList
            End Get
            Set(ByVal value As Hashtable)
                Me._TabContainerList = value
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Extracts the role list for the application's security and role modes from a tagged
        ''' string. If either setting is missing from the web configuration, a default is assumed
        ''' and a best-effort write-back is attempted, with any failure ignored. Unmatched
        ''' combinations return the input unchanged.
        ''' </summary>
        Public Function GetMatchingRoles(ByVal requiredRoles As String) As String
            Dim WConfig As New WebConfigSettings()
            Dim Confi_Key As AppSettingsItem

            Dim secMode As String = ""
            Dim roleMode As String = ""

            Confi_Key = WConfig.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
            If Confi_Key Is Nothing Then
                secMode = "ProprietorySecurity"
                Try
                    WConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
                    WConfig.Save(False)
                Catch ex As Exception
                End Try
            Else
                secMode = Confi_Key.Value
            End If

            Confi_Key = WConfig.GetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement)
            If Confi_Key Is Nothing Then
                roleMode = "ProprietoryRoles"
                Try
                    WConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement, "ProprietoryRoles")
                    WConfig.Save(False)
                Catch ex As Exception
                End Try
            Else
                roleMode = Confi_Key.Value
            End If

            ' For example, with ProprietorySecurity and ProprietoryRoles,
            ' "<PRoles>Admin;Sales</PRoles><WUG>Domain Users</WUG>" gives "Admin;Sales". With
            ' ActiveDirectory and WindowsUsersGroups the same input gives "Domain Users". A
            ' missing opening or closing tag gives an empty string.
            Select Case secMode
                Case "ActiveDirectory"
                    Select Case roleMode
                        Case "WindowsUsersGroups"
                            Dim iWug As Integer = requiredRoles.IndexOf("<WUG>")
                            If (iWug = -1) Then
                                Return ""
                            End If
                            iWug += "<WUG>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</WUG>")
                            If (iEndWug = -1) Then
                                Return ""
                            End If
                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                        Case "AzMan"
                            Dim iWug As Integer = requiredRoles.IndexOf("<AM>")
                            If (iWug = -1) Then
                                Return ""
                            End If
                            iWug += "<AM>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</AM>")
                            If (iEndWug = -1) Then
                                Return ""
                            End If
                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                        Case "ProprietoryRoles"
                            Dim iWug As Integer = requiredRoles.IndexOf("<PRoles>")
                            If (iWug = -1) Then
                                'for backward compatibility -- previous release generated the required role value w/o indicator tag on the roles
                                If (requiredRoles.IndexOf("</") = -1) Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim.IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim.Substring(0, requiredRoles.Trim.IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            iWug += "<PRoles>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</PRoles>")
                            If (iEndWug = -1) Then
                                Return ""
                            End If
                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                        Case "None"

                            Dim iWug As Integer = requiredRoles.IndexOf("<WUG>")
                            If (iWug = -1) Then
                                Return ""
                            End If
                            iWug += "<WUG>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</WUG>")

                            If (iEndWug = -1) Then
                                Return ""
                            End If

                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                    End Select

                ' SharePoint ignores the role mode and always reads the <SP> section.
                Case "SharePoint"
                    Dim iSp As Integer = requiredRoles.IndexOf("<SP>")

                    If (iSp = -1) Then
                        Return ""
                    End If
                    iSp += "<SP>".Length
                    Dim iEndSp As Integer = requiredRoles.IndexOf("</SP>")

                    If (iEndSp = -1) Then
                        Return ""
                    End If
                    Return requiredRoles.Substring(iSp, iEndSp - iSp)

                Case "ProprietorySecurity", "WindowsSecurity"
                    Select Case roleMode
                        Case "ProprietoryRoles"
                            Dim iWug As Integer = requiredRoles.IndexOf("<PRoles>")

                            If (iWug = -1) Then
                                'for backward compatibility -- previous release generated the required role value w/o indicator tag on the roles
                                If (requiredRoles.IndexOf("</") = -1) Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim.IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim.Substring(0, requiredRoles.Trim.IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            iWug += "<PRoles>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</PRoles>")

                            If (iEndWug = -1) Then
                                Return ""
                            End If
                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                        Case "None"
                            Dim iWug As Integer = requiredRoles.IndexOf("<PRoles>")

                            If (iWug = -1) Then
                                'for backward compatibility -- previous release generated the required role value w/o indicator tag on the roles
                                If (requiredRoles.IndexOf("</") = -1) Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim.IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim.Substring(0, requiredRoles.Trim.IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            iWug += "<PRoles>".Length
                            Dim iEndWug As Integer = requiredRoles.IndexOf("</PRoles>")

                            If (iEndWug = -1) Then
                                Return ""
                            End If
                            Return requiredRoles.Substring(iWug, iEndWug - iWug)
                    End Select

                Case "None"
                    'no-op
                    Return ""
            End Select

            ' Reached for a security mode that no case handles, or for a role mode that the chosen
            ' security mode does not handle, for example ActiveDirectory with an unlisted role
            ' mode. The input is then passed through unchanged.
            Return requiredRoles

        End Function

        ''' <summary>
        ''' This method and the toolbar helpers after it read boolean application options under the
        ''' given option path, and treat an option that is not set as True.
        ''' </summary>
        Public Function ShowPrintButton() As Boolean
            Dim WPO As String = "PrintPageButton"
            Dim gWPO As String = "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar"
            Dim op As Boolean = AppInfoSettings.Current.GetOptionBoolean(WPO, gWPO, True)

            Return op
        End Function


        Public Function HideSetLanguageButton() As Boolean
            Dim WPO As String = "SetLanguageButton"
            Dim gWPO As String = "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar"
            Dim op As Boolean = AppInfoSettings.Current.GetOptionBoolean(WPO, gWPO, True)

            Return Not op
        End Function

        Public Function HideSkipNavigLink() As Boolean
            Dim WPO As String = "SkipNavigationLink"
            Dim gWPO As String = "GeneralAppOptions/WebPageOptions/PageHeader"
            Dim op As Boolean = AppInfoSettings.Current.GetOptionBoolean(WPO, gWPO, True)

            ' The skip link is shown only when both the option and the Section508 licence feature
            ' are on. If either is off, the link is hidden.
            Return Not (op And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508))
        End Function

        Public Function ShowSignInStatus() As Boolean
            Dim WPO As String = "ShowSignInStatus"
            Dim gWPO As String = "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar"
            Dim op As Boolean = AppInfoSettings.Current.GetOptionBoolean(WPO, gWPO, True)

            Return op
        End Function

        Public Function ShowSignInButton() As Boolean
            Dim WPO As String = "SignInButton"
            Dim gWPO As String = "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar"
            Dim op As Boolean = AppInfoSettings.Current.GetOptionBoolean(WPO, gWPO, True)
            If op Then
                Return True
            Else
                Return False
            End If
        End Function
        'Api to check app has sign in enabled 
        Public Function IsSignInPagePresent() As Boolean
            ' True when either the small-device or the large-device sign-in page has its ".xml"
            ' component file in the application directory. The path is made from the page's folder
            ' and base name.
            Dim isSignIn As Boolean = False
            Dim signInMobile As String = SharedUtils.GetApplicationDirectory() & "\" & System.IO.Path.GetDirectoryName(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Small)) & "\" & System.IO.Path.GetFileNameWithoutExtension(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Small)) & ".xml"
            If signInMobile IsNot Nothing AndAlso signInMobile.Trim <> "" Then
                isSignIn = System.IO.File.Exists(signInMobile)
            End If
            Dim signInDesktop As String = SharedUtils.GetApplicationDirectory() & "\" & System.IO.Path.GetDirectoryName(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large)) & "\" & System.IO.Path.GetFileNameWithoutExtension(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large)) & ".xml"
            If signInDesktop IsNot Nothing AndAlso signInDesktop.Trim <> "" Then
                isSignIn = (isSignIn OrElse System.IO.File.Exists(signInDesktop))
            End If
            Return isSignIn
        End Function
        ''' <summary>
        ''' Check if SSl is enabled for SMTP server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsSmtpServerSSLEnabled() As Boolean
            ' A missing setting counts as disabled. Only the value "true", in any case, enables
            ' SSL.
            Dim wSetting As New WebConfigSettings()
            Dim ssl As AppSettingsItem = wSetting.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SmtpSSLEnabled)
            If (IsNothing(ssl)) Then
                Return False
            End If
            If ssl.Value.Equals("true", StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Strips the last five characters, the length of ".aspx", without checking the extension,
        ''' and splits on either slash. It then compares the last two parts with the page and folder
        ''' names, ignoring case. For example "Security/SignIn.aspx" matches "signin" in folder
        ''' "security".
        ''' </summary>
        Public Function IsThisOnePageSignIn(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If (pageName Is Nothing) OrElse (pageName.Trim = "") OrElse (pageFolder Is Nothing) OrElse (pageFolder.Trim = "") Then
                Return False
            End If

            Dim signInPage As String = ApplicationFunctions.GetSignInPage(deviceSize)

            If (signInPage Is Nothing) OrElse (signInPage.Trim = "") OrElse (signInPage.Length <= ".aspx".Length) Then
                Return False
            End If

            signInPage = signInPage.Substring(0, signInPage.Length - ".aspx".Length)

            Dim pathFolders As String() = signInPage.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)

            Dim folderCount As Integer = pathFolders.Length

            If (folderCount >= 2) AndAlso StringUtils.InvariantLCase(pageName) = StringUtils.InvariantLCase(pathFolders(folderCount - 1)) AndAlso StringUtils.InvariantLCase(pageFolder) = StringUtils.InvariantLCase(pathFolders(folderCount - 2)) Then
                Return True
            End If

            Return False

        End Function

        Public Function IsThisPageSignIn(ByVal pageName As String, ByVal pageFolder As String) As Boolean
            ' A page counts as the sign-in page when it matches the configured page for either
            ' device size. The ForgotUser, SendUserInfo and SignOut checks below follow the same
            ' pattern.
            If IsThisOnePageSignIn(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) OrElse IsThisOnePageSignIn(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same path test as IsThisOnePageSignIn, applied to the configured forgot-user page for
        ''' the given device size.
        ''' </summary>
        Public Function IsThisOnePageForgotUser(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If (pageName Is Nothing) OrElse (pageName.Trim = "") OrElse (pageFolder Is Nothing) OrElse (pageFolder.Trim = "") Then
                Return False
            End If

            Dim forgotUserPage As String = ApplicationFunctions.GetForgotUserPage(deviceSize)

            If (forgotUserPage Is Nothing) OrElse (forgotUserPage.Trim = "") OrElse (forgotUserPage.Length <= ".aspx".Length) Then
                Return False
            End If

            forgotUserPage = forgotUserPage.Substring(0, forgotUserPage.Length - ".aspx".Length)

            Dim pathFolders As String() = forgotUserPage.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)

            Dim folderCount As Integer = pathFolders.Length

            If (folderCount >= 2) AndAlso StringUtils.InvariantLCase(pageName) = StringUtils.InvariantLCase(pathFolders(folderCount - 1)) AndAlso StringUtils.InvariantLCase(pageFolder) = StringUtils.InvariantLCase(pathFolders(folderCount - 2)) Then
                Return True
            End If

            Return False

        End Function

        Public Function IsThisPageForgotUser(ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If IsThisOnePageForgotUser(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) OrElse IsThisOnePageForgotUser(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same path test as IsThisOnePageSignIn, applied to the configured send-user-info page.
        ''' </summary>
        Public Function IsThisOnePageSendUserInfo(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If (pageName Is Nothing) OrElse (pageName.Trim = "") OrElse (pageFolder Is Nothing) OrElse (pageFolder.Trim = "") Then
                Return False
            End If

            Dim sendUserInfoPage As String = ApplicationFunctions.GetSendUserInfoPage(deviceSize)

            If (sendUserInfoPage Is Nothing) OrElse (sendUserInfoPage.Trim = "") OrElse (sendUserInfoPage.Length <= ".aspx".Length) Then
                Return False
            End If

            sendUserInfoPage = sendUserInfoPage.Substring(0, sendUserInfoPage.Length - ".aspx".Length)

            Dim pathFolders As String() = sendUserInfoPage.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)

            Dim folderCount As Integer = pathFolders.Length

            If (folderCount >= 2) AndAlso StringUtils.InvariantLCase(pageName) = StringUtils.InvariantLCase(pathFolders(folderCount - 1)) AndAlso StringUtils.InvariantLCase(pageFolder) = StringUtils.InvariantLCase(pathFolders(folderCount - 2)) Then
                Return True
            End If

            Return False

        End Function

        Public Function IsThisPageSendUserInfo(ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If IsThisOnePageSendUserInfo(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) OrElse IsThisOnePageSendUserInfo(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same path test as IsThisOnePageSignIn, applied to the configured signed-out page.
        ''' </summary>
        Public Function IsThisOnePageSignOut(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If (pageName Is Nothing) OrElse (pageName.Trim = "") OrElse (pageFolder Is Nothing) OrElse (pageFolder.Trim = "") Then
                Return False
            End If

            Dim SignedOutPage As String = ApplicationFunctions.GetSignedOutPage(deviceSize)

            If (SignedOutPage Is Nothing) OrElse (SignedOutPage.Trim = "") OrElse (SignedOutPage.Length <= ".aspx".Length) Then
                Return False
            End If

            SignedOutPage = SignedOutPage.Substring(0, SignedOutPage.Length - ".aspx".Length)

            Dim pathFolders As String() = SignedOutPage.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)

            Dim folderCount As Integer = pathFolders.Length

            If (folderCount >= 2) AndAlso StringUtils.InvariantLCase(pageName) = StringUtils.InvariantLCase(pathFolders(folderCount - 1)) AndAlso StringUtils.InvariantLCase(pageFolder) = StringUtils.InvariantLCase(pathFolders(folderCount - 2)) Then
                Return True
            End If

            Return False

        End Function

        Public Function IsThisPageSignOut(ByVal pageName As String, ByVal pageFolder As String) As Boolean
            If IsThisOnePageSignOut(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) OrElse IsThisOnePageSignOut(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function CombinePath(ByVal basePath As String, ByVal path As String) As String
            Return BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(basePath, path)
        End Function

        ''' <summary>
        ''' A licence level of "Trial" is reported as "Free". Every other level is returned
        ''' unchanged.
        ''' </summary>
        Public Function Edition() As String
            Dim bEdition As String = LicenseFeatures.GetProductLevel

            'we do not want to show trial edition in any generated html anymore 
            If bEdition = "Trial" Then
                bEdition = "Free"
            End If

            Return bEdition
        End Function

        Public Function FeatureMessage(ByVal feature As String) As String
            Dim feat As LicenseFeatures.Features = LicenseFeatures.GetFeatureNum(feature)
            Return LicenseFeatures.FeatureMessageForCodeGen(feat, True)
        End Function


        ''' <summary>
        ''' Escapes quotes for a normal string literal in the current language, doubling them in VB
        ''' and using backslash-quote in C#. If the text holds line breaks, it is then split into
        ''' concatenated pieces, so the caller's surrounding quotes must already be in place.
        ''' </summary>
        Public Shared Function EscapeQuotes(ByVal str As String) As String
            Dim scapedQuote As String

            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case CodeLanguage.VB : scapedQuote = """"""
                Case CodeLanguage.CSharp : scapedQuote = "\"""
            End Select

            str = str.Replace("""", scapedQuote)

            ' Only text containing CR or LF goes through ProcessNewline. Single-line text is
            ' returned after quote escaping alone.
            If str.Contains(ControlChars.Lf) OrElse str.Contains(ControlChars.Cr) Then
                str = XSLTCodeGenFunctions.ProcessNewline(str)
            End If

            Return str
        End Function

        ''' <summary>
        ''' Removes every LF, splits on CR, and rejoins the parts with a closing quote, a newline
        ''' expression and an opening quote. For example, "a", CRLF, "b" becomes a" &amp; VbCrLf
        ''' &amp; "b in VB and a" + "\r\n" + "b in C#. Any failure returns the input untouched.
        ''' </summary>
        Private Shared Function ProcessNewline(ByVal inputStr As String) As String
            Dim resultStr As String = ""
            Dim lang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            Try
                Dim newStr As String = inputStr.Replace(ControlChars.Lf, "")

                Dim txtArr As String() = newStr.Split(ControlChars.Cr)
                For txtIndex As Integer = 0 To txtArr.Length - 1
                    If (txtIndex = 0) Then
                        resultStr = txtArr(0)
                    Else
                        Select Case lang
                            Case CodeLanguage.VB
                                resultStr &= """ & VbCrLf & """ & txtArr(txtIndex)
                            Case CodeLanguage.CSharp
                                resultStr &= """ + ""\r\n"" + """ & txtArr(txtIndex)
                        End Select
                    End If
                Next

            Catch ex As Exception
                Return inputStr
            End Try
            Return resultStr
        End Function

        ''' <summary>
        ''' In C#, verbatimFlg selects doubled quotes, as used in @"..." literals, instead of
        ''' backslash-quote. VB always doubles quotes. Line breaks are left unchanged here.
        ''' </summary>
        Public Shared Function EscapeQuotes(ByVal str As String, ByVal verbatimFlg As Boolean) As String
            Dim scapedQuote As String

            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case CodeLanguage.VB : scapedQuote = """"""
                Case CodeLanguage.CSharp
                    If verbatimFlg Then
                        scapedQuote = """"""
                    Else
                        scapedQuote = "\"""
                    End If

            End Select

            Return str.Replace("""", scapedQuote)
        End Function

        ''' <summary>
        ''' Maps designer operator names, compared in upper case, to generated filter operator
        ''' names. For example "contains" gives Contains and "&lt;&gt;" gives Not_Equals. Unknown
        ''' names come back unchanged, in their original case.
        ''' </summary>
        Public Function FilterOperatorCode(ByVal filterOpName As String) As String
            Select Case StringUtils.InvariantUCase(filterOpName)
                Case "="
                    Return "EqualsTo"
                Case "EQUALS"
                    Return "EqualsTo"
                Case "<>"
                    Return "Not_Equals"
                Case "<"
                    Return "Less_Than"
                Case "<="
                    Return "Less_Than_Or_Equal"
                Case ">"
                    Return "Greater_Than"
                Case ">="
                    Return "Greater_Than_Or_Equal"
                Case "STARTS_WITH"
                    Return "Starts_With"
                Case "CONTAINS"
                    Return "Contains"
                Case "ENDS_WITH"
                    Return "Ends_With"
                Case "NOT_STARTS_WITH"
                    Return "Not_Starts_With"
                Case "NOT_CONTAINS"
                    Return "Not_Contains"
                Case "NOT_ENDS_WITH"
                    Return "Not_Ends_With"
                Case Else : Return filterOpName
            End Select
        End Function

        ''' <summary>
        ''' Compares the upper-cased forms ordinally, so "Default" and "DEFAULT" are equal.
        ''' </summary>
        Public Function SameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
            If String.CompareOrdinal(StringUtils.InvariantUCase(str1), StringUtils.InvariantUCase(str2)) = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function Trim(ByVal str As String) As String
            Return str.Trim()
        End Function

        Public Function EndsWithSameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
            If StringUtils.InvariantUCase(str1).EndsWith(StringUtils.InvariantUCase(str2)) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function ContainsString(ByVal str1 As String, ByVal str2 As String) As Boolean
            Dim matched As Boolean = (StringUtils.InvariantUCase(str1).IndexOf(StringUtils.InvariantUCase(str2)) >= 0)
            Return matched
        End Function

        ''' <summary>
        ''' Splits on commas and compares each entry exactly, with case and spaces significant. So
        ''' "b" is in "a,b,c" but not in "a, b".
        ''' </summary>
        Public Function IsInList(ByVal itemName As String, ByVal itemList As String) As Boolean
            Dim delim As String = ","
            Dim chars() As Char = delim.ToCharArray

            Dim c As String() = itemList.Split(chars)
            Dim it As String

            For Each it In c
                If it = itemName Then
                    Return True
                End If
            Next

            Return False
        End Function

        Public Function GetDefaultColumnLengthValue() As Integer
            Return CType("50", Integer)
        End Function

        ''' <summary>
        ''' True when the separators text both starts and ends with "|". A single "|" also passes,
        ''' as does "|,|".
        ''' </summary>
        Public Function CheckFormat(ByVal AutoTypeAheadWordSeparators As String) As Boolean
            If StringUtils.InvariantLCase(AutoTypeAheadWordSeparators).StartsWith("|") And StringUtils.InvariantLCase(AutoTypeAheadWordSeparators).EndsWith("|") Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Converts a page expression between languages. In C#, an expression containing GetUserID
        ''' becomes a fixed cast expression, and a QueryString expression swaps Me.Page for
        ''' this.Page and every parenthesis for a bracket, so Me.Page.Request.QueryString("id")
        ''' becomes this.Page.Request.QueryString["id"]. VB applies the reverse.
        ''' </summary>
        Public Function GetTextByCodeLang(ByVal outputtext As String) As String
            'If in c#, then change Me.Page to this.Page and change () to []

            If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then

                If outputtext.Contains("Me.Page") Then
                    If outputtext.Contains("GetUserID") Then
                        Return "((BaseClasses.Web.UI.BasePage)this.Page).SystemUtils.GetUserID()"
                    ElseIf outputtext.Contains("QueryString") Then
                        outputtext = outputtext.Replace("Me.Page", "this.Page")
                        outputtext = outputtext.Replace("(", "[")
                        outputtext = outputtext.Replace(")", "]")
                        Return outputtext
                    End If
                End If
            ElseIf AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.VB Then

                If outputtext.Contains("this.Page") Then
                    If outputtext.Contains("GetUserID") Then
                        Return "CType(Me.Page, BaseClasses.Web.UI.BasePage).SystemUtils.GetUserID()"
                    ElseIf outputtext.Contains("QueryString") Then
                        outputtext = outputtext.Replace("this.Page", "Me.Page")
                        outputtext = outputtext.Replace("[", "(")
                        outputtext = outputtext.Replace("]", ")")
                        Return outputtext
                    End If
                End If
            End If

            Return outputtext
        End Function

#Region "Tab Container stuff"
        ''' <summary>
        ''' Returns True the first time a container name is seen and False afterwards, ignoring
        ''' case. So "TabA" followed by "taba" gives True and then False.
        ''' </summary>
        Public Function ShouldProcessTabContainer(ByVal TabContainer As String) As Boolean
            If Not TabContainerList Is Nothing Then
                If TabContainerList.Contains(StringUtils.InvariantUCase(TabContainer)) Then
                    Return False
                End If
                TabContainerList.Add(StringUtils.InvariantUCase(TabContainer), "")
                Return True
            End If
            Return False
        End Function
#End Region


        ''' <summary>
        ''' Hashtable.Add throws on a duplicate key, so callers should check NotBeenUsed before
        ''' adding an item again.
        ''' </summary>
        Public Function AddToHasBeenUsedList(ByVal item As String) As Boolean
            hasBeenUsedHT.Add(item, item)
            Return True
        End Function

        Public Function NotBeenUsed(ByVal item As String) As Boolean
            Return Not hasBeenUsedHT.ContainsKey(item)
        End Function

        Public Function ClearHasBeenUsedList() As Boolean
            hasBeenUsedHT.Clear()
            Return True
        End Function

        ''' <summary>
        ''' Lower-cases the first character and appends "Obj". For example "Customer" gives
        ''' customerObj, "A" gives aObj and an empty string gives Obj.
        ''' </summary>
        Public Function GetVariableName(ByVal text As String) As String
            If text.Length = 0 Or text.Length = 1 Then
                Return text.ToLower & "Obj"
            Else
                Return text.Substring(0, 1).ToLower & text.Substring(1) & "Obj"
            End If
        End Function

        ''' <summary>
        ''' Inserts the index before the file extension. For example "report.xml" with "2" gives
        ''' "report2.xml". An empty path, or a path that FileInfo rejects, gives an empty string.
        ''' </summary>
        Public Function GetAltFilePath(ByVal path As String, ByVal index As String) As String
            If path <> "" Then
                Try
                    Dim Finfo As New FileInfo(path)
                    Return path.Replace(Finfo.Extension, index & Finfo.Extension)
                Catch
                    Return ""
                End Try
            Else
                Return ""
            End If
        End Function

#Region "Control Processing"
        Private Property ProcessedControlsCache() As Hashtable
            Get
                Return Me._ProcessedControlsCache
            End Get
            Set(ByVal value As Hashtable)
                Me._ProcessedControlsCache = value
            End Set
        End Property
        ''' <summary>
        ''' Names are keyed in invariant upper case, so "Button1" and "BUTTON1" count as the same
        ''' control. A blank name throws.
        ''' </summary>
        Public Function IsControlProcessed(ByVal name As String) As Boolean
            If name Is Nothing OrElse name.Trim = "" Then
                Throw New Exception("You need to pass a control name IsControlProcessed")
            End If

            Dim key As String = StringUtils.InvariantUCase(name)

            If (Me.ProcessedControlsCache.Contains(key)) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Adding a name that is already present is a no-op. The stored value keeps the spelling
        ''' from the first call.
        ''' </summary>
        Public Function AddProcessedControl(ByVal name As String) As Boolean
            If (Me.IsControlProcessed(name)) Then
                Return True
            End If
            Me.ProcessedControlsCache.Add(StringUtils.InvariantUCase(name), name)
            Return True
        End Function
        Public Function ClearProcessedControls() As Boolean
            Me.ProcessedControlsCache.Clear()
        End Function

#Region "Collected Controls"
        Private Property CollectedControlsCache() As Hashtable
            Get
                Return Me._CollectedControlsCache
            End Get
            Set(ByVal value As Hashtable)
                Me._CollectedControlsCache = value
            End Set
        End Property

        ''' <summary>
        ''' Same case-insensitive keying and blank-name rule as IsControlProcessed, applied to the
        ''' collected-controls cache.
        ''' </summary>
        Public Function IsControlCollected(ByVal name As String) As Boolean
            If name Is Nothing OrElse name.Trim = "" Then
                Throw New Exception("You need to pass a control name to IsControlCollected")
            End If

            Dim key As String = StringUtils.InvariantUCase(name)

            If (Me.CollectedControlsCache.Contains(key)) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function AddCollectedControl(ByVal name As String) As Boolean
            If (Me.IsControlCollected(name)) Then
                Return True
            End If
            Me.CollectedControlsCache.Add(StringUtils.InvariantUCase(name), name)
            Return True
        End Function

        Public Function ClearCollectedControls() As Boolean
            Me.CollectedControlsCache.Clear()
        End Function

        ''' <summary>
        ''' Joins the collected names with commas, using their original spelling. Hashtable
        ''' enumeration order is not insertion order, so callers should not depend on the sequence.
        ''' </summary>
        Public Function GetCollectedControls() As String
            Dim res As String = ""
            Dim msg As String
            For Each msg In Me._CollectedControlsCache.Values
                res &= "," & msg
            Next
            If res <> "" Then
                res = res.Substring(1)
            End If
            Return res
        End Function
#End Region
#End Region

        ''' <summary>
        ''' Component definitions come from CacheUtils, keyed by file path, so repeated generator
        ''' calls for the same page reuse one parsed definition.
        ''' </summary>
        Public Function GetCBF(ByVal cbfFile As String) As Cdf.ComponentDefinition
            Dim cbf As Cdf.ComponentDefinition = CacheUtils.GetComponentDefinition(cbfFile)
            Return cbf
        End Function

        ''' <summary>
        ''' Maps a layout or user-control path to its component file by replacing ".html" and
        ''' ".ascx" with ".xml". Nothing gives an empty string.
        ''' </summary>
        Public Function GetCBFFilePath(ByVal filePath As String) As String
            If filePath Is Nothing Then Return ""
            filePath = filePath.Replace(".html", ".xml").Replace(".ascx", ".xml")
            Return filePath
        End Function

        ''' <summary>
        ''' This helper and the option getters below return application options, with the fallback
        ''' shown used when the option is not set.
        ''' </summary>
        Public Function GetImagePercentSize() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("ThumbnailSize", "GeneralAppOptions/WebPageOptions/PopupImageControls", 20, False)
        End Function

        Public Function GenerateHandlersInLoad() As Boolean
            If AppInfoSettings.Current.GetOptionString("EventHandlersLocation", Nothing, "Load", False) = "Load" Then Return True
            Return False
        End Function

        Public Function GetPopupThreshold() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("DisplayPopupThreshold", "GeneralAppOptions/WebPageOptions/PopupTextControls", 100, False)
        End Function

        Private Function GetFieldMaxLength() As String
            Return AppInfoSettings.Current.GetOptionString("LimitTextOnPage", "GeneralAppOptions/TextControls", "100", False)
        End Function

        ''' <summary>
        ''' Chooses the mobile defaults when the option path contains "MobilePageOptions". The
        ''' overload without a path uses the block editor's current layout instead.
        ''' </summary>
        Public Function GetRTEDefault(ByVal param As String, ByVal gGenAppOptionPath As String) As String
            Dim forMobile As Boolean = False

            If gGenAppOptionPath.Contains("MobilePageOptions") Then
                forMobile = True
            End If

            Return ComponentDefinitionRoutines.getDefaultRTEValue(param, forMobile)
        End Function

        Public Function GetRTEDefault(ByVal param As String) As String

            Return ComponentDefinitionRoutines.getDefaultRTEValue(param, DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.IsMobileLayout)
        End Function

        Public Function RTEEnabled() As Boolean
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RichTextEditor) Then Return True
            Return False
        End Function

        Public Function GetMaxGenItems() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("MaximumListBoxSize", "GeneralAppOptions/WebPageOptions/PageControls", 0, False)
        End Function

        Public Function GetMinListItems() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("LargeListSelectorThreshold", "GeneralAppOptions/WebPageOptions/LargeListSelectorControls", 0, False)
        End Function

        Public Function GetExportThresholdValue() As Integer
            Return AppInfoSettings.Current.GetOptionInteger("ThresholdValue", "GeneralAppOptions/WebPageOptions/ExportThreshold", 0, False)
        End Function

        Public Function GetAutoTypeAheadSearch() As String
            Return AppInfoSettings.Current.GetOptionString("SearchFor", "GeneralAppOptions/SearchControls", "", False)
        End Function

        Public Function GetAutoTypeAheadDisplayFoundText() As String
            Return AppInfoSettings.Current.GetOptionString("DisplayMatchedText", "GeneralAppOptions/SearchControls", "", False)
        End Function

        Public Function GetAutoTypeAheadWordSeparators() As String
            Return AppInfoSettings.Current.GetOptionString("WordSeparationCharacters", "GeneralAppOptions/SearchControls", "", False)
        End Function

        ''' <summary>
        ''' Resolves the menu path against the application directory, with backslashes, and asks the
        ''' panel template for that path whether it is a multi-level menu. A blank path gives False.
        ''' </summary>
        Public Function IsMultiLevelMenuAvailable(ByVal menuFilePath As String) As Boolean
            If menuFilePath Is Nothing OrElse menuFilePath.Trim.Equals("") Then
                Return False
            End If
            menuFilePath = CombinePath(SharedUtils.GetApplicationDirectory(), menuFilePath).Replace("/", "\")
            Dim ptmp As PanelTemplate = PanelTemplateManager.GetTemplateByApplicationPath(menuFilePath)
            If ptmp.IsMultiLevelMenuPanel Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#End Region

#End Region

    End Class
End Namespace
