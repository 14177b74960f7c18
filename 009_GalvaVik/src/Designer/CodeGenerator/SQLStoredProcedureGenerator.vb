' Generates the T-SQL text of the SQL Server stored procedures for one table definition: insert,
' update, single and bulk delete, single-row get, paged list, drill-down on one expression, paged
' statistics, CSV export, a concurrency-value read and a conditional drop. The constructor stores
' the table definition and sets two server-version flags, from the table's connection and a
' project option; these flags later choose identity retrieval and whether some variables are
' nvarchar(max). Each Generate method walks the table's columns once or twice, collecting
' parameter lists, column lists and WHERE clauses in builders, then emits the procedure text in a
' fixed order. The methods share only the table definition and the flags, so after construction
' they can be called in any order. Many generated procedures build dynamic SQL run with EXECUTE,
' so table names and column lists are quote-doubled for string literals and long lists are split
' across several variables.
#Region "Imports statements"
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.AppInfoSettings

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports BaseClasses.Data.SqlProvider

#End Region

Namespace Designer.CodeGenerator

    ''' <summary>
    ''' An instance is bound to one table definition for its whole life, because _tableDef is
    ''' assigned only in the constructor; a different table needs a new generator. Every Generate
    ''' method returns the complete procedure text as one string, and the key-based ones return an
    ''' empty string when no key column is found.
    ''' </summary>
    Friend Class SQLStoredProcedureGenerator
        Implements IStoredProcedureGenerator

#Region "Fields"
        ''' <summary>
        ''' Table whose columns, keys, owner, alias, paging method and concurrency method drive
        ''' every generated procedure. Set once by the constructor and read everywhere through
        ''' TableDefinition.
        ''' </summary>
        Private _tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        Private is2000orGreater As Boolean = True
        ''' <summary>
        ''' Chooses nvarchar(max) over nvarchar(4000) in Getnvarchar2. It starts True and is changed
        ''' only by the connection probe; the compatibility option never touches it.
        ''' </summary>
        Private is2005orGreater As Boolean = True
#End Region

#Region "Properties"
        Friend ReadOnly Property TableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
            Get
                Return _tableDef
            End Get
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' The definition is stored as passed; although it is ByRef, the constructor never
        ''' reassigns it. The flags are then settled in a fixed order: first from the live
        ''' connection named by the definition, then overridden by the project option. Because the
        ''' option is read only inside the connection block, a table whose connection name is not
        ''' found keeps both flags at their True defaults and the option has no effect.
        ''' </summary>
        Friend Sub New(ByRef xmlDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition)
            _tableDef = xmlDef

            ' Get the connection to see whether we should generate SQL 2000 code.
            Dim connections As New DatabaseConnectionList()
            Dim dbConnection As BaseClasses.Configuration.DatabaseConnection
            If Not IsNothing(connections) Then
                ' The connection is looked up by the definition's ConnectionName; whether one
                ' comes back decides if the version probes and the option check run at all.
                dbConnection = connections.Item(_tableDef.ConnectionName)
            End If
            If Not IsNothing(dbConnection) Then
                ' Both probes ask the server behind the connection; their answers stand unless the
                ' option below overrides the 2000 flag.
                is2000orGreater = SchemaLookup.IsSql2000OrGreater(dbConnection)
                is2005orGreater = SchemaLookup.IsSql2005OrGreater(dbConnection)

                ' Check to see if the project setting forces SQL Server 7 compatibility mode.
                Dim spCompatibility As Object = _
                        AppInfoSettings.Current.GetOptionValue("SQLServerSPCompatibility", Nothing, _
                            GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                Dim compatibilityLevel As Double

                ' A missing or blank option leaves the probed values in place, so the connection
                ' decides.
                If IsNothing(spCompatibility) OrElse CStr(spCompatibility) = "" Then
                    ' Use connection def
                Else
                    ' Val reads the leading number of the option text: "7" gives 7 and "2000"
                    ' gives 2000, while text with no leading digits gives 0, which falls through
                    ' to Case Else and changes nothing.
                    compatibilityLevel = Val(spCompatibility)

                    ' Only 7 and 2000 override the probe: 7 makes Add procedures use @@IDENTITY,
                    ' 2000 makes them use SCOPE_IDENTITY(). Any other number, such as 2005, keeps
                    ' what the connection reported, and is2005orGreater is never adjusted by this
                    ' option.
                    Select Case compatibilityLevel
                        Case 7
                            is2000orGreater = False
                        Case 2000
                            is2000orGreater = True
                        Case Else
                            ' These values are set by the test connection, let it rule
                    End Select
                End If

            End If

        End Sub
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Fixed nvarchar(4000) type used for most parameters, most local variables and the cast of
        ''' checksum values, whatever the server version. Keeping checksum casts on this one type
        ''' matters: the values produced by Get and GetList are compared as text with the value
        ''' Update recomputes.
        ''' </summary>
        Private Function Getnvarchar() As String
            Return "nvarchar(4000)"
        End Function

        ''' <summary>
        ''' Type for the few locals that hold assembled query text (the select and where pieces of
        ''' the list and drill-down procedures). On 2005 or later nvarchar(max) lifts the
        ''' 4000-character limit for them; otherwise it falls back to the same nvarchar(4000) as
        ''' Getnvarchar.
        ''' </summary>
        Private Function Getnvarchar2() As String
            If is2005orGreater Then
                Return "nvarchar(max)"
            Else
                Return "nvarchar(4000)"
            End If
        End Function
#End Region

#Region "Methods"
        ''' <summary>
        ''' Emits a guard that drops procName only when sysobjects has a row with that object id and
        ''' a matching masked sysstat value, so the text can run before a CREATE PROCEDURE without
        ''' failing when the procedure does not exist yet. procName is placed unchanged both inside
        ''' the N'' literal and after drop procedure. The trailing space lets a caller append more
        ''' text directly.
        ''' </summary>
        Friend Function GenerateDrop(ByVal procName As String) As String
            Return "if exists (select * from sysobjects where id = object_id(N'" _
                    & procName & "') and sysstat & 0xf = 4) drop procedure " _
                    & procName & " "
        End Function

        ''' <summary>
        ''' The private interface members forward to the Friend methods with the same arguments, so
        ''' callers inside the assembly and callers through IStoredProcedureGenerator get identical
        ''' text.
        ''' </summary>
        Private Function _GenerateDrop(ByVal procName As String) As String Implements IStoredProcedureGenerator.GenerateDrop
            Return GenerateDrop(procName)
        End Function

        ''' <summary>
        ''' Returns Nothing, so SQL Server procedures from this generator carry no shared header
        ''' text and callers of the interface member must accept a null result.
        ''' </summary>
        Friend Function GenerateHeader() As String
            Return Nothing
        End Function

        Private Function _GenerateHeader() As String Implements IStoredProcedureGenerator.GenerateHeader
            Return GenerateHeader()
        End Function

        ''' <summary>
        ''' Builds the ...Add procedure. A first pass, run only for tables with a primary key,
        ''' builds the WHERE clause that finds the new row. The second pass builds the parameter
        ''' list, the INSERT column and value lists, code that computes generated keys before the
        ''' insert, and follow-up UPDATEs for columns with database defaults. The key clause must be
        ''' complete before the second pass because every default UPDATE copies it, and a key column
        ''' may come after a defaulted column in GetColumns order.
        ''' </summary>
        Friend Function GenerateAdd(ByVal signatureOnly As Boolean) As String
            ' Owner-qualified, encoded table name used in the emitted INSERT, the default UPDATEs
            ' and the leading comment; the other generators build the same name the same way.
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)

            Dim result As New System.Text.StringBuilder
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim i As Integer
            Dim params As New System.Text.StringBuilder
            Dim updateCols As String = ""
            Dim updateValues As String = ""
            Dim selectCols As New System.Text.StringBuilder
            Dim selectValues As New System.Text.StringBuilder
            Dim rowGuidCol As String = ""
            Dim rowGuidOutParams As String = ""
            Dim rowVersionSelect As String = ""
            Dim identitySelect As String = ""
            Dim setColList As New System.Text.StringBuilder
            Dim whereClause As New System.Text.StringBuilder
            Dim newSequentialId As Boolean = False
            Dim newVar As String = ""
            Dim newValue As String = ""
            Dim defaultFunctionCalls As New System.Text.StringBuilder

            ' Without a key this pass is skipped and whereClause stays empty; the default UPDATEs
            ' below also require a key, so such a table gets a plain INSERT only.
            If TableDefinition.HasPrimayKey() Then
                i = 0
                ' i counts every column, key or not, exactly as the second pass does, so
                ' GetSqlParameterName returns the same name for a column in both passes and the
                ' WHERE clause refers to parameters that are actually declared.
                For Each column In TableDefinition.GetColumns
                    Dim displayName As String = column.DisplayName
                    Dim forSQLName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                         displayName, AdapterMetaData.SQLAdapterType.SQLServer)
                    Dim sqlParam As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                            displayName, i, AdapterMetaData.SQLAdapterType.SQLServer)
                    Dim dbType As String = ConvertDbType(column.DatabaseType)
                    Dim dbDefault As String = column.DBDefaultValue
                    Dim isIdentity As Boolean = column.Identity
                    Dim isPrimaryKey As Boolean = column.PrimaryKey
                    Dim isNewGuidFunc As Integer
                    Dim isNewSequentialIdFunc As Integer
                    ' A key counts as server-generated when it is a uniqueidentifier whose default
                    ' mentions NEWID(), NEWSEQUENTIALID() or GENGUID(), or when any key default
                    ' mentions NEXT VALUE FOR; both are case-insensitive substring tests. The same
                    ' test is repeated in the second pass and in GenerateUpdate, and the copies
                    ' must stay in step or the _out parameter referenced here will not be
                    ' declared.
                    If isPrimaryKey AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbType) = "UNIQUEIDENTIFIER" _
                                AndAlso (Not IsNothing(dbDefault)) AndAlso _
                                (BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWID()") >= 0 Or _
                                 BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWSEQUENTIALID()") >= 0 Or _
                                 BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("GENGUID()") >= 0) Then
                        isNewGuidFunc = 1
                    Else
                        isNewGuidFunc = 0
                    End If
                    If isPrimaryKey AndAlso Not IsNothing(dbDefault) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEXT VALUE FOR") >= 0 Then
                        isNewSequentialIdFunc = 1
                    Else
                        isNewSequentialIdFunc = 0
                    End If
                    Dim isNewGuidSpecifedAsDefault As Boolean = isNewGuidFunc > 0
                    Dim isNewSequenceSpecifiedAsDefault As Boolean = isNewSequentialIdFunc > 0


                    If isPrimaryKey Then
                        If whereClause.Length > 0 Then
                            whereClause.Append(DBDeploymentTools.pFormat(0, " AND ", 0))
                        End If
                        ' Identity and server-generated keys are matched through their _out output
                        ' parameter, because their value is known only after the procedure
                        ' computes or reads it; other keys match their input parameter. For a
                        ' column whose parameter name is X, an identity key adds [col] = @p_X_out
                        ' and a plain key [col] = @p_X, joined by AND.
                        If isIdentity Or (isPrimaryKey And _
                                (isNewGuidSpecifedAsDefault Or isNewSequenceSpecifiedAsDefault)) Then
                            whereClause.Append(DBDeploymentTools.pFormat(0, forSQLName & " = @p_" & sqlParam & "_out", 0))
                        Else
                            whereClause.Append(DBDeploymentTools.pFormat(0, forSQLName & " = @p_" & sqlParam, 0))
                        End If
                    End If
                    i += 1
                Next
            End If
            ' Second pass: i restarts at 0 so every parameter name lines up with the one used in
            ' the first pass.
            i = 0
            For Each column In TableDefinition.GetColumns
                Dim displayName As String = column.DisplayName
                Dim forSQLName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                     displayName, AdapterMetaData.SQLAdapterType.SQLServer)
                Dim sqlParam As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                        displayName, i, AdapterMetaData.SQLAdapterType.SQLServer)
                Dim dbType As String = ConvertDbType(column.DatabaseType)
                Dim dbDefault As String = column.DBDefaultValue
                Dim dbLength As String = column.LengthSet
                Dim isIdentity As Boolean = column.Identity
                Dim isReadOnly As Boolean = column.ReadOnlyColumn
                Dim isPrimaryKey As Boolean = column.PrimaryKey
                Dim isNewGuidFunc As Integer
                Dim isNewSequentialIdFunc As Integer
                If isPrimaryKey AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbType) = "UNIQUEIDENTIFIER" _
                            AndAlso (Not IsNothing(dbDefault)) AndAlso _
                            (BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWID()") >= 0 Or _
                             BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWSEQUENTIALID()") >= 0 Or _
                             BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("GENGUID()") >= 0) Then
                    isNewGuidFunc = 1
                Else
                    isNewGuidFunc = 0
                End If
                If isPrimaryKey AndAlso Not IsNothing(dbDefault) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEXT VALUE FOR") >= 0 Then
                    isNewSequentialIdFunc = 1
                Else
                    isNewSequentialIdFunc = 0
                End If
                Dim isNewGuidSpecifedAsDefault As Boolean = isNewGuidFunc > 0
                Dim isNewSequenceSpecifiedAsDefault As Boolean = isNewSequentialIdFunc > 0

                ' Figure the information for the new Guid inside the function
                If isNewGuidSpecifedAsDefault Or (isNewSequenceSpecifiedAsDefault) Then
                    If BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWSEQUENTIALID()") >= 0 Then
                        newSequentialId = True
                        newVar = "@l_" & sqlParam
                        newValue = forSQLName
                        ' rowGuidOutParams and rowGuidCol are single strings, so if several key
                        ' columns qualify, the last one visited is the one that receives the
                        ' output parameter and the read-back statement.
                        rowGuidOutParams = "@p_" & sqlParam & "_out"
                        rowGuidCol = dbType
                    Else
                        newVar = "@p_" & sqlParam
                        ' The default expression is copied verbatim: a default of (newid()) yields
                        ' IF @p_X IS NULL followed by SET @p_X = (newid()), so a caller-supplied
                        ' value is kept and NULL is replaced with a fresh one.
                        defaultFunctionCalls.Append(DBDeploymentTools.pFormat(1, "IF " & newVar & " IS NULL", 1))
                        defaultFunctionCalls.Append(DBDeploymentTools.pFormat(2, "SET " & newVar & " = " & dbDefault, 1))
                        rowGuidOutParams = "@p_" & sqlParam & "_out"
                        rowGuidCol = dbType
                    End If
                ElseIf isIdentity Then
                    If isPrimaryKey Then
                        updateCols = "@p_" & sqlParam & "_out"
                        updateValues = dbType
                    End If
                End If
                Dim isAllowNul As Boolean = False
                ' Columns computed in the database are left out of the parameter and INSERT lists,
                ' unless they are server-generated keys, which still need an input parameter for
                ' the caller's value or NULL.
                If column.ComputedInDataBase And isNewGuidSpecifedAsDefault = False And (isNewSequenceSpecifiedAsDefault = False) Then
                    isAllowNul = True
                End If
                ' Read-only and computed columns get no parameter. Every other column becomes an
                ' @p_ parameter, whether or not it is inserted directly, because defaulted columns
                ' are applied later by UPDATE.
                If isReadOnly = False And isAllowNul = False Then
                    If params.Length > 0 Then
                        params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                    End If
                    params.Append(GetParameter("@p_", sqlParam, dbType, dbLength))

                    ' A column enters the INSERT lists when the table has no key, when it has no
                    ' default, or when it is a key or GUID-default key and no NEWSEQUENTIALID()
                    ' column has been seen so far. Non-key columns with defaults are omitted so
                    ' the database default applies first. newSequentialId is read as it stands at
                    ' this column; the NEWSEQUENTIALID() column itself has just set it, so that
                    ' column is omitted and its database default supplies the value captured by
                    ' OUTPUT.
                    If TableDefinition.HasPrimayKey() = False OrElse dbDefault.Length = 0 OrElse _
                            ((isPrimaryKey Or isNewGuidSpecifedAsDefault) And newSequentialId = False) Then
                        If selectCols.Length > 0 Then
                            selectCols.Append(DBDeploymentTools.pFormat(0, ",", 1))
                            selectValues.Append(DBDeploymentTools.pFormat(0, ",", 1))
                        End If
                        selectCols.Append(DBDeploymentTools.pFormat(3, forSQLName, 0))
                        selectValues.Append(DBDeploymentTools.pFormat(3, " @p_" & sqlParam, 0))
                    End If
                End If

                ' CREATE DEFAULT UPDATE STATEMENT FOR COLUMNS WITH A DEFAULT VALUE
                If TableDefinition.HasPrimayKey AndAlso dbDefault.Length > 0 AndAlso _
                    isPrimaryKey = False AndAlso isAllowNul = False Then
                    setColList.Append(DBDeploymentTools.pFormat(1, "IF @p_" & _
                        sqlParam & " IS NOT NULL", 1))

                    Dim retrieveSelectColumnsSql As String = ""
                    ' whereClause is empty only when no key column was seen, and then the UPDATE
                    ' is written without a WHERE.
                    If whereClause.Length <> 0 Then
                        retrieveSelectColumnsSql = " WHERE " & whereClause.ToString
                    End If

                    setColList.Append(DBDeploymentTools.pFormat(2, "UPDATE " & tableName & " SET " & forSQLName _
                        & " = @p_" & sqlParam & _
                        retrieveSelectColumnsSql, 2))
                End If

                i += 1
            Next

            ' The generated-key output parameter is appended after all input parameters and typed
            ' like the key column.
            If rowGuidOutParams.Length > 0 Then
                If params.Length > 0 Then
                    params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If
                params.Append(DBDeploymentTools.pFormat(1, rowGuidOutParams & " " & _
                   rowGuidCol & " output", 0))

                ' Add a row to the select to set the output to be the newid that we assigned
                If newSequentialId Then
                    rowVersionSelect = "SELECT " & rowGuidOutParams & " = id FROM " & newVar
                Else
                    rowVersionSelect = "SET " & rowGuidOutParams & " = " & newVar
                End If
            End If

            ' updateCols holds the identity key's output parameter, if any; it follows the GUID
            ' output parameter, so a table with both gets two trailing output parameters in that
            ' order.
            If updateCols.Length > 0 Then
                If params.Length > 0 Then
                    params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If
                params.Append(DBDeploymentTools.pFormat(1, updateCols & " " & _
                    updateValues & " output", 0))

                ' SCOPE_IDENTITY() returns the identity value created in the procedure's own
                ' scope, while @@IDENTITY returns the last one in the session, which can come from
                ' a trigger; the older form is emitted only when the probe or the compatibility
                ' option points to a server before 2000.
                If is2000orGreater Then
                    identitySelect = "SET " & updateCols & " = SCOPE_IDENTITY()"
                Else
                    identitySelect = "SET " & updateCols & " = @@IDENTITY"
                End If
            End If

            ' Emission order matters: the table variable must be declared before the INSERT that
            ' fills it, defaulted keys must be set before they are inserted, and output parameters
            ' must be assigned before the default UPDATEs whose WHERE clause matches on them.
            result.Append(DBDeploymentTools.pFormat(0, "-- Creates a new record in the " & tableName & " table.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Add", 1))
            result.Append(DBDeploymentTools.pFormat(0, params.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 1))

            ' The table variable is declared only for the NEWSEQUENTIALID() case, with a single
            ' uniqueidentifier column named id that the later SELECT reads.
            If newSequentialId Then
                result.Append(DBDeploymentTools.pFormat(1, "-- Set up a table variable to hold the OUTPUT result", 1))
                result.Append(DBDeploymentTools.pFormat(1, "-- This is because the column uses the newsequentialid() function", 1))
                result.Append(DBDeploymentTools.pFormat(0, "DECLARE " & newVar & " table(id uniqueidentifier);", 2))
            End If

            If defaultFunctionCalls.Length > 0 Then
                result.Append(DBDeploymentTools.pFormat(1, "-- Call default function here instead of having DB call it", 1))
                result.Append(DBDeploymentTools.pFormat(1, "-- so we will know the new value to return", 1))
                result.Append(DBDeploymentTools.pFormat(0, defaultFunctionCalls.ToString, 1))
            End If

            result.Append(DBDeploymentTools.pFormat(1, "INSERT", 1))
            result.Append(DBDeploymentTools.pFormat(1, "INTO " & tableName, 1))
            ' With no insertable column the statement becomes INSERT INTO table DEFAULT VALUES
            ' instead of column and value lists.
            If selectCols.Length > 0 Then
                result.Append(DBDeploymentTools.pFormat(2, "(", 1))
                result.Append(DBDeploymentTools.pFormat(0, selectCols.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(2, ")", 1))
                ' OUTPUT INSERTED has to sit between the column list and VALUES in T-SQL syntax,
                ' which is why it is emitted at this point of the INSERT.
                If newSequentialId Then
                    result.Append(DBDeploymentTools.pFormat(1, "OUTPUT INSERTED." & newValue & " INTO " & newVar, 1))
                End If
                result.Append(DBDeploymentTools.pFormat(1, "VALUES", 1))
                result.Append(DBDeploymentTools.pFormat(2, "(", 1))
                result.Append(DBDeploymentTools.pFormat(0, selectValues.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(2, ")", 2))
            Else
                result.Append(DBDeploymentTools.pFormat(1, "DEFAULT VALUES", 2))
            End If

            If rowVersionSelect.Length > 0 Then
                result.Append(DBDeploymentTools.pFormat(1, rowVersionSelect, 2))
            End If

            If identitySelect.Length > 0 Then
                result.Append(DBDeploymentTools.pFormat(1, identitySelect, 2))
            End If

            ' The default UPDATEs come last, after every output parameter they may reference has
            ' been set.
            If setColList.Length > 0 Then
                result.Append(DBDeploymentTools.pFormat(1, "-- Call UPDATE for fields that have database defaults", 1))
                result.Append(DBDeploymentTools.pFormat(0, setColList.ToString, 0))
            End If

            result.Append(DBDeploymentTools.pFormat(0, "END", 1))

            Return result.ToString
        End Function

        Private Function _GenerateAdd(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateAdd
            Return GenerateAdd(signatureOnly)
        End Function

        Friend Function GenerateDelete(ByVal signatureOnly As Boolean) As String
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim i As Integer
            Dim hasPK As Boolean = False
            Dim params As New System.Text.StringBuilder
            Dim whereClause As New System.Text.StringBuilder

            i = 0
            For Each column In TableDefinition.GetColumns
                Dim displayName As String = column.DisplayName
                Dim isPK As Boolean = column.PrimaryKey
                Dim sqlParam As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                        displayName, i, AdapterMetaData.SQLAdapterType.SQLServer)
                Dim dbType As String = ConvertDbType(column.DatabaseType)
                Dim dbLength As String = column.LengthSet

                If isPK Then
                    hasPK = True
                    If params.Length > 0 Then
                        params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                    End If
                    params.Append(GetParameter("@pk_", sqlParam, dbType, dbLength))

                    ' Key conditions after the first are placed on a new line prefixed with AND,
                    ' e.g. [A] = @pk_X followed by AND [B] = @pk_Y; the Delete parameters use the
                    ' @pk_ prefix throughout.
                    If whereClause.Length > 0 Then
                        whereClause.Append(DBDeploymentTools.pFormat(0, "", 1))
                        whereClause.Append(DBDeploymentTools.pFormat(1, "AND ", 0))
                    End If

                    whereClause.Append(DBDeploymentTools.pFormat(0, _
                        BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " = @pk_" & sqlParam, 0))

                End If

                i += 1
            Next

            If Not hasPK Then Return result.ToString

            result.Append(DBDeploymentTools.pFormat(0, "-- Deletes a record from the " & tableName & " table.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Delete", 1))
            result.Append(DBDeploymentTools.pFormat(1, params.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(1, "DELETE " & tableName, 1))
            result.Append(DBDeploymentTools.pFormat(1, "WHERE " & whereClause.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(0, "END", 1))

            Return result.ToString
        End Function

        Private Function _GenerateDelete(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDelete
            Return GenerateDelete(signatureOnly)
        End Function

        ''' <summary>
        ''' Builds the ...GetList procedure, which pages through the table with dynamic SQL. With a
        ''' primary key it numbers only the key values of the wanted rows and joins back to the
        ''' table for the full columns; without a key it copies every column into the numbered rows.
        ''' PagingMethod "RowNum" uses a ROW_NUMBER() common table expression; any other value uses
        ''' a table variable with an identity column filled by SELECT TOP. It throws when
        ''' ConcurrencyMethod names anything other than BinaryChecksum or None.
        ''' </summary>
        Friend Function GenerateGetList(ByVal signatureOnly As Boolean) As String

            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder(1024000) 'This should eliminate the need for the StringBuild to assign bigger buffer in run-time
            Dim retrieveSelectColumns As New System.Text.StringBuilder
            Dim updateNames As New System.Text.StringBuilder
            Dim updateValues As New System.Text.StringBuilder
            Dim retrieveWhereColumns As New System.Text.StringBuilder
            Dim selectParams As New System.Text.StringBuilder
            Dim selectColumnsWithoutAlias As New System.Text.StringBuilder
            Dim retrieveSelectColumnsWithAlias As New System.Text.StringBuilder
            Dim fkSelectColumnsWithoutAlias As New System.Text.StringBuilder
            Dim fkRetrieveSelectColumnsWithAlias As New System.Text.StringBuilder
            Dim retrieveSelectColumnsWithoutAlias As New System.Text.StringBuilder
            Dim checksumColumn As String = ""
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod
            Dim hasTimestampColumn As Boolean = False
            Dim doAllSelectParams As Boolean = False
            Dim columnDbType As String
            Dim dbTypeForSQL As SqlDbType
            Dim columnLengthSet As String
            Dim isPK As Boolean
            Dim columnName As String
            Dim tempTable As System.Text.StringBuilder
            Dim tempParamDeclaration As System.Text.StringBuilder
            Dim retrieveSelectColumnsWithoutAliasTmp As System.Text.StringBuilder

            ' One pass fills several parallel lists; which of them reach the output depends on
            ' doAllSelectParams, which any key column sets True.
            For Each column In TableDefinition.GetColumns
                columnName = column.DisplayName
                Dim forSQLName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        columnName, AdapterMetaData.SQLAdapterType.SQLServer)
                isPK = column.PrimaryKey
                columnDbType = ConvertDbType(column.DatabaseType)
                columnLengthSet = column.LengthSet
                dbTypeForSQL = BaseClasses.Data.DataTypes.DbTypeToSqlDbType(columnDbType)
                ' hasTimestampColumn is recomputed for every column, so it describes only the
                ' column being visited.
                hasTimestampColumn = (dbTypeForSQL = SqlDbType.Timestamp)

                ' Key columns feed the key-only lists: updateNames holds plain names for the table
                ' variable insert, retrieveSelectColumns holds their declarations with COLLATE
                ' when the column has a collation, retrieveSelectColumnsWithAlias holds
                ' alias-qualified keys for the default sort and the temp select, and
                ' retrieveWhereColumns joins the base table to the numbered page IS_ALIAS.
                If isPK = True Then
                    doAllSelectParams = True

                    If updateNames.Length > 0 Then
                        updateNames.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If

                    If updateValues.Length > 0 Then
                        updateValues.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If

                    If retrieveSelectColumns.Length > 0 Then
                        retrieveSelectColumns.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If

                    If retrieveSelectColumnsWithAlias.Length > 0 Then
                        retrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If

                    If retrieveWhereColumns.Length > 0 Then
                        retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, " AND ", 0))
                    End If

                    ' An empty prefix makes GetParameter write a bracketed column declaration such
                    ' as [Code] nvarchar(10), which is what the table variable definition needs,
                    ' rather than a parameter.
                    retrieveSelectColumns.Append(GetParameter("", BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier(columnName, AdapterMetaData.SQLAdapterType.SQLServer), _
                        columnDbType, columnLengthSet))
                    If Not IsNothing(column.Collation) AndAlso column.Collation.Length > 0 Then
                        retrieveSelectColumns.Append(" COLLATE ")
                        retrieveSelectColumns.Append(column.Collation)
                    End If

                    retrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(0, TableDefinition.TableAliasName & "." & forSQLName, 0))
                    updateNames.Append(DBDeploymentTools.pFormat(0, forSQLName, 0))

                    If hasTimestampColumn Then
                        updateValues.Append(GetParameter("", BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier(columnName, AdapterMetaData.SQLAdapterType.SQLServer), _
                            "varbinary", "8"))
                    Else
                        updateValues.Append(GetParameter("", BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier(columnName, AdapterMetaData.SQLAdapterType.SQLServer), _
                                    columnDbType, columnLengthSet))
                    End If

                    ' Example: alias T with keys A and B gives T.[A] = IS_ALIAS.[A] AND T.[B] =
                    ' IS_ALIAS.[B], the ON clause that brings the full row back for each numbered
                    ' key.
                    retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, TableDefinition.TableAliasName & "." & _
                            forSQLName & " = IS_ALIAS." & forSQLName, 0))

                End If

                ' Every column, key or not, goes into selectParams (plain names),
                ' fkSelectColumnsWithoutAlias (declarations with collation) and
                ' fkRetrieveSelectColumnsWithAlias (alias-qualified names); these serve the no-key
                ' path and the final select list.
                If selectParams.Length > 0 Then
                    selectParams.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If
                selectParams.Append(DBDeploymentTools.pFormat(IIf(selectParams.Length > 0, 3, 0), forSQLName, 0))

                If selectColumnsWithoutAlias.Length > 0 Then
                    selectColumnsWithoutAlias.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If
                If hasTimestampColumn Then
                    selectColumnsWithoutAlias.Append(GetParameter("", BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier(columnName, AdapterMetaData.SQLAdapterType.SQLServer), _
                        "varbinary", 8))
                Else
                    selectColumnsWithoutAlias.Append(GetParameter("", BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier(columnName, AdapterMetaData.SQLAdapterType.SQLServer), _
                        columnDbType, columnLengthSet))
                End If

                If fkSelectColumnsWithoutAlias.Length > 0 Then
                    fkSelectColumnsWithoutAlias.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If

                fkSelectColumnsWithoutAlias.Append(GetParameter("", _
                       BaseClasses.Data.SqlProvider.RDbAdapterUtils.CleanSQLIdentifier _
                            (columnName, AdapterMetaData.SQLAdapterType.SQLServer), columnDbType, columnLengthSet))

                If Not IsNothing(column.Collation) AndAlso column.Collation.Length > 0 Then
                    fkSelectColumnsWithoutAlias.Append(" COLLATE ")
                    fkSelectColumnsWithoutAlias.Append(column.Collation)
                End If

                If fkRetrieveSelectColumnsWithAlias.Length > 0 Then
                    fkRetrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(0, ",", 1))
                    fkRetrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(3, TableDefinition.TableAliasName & "." & forSQLName, 0))
                Else
                    fkRetrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(0, TableDefinition.TableAliasName & "." & forSQLName, 0))
                End If

                ' Only stored or identity columns enter the checksum list, the same rule
                ' GenerateGet and GenerateUpdate apply, so the checksum returned by the list
                ' matches the one Update recomputes over the same columns in the same order.
                If column.ComputedInDataBase = False Or column.Identity Then
                    If retrieveSelectColumnsWithoutAlias.Length > 0 Then
                        retrieveSelectColumnsWithoutAlias.Append(",")
                    End If
                    retrieveSelectColumnsWithoutAlias.Append(TableDefinition.TableAliasName & "." & forSQLName)
                End If

            Next

            ' CONCURRENCY 
            ' CHECK FOR A CONCURRENCY STRATEGY

            Dim hasConcCode As Boolean = True ' assume there is code

            If concurrencyMethod Is Nothing OrElse concurrencyMethod.Trim() = "" Then
                ' Nothing set, no code is specified
                hasConcCode = False
            ElseIf concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "None".ToLower(System.Globalization.CultureInfo.InvariantCulture) Then
                ' Value of none, no concurrency checking code with the update either
                hasConcCode = False
            End If


            ' SET UP CONCURRENCY CHECK

            If hasConcCode Then
                ' BinaryChecksum produces a checksum over the alias-qualified stored columns, cast
                ' to the shared nvarchar type and named IS_CHECKSUM_COLUMN_12345; any other
                ' non-empty, non-None method throws before any text is produced.
                Select Case concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    Case "BinaryChecksum".ToLower(System.Globalization.CultureInfo.InvariantCulture)
                        Dim checksumAsString As String = Getnvarchar()
                        checksumColumn = "CAST(BINARY_CHECKSUM(" _
                            & retrieveSelectColumnsWithoutAlias.ToString & ") AS " & checksumAsString & ") AS IS_CHECKSUM_COLUMN_12345"
                    Case Else
                        Dim msg As String = "DeployDB: Unsupported db concurrency method: {0}."
                        Dim msgText As String = String.Format(msg, concurrencyMethod)
                        Throw New Exception(msgText)
                End Select
                ' The checksum is appended to the all-columns list, which becomes the final select
                ' list when a key exists and the temp select list otherwise.
                fkRetrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(0, ",", 1))
                fkRetrieveSelectColumnsWithAlias.Append(DBDeploymentTools.pFormat(3, checksumColumn, 0))
            End If

            ' DETERMINE THE PAGING TYPE

            Dim pagingMethod As String
            ' With a key the numbered rows carry only key columns and the page is joined back to
            ' the table; without one they carry every column and the final query reads them
            ' straight from the table variable.
            If doAllSelectParams Then
                tempTable = updateNames
                tempParamDeclaration = retrieveSelectColumns
                retrieveSelectColumnsWithoutAliasTmp = retrieveSelectColumnsWithAlias
            Else
                tempTable = selectParams
                tempParamDeclaration = fkSelectColumnsWithoutAlias
                retrieveSelectColumnsWithoutAliasTmp = fkRetrieveSelectColumnsWithAlias
            End If
            Dim names As New ArrayList
            Dim selectNames As New ArrayList
            Dim selectValues2 As New ArrayList
            Dim values As New ArrayList

            pagingMethod = TableDefinition.PagingMethod
            ' Only the exact, case-sensitive value "RowNum" selects ROW_NUMBER() paging;
            ' everything else, including an empty value, uses the table variable.
            Dim isRowNum As Boolean = pagingMethod = "RowNum"

            ' Each list is split for storage in several nvarchar(4000) variables: the names
            ' argument receives the variable names and the returned list the matching text, in the
            ' same order, as the IndexOf lookups below rely on. EXECUTE accepts a concatenation of
            ' variables, so the dynamic statement can be longer than one variable holds.
            Dim tableParamList As ArrayList = DBDeploymentTools.SplitString(tempTable.ToString, 4000, "," & vbCrLf, vbCrLf, "@l_temp_cols", names)
            Dim tempColWithAlias As ArrayList = DBDeploymentTools.SplitString(retrieveSelectColumnsWithoutAliasTmp.ToString, 4000, "," & vbCrLf, vbCrLf, "@l_temp_colsWithAlias", selectNames)
            Dim selectParameterList As ArrayList = DBDeploymentTools.SplitString(fkRetrieveSelectColumnsWithAlias.ToString, 4000, "," & vbCrLf, vbCrLf, "@l_query_cols", selectValues2)
            Dim selectValueList As ArrayList = DBDeploymentTools.SplitString(selectParams.ToString, 4000, "," & vbCrLf, vbCrLf, "@l_query_cols", values)

            ' resultCols names the variables that carry the final select list: all alias-qualified
            ' columns plus any checksum when a key exists, the plain column names otherwise.
            Dim resultCols As ArrayList
            If doAllSelectParams Then
                resultCols = selectValues2
            Else
                resultCols = values
            End If

            result.Append(DBDeploymentTools.pFormat(0, "-- Returns a query resultset from table " & tableName, 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- given the search criteria and sorting condition.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- It will return a subset of the data based", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- on the current page number and batch size.  Table joins can", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- be performed if the join clause is specified.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- ", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- If the resultset is not empty, it will return:", 1))
            result.Append(DBDeploymentTools.pFormat(0, "--    1) The total number of rows which match the condition;", 1))
            result.Append(DBDeploymentTools.pFormat(0, "--    2) The resultset in the current page", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- If nothing matches the search condition, it will return:", 1))
            result.Append(DBDeploymentTools.pFormat(0, "--    1) count is 0 ;", 1))
            result.Append(DBDeploymentTools.pFormat(0, "--    2) empty resultset.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "GetList", 1))
            ' @p_join_str, @p_where_str and @p_sort_str are concatenated into the dynamic SQL as
            ' given; a null join or where becomes a single space, and a null sort falls back to
            ' key order or to a blank.
            result.Append(DBDeploymentTools.pFormat(2, "@p_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_page_number int,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_batch_size int", 1))
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_table " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_insert " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_select " & Getnvarchar2() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_from " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_final_sort " & Getnvarchar() & ",", 1))
            ' The chunk variables are declared between fixed locals; the list ends with
            ' @l_start_gen_row_num, which has no comma, so every chunk declaration can end with
            ' one.
            For Each item As String In names
                result.Append(DBDeploymentTools.pFormat(1, item & " " & Getnvarchar() & ",", 1))
            Next
            For Each item As String In selectNames
                result.Append(DBDeploymentTools.pFormat(1, item & " " & Getnvarchar() & ",", 1))
            Next
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_select " & Getnvarchar2() & ",", 1))
            If isRowNum Then
                result.Append(DBDeploymentTools.pFormat(1, "@l_query_select2 " & Getnvarchar2() & ",", 1))
                result.Append(DBDeploymentTools.pFormat(1, "@l_query_rownum " & Getnvarchar() & ",", 1))
            End If
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_from " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_where " & Getnvarchar2() & ",", 1))
            For Each item As String In resultCols
                result.Append(DBDeploymentTools.pFormat(1, item & " " & Getnvarchar() & ",", 1))
            Next
            result.Append(DBDeploymentTools.pFormat(1, "@l_from_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_count_query " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_end_gen_row_num integer,", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_start_gen_row_num integer", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT ON", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the from string as the base table", 1))
            ' Quotes in the table name are doubled because it is written inside a T-SQL string
            ' literal of the generated procedure; the same doubling is applied wherever generator
            ' text lands inside a literal.
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_from_str = '" & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & "'", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the join string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_join_str = @p_join_str", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_join_str is null", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_join_str = ' '", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the where string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_where_str = ' '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_where_str is not null", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_where_str = 'WHERE ' + @p_where_str", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the total count of rows the query will return", 1))
            ' The count runs when page > 0 and batch >= 0, the list only when batch > 0. Example:
            ' page 1 with batch 0 returns the count followed by the empty result set from the ELSE
            ' branch; page 0 returns only the empty set.
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_page_number > 0 and @p_batch_size >= 0", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_count_query = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'SELECT count(*) ' +", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'FROM ' + @l_from_str + ' ' + @l_join_str + ' ' +", 1))
            result.Append(DBDeploymentTools.pFormat(3, "@l_where_str + ' '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Run the count query", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_count_query)", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the list", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_page_number > 0 AND @p_batch_size > 0", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- If the caller did not pass a sort string, use a default value", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_sort_str IS NOT NULL", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_sort_str = 'ORDER BY ' + @p_sort_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "ELSE", 1))

            ' With a key the default order is the alias-qualified key list ascending, e.g. ORDER
            ' BY T.[A],T.[B] asc; without a key the default sort is a single space, so no ORDER BY
            ' is applied.
            If doAllSelectParams Then
                result.Append(DBDeploymentTools.pFormat(3, "SET @l_sort_str = N'ORDER BY " & retrieveSelectColumnsWithAlias.ToString.Replace("'", "''") & " asc '", 2))
            Else
                result.Append(DBDeploymentTools.pFormat(3, "SET @l_sort_str = ' '", 2))
            End If
            result.Append(DBDeploymentTools.pFormat(2, "-- Calculate the rows to be included in the list", 1))
            ' Rows are numbered from 1. Example: page 3 with batch 10 gives an end of 30 and a
            ' start of 30 - 9 = 21.
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_end_gen_row_num = @p_page_number * @p_batch_size;", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_start_gen_row_num = @l_end_gen_row_num - (@p_batch_size-1);", 2))

            ' Table-variable paging: the variable is declared inside the dynamic text, and a table
            ' variable exists only in the batch that declares it, so declaring, filling and
            ' reading it must all happen in the one EXECUTE assembled below.
            If isRowNum = False Then
                result.Append(DBDeploymentTools.pFormat(2, "-- Create a table variable to keep row numbering", 1))
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_table = 'DECLARE @IS_TEMP_T_GETLIST TABLE", 1))
                result.Append(DBDeploymentTools.pFormat(2, "(", 1))
                result.Append(DBDeploymentTools.pFormat(2, "IS_ROWNUM_COL int identity(1,1),", 1))
                result.Append(DBDeploymentTools.pFormat(3, tempParamDeclaration.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(2, "); '", 2))
                result.Append(DBDeploymentTools.pFormat(2, "-- Copy column data into table variable", 1))
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_insert = ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "'INSERT INTO @IS_TEMP_T_GETLIST ('", 1))
                ' Each chunk variable receives its piece of the insert column list as an N''
                ' literal with quotes doubled; the pieces are concatenated in list order at
                ' EXECUTE time.
                For Each item As String In names
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ", 1))
                    Dim value As String = tableParamList(names.IndexOf(item))
                    result.Append(DBDeploymentTools.pFormat(3, "N'" & value.Replace("'", "''") & "'", 1))
                Next
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_select = ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "') ' + ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "'SELECT ' + ", 1))
                ' TOP end copies only the rows up to the last one on the requested page, and the
                ' later filter IS_ROWNUM_COL >= start drops the earlier pages. Example: page 3
                ' with batch 10 copies 30 rows and returns rows 21 to 30.
                result.Append(DBDeploymentTools.pFormat(3, "'TOP ' + convert(varchar, @l_end_gen_row_num) + ' '", 1))
                For Each item As String In selectNames
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ", 1))
                    Dim value As String = tempColWithAlias(selectNames.IndexOf(item))
                    result.Append(DBDeploymentTools.pFormat(3, "N'" & value.Replace("'", "''") & "'", 1))
                Next
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_from = ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "' FROM ' + @l_from_str + ' ' + @l_join_str + ' ' + ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "@l_where_str + ' ' + ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "@l_sort_str", 2))
            End If

            result.Append(DBDeploymentTools.pFormat(2, "-- Construct the main query", 1))
            ' RowNum paging wraps the select in WITH <alias> AS ( SELECT ROW_NUMBER() OVER(sort)
            ' AS IS_ROWNUM_COL, ... ) and then selects from that expression by row number range;
            ' reusing the table alias lets the outer SELECT * FROM <alias> read it.
            If isRowNum Then
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = 'WITH " & TableDefinition.TableAliasName & " AS ( SELECT  '", 1))
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_rownum = 'ROW_NUMBER() OVER(' + @l_sort_str + ') AS IS_ROWNUM_COL,'", 1))
            Else
                result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = 'SELECT '", 1))
            End If

            ' With a key, the chunk variables hold the alias-qualified full column list, each
            ' piece ending with a space so adjacent pieces do not run together.
            If doAllSelectParams Then
                For Each item As String In resultCols
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ", 1))
                    Dim value As String = selectParameterList(resultCols.IndexOf(item))
                    result.Append(DBDeploymentTools.pFormat(3, "N'" & value.Replace("'", "''") & " '", 1))
                Next

                If isRowNum Then
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = 'FROM ' + @l_from_str + ' ' + @l_join_str + ' ' + @l_where_str + ') '", 1))

                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select2 = 'SELECT * FROM " & _
                                             TableDefinition.TableAliasName & " '", 1))

                    ' BETWEEN start AND end keeps exactly one page. Example: page 2 with batch 25
                    ' keeps rows 26 to 50.
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_where = 'WHERE IS_ROWNUM_COL BETWEEN ' + convert(varchar, @l_start_gen_row_num) + ' AND ' + convert(varchar, @l_end_gen_row_num) +  ';'", 2))
                Else
                    ' Non-RowNum key paging: the numbered key page, aliased IS_ALIAS, is
                    ' left-joined to the base table on the key columns, bringing back all columns
                    ' and any checksum, and ordered by IS_ROWNUM_COL so the caller's sort survives
                    ' the join.
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
                    result.Append(DBDeploymentTools.pFormat(3, "'FROM ( ' +", 1))
                    result.Append(DBDeploymentTools.pFormat(4, "N'SELECT TOP 100 PERCENT IS_ROWNUM_COL, " & updateNames.ToString.Replace("'", "''") & " from @IS_TEMP_T_GETLIST ' +", 1))
                    result.Append(DBDeploymentTools.pFormat(4, "'WHERE IS_ROWNUM_COL >= '+ convert(varchar, @l_start_gen_row_num) + ", 1))
                    result.Append(DBDeploymentTools.pFormat(4, "') IS_ALIAS LEFT JOIN ' +", 1))
                    result.Append(DBDeploymentTools.pFormat(4, "@l_from_str + ' ';", 2))
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_where = ", 1))
                    result.Append(DBDeploymentTools.pFormat(3, "N'ON " & retrieveWhereColumns.ToString.Replace("'", "''") & " ' ", 2))

                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_final_sort = 'ORDER BY IS_ROWNUM_COL Asc '", 2))
                End If
            Else
                ' Without a key the page is read directly from the table variable, so the join and
                ' ON clause are replaced by a bare row number filter and a blank where.
                For Each item As String In resultCols
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ", 1))
                    Dim value As String
                    value = selectValueList(resultCols.IndexOf(item))
                    If isRowNum Then
                        value = selectParameterList(resultCols.IndexOf(item))
                    End If
                    result.Append(DBDeploymentTools.pFormat(3, "N'" & value.Replace("'", "''") & "'", 2))
                Next
                If isRowNum Then
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = 'FROM ' + @l_from_str + ' ' + @l_join_str + + ' ' + @l_where_str + ') '", 1))

                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select2 = 'SELECT * FROM " & _
                                            TableDefinition.TableAliasName & " '", 1))

                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_where = 'WHERE IS_ROWNUM_COL BETWEEN ' + convert(varchar, @l_start_gen_row_num) + ' AND ' + convert(varchar, @l_end_gen_row_num) +  ';'", 2))
                Else
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
                    result.Append(DBDeploymentTools.pFormat(3, "'FROM @IS_TEMP_T_GETLIST ' +", 1))
                    result.Append(DBDeploymentTools.pFormat(3, "'WHERE IS_ROWNUM_COL >= '+ convert(varchar, @l_start_gen_row_num) ", 2))
                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_where = ' '", 2))

                    result.Append(DBDeploymentTools.pFormat(2, "SET @l_final_sort = 'ORDER BY IS_ROWNUM_COL Asc '", 2))
                End If
            End If
            result.Append(DBDeploymentTools.pFormat(2, "-- Run the query", 1))
            ' The final EXECUTE concatenates the pieces in the order their text was written for.
            ' RowNum: select prefix, row number expression, column chunks, FROM, outer select and
            ' range filter. Otherwise: table declaration, insert, insert columns, temp select,
            ' temp columns, temp FROM, then main select, column chunks, FROM or join, ON or blank,
            ' and the row number sort.
            If isRowNum Then
                result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_query_select + @l_query_rownum + " & _
                    Join(CType(resultCols.ToArray(GetType(System.String)), String()), " + ") & " + @l_query_from + @l_query_select2 + @l_query_where)", 2))
            Else
                result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_temp_table + @l_temp_insert + " & _
                    Join(CType(names.ToArray(GetType(System.String)), String()), " + ") _
                    & " + @l_temp_select + " & Join(CType(selectNames.ToArray(GetType(System.String)), String()), " + ") _
                    & " + @l_temp_from + '; ' + @l_query_select + " & _
                    Join(CType(resultCols.ToArray(GetType(System.String)), String()), " + ") & " + @l_query_from + @l_query_where + @l_final_sort)", 2))
            End If
            result.Append(DBDeploymentTools.pFormat(1, "END", 1))
            ' Invalid page or batch values still return a result with the normal column list but
            ' no rows, through WHERE 1=2.
            result.Append(DBDeploymentTools.pFormat(1, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- If page number and batch size are not valid numbers return an empty result set", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = 'SELECT '", 1))

            For Each item As String In resultCols
                result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ", 1))
                Dim value As String
                value = selectParameterList(resultCols.IndexOf(item))
                result.Append(DBDeploymentTools.pFormat(3, "N'" & value.Replace("'", "''") & "'", 1))
            Next

            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "' FROM " & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & " ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'WHERE 1=2;'", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_query_select + " & Join(CType(resultCols.ToArray(GetType(System.String)), String()), " + ") _
                & " + @l_query_from);", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 2))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT OFF", 2))
            result.Append(DBDeploymentTools.pFormat(0, "END", 1))
            Return result.ToString
        End Function

        Private Function _GenerateGetList(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGetList
            Return GenerateGetList(signatureOnly)
        End Function

        Friend Function GenerateDeleteList(ByVal signatureOnly As Boolean) As String
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        TableDefinition.Owner, _
                        TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                        AdapterMetaData.SQLAdapterType.SQLServer)

            Dim result As New System.Text.StringBuilder

            'Generate comment for this code
            result.Append(DBDeploymentTools.pFormat(0, "-- Deletes a set of rows from the " & tableName & " table", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- that match the specified search criteria.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- Returns the number of rows deleted as an output parameter.", 1))

            'Generate code for DeleteRecords Stored procedure signature
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "DeleteRecords", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_num_deleted int OUTPUT", 1))

            'Generate code for DeleteRecords Stored procedure parameter definitions and procedure body
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_str " & Getnvarchar() & "", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Initialize the where string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_where_str = ' '", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_where_str IS NOT NULL", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_where_str = ' WHERE ' + @p_where_str;", 2))
            result.Append(DBDeploymentTools.pFormat(1, "SET @p_num_deleted = 0;", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the query string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_query_str =", 1))
            ' DELETE <table> FROM <table> <alias> lets the caller's condition refer to the table
            ' alias. The FROM literal ends right after the alias with no space, which is why
            ' @l_where_str starts with ' WHERE ' including its leading space.
            result.Append(DBDeploymentTools.pFormat(2, "'DELETE " & tableName.Replace("'", "''") & " ' +", 1))
            result.Append(DBDeploymentTools.pFormat(2, "'FROM " & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & "' +", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_where_str + ' ';", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Run the query", 1))
            result.Append(DBDeploymentTools.pFormat(1, "EXECUTE (@l_query_str)", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Return the number of rows affected to the output parameter", 1))
            ' @@ROWCOUNT is read immediately after EXECUTE so it reflects the dynamic DELETE; any
            ' statement placed in between would change it.
            result.Append(DBDeploymentTools.pFormat(1, "SELECT @p_num_deleted = @@ROWCOUNT", 2))
            result.Append(DBDeploymentTools.pFormat(0, "END", 1))

            Return result.ToString

        End Function

        Private Function _GenerateDeleteList(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDeleteList
            Return GenerateDeleteList(signatureOnly)
        End Function

        Friend Function GenerateDrillDown(ByVal signatureOnly As Boolean) As String
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                           TableDefinition.Owner, _
                           TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                           AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder(1024000) 'this should eliminate the need assign bigger buffer for the StringBuffer in run-time
            Dim selectParams As New ArrayList
            Dim paramValueList As New ArrayList
            Dim paramsList As New ArrayList
            Dim paramName As String

            result.Append(DBDeploymentTools.pFormat(0, "-- This stored procedure will return query result based on ", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- the passed in select, search and ORDER BY clauses.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "DrillDown", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_select_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_is_distinct int,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_select_str_b " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_page_number int,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_batch_size int", 1))
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_create_temp " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_insert " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_select " & Getnvarchar2() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_from " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_final_sort " & Getnvarchar() & ",", 1))
            For Each paramName In selectParams
                result.Append(DBDeploymentTools.pFormat(1, paramName & " " & Getnvarchar() & ",", 1))
            Next
            For Each paramName In paramValueList
                result.Append(DBDeploymentTools.pFormat(1, paramName & " " & Getnvarchar() & ",", 1))
            Next
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_select " & Getnvarchar2() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_from " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_query_where " & Getnvarchar2() & ",", 1))
            For Each paramName In paramsList
                result.Append(DBDeploymentTools.pFormat(1, paramName & " " & Getnvarchar() & ",", 1))
            Next
            result.Append(DBDeploymentTools.pFormat(1, "@l_from_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_count_query " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_end_gen_row_num integer,", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_start_gen_row_num integer,", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_select_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_insert_to_temp " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_name nvarchar(200),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_type nvarchar(20),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_precision nvarchar(10),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_scale nvarchar(10),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_char_max nvarchar(10),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_type_query nvarchar(500),", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_temp_col_type_query_params nvarchar(200)", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT ON", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Extract the select column.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col = @p_select_str_b", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- Get the select column name without alias", 1))
            ' PATINDEX returns 0 when there is no dot, so the whole text is kept. Example:
            ' T.[Name] gives [Name], and removing the brackets gives Name for the type lookup.
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_select_str = SUBSTRING(@l_temp_col, PATINDEX('%.%', @l_temp_col) + 1, LEN(@l_temp_col))", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Get the select column name without brackets", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_name = REPLACE(REPLACE(@l_select_str, '[', ''), ']', '')", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Run a query to get the select column type", 1))
            ' The lookup matches the unqualified table name and the column name; sp_executesql
            ' output parameters carry the data type, precision, scale and maximum length back into
            ' the local variables.
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_type_query = N'SELECT @data_type_out = DATA_TYPE, @precision_out = NUMERIC_PRECISION, @scale_out = NUMERIC_SCALE, @max_out = CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=''" & TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName).Replace("'", "''") & "'' and COLUMN_NAME = ' + '''' + @l_temp_col_name + ''''", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_type_query_params = N'@data_type_out varchar(20) OUTPUT, @precision_out varchar(10) OUTPUT, @scale_out varchar(10) OUTPUT, @max_out varchar(10) OUTPUT'", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE sp_executesql", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query_params,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@data_type_out = @l_temp_col_type OUTPUT,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@precision_out = @l_temp_col_precision OUTPUT,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@scale_out = @l_temp_col_scale OUTPUT,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@max_out = @l_temp_col_char_max OUTPUT", 2))
            ' The type text is rebuilt for the declaration. Examples: decimal with precision 10
            ' and scale 2 becomes decimal(10,2); nvarchar with maximum length -1, as
            ' INFORMATION_SCHEMA reports max types, becomes nvarchar(max); nvarchar with length 50
            ' becomes nvarchar(50).
            result.Append(DBDeploymentTools.pFormat(2, "IF @l_temp_col_type = 'numeric' OR @l_temp_col_type = 'decimal'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_temp_col_type = @l_temp_col_type + '(' + @l_temp_col_precision + ',' + @l_temp_col_scale + ')'", 2))
            result.Append(DBDeploymentTools.pFormat(2, "IF (@l_temp_col_type = 'varchar' OR @l_temp_col_type = 'nvarchar' OR @l_temp_col_type = 'varbinary') AND @l_temp_col_char_max = '-1'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_temp_col_type = @l_temp_col_type + '(max)'", 2))
            result.Append(DBDeploymentTools.pFormat(2, "IF (@l_temp_col_type = 'char' OR @l_temp_col_type = 'nchar' OR @l_temp_col_type = 'varchar' OR @l_temp_col_type = 'nvarchar') AND @l_temp_col_char_max != '-1'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_temp_col_type = @l_temp_col_type + '(' + @l_temp_col_char_max + ')'", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the from string as the base table.", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_from_str = '" & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & "'", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the join string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_join_str = @p_join_str", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_join_str is null", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_join_str = ' '", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Set up the where string", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET @l_where_str = ' '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_where_str is not null", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_where_str = 'WHERE ' + @p_where_str", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the total count of rows the query will return", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_page_number > 0 and @p_batch_size >= 0", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            ' The non-distinct count counts every joined and filtered row; the distinct form
            ' counts distinct values of the expression, and its extra constant column __One does
            ' not change that count.
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_is_distinct = 0", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_count_query = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT count(*) FROM ( SELECT ' + @p_select_str + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "' As __Two FROM ' + @l_from_str + ' ' + @l_join_str + ' ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_where_str + ' ) countAlias'", 2))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_count_query = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT COUNT(*) FROM ( SELECT DISTINCT ' + @p_select_str + ' As __Two, 1 As __One  ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'FROM ' + @l_from_str + ' ' + @l_join_str + ' ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_where_str + ' ) pass1 '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 2))
            ' When page or batch is invalid the count text becomes a single space, so the count is
            ' neither built nor returned.
            result.Append(DBDeploymentTools.pFormat(1, "ELSE", 2))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_count_query = ' '", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the list", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @p_page_number > 0 AND @p_batch_size > 0", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- If the caller did not pass a sort string, use a default value", 1))
            ' A null or blank sort becomes ORDER BY 1, the first select column, so TOP always
            ' works against a defined order.
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_sort_str IS NULL OR LTRIM(RTRIM(@p_sort_str)) = ''", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_sort_str = 'ORDER BY 1 '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_sort_str = 'ORDER BY ' + @p_sort_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- Calculate the rows to be included in the list", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_end_gen_row_num = @p_page_number * @p_batch_size;", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_start_gen_row_num = @l_end_gen_row_num - (@p_batch_size-1);", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Create a table variable to keep row numbering", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_create_temp = 'DECLARE @IS_TEMP_T_GETLIST TABLE", 1))
            result.Append(DBDeploymentTools.pFormat(3, "(", 1))
            result.Append(DBDeploymentTools.pFormat(3, "IS_ROWNUM_COL int identity(1,1), ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "' __Two ' + @l_temp_col_type  +", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'); '", 2))

            result.Append(DBDeploymentTools.pFormat(2, "-- Copy column data into the table variable", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_insert = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'INSERT INTO @IS_TEMP_T_GETLIST ( __Two ) ' ", 1))
            ' Plain SELECT or SELECT DISTINCT with TOP covers most cases. With DISTINCT and an
            ' explicit sort, ORDER BY items must appear in the select list, so the expression is
            ' selected as __ReturnCol next to @p_select_str_b inside a derived table, and only
            ' __ReturnCol reaches the insert.
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_is_distinct = 0 OR @p_sort_str IS NULL OR LTRIM(RTRIM(@p_sort_str)) = ''", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(3, "IF @p_is_distinct = 0", 1))
            result.Append(DBDeploymentTools.pFormat(3, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SET @l_temp_select = ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'SELECT '", 1))
            result.Append(DBDeploymentTools.pFormat(3, "END", 1))
            result.Append(DBDeploymentTools.pFormat(3, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(3, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SET @l_temp_select = ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'SELECT DISTINCT '", 1))
            result.Append(DBDeploymentTools.pFormat(3, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_select = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "@l_temp_select + ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'TOP ' + convert(varchar, @l_end_gen_row_num) + ' ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "@p_select_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(4, "-- Need to construct query differently when sorting by expanded DFKA, ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "-- So get the TOP DISTINCT values after selecting, joining, and sorting ALL the values ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SET @l_temp_select = ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'SELECT __ReturnCol FROM ( ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'SELECT ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'DISTINCT ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "'TOP ' + convert(varchar, @l_end_gen_row_num) + ' ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "@p_select_str + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "' As __ReturnCol, ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "@p_select_str_b", 1))
            result.Append(DBDeploymentTools.pFormat(4, "-- Close and alias the outer FROM clause after the inner ORDER BY clause ", 1))
            ' The EXECUTE places @l_sort_str after the where string, so appending ' ) pass1 '
            ' closes the derived table right after its inner ORDER BY and gives it the alias the
            ' outer SELECT needs.
            result.Append(DBDeploymentTools.pFormat(4, "SET @l_sort_str = ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "@l_sort_str + ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "' ) pass1 '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_from = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "' FROM ' + @l_from_str + ' ' + @l_join_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- Construct the main query", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = 'SELECT '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'FROM @IS_TEMP_T_GETLIST ' +", 1))
            ' AppendFormat fills {0} with the table alias, in brackets, as the alias of the table
            ' variable in the page query.
            result.AppendFormat(DBDeploymentTools.pFormat(3, "'AS [{0}]' +", 1), TableDefinition.TableAliasName)
            result.Append(DBDeploymentTools.pFormat(3, "' WHERE IS_ROWNUM_COL >= '+ convert(varchar, @l_start_gen_row_num) ", 2))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_where = ' '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_final_sort = 'ORDER BY IS_ROWNUM_COL Asc '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Run all the queries as a batch so the temp tables won't lose scope", 1))
            ' Result sets come back in text order: the count first, then the page ordered by
            ' IS_ROWNUM_COL. Example: page 2 with batch 25 inserts the TOP 50 values and returns
            ' rows 26 to 50.
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_count_query + '     ' + @l_create_temp + '     ' + @l_temp_insert + @l_temp_select + @l_temp_from + ' ' + @l_where_str + ' ' + @l_sort_str + '     ' + @l_query_select + ' __Two ' + @l_query_from + @l_query_where + @l_final_sort)", 2))
            result.Append(DBDeploymentTools.pFormat(1, "END", 1))
            result.Append(DBDeploymentTools.pFormat(1, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- If page number and batch size are not valid numbers return the empty result set", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = 'SELECT '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
            ' The invalid-input branch still runs the caller's expression against the base table
            ' with WHERE 1=2, so the result has the expression's column but no rows.
            result.Append(DBDeploymentTools.pFormat(3, "' FROM " & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & " ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(3, "'WHERE 1=2;'", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_query_select + @p_select_str + @l_query_from);", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 2))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT OFF", 2))
            result.Append(DBDeploymentTools.pFormat(0, "END", 1))
            Return result.ToString
        End Function

        Private Function _GenerateDrillDown(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateDrillDown
            Return GenerateDrillDown(signatureOnly)
        End Function

        Friend Function GenerateGet(ByVal signatureOnly As Boolean) As String

            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim i As Integer
            Dim hasPK As Boolean = False
            Dim parameters As New System.Text.StringBuilder
            Dim retrieveSelectColumns As New System.Text.StringBuilder
            Dim retrieveSelectColumnsWithoutAlias As New System.Text.StringBuilder
            Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod
            Dim retrieveWhereColumns As New System.Text.StringBuilder
            Dim checksumColumn As String = ""

            i = 0
            For Each column In TableDefinition.GetColumns
                Dim displayName As String = column.DisplayName
                Dim isPK As Boolean = column.PrimaryKey
                Dim dbType As String = ConvertDbType(column.DatabaseType)
                Dim dbLength As String = column.LengthSet
                Dim sqlParam As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                    displayName, i, AdapterMetaData.SQLAdapterType.SQLServer)

                If isPK = True Then
                    hasPK = True
                    If parameters.Length > 0 Then
                        parameters.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If
                    parameters.Append(GetParameter("@pk_", sqlParam, dbType, dbLength))

                    If retrieveWhereColumns.Length > 0 Then
                        retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, " and ", 0))
                    End If
                    retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " =@pk_" & sqlParam, 0))
                End If

                If retrieveSelectColumns.Length > 0 Then
                    retrieveSelectColumns.Append(DBDeploymentTools.pFormat(0, ",", 1))
                End If
                retrieveSelectColumns.Append(DBDeploymentTools.pFormat(2, BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                    displayName, AdapterMetaData.SQLAdapterType.SQLServer), 0))
                ' Stored and identity columns form the checksum list, in GetColumns order;
                ' GenerateUpdate builds its list with the same rule so the two checksums compare
                ' equal for an unchanged row.
                If column.ComputedInDataBase = False Or column.Identity Then
                    If retrieveSelectColumnsWithoutAlias.Length > 0 Then
                        retrieveSelectColumnsWithoutAlias.Append(",")
                    End If
                    retrieveSelectColumnsWithoutAlias.Append(BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        displayName, AdapterMetaData.SQLAdapterType.SQLServer))
                End If

                i += 1
            Next

            If hasPK = False Then Return result.ToString

            Dim hasConcCode As Boolean = True ' assume there is code

            If concurrencyMethod Is Nothing OrElse concurrencyMethod.Trim() = "" Then
                ' Nothing set, no code is specified
                hasConcCode = False
            ElseIf concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "None".ToLower(System.Globalization.CultureInfo.InvariantCulture) Then
                ' Value of none, no concurrency checking code with the update either
                hasConcCode = False
            End If

            If hasConcCode Then
                Select Case concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    Case "BinaryChecksum".ToLower(System.Globalization.CultureInfo.InvariantCulture)
                        Dim checksumAsString As String = Getnvarchar()
                        ' The checksum is BINARY_CHECKSUM over those columns, cast to the shared
                        ' nvarchar type and returned as IS_CHECKSUM_COLUMN_12345; Update compares
                        ' its @p_prevConValue with the same expression over the same columns.
                        checksumColumn = "CAST(BINARY_CHECKSUM(" _
                            & retrieveSelectColumnsWithoutAlias.ToString & ") AS " & checksumAsString & ") AS IS_CHECKSUM_COLUMN_12345"
                    Case Else
                        Dim msg As String = "DeployDB: Unsupported db concurrency method: {0}."
                        Dim msgText As String = String.Format(msg, concurrencyMethod)
                        Throw New Exception(msgText)
                End Select
                retrieveSelectColumns.Append(DBDeploymentTools.pFormat(0, ",", 1))
                retrieveSelectColumns.Append(DBDeploymentTools.pFormat(2, checksumColumn, 0))
            End If

            result.Append(DBDeploymentTools.pFormat(0, "-- Returns a specific record from the " & tableName & " table.", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Get", 1))
            result.Append(DBDeploymentTools.pFormat(1, parameters.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
            result.Append(DBDeploymentTools.pFormat(1, "@l_count int", 1))
            result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 2))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT ON", 1))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the rowcount first and make sure ", 1))
            result.Append(DBDeploymentTools.pFormat(1, "-- only one row is returned", 1))
            ' Counting first lets the procedure raise separate errors for no matching row and for
            ' more than one before any data is returned.
            result.Append(DBDeploymentTools.pFormat(1, "SELECT @l_count = count(*) ", 1))
            result.Append(DBDeploymentTools.pFormat(1, "FROM " & tableName, 1))
            result.Append(DBDeploymentTools.pFormat(1, "WHERE " & retrieveWhereColumns.ToString, 2))
            result.Append(DBDeploymentTools.pFormat(1, "IF @l_count = 0", 1))
            result.Append(DBDeploymentTools.pFormat(2, "RAISERROR ('The record no longer exists.', 16, 1)", 1))
            result.Append(DBDeploymentTools.pFormat(1, "IF @l_count > 1", 1))
            result.Append(DBDeploymentTools.pFormat(2, "RAISERROR ('duplicate object instances.', 16, 1)", 2))
            result.Append(DBDeploymentTools.pFormat(1, "-- Get the row from the query.  Checksum value will be", 1))
            result.Append(DBDeploymentTools.pFormat(1, "-- returned along the row data to support concurrency.", 1))
            result.Append(DBDeploymentTools.pFormat(1, "SELECT ", 1))
            result.Append(DBDeploymentTools.pFormat(0, retrieveSelectColumns.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(1, "FROM " & tableName, 1))
            result.Append(DBDeploymentTools.pFormat(1, "WHERE " & retrieveWhereColumns.ToString, 1))
            result.Append(DBDeploymentTools.pFormat(1, "SET NOCOUNT OFF", 1))
            result.Append(DBDeploymentTools.pFormat(0, "END", 1))
            Return result.ToString
        End Function

        Private Function _GenerateGet(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGet
            Return GenerateGet(signatureOnly)
        End Function

        ''' <summary>
        ''' Builds the ...GetCon procedure. Under BinaryChecksum it selects BINARY_CHECKSUM(*) of
        ''' the keyed row cast to varchar(8000) and raises an error when zero or several rows match.
        ''' For Timestamp the body between BEGIN and END is empty; any other method throws. Returns
        ''' an empty string when the table has no key.
        ''' </summary>
        Friend Function GenerateGetChecksum() As String
            Dim retVal As String = ""
            Dim checksumColumn As String = ""
            Dim column As ColumnDefinition
            Dim concurrencyMethod As String
            Dim hasPk As Boolean = False
            Dim paramNames As String = ""
            Dim paramList As String = ""
            ' tableName here is the bare table name, bracketed in the FROM below without an owner,
            ' whereas the other generators use the encoded owner-qualified name.
            Dim tableName As String = TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName)
            Dim paramCount As Integer = 0
            Dim displayName As String
            Dim isPk As Boolean
            Dim dbType As String
            Dim dbLength As String
            Dim sqlParam As String
            Dim checkSumDef As String
            Dim msg As String
            Dim msgText As String


            ' Get the concurrency method (checksum vs. timestamp)

            concurrencyMethod = TableDefinition.ConcurrencyMethod

            ' Set up the parameters on the table being passed in

            paramCount += 1

            ' paramCount is already 1 when the loop starts, so GetSqlParameterName receives
            ' ordinals one higher than the zero-based counters of GenerateGet and GenerateUpdate
            ' for the same column.
            For Each column In TableDefinition.GetColumns
                displayName = column.DisplayName
                isPk = column.PrimaryKey
                dbType = ConvertDbType(column.DatabaseType)
                dbLength = column.LengthSet
                sqlParam = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                    displayName, paramCount, AdapterMetaData.SQLAdapterType.SQLServer)

                If isPk Then
                    hasPk = True
                    If paramNames.Length > 0 Then
                        paramNames &= DBDeploymentTools.pFormat(0, ",", 0)
                    End If

                    paramNames &= GetParameter("@pk_", sqlParam, dbType, dbLength)

                    If paramList.Length > 0 Then

                        paramList &= DBDeploymentTools.pFormat(0, " and ", 0)
                    End If

                    paramList &= DBDeploymentTools.pFormat(0, BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                        displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " =@pk_" & sqlParam, 0)


                End If


                paramCount += 1

            Next


            ' Get out if there is no PK

            If hasPk = False Then Return retVal


            ' Set up the concurrency check

            Select Case concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture)

                Case "BinaryChecksum".ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    checkSumDef = DBDeploymentTools.pFormat(2, "select ", 1)
                    ' BINARY_CHECKSUM(*) covers every column of the table and is cast to
                    ' varchar(8000), a different column set and type from the
                    ' IS_CHECKSUM_COLUMN_12345 value of Get and GetList.
                    checkSumDef &= DBDeploymentTools.pFormat(0, "CAST(BINARY_CHECKSUM(*) AS varchar(8000))", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(2, "from [" & tableName & "]", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(2, "where " & paramList, 2)
                    ' @@ROWCOUNT after the SELECT gives the number of matching rows; zero or more
                    ' than one raises a severity 16 error.
                    checkSumDef &= DBDeploymentTools.pFormat(2, "SET @l_rowcount = @@ROWCOUNT", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(2, "if @l_rowcount = 0", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(3, "RAISERROR ('The record no longer exists.', 16, 1)", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(2, "if @l_rowcount > 1", 1)
                    checkSumDef &= DBDeploymentTools.pFormat(3, "RAISERROR ('duplicate object instances.', 16, 1)", 2)

                    checksumColumn = checkSumDef

                Case "Timestamp".ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    ' The SP generated by Merge DB is just the same as SELECT SP, so do nothing for this case


                Case Else
                    msg = "DeployDB: Unsupported db concurrency method: {0}."
                    msgText = String.Format(msg, concurrencyMethod)
                    Throw New Exception(msgText)

            End Select

            retVal = retVal & DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "GetCon", 1) _
                    & DBDeploymentTools.pFormat(2, paramNames, 1) _
                    & DBDeploymentTools.pFormat(1, "AS", 1) _
                    & DBDeploymentTools.pFormat(0, "DECLARE", 1) _
                    & DBDeploymentTools.pFormat(1, "@l_rowcount int", 1) _
                    & DBDeploymentTools.pFormat(1, "BEGIN", 2)
            ' For Timestamp checksumColumn stays empty, so nothing is placed between BEGIN and
            ' END.
            retVal &= checksumColumn
            retVal &= DBDeploymentTools.pFormat(1, "END", 1)

            Return retVal
        End Function

        Private Function _GenerateGetChecksum() As String Implements IStoredProcedureGenerator.GenerateGetChecksum
            Return GenerateGetChecksum()
        End Function

        Friend Function GenerateUpdate(ByVal signatureOnly As Boolean) As String
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim i As Integer
            Dim params As New System.Text.StringBuilder
            Dim paramValues As New System.Text.StringBuilder
            Dim retrieveSelectColumns As New System.Text.StringBuilder
            Dim selectCols As New System.Text.StringBuilder
            Dim retrieveWhereColumns As New System.Text.StringBuilder
            Dim checksumSelect As New System.Text.StringBuilder
            Dim concurrencyMethod As String = TableDefinition.ConcurrencyMethod
            Dim hasPk As Boolean = False

            i = 0
            For Each column In TableDefinition.GetColumns
                Dim isNewGuidSpecifedAsDefault As Boolean = False
                Dim isNewSequenceSpecifiedAsDefault As Boolean = False
                Dim displayName As String = column.DisplayName
                Dim dbType As String = ConvertDbType(column.DatabaseType)
                Dim dbDefault As String = column.DBDefaultValue
                Dim dbLength As String = column.LengthSet
                Dim isIdentity As Boolean = column.Identity
                Dim isPK As Boolean = column.PrimaryKey
                Dim isReadOnly As Boolean = column.ReadOnlyColumn
                Dim sqlParam As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.GetSqlParameterName( _
                        displayName, i, AdapterMetaData.SQLAdapterType.SQLServer)
                Dim isNewGuidFunc As Integer
                Dim isNewSequentialIdFunc As Integer
                If isPK AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbType) = "UNIQUEIDENTIFIER" _
                        AndAlso (Not IsNothing(dbDefault)) AndAlso _
                        (BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWID()") >= 0 Or _
                         BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEWSEQUENTIALID()") >= 0 Or _
                        BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("GENGUID()") >= 0) Then
                    isNewGuidFunc = 1
                Else
                    isNewGuidFunc = 0
                End If
                isNewGuidSpecifedAsDefault = isNewGuidFunc > 0
                If isPK AndAlso Not IsNothing(dbDefault) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dbDefault).IndexOf("NEXT VALUE FOR") >= 0 Then
                    isNewSequentialIdFunc = 1
                Else
                    isNewSequentialIdFunc = 0
                End If
                isNewSequenceSpecifiedAsDefault = isNewSequentialIdFunc > 0

                ' Computed columns that are neither identity nor generated keys are skipped
                ' entirely: no parameter, no SET item, no checksum entry. i still advances so
                ' parameter names keep the same ordinals as in the other generators.
                If column.ComputedInDataBase = True And isIdentity = False And isNewGuidSpecifedAsDefault = False And (isNewSequenceSpecifiedAsDefault = False) Then
                    i += 1
                Else
                    ' Writable, non-identity columns become @p_ parameters and SET items.
                    ' paramValues and retrieveSelectColumns hold the same assignments with
                    ' different indentation for the two UPDATE placements in the concurrency text.
                    If isReadOnly = False And isIdentity = False Then
                        If params.Length > 0 Then
                            params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                        End If
                        params.Append(GetParameter("@p_", sqlParam, dbType, dbLength))

                        If paramValues.Length > 0 Then
                            paramValues.Append(DBDeploymentTools.pFormat(0, ",", 1))
                        End If
                        paramValues.Append(DBDeploymentTools.pFormat(3, _
                                BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                                displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " = @p_" & sqlParam, 0))

                        If retrieveSelectColumns.Length > 0 Then

                            retrieveSelectColumns.Append(DBDeploymentTools.pFormat(0, ",", 1))
                        End If
                        retrieveSelectColumns.Append(DBDeploymentTools.pFormat(5, _
                                BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                                displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " = @p_" & sqlParam, 0))

                    End If

                    ' Key columns also get an @pk_ parameter for the WHERE clause, so a writable
                    ' key appears twice, as @p_ in SET and @pk_ in WHERE, and its value can
                    ' change. Example: key Code with old value 'B1' and new value 'B2' updates the
                    ' row where Code = 'B1'. An identity key is not writable and gets only @pk_.
                    If isPK = True Then
                        hasPk = True

                        If retrieveWhereColumns.Length > 0 Then
                            retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, " and ", 0))
                        End If

                        retrieveWhereColumns.Append(DBDeploymentTools.pFormat(0, BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                                displayName, AdapterMetaData.SQLAdapterType.SQLServer) & " = @pk_" & sqlParam, 0))

                        If params.Length > 0 Then
                            params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                        End If
                        params.Append(GetParameter("@pk_", sqlParam, dbType, dbLength))
                    End If
                    'check whether the column is stored or an identity column
                    If column.ComputedInDataBase = False Or column.Identity Then
                        If selectCols.Length > 0 Then
                            selectCols.Append(",")
                        End If
                        selectCols.Append(BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                                displayName, AdapterMetaData.SQLAdapterType.SQLServer))
                    End If

                    i += 1
                End If
            Next

            If hasPk = False Then Return result.ToString

            Dim hasConcCode As Boolean = True ' assume there is code

            If concurrencyMethod Is Nothing OrElse concurrencyMethod.Trim() = "" Then
                ' Nothing set, no code is specified
                hasConcCode = False
            ElseIf concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "None".ToLower(System.Globalization.CultureInfo.InvariantCulture) Then
                ' Value of none, no concurrency checking code with the update either
                hasConcCode = False
            End If

            If hasConcCode Then
                ' The concurrency parameters come after all column parameters; params is never
                ' empty here because a key column was found.
                params.Append(DBDeploymentTools.pFormat(0, ",", 1))
                params.Append(DBDeploymentTools.pFormat(1, "@p_prevConValue " & Getnvarchar() & ",", 1))
                params.Append(DBDeploymentTools.pFormat(1, "@p_force_update  char(1)", 1))

                Select Case concurrencyMethod.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    Case "BinaryChecksum".ToLower(System.Globalization.CultureInfo.InvariantCulture)
                        Dim checksumAsString As String = Getnvarchar()
                        Dim checksumColumn As String = "CAST(BINARY_CHECKSUM(" _
                            & selectCols.ToString & ") AS " & checksumAsString & ") "
                        checksumSelect.Append(DBDeploymentTools.pFormat(3, "Select @l_newValue = " & checksumColumn, 1))
                        ' rowlock and holdlock keep the lock on the row until the surrounding
                        ' transaction ends, so within that transaction the row cannot change
                        ' between the comparison and the UPDATE.
                        checksumSelect.Append(DBDeploymentTools.pFormat(3, "FROM " & tableName & " with (rowlock, holdlock)", 1))
                        checksumSelect.Append(DBDeploymentTools.pFormat(3, "WHERE " & retrieveWhereColumns.ToString, 2))
                    Case Else
                        Dim msg As String = "DeployDB: Unsupported db concurrency method: {0}."
                        Dim msgText As String = String.Format(msg, concurrencyMethod)
                        Throw New Exception(msgText)
                End Select
            End If

            If hasConcCode Then
                result.Append(DBDeploymentTools.pFormat(0, "-- Updates a record in the " & tableName & " table.", 1))
                result.Append(DBDeploymentTools.pFormat(0, "-- Concurreny is supported by using checksum method.", 1))
                result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Update", 1))
                result.Append(DBDeploymentTools.pFormat(0, params.ToString, 0))
                result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
                result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
                result.Append(DBDeploymentTools.pFormat(1, "@l_newValue " & Getnvarchar() & ",", 1))
                result.Append(DBDeploymentTools.pFormat(1, "@return_status int,", 1))
                result.Append(DBDeploymentTools.pFormat(1, "@l_rowcount int", 1))
                result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 1))
                result.Append(DBDeploymentTools.pFormat(0, "-- Check whether the record still exists before doing update", 1))
                ' The existence check runs before the force branch, so even a forced update raises
                ' the deleted-record error when no row matches the key.
                result.Append(DBDeploymentTools.pFormat(1, "IF NOT EXISTS (SELECT * FROM " & tableName & " WHERE " & retrieveWhereColumns.ToString & ")", 1))
                result.Append(DBDeploymentTools.pFormat(2, "RAISERROR ('Concurrency Error: The record has been deleted by another user. Table " & tableName.Replace("'", "''") & "', 16, 1)", 2))
                result.Append(DBDeploymentTools.pFormat(1, "-- If user wants to force update to happen even if ", 1))
                result.Append(DBDeploymentTools.pFormat(1, "-- the record has been modified by a concurrent user,", 1))
                result.Append(DBDeploymentTools.pFormat(1, "-- then we do this.", 1))
                result.Append(DBDeploymentTools.pFormat(1, "IF (@p_force_update = 'Y')", 1))
                result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 2))
                result.Append(DBDeploymentTools.pFormat(3, "-- Update the record with the passed parameters", 1))
                result.Append(DBDeploymentTools.pFormat(3, "UPDATE " & tableName, 1))
                result.Append(DBDeploymentTools.pFormat(3, "SET ", 1))
                result.Append(DBDeploymentTools.pFormat(0, paramValues.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(3, "WHERE " & retrieveWhereColumns.ToString, 2))
                result.Append(DBDeploymentTools.pFormat(3, "-- Make sure only one record is affected", 1))
                result.Append(DBDeploymentTools.pFormat(3, "SET @l_rowcount = @@ROWCOUNT", 1))
                result.Append(DBDeploymentTools.pFormat(3, "IF @l_rowcount = 0", 1))
                result.Append(DBDeploymentTools.pFormat(4, "RAISERROR ('The record cannot be updated.', 16, 1)", 1))
                result.Append(DBDeploymentTools.pFormat(3, "IF @l_rowcount > 1", 1))
                result.Append(DBDeploymentTools.pFormat(4, "RAISERROR ('duplicate object instances.', 16, 1)", 2))
                result.Append(DBDeploymentTools.pFormat(2, "END", 1))
                result.Append(DBDeploymentTools.pFormat(1, "ELSE", 1))
                result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- Get the checksum value for the record ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- and put an update lock on the record to ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- ensure transactional integrity.  The lock", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- will be release when the transaction is ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- later committed or rolled back.", 1))
                result.Append(DBDeploymentTools.pFormat(0, checksumSelect.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- Check concurrency by comparing the checksum values", 1))
                ' The comparison is textual; with default ANSI_NULLS a NULL @p_prevConValue never
                ' compares equal, so it leads to the concurrency error unless the update is
                ' forced.
                result.Append(DBDeploymentTools.pFormat(3, "IF (@p_prevConValue = @l_newValue)", 1))
                result.Append(DBDeploymentTools.pFormat(4, "SET @return_status = 0     -- pass", 1))
                result.Append(DBDeploymentTools.pFormat(3, "ElSE", 1))
                result.Append(DBDeploymentTools.pFormat(4, "SET @return_status = 1     -- fail", 2))
                result.Append(DBDeploymentTools.pFormat(3, "-- Concurrency check passed.  Go ahead and ", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- update the record", 1))
                result.Append(DBDeploymentTools.pFormat(3, "IF (@return_status = 0)", 1))
                result.Append(DBDeploymentTools.pFormat(4, "BEGIN", 2))
                result.Append(DBDeploymentTools.pFormat(5, "UPDATE " & tableName, 1))
                result.Append(DBDeploymentTools.pFormat(5, "SET ", 1))
                result.Append(DBDeploymentTools.pFormat(0, retrieveSelectColumns.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(5, "WHERE " & retrieveWhereColumns.ToString, 2))
                result.Append(DBDeploymentTools.pFormat(5, "SET @l_rowcount = @@ROWCOUNT", 1))
                result.Append(DBDeploymentTools.pFormat(5, "IF @l_rowcount = 0", 1))
                result.Append(DBDeploymentTools.pFormat(6, "RAISERROR ('The record cannot be updated.', 16, 1)", 1))
                result.Append(DBDeploymentTools.pFormat(5, "IF @l_rowcount > 1", 1))
                result.Append(DBDeploymentTools.pFormat(6, "RAISERROR ('duplicate object instances.', 16, 1)", 2))
                result.Append(DBDeploymentTools.pFormat(4, "END", 1))
                result.Append(DBDeploymentTools.pFormat(3, "ELSE", 1))
                result.Append(DBDeploymentTools.pFormat(3, "-- Concurrency check failed.  Inform the user by raising the error", 1))
                result.Append(DBDeploymentTools.pFormat(4, "RAISERROR ('Concurrency Error: The record has been updated by another user. Table " & tableName.Replace("'", "''") & "', 16, 1)", 2))
                result.Append(DBDeploymentTools.pFormat(2, "END", 1))
                result.Append(DBDeploymentTools.pFormat(0, "END", 1))
            Else
                result.Append(DBDeploymentTools.pFormat(0, "-- Updates a record in the " & tableName & " table.", 1))
                result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Update", 1))
                result.Append(DBDeploymentTools.pFormat(0, params.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(0, "AS", 1))
                result.Append(DBDeploymentTools.pFormat(0, "DECLARE", 1))
                result.Append(DBDeploymentTools.pFormat(1, "@l_rowcount int", 1))
                result.Append(DBDeploymentTools.pFormat(0, "BEGIN", 2))
                result.Append(DBDeploymentTools.pFormat(1, "-- Update the record with the passed parameters", 1))
                result.Append(DBDeploymentTools.pFormat(1, "UPDATE " & tableName, 1))
                result.Append(DBDeploymentTools.pFormat(1, "SET ", 1))
                result.Append(DBDeploymentTools.pFormat(0, paramValues.ToString, 1))
                result.Append(DBDeploymentTools.pFormat(1, "WHERE " & retrieveWhereColumns.ToString, 2))
                result.Append(DBDeploymentTools.pFormat(1, "-- Make sure only one record is affected", 1))
                result.Append(DBDeploymentTools.pFormat(1, "SET @l_rowcount = @@ROWCOUNT", 1))
                result.Append(DBDeploymentTools.pFormat(1, "IF @l_rowcount = 0", 1))
                result.Append(DBDeploymentTools.pFormat(2, "RAISERROR ('The record cannot be updated.', 16, 1)", 1))
                result.Append(DBDeploymentTools.pFormat(1, "IF @l_rowcount > 1", 1))
                result.Append(DBDeploymentTools.pFormat(2, "RAISERROR ('duplicate object instances.', 16, 1)", 2))
                result.Append(DBDeploymentTools.pFormat(0, "END", 1))
            End If

            Return result.ToString

        End Function

        Private Function _GenerateUpdate(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateUpdate
            Return GenerateUpdate(signatureOnly)
        End Function

        ''' <summary>
        ''' Builds the ...GetStats procedure, which applies an aggregate expression such as
        ''' SUM(T.[Price]) to the rows of one page only. It strips the expression to its bare
        ''' column, looks up that column's type, copies the column's values in sort order into a
        ''' numbered table variable, and runs the caller's expression over the rows from start to
        ''' end. Key columns supply only the default sort.
        ''' </summary>
        Friend Function GenerateGetStats(ByVal signatureOnly As Boolean) As String
            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                  TableDefinition.Owner, _
                  TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                  AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim orderBy As New System.Text.StringBuilder
            Dim hasPK As Boolean = False

            ' Loop around the columns to get the primary keys 
            ' and set up a select statement to load the primary keys

            Dim displayName As String
            Dim dbType As String
            Dim forSQLName As String
            Dim isPK As Boolean
            Dim dbLength As String
            Dim tableAliasName As String = TableDefinition.TableAliasName

            ' The loop only gathers the alias-qualified key columns for the default ORDER BY; the
            ' other values read here are not used later.
            For Each column In TableDefinition.GetColumns
                displayName = column.DisplayName
                forSQLName = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                            displayName, AdapterMetaData.SQLAdapterType.SQLServer)
                isPK = column.PrimaryKey
                dbType = ConvertDbType(column.DatabaseType)
                dbLength = column.LengthSet

                If isPK = True Then
                    hasPK = True
                    If orderBy.Length > 0 Then
                        orderBy.Append(DBDeploymentTools.pFormat(0, ",", 0))
                    End If
                    orderBy.Append(DBDeploymentTools.pFormat(0, TableDefinition.TableAliasName & "." & forSQLName, 0))
                End If
            Next

            ' Create the query in the stored procedure then run it.

            result.Append(DBDeploymentTools.pFormat(0, "-- Runs a SQL function against a column", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- and returns the result back giving the current ", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- page number and batch size.  SQL functions can include ", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- sum, avg, max, etc", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "GetStats", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_select_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_page_number integer,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_batch_size integer", 1))
            result.Append(DBDeploymentTools.pFormat(1, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(1, "DECLARE", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_query " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_from_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_sort_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_count_query " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_end_gen_row_num integer,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_start_gen_row_num integer,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_select_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_insert_to_temp " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_create_temp " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_name nvarchar(200),", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type nvarchar(20),", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_precision nvarchar(10),", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_scale nvarchar(10),", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query nvarchar(500),", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query_params nvarchar(200)", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 2))
            result.Append(DBDeploymentTools.pFormat(2, "SET NOCOUNT ON", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Extract the col only that we need to run statistics on.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- First extract the content in the function call.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col = @p_select_str", 1))
            ' Example: @p_select_str SUM(DISTINCT T.[Price]) gives DISTINCT T.[Price] between the
            ' first ( and the first ), then T.[Price] once DISTINCT is removed, [Price] after the
            ' alias is removed, and Price for the type lookup.
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col = SUBSTRING(@l_temp_col, ", 1))
            result.Append(DBDeploymentTools.pFormat(5, "PATINDEX('%(%', @l_temp_col) + 1,", 1))
            result.Append(DBDeploymentTools.pFormat(5, "PATINDEX('%)%', @l_temp_col) - PATINDEX('%(%', @l_temp_col) - 1)", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Then extract the column from the distinct clause.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col = LTRIM(RTRIM(@l_temp_col))", 1))
            ' PATINDEX = 1 requires DISTINCT at the very start of the trimmed text; the column is
            ' then taken from after the first space.
            result.Append(DBDeploymentTools.pFormat(2, "IF PATINDEX('%DISTINCT %', UPPER(@l_temp_col)) = 1", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_temp_col = SUBSTRING(@l_temp_col, PATINDEX('% %', @l_temp_col) + 1, LEN(@l_temp_col))", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Get the select column name without alias", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_select_str = SUBSTRING(@l_temp_col, PATINDEX('%.%', @l_temp_col) + 1, LEN(@l_temp_col))", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Get the select column name without brackets", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_name = REPLACE(REPLACE(@l_select_str, '[', ''), ']', '')", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Run a query to get the select column type", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_type_query = N'SELECT @data_type_out = DATA_TYPE, @precision_out = NUMERIC_PRECISION, @scale_out = NUMERIC_SCALE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=''" & TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName).Replace("'", "''") & "'' and COLUMN_NAME = ' + '''' + @l_temp_col_name + ''''", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_temp_col_type_query_params = N'@data_type_out varchar(20) OUTPUT, @precision_out varchar(10) OUTPUT, @scale_out varchar(10) OUTPUT'", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE sp_executesql", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_temp_col_type_query_params,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@data_type_out = @l_temp_col_type OUTPUT,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@precision_out = @l_temp_col_precision OUTPUT,", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@scale_out = @l_temp_col_scale OUTPUT", 2))
            ' Only numeric and decimal types get precision and scale appended here; character
            ' types are declared with their bare type name.
            result.Append(DBDeploymentTools.pFormat(2, "IF @l_temp_col_type = 'numeric' OR @l_temp_col_type = 'decimal'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_temp_col_type = @l_temp_col_type + '(' + @l_temp_col_precision + ',' + @l_temp_col_scale + ')'", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the from string.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_from_str = '" & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & "'", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the join string.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_join_str = @p_join_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_join_str IS NULL", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_join_str = ' '", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the search string.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_where_str = ' '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_where_str IS NOT NULL", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_where_str = @l_where_str + 'WHERE ' + @p_where_str", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Get the list.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_page_number > 0 AND @p_batch_size > 0", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(3, "-- If the caller did not pass a sort string use a default", 1))
            result.Append(DBDeploymentTools.pFormat(3, "IF @p_sort_str IS NOT NULL", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SET @l_sort_str = 'ORDER BY ' + @p_sort_str;", 1))
            result.Append(DBDeploymentTools.pFormat(3, "ELSE", 1))
            If hasPK Then
                result.Append(DBDeploymentTools.pFormat(4, "SET @l_sort_str = N'ORDER BY " & orderBy.ToString.Replace("'", "''") & " asc '", 2))
            Else
                result.Append(DBDeploymentTools.pFormat(4, "SET @l_sort_str = ' '", 2))
            End If
            result.Append(DBDeploymentTools.pFormat(3, "-- Calculate the rows to be included in the list", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_end_gen_row_num = @p_page_number * @p_batch_size", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_start_gen_row_num = @l_end_gen_row_num - (@p_batch_size-1)", 2))
            result.Append(DBDeploymentTools.pFormat(3, "-- Create a table variable to keep row numbering", 1))
            ' The table variable's value column is named after the bracketed column, so the insert
            ' and the page query use the same name; IS_ROWNUM_COL numbers rows in insert order,
            ' which follows @l_sort_str.
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_create_temp = 'DECLARE @IS_TEMP_FROM TABLE", 1))
            result.Append(DBDeploymentTools.pFormat(4, "(", 1))
            result.Append(DBDeploymentTools.pFormat(4, "IS_ROWNUM_COL int identity(1,1), ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_select_str + ' ' + @l_temp_col_type + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'); '", 2))
            result.Append(DBDeploymentTools.pFormat(3, "-- Insert into the table variable from the base table", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_insert_to_temp = ", 1))
            ' The insert copies every matching row, not just TOP end as in GetList; the page
            ' limits are applied only in the query that follows.
            result.Append(DBDeploymentTools.pFormat(4, "'INSERT INTO @IS_TEMP_FROM ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'(' + @l_select_str + ') ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT ' + @l_temp_col + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "' FROM ' + @l_from_str + ' ' + @l_join_str + ' ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_where_str + ' ' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_sort_str", 2))
            result.Append(DBDeploymentTools.pFormat(3, "-- Construct the query for the current page", 1))
            ' The derived table of page rows takes the table alias, so an alias-qualified column
            ' in @p_select_str such as T.[Price] refers to the page copy instead of the base
            ' table. Example: page 2 with batch 10 aggregates rows 11 to 20.
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_query = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT ' + @p_select_str + ' ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'FROM ( ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT ' + @l_select_str + ', IS_ROWNUM_COL ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'FROM @IS_TEMP_FROM ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'WHERE IS_ROWNUM_COL >= ' + convert(varchar, @l_start_gen_row_num) +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "' AND IS_ROWNUM_COL <= ' + convert(varchar, @l_end_gen_row_num) +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "') ' + '" & tableAliasName & "'", 2))
            result.Append(DBDeploymentTools.pFormat(3, "-- Run the query and get the result for the current page", 1))
            ' Declaration, insert and page query run in one EXECUTE because the table variable
            ' exists only inside that batch.
            result.Append(DBDeploymentTools.pFormat(3, "EXECUTE (@l_create_temp + '     ' + @l_insert_to_temp + '     ' + @l_query + ' ');", 2))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "ELSE", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- Return empty result if page number or batch size has invalid number", 1))
            result.Append(DBDeploymentTools.pFormat(2, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_query = ", 1))
            ' For an invalid page or batch the procedure returns a single count of 0, since
            ' count(*) with WHERE 1=2 still yields one row.
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT count(*) from ' + '" & tableName.Replace("'", "''") & " " & TableDefinition.TableAliasName & " ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'WHERE 1=2;'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "EXECUTE (@l_query)", 1))
            result.Append(DBDeploymentTools.pFormat(2, "END", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET NOCOUNT OFF", 2))
            result.Append(DBDeploymentTools.pFormat(1, "END", 1))

            Return result.ToString
        End Function

        Private Function _GenerateGetStats(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateGetStats
            Return GenerateGetStats(signatureOnly)
        End Function

        Friend Function GenerateExport(ByVal signatureOnly As Boolean) As String

            Dim tableName As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier( _
                   TableDefinition.Owner, _
                   TableNamingManager.GetTableNameFromTableUniqueName(TableDefinition.TableName), _
                   AdapterMetaData.SQLAdapterType.SQLServer)
            Dim result As New System.Text.StringBuilder(1024000) 'this should eliminate the need to assign large buffer for the StringBuilder in run-time
            Dim titles As New System.Text.StringBuilder
            Dim columns As New System.Text.StringBuilder
            Dim fromTables As String
            Dim whereClause As String = ""
            Dim isExportable As Boolean = True
            Dim select_col_info As Boolean = False
            Dim has_selectcol As Boolean
            Dim joinIndex As Integer = 0
            Dim column As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim colBaseName As String
            Dim columnTypeName As String
            Dim columnSqlTypeName As String
            Dim columnTypeCode As System.TypeCode
            Dim columnDbType As BaseClasses.Data.BaseColumn.ColumnTypes
            Dim title As String
            Dim parentTableOwner As String
            Dim parentTable As String
            Dim parentColumnName As String
            Dim displayAs As String
            Dim fk As GalvaVik.Designer.SchemaManagement.ForeignKey
            Dim titleTableAlias As String
            Dim fkTitles As String
            Dim fkColumns As String
            Dim joinClause As String
            Dim sqlName As String
            Dim columnEncodedName As String
            Dim valueFormat As String
            Dim displayColumns() As String
            Dim linkedTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
            Dim linkedColumn As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            Dim linkedTypeName As String
            Dim linkedDbType As String
            Dim linkedName As String
            Dim linkedTitle As String
            Dim linkedTypeCode As System.TypeCode
            Dim linkedColumnType As BaseClasses.Data.BaseColumn.ColumnTypes
            Dim linkedEncodedName As String
            Dim displayIndex As Integer
            Dim whereJoin As String

            ' fromTables starts as the aliased base table and gains one LEFT OUTER JOIN for each
            ' foreign key whose parent columns are exported.
            fromTables = tableName & " " & TableDefinition.TableAliasName

            ' Build the title and select lists for all exportable columns
            For Each column In TableDefinition.GetColumns
                colBaseName = column.DisplayName
                columnTypeName = column.Type
                columnSqlTypeName = column.DatabaseType
                columnTypeCode = BaseClasses.Data.DataTypes.SqlDbTypeToSystemTypeCode(columnSqlTypeName)
                title = column.DisplayName
                parentTableOwner = ""
                parentTable = ""
                parentColumnName = ""
                displayAs = ""
                ' Enum.Parse turns the column's type name into a ColumnTypes value, with spaces
                ' replaced by underscores and case ignored; a name with no matching member throws
                ' ArgumentException.
                columnDbType = CType([Enum].Parse(GetType(BaseClasses.Data.BaseColumn.ColumnTypes), columnTypeName.Replace(" ", "_"), True), BaseClasses.Data.BaseColumn.ColumnTypes)

                ' Only the first explicit foreign key is read, and only its column whose Name
                ' equals this column's DisplayName supplies the parent owner, table, column and
                ' DisplayAs list.
                If column.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                    fk = CType(column.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)(0), GalvaVik.Designer.SchemaManagement.ForeignKey)
                    For Each fkColumn As GalvaVik.Designer.SchemaManagement.ForeignKeyColumn In fk.Columns
                        If fkColumn.Name.Equals(column.DisplayName) Then
                            parentTableOwner = fk.ParentTableOwner
                            parentTable = fk.ParentTable
                            parentColumnName = fkColumn.ParentName
                            displayAs = fkColumn.DisplayAs
                        End If
                    Next
                End If

                ' titleTableAlias is taken before joinIndex increments, so the join alias and the
                ' parent column prefixes agree: the first joined parent is t0, the next t1.
                titleTableAlias = " t" & CStr(joinIndex) & "."
                fkTitles = ""
                fkColumns = ""
                joinClause = ""
                ' Columns whose values are not exportable are left out of both the title and the
                ' value lists.
                isExportable = BaseClasses.Data.BaseColumn.IsColumnValuesExportable(columnDbType, columnSqlTypeName, AdapterMetaData.SQLAdapterType.SQLServer)
                If isExportable Then
                    select_col_info = True
                    ' Separators go between items, never before the first. In the value list the
                    ' separator is spliced between quote marks, so at run time it becomes a string
                    ' literal inside the dynamic SELECT.
                    If titles.Length > 0 Then
                        titles.Append(DBDeploymentTools.pFormat(0, "@p_separator_str +", 1))
                        columns.Append(DBDeploymentTools.pFormat(0, "''' + @p_separator_str + ''' +' +", 1))
                    End If
                    ' Only the first title is checked: a title starting with ID in any case gets
                    ' an X prefix, so ID becomes XID and Id becomes XId.
                    If titles.Length = 0 AndAlso Not IsNothing(title) AndAlso title.Length > 1 AndAlso _
                            title.Substring(0, 2).ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("ID") Then
                        title = "X" & title
                    End If
                    ' The title is wrapped in double quotes for CSV with inner double quotes
                    ' doubled, so My "A" becomes "My ""A""", and single quotes are doubled for the
                    ' N'' literal it is written into.
                    title = title.Replace("'", "''")
                    title = title.Replace("""", """""")
                    title = """" & title & """"
                    titles.Append(DBDeploymentTools.pFormat(4, "N'" & title & "' + ", 0))
                    sqlName = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier(colBaseName, AdapterMetaData.SQLAdapterType.SQLServer)
                    columnEncodedName = String.Format("{0}.{1}", TableDefinition.TableAliasName, sqlName)
                    ' Value formats by type: date and time values as CONVERT style 21 text,
                    ' strings in double quotes with inner double quotes doubled, numbers and GUIDs
                    ' converted plainly, anything else converted and quoted; a NULL gives an empty
                    ' value in every case.
                    If BaseClasses.Data.DataTypes.IsTypeCodeDateTime(columnTypeCode) Then
                        valueFormat = "IsNULL(Convert(nvarchar, {0}, 21), '')"
                    ElseIf BaseClasses.Data.DataTypes.IsTypeCodeString(columnTypeCode) Then
                        valueFormat = "N'""' + REPLACE(IsNULL({0}, ''), N'""', N'""""') + N'""' "
                    ElseIf BaseClasses.Data.DataTypes.IsTypeCodeNumeric(columnTypeCode) Then
                        valueFormat = "IsNULL(Convert(nvarchar, {0}), '')"
                    ElseIf BaseClasses.Data.DataTypes.IsDbTypeGuid(columnSqlTypeName) Then
                        valueFormat = "IsNULL(Convert(varchar(36), {0}), '')"
                    Else
                        valueFormat = "N'""' + IsNULL(Convert(nvarchar, {0}), '') + N'""'"
                    End If
                    ' The expression is then wrapped in an N'' literal with its quotes doubled,
                    ' because the generated procedure assembles the select list as text and runs
                    ' it with EXECUTE. The literal is left open; the next separator text or the
                    ' closing text added after the loop ends it.
                    valueFormat = "N'" & valueFormat.Replace("'", "''") & " + "
                    columns.Append(DBDeploymentTools.pFormat(4, String.Format(valueFormat, columnEncodedName), 0))

                    ' Add the display columns of the parent table of a foreign key
                    If parentTable.Length > 0 AndAlso displayAs.Length > 0 Then
                        If joinClause.Length > 0 Then
                            joinClause &= ","
                        End If
                        ' The join matches the base column to the parent column through the t
                        ' alias of this foreign key and is a LEFT OUTER JOIN, so records without a
                        ' parent row still export with empty parent values.
                        joinClause = joinClause & "LEFT OUTER JOIN " & _
                            BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier(parentTableOwner, _
                                TableNamingManager.GetTableNameFromTableUniqueName(parentTable), AdapterMetaData.SQLAdapterType.SQLServer) & _
                            " t" & CStr(joinIndex) & " ON (" & columnEncodedName & " = " & titleTableAlias & _
                            BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier(parentColumnName, AdapterMetaData.SQLAdapterType.SQLServer) & ")"
                        joinIndex += 1
                        ' DisplayAs is a comma-separated list of parent column names, compared
                        ' exactly with each parent column's display name.
                        displayColumns = displayAs.Split(","c)
                        ' The parent definition comes from the schema manager's currently linked
                        ' table for parentTable; parent columns are emitted in the parent's column
                        ' order, not in DisplayAs order.
                        linkedTable = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(parentTable)
                        For Each linkedColumn In linkedTable.GetColumns
                            linkedTypeName = linkedColumn.Type
                            linkedDbType = linkedColumn.DatabaseType
                            linkedName = linkedColumn.DisplayName
                            linkedTitle = title & " " & linkedColumn.DisplayName
                            linkedTypeCode = BaseClasses.Data.DataTypes.SqlDbTypeToSystemTypeCode(linkedDbType)
                            linkedColumnType = CType([Enum].Parse(GetType(BaseClasses.Data.BaseColumn.ColumnTypes), linkedTypeName.Replace(" ", "_"), True), BaseClasses.Data.BaseColumn.ColumnTypes)
                            isExportable = BaseClasses.Data.BaseColumn.IsColumnValuesExportable(linkedColumnType, linkedDbType, AdapterMetaData.SQLAdapterType.SQLServer)
                            If isExportable Then
                                For displayIndex = 0 To UBound(displayColumns)
                                    If linkedName.Equals(displayColumns(displayIndex)) Then
                                        ' Parent values are joined to each other with a fixed
                                        ' comma, not @p_separator_str; only the step from the
                                        ' preceding column uses the separator.
                                        If fkTitles.Length > 0 Then
                                            fkTitles &= DBDeploymentTools.pFormat(0, "',' +", 1)
                                            fkColumns &= DBDeploymentTools.pFormat(0, "'','' +' +", 1)
                                        End If
                                        linkedTitle = DBDeploymentTools.replaceCharByString(linkedTitle, "'"c, "''")
                                        linkedTitle = DBDeploymentTools.replaceCharByString(linkedTitle, """"c, """""")
                                        linkedTitle = """" & linkedTitle & """"
                                        fkTitles &= DBDeploymentTools.pFormat(4, "N'" & linkedTitle.Replace("'", "''") & "' + ", 0)
                                        linkedEncodedName = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier(linkedName, AdapterMetaData.SQLAdapterType.SQLServer)
                                        If BaseClasses.Data.DataTypes.IsTypeCodeDateTime(linkedTypeCode) Then
                                            valueFormat = "IsNULL(Convert(nvarchar, {0}, 21), '')"
                                        ElseIf BaseClasses.Data.DataTypes.IsTypeCodeString(linkedTypeCode) Then
                                            valueFormat = "N'""' + REPLACE(IsNULL({0}, ''), N'""', N'""""') + N'""' "
                                        ElseIf BaseClasses.Data.DataTypes.IsTypeCodeNumeric(linkedTypeCode) Then
                                            valueFormat = "IsNULL(Convert(nvarchar, {0}), '')"
                                        Else
                                            valueFormat = "N'""' + IsNULL(Convert(nvarchar, {0}), '') + N'""'"
                                        End If
                                        valueFormat = "N'" & valueFormat.Replace("'", "''") & " + "
                                        fkColumns &= DBDeploymentTools.pFormat(4, String.Format(valueFormat, titleTableAlias & linkedEncodedName), 0)
                                    End If
                                Next
                            End If
                        Next
                    End If
                    ' Parent titles, values and the join are added only when at least one listed
                    ' parent column was exportable, so the FROM text carries a join only when its
                    ' columns are selected.
                    If fkTitles.Length > 0 Then
                        titles.Append(DBDeploymentTools.pFormat(0, "@p_separator_str +", 1))
                        columns.Append(DBDeploymentTools.pFormat(0, "''' + @p_separator_str + ''' +' +", 1))
                        titles.Append(fkTitles)
                        columns.Append(fkColumns)
                        fromTables = fromTables & " " & joinClause
                    End If
                End If
            Next

            ' whereClause is still empty here, so the generated @l_where_str starts as a single
            ' space and a caller filter is appended after 'WHERE '.
            whereJoin = "' AND '"
            If whereClause.Length = 0 Then
                whereJoin = "'WHERE '"
                whereClause = "' '"
            End If
            ' These closing pieces end the open literals of the title and value lists.
            titles.Append("' ';")
            columns.Append("'' ''';")

            Dim titleNames As New ArrayList
            Dim selectNames As New ArrayList
            ' Both lists are split on the + and line-break boundaries between items into
            ' nvarchar(4000) variables, whose names come back in titleNames and selectNames in the
            ' same order as the returned texts.
            Dim titleValues As ArrayList = DBDeploymentTools.SplitString(titles.ToString, 4000, "+" & vbCrLf, "+" & vbCrLf, "@l_title_str", titleNames)
            Dim selectValues As ArrayList = DBDeploymentTools.SplitString(columns.ToString, 4000, "+" & vbCrLf, "+" & vbCrLf, "@l_select_str", selectNames)

            ' Start code generation here    

            result.Append(DBDeploymentTools.pFormat(0, "-- Returns the query result set in a CSV format", 1))
            result.Append(DBDeploymentTools.pFormat(0, "-- so that the data can be exported to a CSV file", 1))
            result.Append(DBDeploymentTools.pFormat(0, "CREATE PROCEDURE " & NamingPolicy.GetStoredProcedureBasename(TableDefinition) & "Export", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_separator_str nvarchar(15)" & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_title_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_select_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@p_num_exported int output", 1))
            result.Append(DBDeploymentTools.pFormat(1, "AS", 1))
            result.Append(DBDeploymentTools.pFormat(1, "DECLARE", 1))

            For Each item As String In titleNames
                result.Append(DBDeploymentTools.pFormat(2, item & " " & Getnvarchar() & ",", 1))
            Next
            For Each item As String In selectNames
                result.Append(DBDeploymentTools.pFormat(2, item & " " & Getnvarchar() & ",", 1))
            Next
            result.Append(DBDeploymentTools.pFormat(2, "@l_from_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_join_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_where_str " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_query_select " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_query_union " & Getnvarchar() & ",", 1))
            result.Append(DBDeploymentTools.pFormat(2, "@l_query_from " & Getnvarchar() & "", 1))
            result.Append(DBDeploymentTools.pFormat(1, "BEGIN", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the title string from the column names.  Excel ", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- will complain if the first column value is ID. So wrap", 1))
            result.Append(DBDeploymentTools.pFormat(2, "-- the value with """".", 1))
            Dim isFirstItem As Boolean = True
            For Each item As String In titleNames
                If isFirstItem Then
                    ' The first title variable receives the caller's @p_title_str plus a carriage
                    ' return and the rest are emptied. If @p_title_str is NULL that concatenation
                    ' is NULL, and the IF below overwrites every title variable with the generated
                    ' titles.
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = @p_title_str + char(13)", 1))
                    isFirstItem = False
                Else
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ''", 1))
                End If
            Next
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_title_str IS NULL", 1))
            result.Append(DBDeploymentTools.pFormat(3, "BEGIN", 1))
            For Each item As String In titleNames
                result.Append(DBDeploymentTools.pFormat(3, "SET " & item & " = ", 1))
                ' When no column was exportable, each variable is set to the text NULL instead of
                ' a title or value expression.
                If select_col_info Then
                    result.Append(DBDeploymentTools.pFormat(0, titleValues(titleNames.IndexOf(item)), 1))
                Else
                    result.Append(DBDeploymentTools.pFormat(0, "'NULL'", 1))
                End If
            Next
            result.Append(DBDeploymentTools.pFormat(3, "END", 1))
            ' titleNames.Item(0) is the first title variable. When a caller-supplied title starts
            ' with ID, its first field is wrapped in double quotes: ID,Name becomes "ID",Name.
            title = titleNames.Item(0)
            result.Append(DBDeploymentTools.pFormat(2, "ELSE IF SUBSTRING(" & title & ", 1, 2) = 'ID'", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET " & title & " = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'""' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SUBSTRING(" & title & _
                ", 1, PATINDEX('%,%', " & title & ")-1) + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'""' + ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "SUBSTRING(" & title & _
                ", PATINDEX('%,%', " & title & "), LEN(" & title & ")); ", 2))

            ' select clauses
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the select string", 1))

            ' The caller's @p_select_str goes into the first select variable and the others are
            ' emptied, mirroring the title handling; the IF below restores the generated select
            ' text when it is NULL.
            has_selectcol = False
            For Each item As String In selectNames
                If has_selectcol Then
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = ''", 1))
                Else
                    result.Append(DBDeploymentTools.pFormat(2, "SET " & item & " = @p_select_str", 1))
                    has_selectcol = True
                End If
            Next

            result.Append(DBDeploymentTools.pFormat(2, "IF @p_select_str IS NULL", 1))

            ' select clauses
            result.Append(DBDeploymentTools.pFormat(3, "BEGIN", 1))
            For Each item As String In selectNames
                result.Append(DBDeploymentTools.pFormat(3, "SET " & item & " = ", 1))
                If select_col_info Then
                    result.Append(DBDeploymentTools.pFormat(0, selectValues(selectNames.IndexOf(item)), 1))
                Else
                    result.Append(DBDeploymentTools.pFormat(0, "'NULL'", 1))
                End If
            Next

            result.Append(DBDeploymentTools.pFormat(3, "END", 2))

            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the from string (with table alias) and the join string", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_from_str = '" & fromTables.Replace("'", "''") & "';", 2))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_join_str = @p_join_str", 1))
            result.Append(DBDeploymentTools.pFormat(2, "if @p_join_str is null", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_join_str = ' ';", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Set up the where string", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_where_str = ", 0))
            result.Append(DBDeploymentTools.pFormat(0, whereClause & ";", 1))
            result.Append(DBDeploymentTools.pFormat(2, "IF @p_where_str IS NOT NULL", 1))
            result.Append(DBDeploymentTools.pFormat(3, "SET @l_where_str = @l_where_str + " & whereJoin & " + @p_where_str;", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Construct the query string.  Append the result set with the title.", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_select = ", 1))
            ' The dynamic query is SELECT '<title text>' UNION ALL SELECT <value expression> FROM
            ' ..., so the title row is one string literal and each record one concatenated string
            ' column.
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT '''", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_union = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "''' UNION ALL ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "'SELECT '", 1))
            result.Append(DBDeploymentTools.pFormat(2, "SET @l_query_from = ", 1))
            result.Append(DBDeploymentTools.pFormat(4, "' FROM ' + @l_from_str + ' ' + @l_join_str + ' ' +", 1))
            result.Append(DBDeploymentTools.pFormat(4, "@l_where_str;", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Run the query", 1))
            result.Append(DBDeploymentTools.pFormat(2, "EXECUTE (@l_query_select + " & Join(CType(titleNames.ToArray(GetType(System.String)), _
                String()), " + ") & " + @l_query_union + " & Join(CType(selectNames.ToArray(GetType(System.String)), _
                String()), " + ") & "+ @l_query_from)", 2))
            result.Append(DBDeploymentTools.pFormat(2, "-- Return the total number of rows of the query", 1))
            ' @@rowcount is read right after EXECUTE, and the UNION ALL makes it count the title
            ' row as well as the records.
            result.Append(DBDeploymentTools.pFormat(2, "SELECT @p_num_exported = @@rowcount", 1))
            result.Append(DBDeploymentTools.pFormat(1, "END", 1))

            Return result.ToString
        End Function

        Private Function _GenerateExport(ByVal signatureOnly As Boolean) As String Implements IStoredProcedureGenerator.GenerateExport
            Return GenerateExport(signatureOnly)
        End Function

#End Region

#Region "Helper Methods"

        ''' <summary>
        ''' Formats one declaration. An empty prefix writes a bracketed column name for table
        ''' variable definitions; any other prefix writes a parameter whose name has spaces turned
        ''' into underscores. Length-bearing types take the length with a dot turned into a comma,
        ''' so decimal and 18.2 give decimal(18,2) and nvarchar and 50 give nvarchar(50). A Nothing
        ''' column name yields an empty string.
        ''' </summary>
        Private Function GetParameter(ByVal paramPrefix As String, _
                                    ByVal columnName As String, _
                                    ByVal columnDbType As String, _
                                    ByVal columnLength As String) As String

            Dim result As String = ""
            Dim dbType As String = ""
            Dim dbTypeUCase As String = ""

            dbType = columnDbType
            dbTypeUCase = dbType.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

            If Not IsNothing(columnName) Then
                If paramPrefix = "" Then
                    columnName = "[" & columnName & "]"
                Else
                    columnName = columnName.Replace(" ", "_")
                End If
                If dbTypeUCase.Equals("VARCHAR") Or _
                        dbTypeUCase.Equals("NVARCHAR") Or _
                        dbTypeUCase.Equals("CHAR") Or _
                        dbTypeUCase.Equals("NCHAR") Or _
                        dbTypeUCase.Equals("DECIMAL") Or _
                        dbTypeUCase.Equals("NUMERIC") Or _
                        dbTypeUCase.Equals("VARBINARY") Then
                    ' An empty length leaves the type bare, e.g. nvarchar with no length set
                    ' becomes just nvarchar.
                    If columnLength.Length > 0 Then
                        result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " " & dbType & _
                            "(" & columnLength.Replace(".", ",") & ")", 0)
                    Else
                        result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " " & dbType, 0)
                    End If
                ElseIf dbTypeUCase.Equals("HIERARCHYID") Then
                    If columnLength.Length > 0 Then
                        result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " varchar(" & _
                            columnLength.Replace(".", ",") & ")", 0)
                    Else
                        result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " varchar", 0)
                    End If

                ElseIf dbTypeUCase.Equals("GEOGRAPHY") Or dbTypeUCase.Equals("GEOMETRY") Then
                    result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " nvarchar(max)", 0)
                ElseIf dbTypeUCase.Equals("XML") Then
                    result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " ntext", 0)
                Else
                    result &= DBDeploymentTools.pFormat(1, paramPrefix & columnName & " " & dbType, 0)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Maps the schema's "variant" type name to SQL Server's sql_variant; every other name
        ''' passes through unchanged. The comparison is case-sensitive, so "Variant" is not mapped.
        ''' </summary>
        Private Function ConvertDbType(ByVal dbType As String) As String
            If dbType = "variant" Then
                Return "sql_variant"
            Else
                Return dbType
            End If
        End Function

#End Region

    End Class

End Namespace
