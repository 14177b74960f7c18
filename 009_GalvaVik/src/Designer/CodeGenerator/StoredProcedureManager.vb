' Produces stored procedure scripts for each table definition, writes them as files plus a batch
' loader, and installs them in the database with a rollback path. GenerateSQLFiles runs first. For
' each table it builds SQL Server drop/create pairs or one Oracle package specification and body.
' Each script goes into storeProcCodeList, normally with a parallel 1 or 0 flag in
' storeProcModifiedList. CompileToDatabase then walks storeProcCodeList in order and applies
' flagged entries through ApplyDataBaseSQLCode; on failure it replays the rollback entries it
' queued before rethrowing. DropStoredProcedures and both ApplyDataBaseSQLCode overloads are
' Shared and use no instance state.
Imports System.IO
Imports System.Text
Imports System.Management

Imports DestinationConnection = BaseClasses.Configuration.DatabaseConnection
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer.CodeGenerator

    ''' <summary>
    ''' Nothing in the class ever clears its lists. Entries from one GenerateSQLFiles call therefore
    ''' stay in place for any later call on the same instance.
    ''' </summary>
    Friend Class StoredProcedureManager
        ' This class is used to
        '   1.  Generate code for SQL Server stored procedures
        '   2.  Compile SQL server stored procedures into database

        Const CRLF = ControlChars.NewLine

        Dim status As Integer = 0 ' build status (-1=error;  0=normal;  1=abort)
        ''' <summary>
        ''' Ordered scripts to run. For SQL Server each procedure contributes a drop entry followed
        ''' by its create entry. A procedure the table does not allow contributes two empty entries
        ''' instead, so positions stay aligned with the flag list.
        ''' </summary>
        Dim storeProcCodeList As New ArrayList ' list of stored procedures to be created TableCode
        ''' <summary>
        ''' Parallel to storeProcCodeList, position by position. Integer 1 means the matching entry
        ''' should be applied and 0 means it can be skipped. CompileToDatabase only trusts these
        ''' flags when both lists have the same Count.
        ''' </summary>
        Dim storeProcModifiedList As New ArrayList ' Used in determining if storeProcCodeList needs to be modified
        ''' <summary>
        ''' CompileToDatabase reads this list at the same index as storeProcCodeList. Every entry
        ''' added here through AddToCodeList is marked with setRestoreOldDef(True).
        ''' </summary>
        Dim rollBackStoreProcCodeList As New ArrayList ' list of rollback data structure to be used if errors occur during stored procedure creation
        ''' <summary>
        ''' Filled during CompileToDatabase with the rollback entries of the scripts handled so far.
        ''' If a later script fails, these entries are replayed in the order they were added.
        ''' </summary>
        Dim masterRollBackCode As New ArrayList ' used to rollback stored procedure code if errors occur

        Private messageDelegate As StatusMessageEventHandler
        ''' <summary>
        ''' Invoked once per SQL Server procedure file written, or four times per Oracle package
        ''' file, to advance the build dialog counter.
        ''' </summary>
        Private incrementDelegate As BuildStatusDialog.IncrementCounterDelegate

        ''' <summary>
        ''' Table definitions to generate for. GenerateSQLFiles reads each element as an
        ''' XmlTableDefinition through its typed loop variable.
        ''' </summary>
        Dim _tables As ArrayList

        ''' <summary>
        ''' Only stores references. The tables are read by GenerateSQLFiles and the delegates are
        ''' used by ShowMessage and the file-writing steps.
        ''' </summary>
        Friend Sub New(ByVal tables As ArrayList, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            _tables = tables
            Me.messageDelegate = messageDelegate
            Me.incrementDelegate = incrementDelegate
        End Sub

        ''' <summary>
        ''' regenerateAll is passed to every file write. The flags recorded here are what
        ''' CompileToDatabase reads when its own regenerateAll is False.
        ''' </summary>
        Friend Sub GenerateSQLFiles(Optional ByVal regenerateAll As Boolean = False)
            Dim t As XmlTableDefinition
            For Each t In _tables

                ' Only SQL Server, Azure SQL and Oracle connections produce code. Any other server
                ' type adds nothing to the lists, but the message below is still shown for it.
                Select Case t.Connection.TypeOfServer
                    Case DestinationConnection.ServerType.MS_SQL_SERVER, DestinationConnection.ServerType.MS_SQL_AZURE
                        GenStoredProcedureCodeSqlServer(t, False, regenerateAll)
                    Case DestinationConnection.ServerType.Oracle
                        GenStoredProcedureCodeOracle(t, False, regenerateAll)
                    Case Else
                        ' nothing
                End Select
                ShowMessage("Created stored procedures for table " & t.TableName, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
            Next
        End Sub

        ''' <summary>
        ''' Builds LoadStoredProcedures.bat, a wrapper that calls LoadStoredProcedures.exe once per
        ''' table of the open application. If no application is open, or it has no such tables, no
        ''' file is written.
        ''' </summary>
        Friend Sub WriteBatchFileToLoadStoredProcedures()
            Dim loadSPString As New StringBuilder

            Dim tables As List(Of XmlTableDefinition)

            If (ApplicationFunctions.IsApplicationOpen()) Then
                tables = ApplicationFunctions.GetLinkedNonVirtualTables(True)
                If (Not IsNothing(tables) AndAlso tables.Count > 0) Then
                    Dim i As Integer = 0
                    ' Nothing entries in the table list are skipped rather than stopping the batch
                    ' generation.
                    For i = 0 To tables.Count - 1
                        Dim t As XmlTableDefinition = tables(i)
                        If Not IsNothing(t) Then
                            Dim tableName As String = t.TableName
                            ' The unique name is mapped back to the table name, and spaces become
                            ' underscores in the -table argument; for example, Order Items is
                            ' passed as "Order_Items".
                            tableName = TableNamingManager.GetTableNameFromTableUniqueName(tableName)

                            ' The %...% tokens are batch variables that the header below sets from
                            ' the script's arguments, so each line is only resolved when the batch
                            ' runs.
                            loadSPString.Append("LoadStoredProcedures.exe -application %APPLICATION_NAME% -directory %STORED_PROC_DIR% -server %SERVERNAME% -database %DATABASENAME% -table """ & tableName.Replace(" ", "_") & """ %AUTHENTICATION%")
                            loadSPString.Append(CRLF)
                        End If
                    Next
                End If
            End If

            ' With no table lines, nothing is written, and any earlier LoadStoredProcedures.bat is
            ' left in place.
            If (loadSPString.Length > 0) Then
                Dim batchString As New StringBuilder
                batchString.Append(CRLF)
                batchString.Append("@setlocal")
                batchString.Append(CRLF)
                batchString.Append("@echo off")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append("rem NEED AT LEAST 4 PARAMETERS")
                batchString.Append(CRLF)
                ' Argument rules the script enforces: fewer than four arguments go to :SYNTAX, and
                ' exactly four select Windows authentication. Five arguments, or more than six,
                ' also go to :SYNTAX. Exactly six pass %5 and %6 on as username and password.
                batchString.Append("if ""%4"" == """" goto :SYNTAX")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append("SET APPLICATION_NAME=%1")
                batchString.Append(CRLF)
                batchString.Append("SET STORED_PROC_DIR=%2")
                batchString.Append(CRLF)
                batchString.Append("SET SERVERNAME=%3")
                batchString.Append(CRLF)
                batchString.Append("SET DATABASENAME=%4")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append("rem IF ONLY 4 PARAMETERS, THIS IS WINDOWS AUTHENTICATION")
                batchString.Append(CRLF)
                batchString.Append("if ""%5"" == """" (")
                batchString.Append(CRLF)
                batchString.Append("    SET AUTHENTICATION=-WindowsAuthentication")
                batchString.Append(CRLF)
                batchString.Append(") else (")
                batchString.Append(CRLF)
                batchString.Append("    rem IF MORE THAN 6 PARAM, IT'S INVALID")
                batchString.Append(CRLF)
                batchString.Append("    if not ""%7"" == """" goto :SYNTAX")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append("    rem THERE'S NO 6TH PARAMETER, IT'S INVALID")
                batchString.Append(CRLF)
                batchString.Append("    if ""%6"" == """" goto :SYNTAX")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append("    rem SQLUSERNAME=%5")
                batchString.Append(CRLF)
                batchString.Append("    rem SQLPASSWORD=%6")
                batchString.Append(CRLF)
                ' Username and password are passed on in quotes, so values containing spaces reach
                ' LoadStoredProcedures.exe as single arguments.
                batchString.Append("    SET AUTHENTICATION=-username ""%5"" -password ""%6""")
                batchString.Append(CRLF)
                batchString.Append(")")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                ' The per-table commands sit between the argument checks and goto :END, so a valid
                ' call runs them and skips the usage text.
                batchString.Append(loadSPString.ToString())
                batchString.Append(CRLF)
                batchString.Append("goto :END")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                ' :SYNTAX prints the usage text and its examples, then falls through to :END.
                batchString.Append(":SYNTAX")
                batchString.Append(CRLF)
                batchString.Append("ECHO.")
                batchString.Append(CRLF)
                batchString.Append("ECHO USAGE:")
                batchString.Append(CRLF)
                batchString.Append("ECHO.")
                batchString.Append(CRLF)
                batchString.Append("ECHO Windows Server Authentication:")
                batchString.Append(CRLF)
                batchString.Append("ECHO        LoadStoredProcedures.bat [ApplicationName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [ApplicationDirectory]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [ServerName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [DatabaseName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO.")
                batchString.Append(CRLF)
                batchString.Append("ECHO SQL Server Authentication:")
                batchString.Append(CRLF)
                batchString.Append("ECHO        LoadStoredProcedures.bat [ApplicationName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [ApplicationDirectory]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [ServerName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [DatabaseName]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [Username]")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 [Password]")
                batchString.Append(CRLF)
                batchString.Append("ECHO.")
                batchString.Append(CRLF)
                batchString.Append("ECHO Example of Windows Server Authentication:")
                batchString.Append(CRLF)
                batchString.Append("ECHO        LoadStoredProcedures.bat MyApplication C:\MyApplication")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 MySQLServerName MyDatabaseName")
                batchString.Append(CRLF)
                batchString.Append("ECHO.")
                batchString.Append(CRLF)
                batchString.Append("ECHO Example of SQL Server Authentication:")
                batchString.Append(CRLF)
                batchString.Append("ECHO        LoadStoredProcedures.bat MyApplication")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 ""C:\My Application Folder""")
                batchString.Append(CRLF)
                batchString.Append("ECHO                                 MySQLServerName MyDatabaseName sa sapassword")
                batchString.Append(CRLF)
                batchString.Append(CRLF)
                batchString.Append(":END")
                batchString.Append(CRLF)

                ' Write to file
                Dim spDestPath As String = CommonUtils.GetApplicationStoredProcedurePath("", "")
                ' Written to the same folder that the SQL Server and Oracle generators use for the
                ' procedure files.
                FileWriter.write1(spDestPath & "\LoadStoredProcedures.bat", batchString.ToString(), False)
            End If
        End Sub

        '
        ' stored procedure code for all the tables
        ' includes Drop and Create
        '     isForRollback:   true then this is for rollback list
        Private Sub AddToCodeList(ByRef tCode As TableCode, ByVal isForRollback As Boolean)
            ' Rollback entries are marked with setRestoreOldDef(True). CompileToDatabase checks
            ' this mark to decide whether to queue a rollback entry before or after applying the
            ' new script.
            If (Not isForRollback) Then
                storeProcCodeList.Add(tCode)
            Else
                tCode.setRestoreOldDef(True)
                rollBackStoreProcCodeList.Add(tCode)
            End If
        End Sub

        ''' <summary>
        ''' Generates up to nine SQL Server procedures for one table, always in the order Add,
        ''' Update, Delete, DeleteRecords, Get, GetList, DrillDown, GetStats, Export. Each procedure
        ''' adds exactly two entries to the list that isRollBackCode selects, so a table always adds
        ''' 18 entries and CompileToDatabase can pair them by position.
        ''' </summary>
        Private Sub GenStoredProcedureCodeSqlServer(ByRef tableDef As XmlTableDefinition, ByVal isRollBackCode As Boolean, Optional ByVal regenerateAll As Boolean = False)
            Dim code As String = ""
            Dim fileString As String
            Dim connectionName As String = ""
            Dim DropcodeStr As String
            Dim spFilePath As String = ""

            ' A Nothing table adds no entries at all, so the pairs from other tables keep their
            ' positions.
            If (IsNothing(tableDef)) Then
                Return
            End If

            Dim sp As IStoredProcedureGenerator
            sp = New SQLStoredProcedureGenerator(tableDef)
            Dim tableName As String = tableDef.TableName

            spFilePath = CommonUtils.GetApplicationStoredProcedurePath("", "")
            ' Every procedure name is spBaseName plus a suffix such as Add or GetList.
            ' DropStoredProcedures rebuilds the same names, so the suffixes in both methods must
            ' stay in step.
            Dim spBaseName As String = NamingPolicy.GetStoredProcedureBasename(tableDef)
            Dim spName As String

            Dim tcode As TableCode

            ' Each TableCode carries the connection name, so ApplyDataBaseSQLCode later runs it
            ' against this table's database.
            connectionName = tableDef.ConnectionName
            ' Our First Stored Proc Add
            If tableDef.CanCreateRecords Then
                spName = spBaseName + "Add"
                ' The drop is its own entry ahead of the create because each entry runs as a
                ' separate command, and SQL Server requires CREATE PROCEDURE to start its batch.
                DropcodeStr = sp.GenerateDrop(spName)
                tcode = New TableCode(DropcodeStr, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                code = sp.GenerateAdd(False)
                tcode = New TableCode(code, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                ' The file holds the drop, GO, SET ANSI_NULLS ON, GO, SET QUOTED_IDENTIFIER ON, GO
                ' and the definition. GO is a client batch separator, which is why the database
                ' path sends the two separate entries instead of this text.
                fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)

                ' In rollback mode only the lists are filled; no file is written and no flags are
                ' recorded.
                If Not isRollBackCode Then
                    ' write1's result counts as "file written". True advances the dialog and flags
                    ' both entries 1 so CompileToDatabase applies them. False flags both 0, so
                    ' both are skipped when regenerateAll is False.
                    If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        storeProcModifiedList.Add(1)
                        storeProcModifiedList.Add(1)
                    Else
                        storeProcModifiedList.Add(0)
                        storeProcModifiedList.Add(0)
                    End If
                End If
            Else
                ' When creating records is not allowed, two empty placeholders keep the 18-entry
                ' layout. They are flagged 1, but ApplyDataBaseSQLCode returns at once for empty
                ' code, so nothing reaches the database and an existing Add procedure is not
                ' dropped either.
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                storeProcModifiedList.Add(1)
                storeProcModifiedList.Add(1)
            End If

            ' Our First Stored Proc Update
            If tableDef.CanEditRecords Then
                ' Update follows the same drop, create, file and flag pattern, gated by
                ' CanEditRecords.
                spName = spBaseName + "Update"
                DropcodeStr = sp.GenerateDrop(spName)
                tcode = New TableCode(DropcodeStr, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                code = sp.GenerateUpdate(False)
                tcode = New TableCode(code, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
                If Not isRollBackCode Then
                    If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        storeProcModifiedList.Add(1)
                        storeProcModifiedList.Add(1)
                    Else
                        storeProcModifiedList.Add(0)
                        storeProcModifiedList.Add(0)
                    End If
                End If
            Else
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                storeProcModifiedList.Add(1)
                storeProcModifiedList.Add(1)
            End If

            ' Our First Stored Proc Delete
            If tableDef.CanDeleteRecords Then
                ' Delete and DeleteRecords are both gated by CanDeleteRecords, so they appear
                ' together or become placeholders together.
                spName = spBaseName + "Delete"
                DropcodeStr = sp.GenerateDrop(spName)
                tcode = New TableCode(DropcodeStr, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                code = sp.GenerateDelete(False)
                tcode = New TableCode(code, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
                If Not isRollBackCode Then
                    If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        storeProcModifiedList.Add(1)
                        storeProcModifiedList.Add(1)
                    Else
                        storeProcModifiedList.Add(0)
                        storeProcModifiedList.Add(0)
                    End If
                End If
            Else
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                storeProcModifiedList.Add(1)
                storeProcModifiedList.Add(1)
            End If

            ' Our First Stored Proc DeleteRecords (this is also a delete proc)
            If tableDef.CanDeleteRecords Then
                spName = spBaseName + "DeleteRecords"
                DropcodeStr = sp.GenerateDrop(spName)
                tcode = New TableCode(DropcodeStr, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                ' DeleteRecords takes its body from GenerateDeleteList, not from GenerateDelete.
                code = sp.GenerateDeleteList(False)
                tcode = New TableCode(code, connectionName)
                AddToCodeList(tcode, isRollBackCode)
                fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
                If Not isRollBackCode Then
                    If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        storeProcModifiedList.Add(1)
                        storeProcModifiedList.Add(1)
                    Else
                        storeProcModifiedList.Add(0)
                        storeProcModifiedList.Add(0)
                    End If
                End If
            Else
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                AddToCodeList(New TableCode("", connectionName), isRollBackCode)
                storeProcModifiedList.Add(1)
                storeProcModifiedList.Add(1)
            End If

            ' Our First Stored Proc Get
            spName = spBaseName + "Get"
            ' Get and the four procedures after it have no permission check here and are generated
            ' for every table. In the Oracle path, by contrast, Get depends on CanViewRecords.
            DropcodeStr = sp.GenerateDrop(spName)
            tcode = New TableCode(DropcodeStr, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            code = sp.GenerateGet(False)
            tcode = New TableCode(code, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
            If Not isRollBackCode Then
                If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
            ' Our First Stored Proc GetList
            spName = spBaseName + "GetList"
            DropcodeStr = sp.GenerateDrop(spName)
            tcode = New TableCode(DropcodeStr, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            code = sp.GenerateGetList(False)
            tcode = New TableCode(code, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
            If Not isRollBackCode Then
                If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
            ' Our First Stored Proc DrillDown
            spName = spBaseName + "DrillDown"
            DropcodeStr = sp.GenerateDrop(spName)
            tcode = New TableCode(DropcodeStr, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            code = sp.GenerateDrillDown(False)
            tcode = New TableCode(code, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
            If Not isRollBackCode Then
                If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
            ' Our First Stored Proc GetStats
            spName = spBaseName + "GetStats"
            DropcodeStr = sp.GenerateDrop(spName)
            tcode = New TableCode(DropcodeStr, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            code = sp.GenerateGetStats(False)
            tcode = New TableCode(code, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
            If Not isRollBackCode Then
                If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
            ' Our First Stored Proc Export
            spName = spBaseName + "Export"
            DropcodeStr = sp.GenerateDrop(spName)
            tcode = New TableCode(DropcodeStr, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            code = sp.GenerateExport(False)
            tcode = New TableCode(code, connectionName)
            AddToCodeList(tcode, isRollBackCode)
            fileString = DBDeploymentTools.pFormat(0, DropcodeStr, 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, "SET ANSI_NULLS ON", 1) & DBDeploymentTools.pFormat(0, "GO", 1) & DBDeploymentTools.pFormat(0, "SET QUOTED_IDENTIFIER ON", 1) & DBDeploymentTools.pFormat(0, "GO", 2) & DBDeploymentTools.pFormat(0, code, 1)
            If Not isRollBackCode Then
                If (FileWriter.write1(spFilePath & "\" & spName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp), fileString, regenerateAll)) Then
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds one Oracle package per table: a specification in headerCode and a body in
        ''' bodyCode. Each becomes one list entry, header first, so CompileToDatabase creates the
        ''' specification before the body.
        ''' </summary>
        Private Sub GenStoredProcedureCodeOracle(ByRef tableDef As XmlTableDefinition, ByVal isRollBackCode As Boolean, Optional ByVal regenerateAll As Boolean = False)

            ' Checked before any work, so a cancelled build adds no entries for this table;
            ' cleanup is left to BuildMenuHandler.
            If BuildMenuHandler.StopBuild Then
                ' Build has been cancelled
                BuildMenuHandler.ProcessCancelCleanup()
                Return
            End If

            Dim headerCode As New StringBuilder
            Dim bodyCode As New StringBuilder

            Dim connectionName As String = ""
            Dim spFilePath As String = ""

            If (IsNothing(tableDef)) Then
                Return
            End If

            Dim sp As IStoredProcedureGenerator
            sp = New OracleStoredProcedureGenerator(tableDef)
            Dim tableName As String = tableDef.TableName

            spFilePath = CommonUtils.GetApplicationStoredProcedurePath("", "")
            Dim spBaseName As String = NamingPolicy.GetStoredProcedureBasename(tableDef)

            Dim fullyQualifiedPackageName As String
            ' The owner is double-quoted, which keeps its exact case in Oracle, while spBaseName
            ' is left unquoted; for example, owner Sales and base name Orders give "Sales".Orders.
            fullyQualifiedPackageName = """" & tableDef.Owner & """." & spBaseName

            connectionName = tableDef.ConnectionName
            ' CREATE OR REPLACE makes both entries rerunnable, so no separate drop entry is needed
            ' as in the SQL Server path.
            headerCode.Append("CREATE OR REPLACE PACKAGE " & fullyQualifiedPackageName & " AS" & vbCrLf & vbCrLf)
            bodyCode.Append("CREATE OR REPLACE PACKAGE BODY " & fullyQualifiedPackageName & " AS" & vbCrLf & vbCrLf)

            ' GenerateHeader output goes only into the specification. Each later Generate call
            ' supplies a declaration when passed True and an implementation when passed False.
            headerCode.Append(sp.GenerateHeader & vbCrLf & vbCrLf)

            ' The permission flags decide which members exist. An absent member is simply not
            ' declared, with no placeholder, because each package part is a single entry.
            If (tableDef.CanCreateRecords) Then
                headerCode.Append(sp.GenerateAdd(True) & CRLF)
                bodyCode.Append(sp.GenerateAdd(False) & CRLF)
            End If
            If (tableDef.CanEditRecords) Then
                headerCode.Append(sp.GenerateUpdate(True) & CRLF)
                bodyCode.Append(sp.GenerateUpdate(False) & CRLF)
            End If
            If (tableDef.CanDeleteRecords) Then
                headerCode.Append(sp.GenerateDelete(True) & CRLF)
                bodyCode.Append(sp.GenerateDelete(False) & CRLF)
                headerCode.Append(sp.GenerateDeleteList(True) & CRLF)
                bodyCode.Append(sp.GenerateDeleteList(False) & CRLF)
            End If
            ' Get depends on CanViewRecords here. GetList, DrillDown, GetStats and Export are
            ' added for every table.
            If (tableDef.CanViewRecords) Then
                headerCode.Append(sp.GenerateGet(True) & CRLF)
                bodyCode.Append(sp.GenerateGet(False) & CRLF)
            End If
            headerCode.Append(sp.GenerateGetList(True) & CRLF)
            bodyCode.Append(sp.GenerateGetList(False) & CRLF)
            headerCode.Append(sp.GenerateDrillDown(True) & CRLF)
            bodyCode.Append(sp.GenerateDrillDown(False) & CRLF)
            headerCode.Append(sp.GenerateGetStats(True) & CRLF)
            bodyCode.Append(sp.GenerateGetStats(False) & CRLF)
            headerCode.Append(sp.GenerateExport(True) & CRLF)
            bodyCode.Append(sp.GenerateExport(False) & CRLF)

            headerCode.Append("END " & spBaseName & ";" & ControlChars.NewLine)
            bodyCode.Append("END " & spBaseName & ";" & ControlChars.NewLine)

            ' Exactly two entries per Oracle table, against 18 for SQL Server, so the flags below
            ' also come in pairs.
            AddToCodeList(New TableCode(headerCode.ToString, connectionName), isRollBackCode)
            AddToCodeList(New TableCode(bodyCode.ToString, connectionName), isRollBackCode)

            Dim spFilename As String
            ' One file per package, named after spBaseName with the stored procedure extension.
            spFilename = Path.Combine(spFilePath, spBaseName & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.StoredProcedure, CodeLanguage.CSharp))

            Dim spFileExists As Boolean = File.Exists(spFilename)

            ' Unless regenerating, an existing file is rewritten only when its text differs.
            ' Otherwise both flags are 0 and CompileToDatabase skips the package.
            If (regenerateAll = False) AndAlso spFileExists Then
                Dim spFileContents As String = CommonUtils.ReadTextFile(spFilename)
                Dim newContents As String
                ' newContents follows the layout of the four writes below: header, three line
                ' breaks, body, one line break. This lets the ordinal comparison be made against
                ' exactly what would be written.
                newContents = headerCode.ToString & vbCrLf & vbCrLf & vbCrLf & bodyCode.ToString & CRLF

                If String.CompareOrdinal(spFileContents, newContents) <> 0 Then
                    ' When IsWriteAllowed refuses, the path is recorded in
                    ' DeploymentTools.ReadOnlyFiles and both flags are 0, so the database is not
                    ' updated either.
                    If PageUtils.IsWriteAllowed(spFilename, False, False, "saved", False) Then
                        ' The file is written in four calls, each followed by a counter step, so
                        ' one package advances the dialog by four.
                        SharedUtils.WriteTextFile(spFilename, headerCode.ToString, False, True, "UTF8")
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        SharedUtils.WriteTextFile(spFilename, vbCrLf & vbCrLf & vbCrLf, True, True, "UTF8")
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        SharedUtils.WriteTextFile(spFilename, bodyCode.ToString, True, True, "UTF8")
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        SharedUtils.WriteTextFile(spFilename, CRLF, True, True, "UTF8")
                        Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                        storeProcModifiedList.Add(1)
                        storeProcModifiedList.Add(1)
                    Else
                        DeploymentTools.ReadOnlyFiles.Add(spFilename)
                        storeProcModifiedList.Add(0)
                        storeProcModifiedList.Add(0)
                    End If
                Else
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            Else
                ' A forced or first-time write follows the same four-step write and flag rules,
                ' without comparing contents first.
                If PageUtils.IsWriteAllowed(spFilename, False, False, "saved", False) Then
                    SharedUtils.WriteTextFile(spFilename, headerCode.ToString, False, True, "UTF8")
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    SharedUtils.WriteTextFile(spFilename, vbCrLf & vbCrLf & vbCrLf, True, True, "UTF8")
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    SharedUtils.WriteTextFile(spFilename, bodyCode.ToString, True, True, "UTF8")
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    SharedUtils.WriteTextFile(spFilename, CRLF, True, True, "UTF8")
                    Me.incrementDelegate.Invoke(BuildStatusDialog.Increment.StoreProcedure)
                    storeProcModifiedList.Add(1)
                    storeProcModifiedList.Add(1)
                Else
                    DeploymentTools.ReadOnlyFiles.Add(spFilename)
                    storeProcModifiedList.Add(0)
                    storeProcModifiedList.Add(0)
                End If
            End If
        End Sub

        '
        ' compile stored procedure code to SQL database:
        '
        '   SQL Server:  Insql
        ' Invariant:  if a storeProc creation failed, will Rollback all the other
        '             steps
        Private Shared Function GetPercentageIncrement(ByVal noOftoredProcedure As Integer) As Integer
            ' Maps the estimated procedure count to a progress step in percent; larger counts get
            ' finer steps. For example, 10 procedures give 50 (reports at 50% and 100%), 300 give
            ' 10, and 5000 or more give 2.
            If (noOftoredProcedure < 50) Then
                Return 50
            ElseIf (noOftoredProcedure < 100) Then
                Return 25
            ElseIf (noOftoredProcedure < 200) Then
                Return 20
            ElseIf (noOftoredProcedure < 500) Then
                Return 10
            ElseIf (noOftoredProcedure < 2500) Then
                Return 5
            ElseIf (noOftoredProcedure < 5000) Then
                Return 4
            Else
                Return 2
            End If
        End Function

        ''' <summary>
        ''' Must run after GenerateSQLFiles has filled the lists. Entries are applied one by one in
        ''' list order, each in its own transaction, so scripts already applied stay committed and
        ''' only masterRollBackCode can undo them.
        ''' </summary>
        Friend Sub CompileToDatabase(Optional ByVal regenerateAll As Boolean = False)
            Dim prevTableIndex As Integer ' prev table code index
            Dim tcode As TableCode ' table code
            Dim tcodeRB As TableCode = Nothing ' table rollback code
            Dim message As String = ""
            Dim storeProcChanged As Boolean
            ' Entries come in pairs, so about half the count estimates the number of procedures.
            ' For example, one SQL Server table gives 18 entries: (18 + 1) / 2 = 9.5, and CInt
            ' rounds half to even, giving 10.
            Dim noOftoredProcedure As Integer = CInt((storeProcCodeList.Count + 1) / 2)
            Dim fromIndex As Integer = 0
            ' With an empty list toIndex is -1, so the loop body never runs and no message is
            ' shown.
            Dim toIndex As Integer = storeProcCodeList.Count - 1
            Dim percentageIncrement As Integer = GetPercentageIncrement(noOftoredProcedure)
            If (noOftoredProcedure > 0) Then
                ShowMessage("Installing stored procedures in database", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
            End If

            Dim division As Integer
            Dim iteration As Integer
            Dim remainder As Integer

            Try
                For prevTableIndex = fromIndex To toIndex Step 1
                    tcode = storeProcCodeList.Item(prevTableIndex)
                    Try

                        storeProcChanged = True
                        ' Flags are honoured only when regenerateAll is False and the flag list
                        ' has the same Count as the code list; in every other case each entry is
                        ' applied.
                        If (regenerateAll = False) Then
                            If (Not storeProcModifiedList Is Nothing) Then
                                If (storeProcModifiedList.Count = storeProcCodeList.Count) Then
                                    ' Flags are stored as Integer objects in the ArrayList, so
                                    ' CInt unboxes them. Any value other than 1 means skip.
                                    If (CInt(storeProcModifiedList.Item(prevTableIndex)) <> 1) Then
                                        storeProcChanged = False
                                    End If
                                End If
                            End If
                        End If

                        If (storeProcChanged) Then
                            ' if the script failed:  then Rollback code might be this one
                            If (Not IsNothing(rollBackStoreProcCodeList) AndAlso rollBackStoreProcCodeList.Count > prevTableIndex) Then
                                ' Rollback entries are matched purely by position, so the rollback
                                ' list has to follow the same layout as storeProcCodeList.
                                tcodeRB = rollBackStoreProcCodeList.Item(prevTableIndex)
                            End If

                            ' Empty rollback entries, such as placeholders, are never queued, so
                            ' nothing is replayed for them.
                            If (Not IsNothing(tcodeRB) AndAlso tcodeRB.getCode.Length > 0) Then
                                ' Entries marked as restoring an old definition are queued before
                                ' applying, so they are replayed even if this very script fails.
                                ' Other entries are queued only after their script succeeds.
                                If (tcodeRB.isRestoreOldDef) Then
                                    ' this is previous def, has to restore it first
                                    masterRollBackCode.Add(tcodeRB)
                                    ApplyDataBaseSQLCode(tcode)
                                Else
                                    ' this is new def, has to apply the good one first then prepare the rollback
                                    ' in case of error
                                    ApplyDataBaseSQLCode(tcode)
                                    masterRollBackCode.Add(tcodeRB)
                                End If
                            Else
                                ' Without a usable rollback entry, the script is applied with
                                ' nothing queued to undo it.
                                ApplyDataBaseSQLCode(tcode)
                            End If
                        End If
                    Catch ex As Exception
                        ' The message includes the failing script, with LF line ends converted to
                        ' CRLF for display. Rethrowing it hands control to the outer Catch, which
                        ' starts the rollback.
                        message = "Failed to apply Transact-SQL code:" & CRLF & DBDeploymentTools.replaceCharByString(tcode.getCode, ControlChars.Lf, CRLF) & CRLF & ex.Message & CRLF & CRLF
                        Throw New Exception(message)
                    End Try
                    ' Progress trace for 18 entries (toIndex 17) and a 50% step, so division = 2.
                    ' Index 0 gives 0 and prints nothing. At index 9, 18 Mod 17 = 1 < 2 and
                    ' CInt(18 / 17) = 1, so 50% is reported. At index 17, 34 Mod 17 = 0 and
                    ' CInt(34 / 17) = 2, giving 100%, which is reported as finished.
                    division = CInt(100 / percentageIncrement)
                    iteration = prevTableIndex * division
                    remainder = iteration Mod toIndex
                    ' A remainder below division means iteration has just passed a multiple of
                    ' toIndex, which marks the next step boundary.
                    If (remainder < division) Then
                        remainder = CInt(iteration / toIndex)
                        remainder = remainder * percentageIncrement
                        If (remainder > 0) Then
                            If (remainder = 100) Then
                                ShowMessage("Finished installing all stored procedures in database", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                            Else
                                ShowMessage("Finished installing " & remainder & "% of stored procedures in database", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                            End If
                        End If
                    End If
                Next prevTableIndex

            Catch exc As Exception
                ' Rollback replays the queued entries in the order they were queued. If one fails,
                ' the replay stops and both messages are thrown together; otherwise the original
                ' exception is rethrown.
                Dim j As Integer
                For j = 0 To masterRollBackCode.Count - 1 Step 1
                    tcode = masterRollBackCode.Item(j)
                    Try
                        ApplyDataBaseSQLCode(tcode)
                    Catch ex As Exception
                        message = "Failed to rollback stored procedure code:" & CRLF & DBDeploymentTools.replaceCharByString(tcode.getCode, ControlChars.Lf, CRLF) & CRLF & ex.Message & CRLF & CRLF
                        Throw New Exception(ex.Message & message)
                    End Try
                Next j
                Throw exc
            End Try
        End Sub

        ' Applies the SQL code to the SQL Server database.
        ' Or throws an exception if error.
        Friend Shared Sub ApplyDataBaseSQLCode(ByRef tcode As TableCode)
            ' A Nothing entry, Nothing code and empty code are all ignored without error, which is
            ' what makes the empty placeholder entries harmless.
            If Not IsNothing(tcode) Then
                If tcode.getCode Is Nothing Then
                    Return
                End If
                If (tcode.getCode.ToString = "") Then
                    Return
                End If
                ' Delegates to the string overload with the entry's own connection name.
                ApplyDataBaseSQLCode(tcode.getCode, tcode.getConnectionName)

            End If
        End Sub

        ' Applies the SQL code to the database.
        ' Or throws an exception if error.
        Friend Shared Sub ApplyDataBaseSQLCode(ByVal code As String, ByVal connectionName As String)
            ' A Nothing or empty script does nothing.
            If Not IsNothing(code) Then
                If (code = "") Then
                    Return
                End If

                ' The connection is looked up by name in a new DatabaseConnectionList on each
                ' call, so every script opens its own connection.
                Dim dbConnectionList As New DatabaseConnectionList
                Dim destConnection As DestinationConnection = dbConnectionList.Item(connectionName)
                ' Oracle goes through System.Data.OracleClient with the native connection string;
                ' every other server type uses OleDb with ToOleDBConnectionString.
                If destConnection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
                    Dim connection As Data.OracleClient.OracleConnection = Nothing
                    ' CRLF pairs become LF, so the script text sent to Oracle uses bare line
                    ' feeds.
                    code = code.Replace(CRLF, vbLf)

                    Try
                        Dim connectionString As String = destConnection.ToConnectionString
                        connection = New Data.OracleClient.OracleConnection(connectionString)
                        connection.Open()

                        Dim transaction As Data.OracleClient.OracleTransaction
                        ' The whole script runs as one command in its own transaction, committed
                        ' only after ExecuteNonQuery returns.
                        transaction = connection.BeginTransaction()

                        Dim cmd As Data.OracleClient.OracleCommand = New Data.OracleClient.OracleCommand(code, connection, transaction)

                        cmd.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        ' The failure is rethrown carrying only the inner message;
                        ' CompileToDatabase adds the script text itself.
                        Throw New Exception("ApplyDataBaseSQLCode: Failed to apply SQL code: " & ex.Message)
                    Finally
                        ' Return the DB connection to the pool of reusable connections
                        ' See this link for more info about OleDbConnection pooling:
                        ' http://msdn.microsoft.com/library/en-us/accessdata/ad/pooling_in_the_oledb_.net_framework_data_provider.asp

                        If Not connection Is Nothing AndAlso connection.State = ConnectionState.Open Then
                            ' Closed in Finally on success and failure alike, as long as the
                            ' connection reached the Open state.
                            connection.Close()
                        End If
                    End Try

                Else

                    Dim connection As Data.OleDb.OleDbConnection = Nothing

                    Try

                        Dim connectionString As String = destConnection.ToOleDBConnectionString
                        connection = New Data.OleDb.OleDbConnection(connectionString)
                        connection.Open()

                        Dim transaction As Data.OleDb.OleDbTransaction
                        transaction = connection.BeginTransaction()

                        ' For SQL Server the script is one entry's text, either a drop or a
                        ' create, never the GO-separated file contents.
                        Dim cmd As Data.OleDb.OleDbCommand = New Data.OleDb.OleDbCommand(code, connection, transaction)

                        cmd.ExecuteNonQuery()
                        transaction.Commit()

                    Catch ex As Exception
                        Throw New Exception("ApplyDataBaseSQLCode: Failed to apply SQL code: " & ex.Message)
                    Finally
                        ' Return the DB connection to the pool of reusable connections
                        ' See this link for more info about OleDbConnection pooling:
                        ' http://msdn.microsoft.com/library/en-us/accessdata/ad/pooling_in_the_oledb_.net_framework_data_provider.asp

                        If Not connection Is Nothing AndAlso connection.State = ConnectionState.Open Then
                            connection.Close()
                        End If
                    End Try

                End If
            End If
        End Sub

        ' Drops the stored procedures on the database.
        ' Returns true if success.
        ' Returns false if error.
        Friend Shared Function DropStoredProcedures(ByVal tableDef As XmlTableDefinition) As Boolean
            ' Drops every procedure name the SQL Server path can create for the table, on the
            ' table's own connection. Failure is reported as False rather than thrown.
            If (IsNothing(tableDef)) Then
                Return False
            End If

            Dim applicationName As String = ApplicationFunctions.GetApplicationName()

            Dim spBaseName As String = NamingPolicy.GetStoredProcedureBasename(tableDef)

            Dim sp As IStoredProcedureGenerator = Nothing

            Dim retVal As Boolean = True

            ' Access and MySQL return True without touching the database. A server type not listed
            ' leaves sp as Nothing, so the first drop call fails inside the Try and the result is
            ' False.
            Select Case tableDef.Connection.TypeOfServer
                Case DestinationConnection.ServerType.MS_SQL_SERVER, DestinationConnection.ServerType.MS_SQL_AZURE
                    sp = New SQLStoredProcedureGenerator(tableDef)
                Case DestinationConnection.ServerType.Oracle
                    sp = New OracleStoredProcedureGenerator(tableDef)
                Case DestinationConnection.ServerType.MS_ACCESS, DestinationConnection.ServerType.MySQL
                    ' Not supported yet, so return True
                    Return True
            End Select

            Try
                ' Each drop runs in its own transaction, in this fixed order. Once one fails, the
                ' remaining drops are not attempted, and the ones before it stay applied.
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "Add"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "Delete"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "DeleteRecords"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "DrillDown"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "GetList"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "Get"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "GetStats"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "Export"), tableDef.ConnectionName)
                ApplyDataBaseSQLCode(sp.generateDrop(spBaseName & "Update"), tableDef.ConnectionName)
            Catch ex As Exception
                retVal = False
            End Try

            Return retVal
        End Function

        ''' <summary>
        ''' Sends the message with a Nothing sender; nothing is shown when no delegate was supplied.
        ''' </summary>
        Private Sub ShowMessage(ByVal message As String, ByVal level As StatusMessage.MessageLevel, ByVal priority As StatusMessage.MessagePriority)
            If (Not messageDelegate Is Nothing) Then
                messageDelegate.Invoke(Nothing, New StatusMessageEventArgs(message, level, priority))
            End If
        End Sub

    End Class
End Namespace
