' Generates the source files of one table's data-access and business layer by filling text
' templates with names, columns, formulas and filters taken from that table's definitions. The
' constructor loads the table's .tbf definition, its optional query definition, its run-time
' TableDefinition and the linked schema definition, and sorts the table into one of four type
' strings that pick template file names. Build then runs the create methods in a fixed order: the
' embedded definition, then the SqlAccess, table access and record classes, each as a one-time
' "safe" file and a "gen" file, then REST controllers when enabled. Each method reads a template,
' replaces its tags (ReplaceCommonTemplateTags supplies the shared names), compares the result
' with the file on disk and writes only when it differs and writing is allowed. It records refused
' paths in DeploymentTools.ReadOnlyFiles, adds the file to the project and reports progress
' through the two delegates held by the instance.
Imports System.Web
Imports Management = System.Management
Imports System.Xml

Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.CodeGenerator.XSLTCodeGenFunctions
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Configuration
Imports ComponentFactory.Krypton.Toolkit
Imports ColumnDefinition = GalvaVik.Designer.SchemaManagement.ColumnDefinition

Namespace Designer

    ''' <summary>
    ''' Holds the state of one table, set once in the constructor and read by every create method,
    ''' so each table needs its own instance. Callers construct it with the table name and call
    ''' Build; the create methods are Friend and can also be called one by one, but they depend on
    ''' the fields the constructor fills.
    ''' </summary>
    Friend Class DataAccessBuilder


#Region "Template Constants"

        ''' <summary>
        ''' Each TAG_ constant is a literal placeholder in template text. StringBuilder.Replace
        ''' swaps every occurrence of it, and leaves the text unchanged when a template lacks it, so
        ''' a tag can appear in any number of templates or in none.
        ''' </summary>
        Friend Const TAG_APP_NAMESPACE As String = "<!-- APP_NAMESPACE -->"
        Friend Const TAG_APP_NAME As String = "<!-- APP_NAME -->"
        Friend Const TAG_ASSEMBLY_NAME As String = "<!-- ASSEMBLY_NAME -->"
        Friend Const TAG_EMBEDDED_TDF_CLASS As String = "<!-- EMBEDDED_TDF_CLASS -->"
        Friend Const TAG_TABLE_DEFSTRING As String = "<!-- TABLE_DEFINITION_STRING -->"
        Friend Const TAG_TABLEDEF_NUMLINES As String = "<!-- TABLEDEF_NUMLINES -->"
        Friend Const TAG_RECORD_SAFE_CLASS As String = "<!-- RECORD_SAFE_CLASS -->"
        Friend Const TAG_RECORD_GEN_CLASS As String = "<!-- RECORD_GEN_CLASS -->"
        Friend Const TAG_RECORD_BASE_CLASS As String = "<!-- RECORD_BASE_CLASS_NAME -->"
        Friend Const TAG_TABLE_ACCESS_SAFE_CLASS As String = "<!-- TABLE_ACCESS_SAFE_CLASS -->"
        Friend Const TAG_TABLE_ACCESS_GEN_CLASS As String = "<!-- TABLE_ACCESS_GEN_CLASS -->"
        Friend Const TAG_SHARED_TABLE_ACCESS_HELPER_METHODS As String = "<!-- SHARED_TABLE_ACCESS_HELPER_METHODS -->"
        Friend Const TAG_TABLE_ACCESS_BASE_CLASS As String = "<!-- TABLE_ACCESS_BASE_CLASS_NAME -->"
        Friend Const TAG_TABLE_SQL_GEN_CLASS As String = "<!-- TABLE_SQL_GEN_CLASS -->"
        Friend Const TAG_TABLE_SQL_SAFE_CLASS As String = "<!-- TABLE_SQL_SAFE_CLASS -->"
        Friend Const TAG_TABLE_SQL_CONSTRUCTOR_PARAMETER_DECLERATIONS As String = "<!-- TABLE_SQL_CONSTRUCTOR_PARAMETER_DECLERATIONS -->"
        Friend Const TAG_TABLE_SQL_CONSTRUCTOR_PARAMETERS As String = "<!-- TABLE_SQL_CONSTRUCTOR_PARAMETERS -->"
        Friend Const TAG_TABLE_SQL_APPLICATION_NAME As String = "<!-- TABLE_SQL_APPLICATION_NAME -->"
        Friend Const TAG_APPLICATION_ID As String = "<!-- APPLICATION_ID -->"
        Friend Const TAG_TABLE_VBNAME As String = "<!-- TABLE_VBNAME -->"
        Friend Const TAG_TABLE_NAME As String = "<!-- TABLE_NAME -->"
        Friend Const TAG_TABLE_DEFINITION_STR As String = "<!-- TABLE_DEFINITION_STR -->"
        Friend Const TAG_SOLUTION_DIR As String = "<!-- SOLUTION_DIR -->"
        Friend Const TAG_TABLE_CODENAME As String = "<!-- TABLE_CODENAME -->"
        Friend Const TAG_FIELD_ACCESS_METHODS As String = "<!-- FIELD_ACCESS_METHODS -->"
        Friend Const TAG_COLUMN_CODE_NAME_INITIALIZATION As String = "<!-- COLUMN_CODE_NAME_INITIALIZATION -->"
        Friend Const TAG_FIELD_NAME_ACCESS_METHODS As String = "<!-- FIELD_NAME_ACCESS_METHODS -->"
        Friend Const TAG_CREATE_RECORD_PARAMS As String = "<!-- CREATE_RECORD_PARAMS -->"
        Friend Const TAG_CREATE_RECORD_COLUMN_VALUES As String = "<!-- CREATE_RECORD_COLUMN_VALUES -->"
        ''' <summary>
        ''' These tags use the ${...} form and are filled only by the interface code of user and
        ''' role tables in createTableGen and createRecordGen; each is replaced with an empty string
        ''' when the table is neither.
        ''' </summary>
        Friend Const TAG_IMPLEMENTS_STATEMENT As String = "${IMPLEMENTS_STATEMENT}"
        Friend Const TAG_IUSER_MEMBERS As String = "${IUSER_MEMBERS}"
        Friend Const TAG_IUSERIDENTITY_MEMBERS As String = "${IUSERIDENTITY_MEMBERS}"
        Friend Const TAG_IUSERROLE_MEMBERS As String = "${IUSERROLE_MEMBERS}"
        ''' <summary>
        ''' The four table-type strings are also the leading part of template file names, so
        ''' "Physical" selects files such as PhysicalAccess.gen.&lt;ext&gt;.txt and "VirtualKeyless"
        ''' selects VirtualKeylessAccess.gen.&lt;ext&gt;.txt. Changing a value means renaming the
        ''' matching template files.
        ''' </summary>
        Friend Const TABLE_TYPE_VIRTUAL As String = "Virtual"
        Friend Const TABLE_TYPE_VIRTUAL_WITHOUT_KEY As String = "VirtualKeyless"
        Friend Const TABLE_TYPE_PHYSICAL As String = "Physical"
        Friend Const TABLE_TYPE_PHYSICAL_WITHOUT_KEY As String = "PhysicalKeyless"
        ''' <summary>
        ''' Filled only for virtual tables, from the table's virtual FROM-clause table and its
        ''' alias; physical tables get the language's null literal instead.
        ''' </summary>
        Friend Const TAG_VIRTUAL_FROM_CLAUSE_TABLE As String = "<!-- VIRTUAL_FROM_CLAUSE_TABLE -->"
        Friend Const TAG_VIRTUAL_FROM_CLAUSE_TABLE_ALIAS As String = "<!-- VIRTUAL_FROM_CLAUSE_TABLE_ALIAS -->"
        Friend Const TAG_DEFAULT_FILTER_INITIALIZATION As String = "<!-- DEFAULT_FILTER_INITIALIZATION -->"
        Friend Const TAG_INSERTING_FORMULA_INITIALIZATION As String = "<!-- INSERTING_FORMULA_INITIALIZATION -->"
        Friend Const TAG_GENERATE_INSERTING_RECORD_METHOD_NAME As String = "<!-- GENERATE_INSERTING_RECORD_METHOD_NAME -->"
        Friend Const TAG_UPDATING_FORMULA_INITIALIZATION As String = "<!-- UPDATING_FORMULA_INITIALIZATION -->"
        Friend Const TAG_GENERATE_UPDATING_RECORD_METHOD_NAME As String = "<!-- GENERATE_UPDATING_RECORD_METHOD_NAME -->"
        Friend Const TAG_INSERTING_VALIDATION_FORMULA As String = "<!-- INSERTING_VALIDATION_FORMULA -->"
        Friend Const TAG_UPDATING_VALIDATION_FORMULA As String = "<!-- UPDATING_VALIDATION_FORMULA -->"
        Friend Const TAG_GENERATE_READ_RECORD_METHOD_NAME As String = "<!-- GENERATE_READ_RECORD_METHOD_NAME -->"
        Friend Const TAG_READING_FORMULA_INITIALIZATION As String = "<!-- READING_FORMULA_INITIALIZATION -->"
        Friend Const TAG_DATABASE_LAYER_FILTERS As String = "<!-- DATABASE_LAYER_FILTERS -->"

#End Region

#Region "Class data"

        ' Don't use in the new framework.
        Const NUM_SYS_COLS As Short = 5

        Const variableName As String = "_DefinitionString +="

        ''' <summary>
        ''' The run-time definition from the "primary" TableDefinitionLoader; it supplies the table
        ''' name used for every generated class name, the column list, the table type and the
        ''' primary-key flag.
        ''' </summary>
        Dim Table As BaseClasses.Data.TableDefinition
        ''' <summary>
        ''' The schema definition currently linked to the table; the code uses it for the connection
        ''' (server type and stored-procedure setting), for the .tbf file name and to look up
        ''' columns by any name for their display names.
        ''' </summary>
        Dim TableDef As SchemaManagement.XmlTableDefinition
        ''' <summary>
        ''' Always one of the four TABLE_TYPE_ strings after the constructor has run; it chooses
        ''' template names and the virtual or physical branch in the create methods.
        ''' </summary>
        Dim TableType As String
        ''' <summary>
        ''' Set to the table name in the constructor; the create methods build their output paths
        ''' from DataAccessGenerator directories instead.
        ''' </summary>
        Dim DestinationDir As String
        ''' <summary>
        ''' The definition read from the table's .tbf file; it answers whether the table is a user
        ''' or role table, names the user and role fields, and gives the query definition text.
        ''' </summary>
        Dim anotherTableDef As Definition
        ''' <summary>
        ''' Set only when the .tbf file holds non-blank query text; otherwise it stays Nothing and
        ''' is still handed to ParseQueryDefIntoFilterConstructors for virtual tables.
        ''' </summary>
        Dim QueryDefinition As Cdf.ComponentDefinitionTypes.QueryDefinition
        ''' <summary>
        ''' Either delegate may be Nothing; ShowMessageAndIncrementCounter checks each one before
        ''' calling it, so the builder also runs without a status dialog.
        ''' </summary>
        Dim messageDelegate As StatusMessageEventHandler
        Dim incrementDelegate As BuildStatusDialog.IncrementCounterDelegate
#End Region


#Region "Cache entry"

        ''' <summary>The linked schema definition of a table, as CacheUtils keeps it for a build.</summary>
        Friend Class CacheEntry
            ''' <summary>
            ''' Read-only once the constructor sets it, so an entry keeps the definition it was
            ''' created with for as long as it is cached.
            ''' </summary>
            Friend ReadOnly TableDef As SchemaManagement.XmlTableDefinition

            Friend Sub New(ByVal tableDef As SchemaManagement.XmlTableDefinition)
                Me.TableDef = tableDef
            End Sub
        End Class

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Loads three views of the same table in sequence (.tbf Definition, run-time
        ''' TableDefinition, linked schema definition) and derives TableType; a failure in any of
        ''' these loads throws out of the constructor and no builder is made.
        ''' </summary>
        Friend Sub New(ByVal tableName As String, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            ' The .tbf file name comes from TableNamingManager and is resolved under the
            ' data-access path with an empty first argument, the same way
            ' GenerateEmbeddedDefinition later loads the file as XML.
            Dim tbfFileName As String = TableNamingManager.GetTbfFileName(tableName)
            anotherTableDef = New Definition(New IO.FileInfo(CommonUtils.GetDataAccessPath("", tbfFileName)))
            Me.messageDelegate = messageDelegate
            Me.incrementDelegate = incrementDelegate

            'Get QueryDefinition
            Dim queryDefinitionString As String = anotherTableDef.GetQueryDefinition
            ' Trim before Len means text made only of spaces counts as empty, so QueryDefinition
            ' is parsed only when there is real content.
            If Len(Microsoft.VisualBasic.Strings.Trim(queryDefinitionString)) > 0 Then
                QueryDefinition = Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(queryDefinitionString)
            End If

            ' The "primary" loader is taken from CacheUtils, so the TableDefinition comes from the
            ' build's cache rather than from a fresh read of the .tbf file.
            Dim tdfloader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Me.Table = tdfloader.GetTableDefinition(tableName)
            ' Only the Virtual table type counts as virtual; every other type, views included, is
            ' treated as physical. The key flag then splits each side, so a virtual table without
            ' a primary key becomes "VirtualKeyless" and a keyed table or view becomes "Physical".
            If Table.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                If Table.IsHasPrimaryKey = False Then
                    TableType = TABLE_TYPE_VIRTUAL_WITHOUT_KEY
                Else
                    TableType = TABLE_TYPE_VIRTUAL
                End If
            Else
                If Table.IsHasPrimaryKey = False Then
                    TableType = TABLE_TYPE_PHYSICAL_WITHOUT_KEY
                Else
                    TableType = TABLE_TYPE_PHYSICAL
                End If
            End If

            ' Later code reads Connection from this definition in createSqlAccessGen,
            ' createTableGen and GetAdapterBaseClassName, so those methods need a currently linked
            ' definition for the table.
            Me.TableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Me.DestinationDir = tableName
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The embedded definition is generated first and the controllers last; an exception from
        ''' any step, such as a missing template or an unsupported database, leaves Build at that
        ''' step and the later files are not generated.
        ''' </summary>
        Friend Sub Build()
            GenerateEmbeddedDefinition()
            createSqlAccessSafe()
            createSqlAccessGen()
            createTableSafe()
            createTableGen()
            createRecordSafe()
            createRecordGen()
            ' Controller files are produced only when the application's RestfulEnabled setting is
            ' on; otherwise no controller is generated or added to the project.
            If ApplicationSettings.Current.RestfulEnabled Then
                CreateControllerGen()
                CreateControllerSafe()
            End If
        End Sub

#End Region

#Region "Safe/Gen classes building methods"

        ''' <summary>
        ''' Fills the tags every template shares: the table access, record, SqlAccess and embedded
        ''' definition class names, the namespace, application and assembly names, the HTML-encoded
        ''' table name and its code name. Callers run it after their own fragment replacements, so
        ''' tags inside inserted fragments are filled too.
        ''' </summary>
        Private Sub ReplaceCommonTemplateTags(ByVal sb As System.Text.StringBuilder)
            sb.Replace(TAG_TABLE_ACCESS_SAFE_CLASS, NamingPolicy.GetTableAccessClassName(Table.Name))
            sb.Replace(TAG_TABLE_ACCESS_GEN_CLASS, NamingPolicy.GetTableAccessBaseClassName(Table.Name))

            sb.Replace(TAG_RECORD_SAFE_CLASS, NamingPolicy.GetRecordClassName(Table.Name))
            sb.Replace(TAG_RECORD_GEN_CLASS, NamingPolicy.GetRecordBaseClassName(Table.Name))

            sb.Replace(TAG_TABLE_SQL_GEN_CLASS, NamingPolicy.GetTableSqlAccessBaseClassName(Table.Name))
            sb.Replace(TAG_TABLE_SQL_SAFE_CLASS, NamingPolicy.GetTableSqlAccessClassName(Table.Name, Nothing, False))

            sb.Replace(TAG_EMBEDDED_TDF_CLASS, NamingPolicy.GetTableAccessDefinitionClassName(Table.Name))

            sb.Replace(TAG_APP_NAMESPACE, ApplicationFunctions.GetApplicationNamespace())
            ' The project type is read from the "ApplicationType" option for the large device
            ' size, with an empty default, and converted to an ApplicationProjectType value by
            ' SharedUtils.
            Dim appType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large))
            ' Web sites put everything in App_Code, so both the application name and the
            ' assembly name become App_Code. Otherwise the assembly name is the application name
            ' plus .Business, for example Shop gives Shop.Business.
            If (appType = SharedUtils.ApplicationProjectType.WebSite) Then
                sb.Replace(TAG_APP_NAME, "App_Code")
            Else
                sb.Replace(TAG_APP_NAME, ApplicationFunctions.GetApplicationName())
            End If

            If (appType = SharedUtils.ApplicationProjectType.WebSite) Then
                sb.Replace(TAG_ASSEMBLY_NAME, "App_Code")
            Else
                sb.Replace(TAG_ASSEMBLY_NAME, ApplicationFunctions.GetApplicationName() & ".Business")
            End If

            ' The table name is HTML-encoded, so A&B becomes A&amp;B.
            sb.Replace(TAG_TABLE_NAME, HttpUtility.HtmlEncode(Table.Name))
            ' The code name comes from the table's unique name through TableNamingManager and is
            ' inserted without HTML encoding, unlike TAG_TABLE_NAME above.
            sb.Replace(TAG_TABLE_CODENAME, TableNamingManager.GetTableCodeNameFromTableUniqueName(Table.Name))
        End Sub


        ' a "Safe" class is not regenerated during a build if it already exists.



        Friend Sub createSqlAccessSafe()
            ' The SqlAccess class file sits in the data-access directory. When it already exists
            ' the method only adds it to the project again, so later edits to the file are kept
            ' and no message or counter step is reported.
            Dim tableSqlAccessClassFilePath As String = DataAccessGenerator.GetDataAccessDir() & NamingPolicy.GetTableSqlAccessClassFileName(Table.Name, CodeLang)

            'We create the SqlAccess safe class only once
            If System.IO.File.Exists(tableSqlAccessClassFilePath) Then
                DeploymentTools.AddFileToProject(tableSqlAccessClassFilePath)
                Exit Sub
            End If

            ' ----- begin gather template fragments and insert into template -----
            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()

            ' These context values are evaluated by the template engine before the tag
            ' replacements run, so a template can use both the engine's variables and the TAG_
            ' placeholders.
            Dim tableSqlContext As New LanrodexTemplateContext()
            tableSqlContext.Put("TimeStamp", System.DateTime.Now.ToString())
            tableSqlContext.Put("TableSqlAccessGenClassName", NamingPolicy.GetTableSqlAccessBaseClassName(Table.Name))
            tableSqlContext.Put("TableSqlAccessClassName", NamingPolicy.GetTableSqlAccessClassName(Table.Name, Nothing, False))

            ' The framework-specific template is tried first, for example "Physical" +
            ' "SqlAccess.safe." + framework extension + "." + code extension + ".txt"; when that
            ' file is missing the same name without the framework extension is used.
            Dim tableSqlAccessSafeTemplateFilePath As String = templateDir & GetTemplateExtension(TableType) & "SqlAccess.safe." & FrameworkFileExtension & "." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(tableSqlAccessSafeTemplateFilePath)) Then
                tableSqlAccessSafeTemplateFilePath = templateDir & GetTemplateExtension(TableType) & "SqlAccess.safe." & CodeFileExtension & ".txt"
            End If

            Dim sqlTemplate As New LanrodexTemplate()
            sqlTemplate.Parse(tableSqlAccessSafeTemplateFilePath)
            ' The engine's evaluated output seeds the builder, so ReplaceCommonTemplateTags works
            ' on the result of the template and not on its raw text.
            Dim sb As New System.Text.StringBuilder(sqlTemplate.EvaluateTemplate(tableSqlContext))
            ' ----- end gather template fragments and insert into template -----

            ReplaceCommonTemplateTags(sb)

            ' This is the initial creation of the TableSqlAccess class, after which it
            ' is never auto-generated.
            SharedUtils.WriteTextFile(tableSqlAccessClassFilePath, sb.ToString, False, True, "UTF8")
            ' The new file is added to the project and the counter is advanced, because
            ' showMessageOnly is left False.
            DeploymentTools.AddFileToProject(tableSqlAccessClassFilePath)
            ShowMessageAndIncrementCounter("Created " + tableSqlAccessClassFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
        End Sub

        ' a "Gen" class is regenerated if it changed since the last time it was generated.
        Friend Sub createSqlAccessGen()
            ' Builds the SqlAccess base ("gen") class in the data-access directory. Unlike the
            ' safe class it is produced on every build and rewritten when its text differs from
            ' the file on disk.
            Dim tableAccessGenFilePath As String = DataAccessGenerator.GetDataAccessDir() & NamingPolicy.GetTableSqlAccessBaseClassFileName(Table.Name, CodeLang)

            ' ----- begin gather template fragments and insert into template -----
            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()

            Dim tableSqlContext As New LanrodexTemplateContext()
            tableSqlContext.Put("TimeStamp", System.DateTime.Now.ToString())
            tableSqlContext.Put("TableSqlAccessGenClassName", NamingPolicy.GetTableSqlAccessBaseClassName(Table.Name))
            ' The adapter base class depends on the server type and stored-procedure setting;
            ' GetAdapterBaseClassName throws InvalidOperationException for an unsupported server,
            ' which stops this method before any file is touched.
            tableSqlContext.Put("BaseClassName", GetAdapterBaseClassName())

            Dim tableAccessGenTemplateFilePath As String = templateDir & GetTemplateExtension(TableType) & "SqlAccess.gen." & FrameworkFileExtension & "." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(tableAccessGenTemplateFilePath)) Then
                tableAccessGenTemplateFilePath = templateDir & GetTemplateExtension(TableType) & "SqlAccess.gen." & CodeFileExtension & ".txt"
            End If

            Dim sqlTemplate As New LanrodexTemplate()
            sqlTemplate.Parse(tableAccessGenTemplateFilePath)
            Dim sb As New System.Text.StringBuilder(sqlTemplate.EvaluateTemplate(tableSqlContext))
            ' ----- end gather template fragments and insert into template -----

            ReplaceCommonTemplateTags(sb)
            ' The constructor parameter text defaults to a single connection name; the declaration
            ' form depends on the language and the argument list is the same in both.
            Dim constructorParametersDecleration, constructorParameters As String

            Select Case CodeLang
                Case Management.CodeLanguage.VB
                    constructorParametersDecleration = "ByVal connectionName As String"
                Case Management.CodeLanguage.CSharp
                    constructorParametersDecleration = "string connectionName"
            End Select
            constructorParameters = "connectionName"

            ' The applicationName parameter is added only when stored procedures are to be
            ' generated for the connection and the table is physical. For example, a keyed
            ' physical table with that setting on, in VB, gets "ByVal connectionName As String,
            ' ByVal applicationName As String" and the call argument list "connectionName,
            ' applicationName".
            If (Me.TableDef.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures)) Then
                If TableType <> TABLE_TYPE_VIRTUAL AndAlso TableType <> TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                    Select Case CodeLang
                        Case Management.CodeLanguage.VB
                            constructorParametersDecleration = "ByVal connectionName As String, ByVal applicationName As String"
                        Case Management.CodeLanguage.CSharp
                            constructorParametersDecleration = "string connectionName, string applicationName"
                    End Select
                    constructorParameters = "connectionName, applicationName"
                End If
            End If

            sb.Replace(TAG_TABLE_SQL_CONSTRUCTOR_PARAMETER_DECLERATIONS, constructorParametersDecleration)
            sb.Replace(TAG_TABLE_SQL_CONSTRUCTOR_PARAMETERS, constructorParameters)

            ' Write rule shared by the gen methods: an existing file with the same text is only
            ' reported as "Processed" without a counter step; a differing file is rewritten when
            ' writing is allowed; a missing file is created. The ordinal comparison treats any
            ' character difference, whitespace included, as a change.
            Dim fileExisted As Boolean = System.IO.File.Exists(tableAccessGenFilePath)
            If (fileExisted) Then
                Dim existingFileContents As String = CommonUtils.ReadTextFile(tableAccessGenFilePath)
                If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                    Dim fileName As String = tableAccessGenFilePath
                    ' When writing is refused the path is recorded in
                    ' DeploymentTools.ReadOnlyFiles and the method returns before
                    ' AddFileToProject, so the file is not added to the project in that build.
                    If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(fileName)
                        Exit Sub
                    Else
                        SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                    End If
                    ' fileExisted is always True on this branch, so the message reads "Updated";
                    ' the same expression on the creation branch below reads "Created".
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                Else
                    ShowMessageAndIncrementCounter("Processed " + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                End If
            Else
                SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
            End If

            DeploymentTools.AddFileToProject(tableAccessGenFilePath)


        End Sub


        ''' <summary>
        ''' Creates the table access class in the business-layer directory once; an existing file is
        ''' only added to the project again.
        ''' </summary>
        Friend Sub createTableSafe()
            ' ----- begin gather template fragments and insert into template -----
            Dim tableAccessClassFilePath As String = DataAccessGenerator.GetBusinessLayerDir() & NamingPolicy.GetTableAccessClassFileName(Table.Name, CodeLang)


            If System.IO.File.Exists(tableAccessClassFilePath) Then
                DeploymentTools.AddFileToProject(tableAccessClassFilePath)
                Exit Sub
            End If
            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()

            Dim tableAccessTemplateFilePath As String = templateDir & GetTemplateExtension(TableType) & "Access.safe." & FrameworkFileExtension & "." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(tableAccessTemplateFilePath)) Then
                tableAccessTemplateFilePath = templateDir & GetTemplateExtension(TableType) & "Access.safe." & CodeFileExtension & ".txt"
            End If

            Dim tableAccessTemplateFileContents As String = CommonUtils.ReadTextFile(tableAccessTemplateFilePath)
            ' The template is read as plain text with no template engine, so only TAG_
            ' placeholders are filled; the builder starts at twice the template's length to leave
            ' room for the replacements.
            Dim sb As New System.Text.StringBuilder(tableAccessTemplateFileContents, 2 * tableAccessTemplateFileContents.Length)
            ' ----- end gather template fragments and insert into template -----
            ReplaceCommonTemplateTags(sb)

            'This is an initial creation of the Table class, after which it will never auto-generated.
            SharedUtils.WriteTextFile(tableAccessClassFilePath, sb.ToString, False, True, "UTF8")
            DeploymentTools.AddFileToProject(tableAccessClassFilePath)
            ShowMessageAndIncrementCounter("Created " + tableAccessClassFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
        End Sub


        ''' <summary>
        ''' Creates the record class in the business-layer directory once; when the file already
        ''' exists it is only added to the project again.
        ''' </summary>
        Friend Sub createRecordSafe()
            Dim recordClassFilePath As String = DataAccessGenerator.GetBusinessLayerDir() & NamingPolicy.GetRecordClassFileName(Table.Name, CodeLang)
            If System.IO.File.Exists(recordClassFilePath) Then
                DeploymentTools.AddFileToProject(recordClassFilePath)
                Exit Sub
            End If

            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()
            ' Same lookup as the other templates: the framework-specific name is tried first and
            ' the name without the framework extension is the fallback.
            Dim recordTemplateFilePath As String = templateDir & GetTemplateExtension(TableType) & "Record.safe." & FrameworkFileExtension & "." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(recordTemplateFilePath)) Then
                recordTemplateFilePath = templateDir & GetTemplateExtension(TableType) & "Record.safe." & CodeFileExtension & ".txt"
            End If

            Dim templateContents As String = CommonUtils.ReadTextFile(recordTemplateFilePath)
            Dim sb As New System.Text.StringBuilder(templateContents, 2 * templateContents.Length)
            ReplaceCommonTemplateTags(sb)

            ' The generated text is compared with the file before writing; when they are identical
            ' nothing is written and no message is sent, but the file is still added to the
            ' project below.
            If Not PageUtils.AreFileAndStringIdentical(recordClassFilePath, sb.ToString()) Then
                ' The path is recorded and the method returns only when writing is refused and
                ' ReadOnlyFiles exists; when ReadOnlyFiles is Nothing the Else branch writes the
                ' file.
                If Not (PageUtils.IsWriteAllowed(recordClassFilePath, False, False, "saved", False)) AndAlso (Not DeploymentTools.ReadOnlyFiles Is Nothing) Then
                    DeploymentTools.ReadOnlyFiles.Add(recordClassFilePath)
                    Exit Sub
                Else
                    SharedUtils.WriteTextFile(recordClassFilePath, sb.ToString, False, True, "UTF8")
                End If
                ShowMessageAndIncrementCounter("Created " + recordClassFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
            End If

            DeploymentTools.AddFileToProject(recordClassFilePath)
        End Sub


        ''' <summary>
        ''' Builds the table access base ("gen") class. Fragments for helper methods, column
        ''' properties, record-creation parameters, column initialisation and global filters are
        ''' inserted first, then the common tags, then code that differs for virtual and physical
        ''' tables.
        ''' </summary>
        Friend Sub createTableGen()
            Dim tableAccessGenFilePath As String = DataAccessGenerator.GetBusinessLayerDir() & NamingPolicy.GetTableAccessBaseClassFileName(Table.Name, CodeLang)
            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()

            ' ----- begin gather template fragments and insert into template -----
            Dim tableAccessBaseTemplateFilePath As String = templateDir & GetTemplateExtension(TableType) & "Access.gen." & FrameworkFileExtension & "." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(tableAccessBaseTemplateFilePath)) Then
                tableAccessBaseTemplateFilePath = templateDir & GetTemplateExtension(TableType) & "Access.gen." & CodeFileExtension & ".txt"
            End If

            Dim tableAccessBaseTemplateFileContents As String = CommonUtils.ReadTextFile(tableAccessBaseTemplateFilePath)
            Dim sb As New System.Text.StringBuilder(tableAccessBaseTemplateFileContents, 2 * tableAccessBaseTemplateFileContents.Length)

            ' The helper-method fragment has no table-type prefix, so every table type shares
            ' TableAccessHelperMethods.<ext>.txt.
            Dim tableAccessCodeHelperMethodsContents As String = CommonUtils.ReadTextFile(templateDir & "TableAccessHelperMethods." & CodeFileExtension & ".txt")
            sb.Replace(TAG_SHARED_TABLE_ACCESS_HELPER_METHODS, tableAccessCodeHelperMethodsContents)
            sb.Replace(TAG_FIELD_ACCESS_METHODS, constructTableFieldAccessMethods(DataAccessGenerator.GetTempalteDir))

            ' The parameter list and the SetString calls skip the same columns (those without a
            ' code name and those whose values are read-only) and walk the columns in the same
            ' order, so each generated parameter has exactly one matching assignment.
            sb.Replace(TAG_CREATE_RECORD_PARAMS, constructTableUtilsRecordParams())
            sb.Replace(TAG_CREATE_RECORD_COLUMN_VALUES, constructTableUtilsRecordSetColumnValues())

            sb.Replace(TAG_COLUMN_CODE_NAME_INITIALIZATION, constructColumnCodeNameInitialization())

            ' constructDatabaseLayerFilters returns an empty string when Web.config has no
            ' matching global where clause, which removes the tag from the output.
            sb.Replace(TAG_DATABASE_LAYER_FILTERS, constructDatabaseLayerFilters())
            ' ----- end gather template fragments and insert into template -----

            ReplaceCommonTemplateTags(sb)

            ' Filled under the same condition that adds applicationName to the SqlAccess
            ' constructor. In VB, for a class named OrdersSqlAccess, the text is
            ' "Directcast(Me.DataAdapter, OrdersSqlAccess).ApplicationName = Me.ApplicationName";
            ' in every other case the tag is replaced with an empty string.
            Dim sqlApplicationNameStatement As String = ""
            If (Me.TableDef.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures)) Then
                If TableType <> TABLE_TYPE_VIRTUAL AndAlso TableType <> TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                    Dim sqlAccessClassName As String = NamingPolicy.GetTableSqlAccessClassName(Table.Name, Nothing, False)
                    Select Case CodeLang
                        Case Management.CodeLanguage.VB
                            sqlApplicationNameStatement = String.Format("Directcast(Me.DataAdapter, {0}).ApplicationName = Me.ApplicationName", sqlAccessClassName)
                        Case Management.CodeLanguage.CSharp
                            sqlApplicationNameStatement = String.Format("(({0})this.DataAdapter).ApplicationName = this.ApplicationName;", sqlAccessClassName)
                    End Select
                End If
            End If
            sb.Replace(TAG_TABLE_SQL_APPLICATION_NAME, sqlApplicationNameStatement)


            ' Virtual tables get a default-filter method built from the query definition and the
            ' virtual FROM-clause names, and no user or role interface code.
            If TableType = TABLE_TYPE_VIRTUAL OrElse TableType = TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                Dim virtualFromClauseTableName As String = ""
                If Not Table.VirtualFromClauseTable Is Nothing Then
                    virtualFromClauseTableName = Table.VirtualFromClauseTable.Name
                End If
                ' The FROM-clause table name is turned into a table access type name through
                ' encodeColumnFKValue, while the alias is inserted as it stands. When the table
                ' has no virtual FROM-clause table, an empty name is encoded.
                sb.Replace(TAG_VIRTUAL_FROM_CLAUSE_TABLE, encodeColumnFKValue(virtualFromClauseTableName))
                sb.Replace(TAG_VIRTUAL_FROM_CLAUSE_TABLE_ALIAS, Table.VirtualFromClauseTableAlias)

                ' Builds the body of the default-filter method: it declares an AND CompoundFilter
                ' named filter, adds one statement per filter constructor from the query
                ' definition, and ends with a return of that filter.
                Dim constructClookFilterInst As String
                Dim newCompoundFilterStr As String
                Select Case CodeLang
                    Case Management.CodeLanguage.VB
                        constructClookFilterInst = "Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)" & vbCrLf
                        newCompoundFilterStr = "New CompoundFilter"
                    Case Management.CodeLanguage.CSharp
                        constructClookFilterInst = "CompoundFilter filter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, null);" & vbCrLf
                        newCompoundFilterStr = "new CompoundFilter"
                End Select
                constructClookFilterInst &= vbCrLf

                Dim commentPrefix As String = CodeGenUtils.GetCommentPrefix(CodeLang)
                ' Each item is one statement of generated source in the target language, produced
                ' from the query definition.
                Dim filterConstuctors As ArrayList = ImlUtils.ParseQueryDefIntoFilterConstructors(QueryDefinition, CodeLang, False)
                For Each instruction As String In filterConstuctors
                    constructClookFilterInst &= vbTab & vbTab
                    ' Comment lines and statements that construct a CompoundFilter are copied
                    ' unchanged. Every other statement is wrapped in a try/catch that rethrows
                    ' with a message quoting the statement, so a filter that fails at run time
                    ' names the expression it came from.
                    If instruction.StartsWith(commentPrefix) OrElse instruction.Contains(newCompoundFilterStr) Then
                        constructClookFilterInst &= instruction & vbCrLf
                    Else
                        Dim sysFormula As String
                        Select Case CodeLang
                            Case Management.CodeLanguage.VB
                                ' Quotes are doubled so the statement can sit inside a VB string
                                ' literal of the error message; for example f("a") becomes
                                ' f(""a"").
                                sysFormula = instruction.Replace("""", """""")
                            Case Management.CodeLanguage.CSharp
                                ' In C# the verbatim prefixes and all quotes are removed, because
                                ' the statement sits in a verbatim literal of the message: f(@"a") becomes f(a).
                                sysFormula = instruction.Replace("@""", "").Replace("""", "")
                        End Select
                        Dim msg, tryBlock As String

                        Select Case CodeLang
                            Case Management.CodeLanguage.VB
                                ' The VB message is a concatenation expression: fixed text, two
                                ' line breaks, the quoted statement, a hint about custom
                                ' functions, then the caught exception's message.
                                msg = """No valid filter expression was created for:"" & vbCrLf & vbCrLf & """ & sysFormula & """ & vbCrLf & vbCrLf & ""You may be using a custom function that returns Nothing."""
                                msg &= " & vbCrLf & vbCrLf & ex.Message"

                                tryBlock = "Try" & vbCrLf
                                tryBlock &= vbTab & vbTab & vbTab & instruction & vbCrLf
                                tryBlock &= vbTab & vbTab & "Catch ex As Exception" & vbCrLf
                                tryBlock &= vbTab & vbTab & vbTab & "Throw New System.Exception(" & msg & ")" & vbCrLf
                                tryBlock &= vbTab & vbTab & "End Try"


                            Case Management.CodeLanguage.CSharp
                                ' The C# message puts the statement inside a verbatim literal, so
                                ' backslashes in it need no escaping; the other parts are regular
                                ' literals using \n.
                                msg = "@""No valid filter expression was created for:"" + ""\n\n"" + @""" & sysFormula & """"
                                msg &= " + ""\n\nYou may be using a custom function that returns Nothing."""
                                msg &= " + ""\n\n"" + ex.Message"

                                tryBlock = "try {" & vbCrLf
                                tryBlock &= vbTab & vbTab & vbTab & instruction & vbCrLf
                                tryBlock &= vbTab & vbTab & "} catch (Exception ex) {" & vbCrLf
                                tryBlock &= vbTab & vbTab & vbTab & "throw new System.Exception(" & msg & ");" & vbCrLf
                                tryBlock &= vbTab & vbTab & "}"
                        End Select

                        ' Each wrapped statement is followed by a line break so the next
                        ' instruction starts on its own line after the tab indent added at the top
                        ' of the loop.
                        constructClookFilterInst &= tryBlock & vbCrLf
                    End If
                Next

                Select Case CodeLang
                    Case Management.CodeLanguage.VB
                        constructClookFilterInst &= vbCrLf & vbTab & vbTab & "Return filter" & vbCrLf
                    Case Management.CodeLanguage.CSharp
                        constructClookFilterInst &= vbCrLf & vbTab & vbTab & "return filter;" & vbCrLf
                End Select
                sb.Replace(TAG_DEFAULT_FILTER_INITIALIZATION, constructClookFilterInst)

                ' Same write rule as in createSqlAccessGen, except that AddFileToProject is called
                ' inside each branch; on the refused branch the method returns without adding the
                ' file.
                Dim fileExisted As Boolean = System.IO.File.Exists(tableAccessGenFilePath)
                If (fileExisted) Then
                    Dim existingFileContents As String = CommonUtils.ReadTextFile(tableAccessGenFilePath)
                    If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                        Dim fileName As String = tableAccessGenFilePath
                        If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                            DeploymentTools.ReadOnlyFiles.Add(fileName)
                            Exit Sub
                        Else
                            SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                        End If

                        ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                        DeploymentTools.AddFileToProject(tableAccessGenFilePath)
                    Else
                        ShowMessageAndIncrementCounter("Processed " + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                        DeploymentTools.AddFileToProject(tableAccessGenFilePath)
                    End If
                Else
                    SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                    DeploymentTools.AddFileToProject(tableAccessGenFilePath)
                End If

            Else
                ' Physical tables get a default-filter method that returns the null value, and the
                ' language's null literal for both FROM-clause tags.
                Select Case CodeLang
                    Case Management.CodeLanguage.VB
                        sb.Replace(TAG_DEFAULT_FILTER_INITIALIZATION, "Return Nothing")
                    Case Management.CodeLanguage.CSharp
                        sb.Replace(TAG_DEFAULT_FILTER_INITIALIZATION, "return null;")
                End Select


                sb.Replace(TAG_VIRTUAL_FROM_CLAUSE_TABLE, CodeGenUtils.GetNullString(CodeLang))
                sb.Replace(TAG_VIRTUAL_FROM_CLAUSE_TABLE_ALIAS, CodeGenUtils.GetNullString(CodeLang))
                ' interfaces collects the interface names of a user or role table; the three code
                ' strings stay empty unless the matching block below fills them, which removes
                ' their tags.
                Dim interfaces As String = ""
                Dim iuserCode As String = ""
                Dim iuserIdentityCode As String = ""
                Dim iuserRoleCode As String = ""
                ' A user table implements IUserIdentityTable. The IUserTable and
                ' IUserIdentityTable templates are filled with the column numbers of the user ID,
                ' user name and password fields, and an email column expression when one is set.
                If anotherTableDef.GetIsUserTable Then
                    If Len(interfaces) > 0 Then interfaces = interfaces & ", "
                    interfaces = interfaces & "IUserIdentityTable"
                    iuserCode = CommonUtils.ReadTextFile(templateDir & "IUserTable.gen." & CodeFileExtension & ".txt")
                    Dim iusertemplate As New Text.StringBuilder(iuserCode)

                    Dim userIdField As String = anotherTableDef.GetUserUserIDField
                    ' The column number is looked up in the run-time column list by any of the
                    ' field's names.
                    Dim userIDFieldIndex As Integer = Table.ColumnList.GetByAnyName(userIdField).Number
                    iusertemplate.Replace("${USER_ID_COLUMN_NUMBER}", userIDFieldIndex.ToString())
                    iuserCode = iusertemplate.ToString

                    iuserIdentityCode = CommonUtils.ReadTextFile(templateDir & "IUserIdentityTable.gen." & CodeFileExtension & ".txt")
                    Dim iUserIdentityTableTemplate As New Text.StringBuilder(iuserIdentityCode)

                    Dim userNameField As String = anotherTableDef.GetUserUserNameField()
                    Dim userNameColNum As Integer = Table.ColumnList.GetByAnyName(userNameField).Number

                    Dim userPasswordField As String = anotherTableDef.GetUserPasswordField()
                    Dim userPasswordColNum As Integer = Table.ColumnList.GetByAnyName(userPasswordField).Number

                    Dim userEmailField As String
                    ' The email expression starts as the language's null literal and is replaced
                    ' only when the .tbf names an email field; VB indexes
                    ' Me.TableDefinition.Columns, C# indexes this.TableDefinition.ColumnList.
                    Dim userEmailVBCode As String = CodeGenUtils.GetNullString(CodeLang)
                    userEmailField = anotherTableDef.GetUserEmailField()
                    If userEmailField.Length > 0 Then
                        Dim userEmailColNum As Integer = Table.ColumnList.GetByAnyName(userEmailField).Number
                        Select Case CodeLang
                            Case Management.CodeLanguage.VB
                                userEmailVBCode = "Me.TableDefinition.Columns(" & userEmailColNum.ToString & ")"
                            Case Management.CodeLanguage.CSharp
                                userEmailVBCode = "this.TableDefinition.ColumnList[" & userEmailColNum.ToString & "];"
                        End Select
                    End If

                    Dim isUserEmailVirtual As Boolean = False

                    ' Chooses what the generated code uses as the role table: this table's own
                    ' keyword when it is also a role table, otherwise the Instance of the first
                    ' deployable user-type role table whose status is "NORMAL" or empty. When none
                    ' is found the null literal remains.
                    Dim tableAccessVBCode As String = CodeGenUtils.GetNullString(CodeLang)
                    If anotherTableDef.GetIsRoleTable Then
                        tableAccessVBCode = CodeGenUtils.GetThisKeyword(CodeLang)
                    Else
                        Dim deployableTableDefs As List(Of XmlTableDefinition) = ApplicationFunctions.GetDeployableTables()
                        Dim theRoleTableName As String = ""
                        Dim tdfCounter As Integer = 0
                        ' The loop stops at the first matching role table, so when several tables
                        ' qualify, the order of GetDeployableTables decides which one is used.
                        For tdfCounter = 0 To deployableTableDefs.Count - 1
                            Dim deployableTableDef As XmlTableDefinition
                            deployableTableDef = CType(deployableTableDefs.Item(tdfCounter), XmlTableDefinition)
                            If Definition.isUserType(deployableTableDef.Type) AndAlso (deployableTableDef.Status = "NORMAL" Or deployableTableDef.Status = "") Then
                                Dim userDA As String = ""
                                Dim userDFKA As String = ""
                                isUserEmailVirtual = (deployableTableDef.Type = Definition.TABLETYPES.VIRTUAL)
                                If deployableTableDef.IsRoleTable Then
                                    theRoleTableName = TableNamingManager.GetTableUniqueName(deployableTableDef)
                                    tableAccessVBCode = NamingPolicy.GetTableAccessClassName(theRoleTableName) & ".Instance"
                                    Exit For
                                End If
                            End If
                        Next
                    End If


                    iUserIdentityTableTemplate.Replace("${USER_NAME_COLUMN_NUMBER}", userNameColNum.ToString())
                    iUserIdentityTableTemplate.Replace("${USER_PASSWORD_COLUMN_NUMBER}", userPasswordColNum.ToString())
                    iUserIdentityTableTemplate.Replace("${USER_EMAIL_VBCODE}", userEmailVBCode)
                    iUserIdentityTableTemplate.Replace("${TABLE_ACCESS_VBCODE}", tableAccessVBCode)

                    iuserIdentityCode = iUserIdentityTableTemplate.ToString

                    ' Building a user table also edits the application's Web.config: any existing
                    ' UserTableRecordTypeName setting is removed and re-added with this table's
                    ' access type name, then the file is saved.
                    Dim webconfigFile As String = SharedUtils.GetApplicationPath("", "Web.config", "")
                    Dim editor As New AppSettingsEditor(webconfigFile)

                    Dim userNameItem As AppSettingsItem = editor.Item("UserTableRecordTypeName")

                    If Not IsNothing(userNameItem) Then
                        editor.Remove(userNameItem)
                    End If

                    Dim userValue As String = NamingPolicy.GetTableAccessTypeName(Table.Name)
                    editor.Add("UserTableRecordTypeName", userValue)
                    editor.Save()
                End If

                ' A role table implements IUserRoleTable and gets the IUserTable code filled with
                ' the role's user ID column number, plus the IUserRoleTable code filled with its
                ' role column number. For a table that is both user and role, this block runs
                ' second, so iuserCode ends up holding the role's user ID column number.
                If anotherTableDef.GetIsRoleTable Then
                    If Len(interfaces) > 0 Then interfaces = interfaces & ", "
                    interfaces = interfaces & "IUserRoleTable"
                    iuserCode = CommonUtils.ReadTextFile(templateDir & "IUserTable.gen." & CodeFileExtension & ".txt")
                    Dim iusertemplate As New Text.StringBuilder(iuserCode)

                    Dim roleidField As String = anotherTableDef.GetRoleUserIDField
                    Dim roleIDFieldIndex As Integer = Table.ColumnList.GetByAnyName(roleidField).Number

                    iusertemplate.Replace("${USER_ID_COLUMN_NUMBER}", roleIDFieldIndex.ToString())
                    iuserCode = iusertemplate.ToString

                    iuserRoleCode = CommonUtils.ReadTextFile(templateDir & "IUserRoleTable.gen." & CodeFileExtension & ".txt")
                    Dim roleTable As New Text.StringBuilder(iuserRoleCode)

                    Dim rolenameField As String = anotherTableDef.GetRoleRoleIDField
                    Dim roleNameColumnNo As Integer = Table.ColumnList.GetByAnyName(rolenameField).Number
                    roleTable.Replace("${USER_ROLE_COLUMN_NUMBER}", roleNameColumnNo.ToString())
                    iuserRoleCode = roleTable.ToString
                End If

                ' VB gets a separate "Implements A, B" line; C# gets ", A, B" appended to the base
                ' type list the template already declares. For a table that is both user and role
                ' the list is "IUserIdentityTable, IUserRoleTable".
                If Len(interfaces) > 0 Then
                    Select Case CodeLang
                        Case Management.CodeLanguage.VB
                            interfaces = "Implements " & interfaces & vbCrLf
                        Case Management.CodeLanguage.CSharp
                            interfaces = ", " & interfaces & ""
                    End Select
                End If


                sb.Replace(TAG_IMPLEMENTS_STATEMENT, interfaces)
                sb.Replace(TAG_IUSER_MEMBERS, iuserCode)
                sb.Replace(TAG_IUSERIDENTITY_MEMBERS, iuserIdentityCode)
                sb.Replace(TAG_IUSERROLE_MEMBERS, iuserRoleCode)

                ' Same write rule as in createSqlAccessGen; a refused write returns before the
                ' file is added to the project.
                Dim fileExisted As Boolean = System.IO.File.Exists(tableAccessGenFilePath)
                If (fileExisted) Then
                    Dim existingFileContents As String = CommonUtils.ReadTextFile(tableAccessGenFilePath)
                    If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                        Dim fileName As String = tableAccessGenFilePath
                        If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                            DeploymentTools.ReadOnlyFiles.Add(fileName)
                            Exit Sub
                        Else
                            SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                        End If
                        ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                    Else
                        ShowMessageAndIncrementCounter("Processed " + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                    End If
                Else
                    SharedUtils.WriteTextFile(tableAccessGenFilePath, sb.ToString, False, True, "UTF8")
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + tableAccessGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                End If

                DeploymentTools.AddFileToProject(tableAccessGenFilePath)
            End If
        End Sub

        ''' <summary>
        ''' Builds the controller base class from the RESTful template directory. Keyless tables,
        ''' physical or virtual, use the VirtualController template instead of TableController; only
        ''' the common tags are replaced.
        ''' </summary>
        Friend Sub CreateControllerGen()
            Dim tableControllerGenFilePath As String = DataAccessGenerator.GetControllersDir() & NamingPolicy.GetControllerBaseClassFileName(Table.Name, CodeLang)
            Dim templateDir As String = DataAccessGenerator.GetTempalteDirForRestful()
            Dim tableControllerTemplateFileContents As String = CommonUtils.ReadTextFile(templateDir & "Controllers\TableController.gen." & CodeFileExtension & ".txt")
            If TableType = TABLE_TYPE_PHYSICAL_WITHOUT_KEY OrElse TableType = TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                tableControllerTemplateFileContents = CommonUtils.ReadTextFile(templateDir & "Controllers\VirtualController.gen." & CodeFileExtension & ".txt")
            End If
            Dim sb As New System.Text.StringBuilder(tableControllerTemplateFileContents, 2 * tableControllerTemplateFileContents.Length)
            ReplaceCommonTemplateTags(sb)
            ' Same compare-then-write rule as the other gen methods; a refused write records the
            ' path and returns before AddFileToProject.
            Dim fileExists As Boolean = System.IO.File.Exists(tableControllerGenFilePath)
            If (fileExists) Then
                Dim existingFileContents As String = CommonUtils.ReadTextFile(tableControllerGenFilePath)
                If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                    Dim fileName As String = tableControllerGenFilePath
                    If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(fileName)
                        Exit Sub
                    Else
                        SharedUtils.WriteTextFile(tableControllerGenFilePath, sb.ToString, False, True, "UTF8")
                    End If
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExists, "Updated ", "Created ") + tableControllerGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                Else
                    ShowMessageAndIncrementCounter("Processed " + tableControllerGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                End If
            Else
                SharedUtils.WriteTextFile(tableControllerGenFilePath, sb.ToString, False, True, "UTF8")
                ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExists, "Updated ", "Created ") + tableControllerGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
            End If
            DeploymentTools.AddFileToProject(tableControllerGenFilePath)
        End Sub

        ''' <summary>
        ''' Creates the controller class in the controllers directory once; an existing file is only
        ''' added to the project again.
        ''' </summary>
        Friend Sub CreateControllerSafe()
            Dim controllerClassFilePath As String = DataAccessGenerator.GetControllersDir() & NamingPolicy.GetControllerClassFileName(Table.Name, CodeLang)
            If System.IO.File.Exists(controllerClassFilePath) Then
                DeploymentTools.AddFileToProject(controllerClassFilePath)
                Exit Sub
            End If

            Dim templateDir As String = DataAccessGenerator.GetTempalteDirForRestful()
            ' We have a single template for both physical and virtual tables.
            Dim controllerTemplateFilePath As String = templateDir & "Controllers\TableController.safe." & CodeFileExtension & ".txt"
            If Not (System.IO.File.Exists(controllerTemplateFilePath)) Then
                controllerTemplateFilePath = templateDir & "Controllers\TableController.safe." & CodeFileExtension & ".txt"
            End If
            Dim templateContent As String = CommonUtils.ReadTextFile(controllerTemplateFilePath)
            Dim sb As New System.Text.StringBuilder(templateContent, 2 * templateContent.Length)
            ReplaceCommonTemplateTags(sb)

            ' As in createRecordSafe, the write is skipped when the text matches the file, and a
            ' refused write is recorded only when ReadOnlyFiles exists.
            If Not PageUtils.AreFileAndStringIdentical(controllerClassFilePath, sb.ToString()) Then
                If Not (PageUtils.IsWriteAllowed(controllerClassFilePath, False, False, "saved", False)) AndAlso (Not DeploymentTools.ReadOnlyFiles Is Nothing) Then
                    DeploymentTools.ReadOnlyFiles.Add(controllerClassFilePath)
                    Exit Sub
                Else
                    SharedUtils.WriteTextFile(controllerClassFilePath, sb.ToString, False, True, "UTF8")
                End If
                ShowMessageAndIncrementCounter("Created " + controllerClassFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
            End If
            DeploymentTools.AddFileToProject(controllerClassFilePath)
        End Sub

        ''' <summary>
        ''' Builds the record base ("gen") class. Per-column access methods and the formula-driven
        ''' event handler bodies are inserted first, then the common tags, then interface code for
        ''' physical user or role tables.
        ''' </summary>
        Friend Sub createRecordGen()
            Dim backboneRecordClassGenFilePath As String = DataAccessGenerator.GetBusinessLayerDir() & NamingPolicy.GetRecordBaseClassFileName(Table.Name, CodeLang)
            Dim templateDir As String = DataAccessGenerator.GetTempalteDir()

            ' a change to the template will cause record gen to be regenerated
            Dim recordTemplateFileContents As String = CommonUtils.ReadTextFile(templateDir & TableType & "Record.gen." & CodeFileExtension & ".txt")
            Dim sb As New System.Text.StringBuilder(recordTemplateFileContents, 2 * recordTemplateFileContents.Length)

            ' Both column fragments are built from per-type templates; columns without a code name
            ' or without a matching column type add no code.
            sb.Replace(TAG_FIELD_ACCESS_METHODS, constructRecordFieldAccessMethods(DataAccessGenerator.GetTempalteDir))
            sb.Replace(TAG_FIELD_NAME_ACCESS_METHODS, constructRecordFieldPropertyAccessMethods(DataAccessGenerator.GetTempalteDir))

            ' Each formula tag gets a generated handler body or method name; the bodies combine
            ' the column-level formulas with the Web.config formulas for the same event.
            sb.Replace(TAG_INSERTING_FORMULA_INITIALIZATION, constructInsertingRecordFormulaInitialization())
            sb.Replace(TAG_GENERATE_INSERTING_RECORD_METHOD_NAME, constructGenerateInsertingRecordMethodName())
            sb.Replace(TAG_UPDATING_FORMULA_INITIALIZATION, constructUpdatingRecordFormulaInitialization())
            sb.Replace(TAG_GENERATE_UPDATING_RECORD_METHOD_NAME, constructGenerateUpdatingRecordMethodName())
            sb.Replace(TAG_INSERTING_VALIDATION_FORMULA, constructInsertingValidateFormula())
            sb.Replace(TAG_UPDATING_VALIDATION_FORMULA, constructUpdatingValidateFormula())
            sb.Replace(TAG_GENERATE_READ_RECORD_METHOD_NAME, constructGenerateReadingRecordMethodName())
            sb.Replace(TAG_READING_FORMULA_INITIALIZATION, constructReadingRecordFormulaInitialization())

            ReplaceCommonTemplateTags(sb)

            ' For virtual tables no interface code is inserted and AddFileToProject is called
            ' inside each branch; a refused write returns without adding the file.
            If TableType = TABLE_TYPE_VIRTUAL OrElse TableType = TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                Dim recordClassGenFileExisted As Boolean = System.IO.File.Exists(backboneRecordClassGenFilePath)
                If (recordClassGenFileExisted) Then
                    Dim existingFileContents As String = CommonUtils.ReadTextFile(backboneRecordClassGenFilePath)
                    If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                        Dim fileName As String = backboneRecordClassGenFilePath
                        If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                            DeploymentTools.ReadOnlyFiles.Add(fileName)
                            Exit Sub
                        Else
                            ' a "Gen" class is regenerated if it changed since the last time it was generated.
                            ' In addition, SetGen files never change.
                            SharedUtils.WriteTextFile(backboneRecordClassGenFilePath, sb.ToString, False, True, "UTF8")
                            DeploymentTools.AddFileToProject(backboneRecordClassGenFilePath)
                        End If
                        ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(recordClassGenFileExisted, "Updated ", "Created ") + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                    Else
                        ShowMessageAndIncrementCounter("Processed " + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                        DeploymentTools.AddFileToProject(backboneRecordClassGenFilePath)
                    End If
                Else
                    ' a "Gen" class is regenerated if it changed since the last time it was generated.
                    SharedUtils.WriteTextFile(backboneRecordClassGenFilePath, sb.ToString, False, True, "UTF8")
                    DeploymentTools.AddFileToProject(backboneRecordClassGenFilePath)
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(recordClassGenFileExisted, "Updated ", "Created ") + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                End If
            Else

                ' Physical record classes implement IUserIdentityRecord for a user table and
                ' IUserRoleRecord for a role table; both cases read the same IUserRecord template,
                ' so a table that is both gets it once in the output.
                Dim interfaceName As String = ""
                Dim iuserRecordCode As String = ""
                Dim iuserIdentityRecordCode As String = ""
                Dim iuserRoleRecordCode As String = ""
                If anotherTableDef.GetIsUserTable Then
                    If Len(interfaceName) > 0 Then interfaceName = interfaceName & ", "
                    interfaceName = interfaceName & "IUserIdentityRecord"

                    iuserRecordCode = CommonUtils.ReadTextFile(templateDir & "IUserRecord.gen." & CodeFileExtension & ".txt")
                    iuserIdentityRecordCode = CommonUtils.ReadTextFile(templateDir & "IUserIdentityRecord.gen." & CodeFileExtension & ".txt")
                End If

                If anotherTableDef.GetIsRoleTable Then
                    If Len(interfaceName) > 0 Then interfaceName = interfaceName & ", "
                    interfaceName = interfaceName & "IUserRoleRecord"
                    iuserRecordCode = CommonUtils.ReadTextFile(templateDir & "IUserRecord.gen." & CodeFileExtension & ".txt")
                    iuserRoleRecordCode = CommonUtils.ReadTextFile(templateDir & "IUserRoleRecord.gen." & CodeFileExtension & ".txt")
                End If


                ' The implements text takes the same VB and C# forms as in createTableGen, and
                ' stays empty when the table is neither a user nor a role table.
                If Len(interfaceName) > 0 Then
                    Select Case CodeLang
                        Case Management.CodeLanguage.VB
                            interfaceName = "Implements " & interfaceName & vbCrLf
                        Case Management.CodeLanguage.CSharp
                            interfaceName = ", " & interfaceName & ""
                    End Select

                End If

                sb.Replace(TAG_IMPLEMENTS_STATEMENT, interfaceName)
                sb.Replace(TAG_IUSER_MEMBERS, iuserRecordCode)
                sb.Replace(TAG_IUSERIDENTITY_MEMBERS, iuserIdentityRecordCode)
                sb.Replace(TAG_IUSERROLE_MEMBERS, iuserRoleRecordCode)

                ' Same write rule as the other gen methods; the file is added to the project after
                ' the branches unless the write was refused.
                Dim recordClassGenFileExisted As Boolean = System.IO.File.Exists(backboneRecordClassGenFilePath)
                If (recordClassGenFileExisted) Then
                    Dim existingFileContents As String = CommonUtils.ReadTextFile(backboneRecordClassGenFilePath)
                    If (String.CompareOrdinal(existingFileContents, sb.ToString) <> 0) Then
                        Dim fileName As String = backboneRecordClassGenFilePath
                        If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                            DeploymentTools.ReadOnlyFiles.Add(fileName)
                            Exit Sub
                        Else
                            ' a "Gen" class is regenerated if it changed since the last time it was generated.
                            ' In addition, SetGen files never change.
                            SharedUtils.WriteTextFile(backboneRecordClassGenFilePath, sb.ToString, False, True, "UTF8")
                        End If
                        ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(recordClassGenFileExisted, "Updated ", "Created ") + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                    Else
                        ShowMessageAndIncrementCounter("Processed " + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                    End If
                Else
                    ' a "Gen" class is regenerated if it changed since the last time it was generated.
                    SharedUtils.WriteTextFile(backboneRecordClassGenFilePath, sb.ToString, False, True, "UTF8")
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(recordClassGenFileExisted, "Updated ", "Created ") + backboneRecordClassGenFilePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                End If

                DeploymentTools.AddFileToProject(backboneRecordClassGenFilePath)
            End If


        End Sub
#End Region

        ''' <summary>
        ''' Create embedded TableAccessDefinition class
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub GenerateEmbeddedDefinition()

            ' Works on an in-memory copy of the .tbf file: display names and key-table names are
            ' rewritten in the XML tree only, and the file itself is not saved back.
            Dim tdfDoc As New Xml.XmlDocument

            ' Any exception from loading the .tbf file is passed on to the caller.
            Try
                Dim tableName As String = TableNamingManager.GetTbfFileName(TableDef.TableName)
                tdfDoc.Load(CommonUtils.GetDataAccessPath("", tableName))
            Catch ex As Exception
                ' The exception is rethrown with its original stack, so a missing or malformed
                ' .tbf file ends the build at this step.
                Throw
            End Try

            ' The document must have an XMLDefinition root with a ColumnDefinition child; without
            ' them the next lines fail with a NullReferenceException. The root's Type attribute is
            ' passed on when display names are computed.
            Dim xDoc As Xml.XmlElement = CType(tdfDoc.SelectSingleNode("/XMLDefinition"), Xml.XmlElement)
            Dim definitionType As String = xDoc.GetAttribute("Type")

            Dim columnDefinitionNode As XmlElement = CType(xDoc.SelectSingleNode("./ColumnDefinition"), Xml.XmlElement)

            'Here as we are working with temp trees so calling convert name to display name which is only changing the Tree xml 
            'Iterating all columns and changing their display name

            For Each columnNode As XmlNode In columnDefinitionNode.ChildNodes
                ' The column name and UI name are read as text, with an empty string when the
                ' element is missing.
                Dim columnNameNode As XmlNode = columnNode.Item("columnName")
                Dim columnNameStr As String = ""
                If columnNameNode IsNot Nothing Then
                    Dim inputstring = columnNameNode.InnerText
                    columnNameNode.InnerText = inputstring
                    columnNameStr = columnNameNode.InnerText
                End If
                Dim columnUINameNode As XmlNode = columnNode.Item("columnUIName")
                Dim columnUiNameStr As String = ""
                If columnUINameNode IsNot Nothing Then
                    Dim inputstring = columnUINameNode.InnerText
                    columnUINameNode.InnerText = inputstring
                    columnUiNameStr = columnUINameNode.InnerText
                End If
                Dim columnAliasNameNode As XmlNode = columnNode.Item("columnTableAliasName")
                Dim columnAliasNameStr As String = ""
                If columnAliasNameNode IsNot Nothing Then
                    columnAliasNameStr = columnAliasNameNode.InnerText
                End If
                ' Only columns with a UI name element get a new one, computed by
                ' ConvertFieldNameToDisplayName from the column name, the UI name, the table alias
                ' name and the definition type, so the embedded definition carries display names.
                If columnUINameNode IsNot Nothing Then
                    columnUINameNode.InnerText = CommonUtils.ConvertFieldNameToDisplayName(columnNameStr, columnUiNameStr, columnAliasNameStr, definitionType)
                End If

            Next
            ' For virtual tables each column's columnTableClassName holds a file name; it is
            ' turned into the table's unique name and then into its table access type name. Every
            ' column node must have that element, or the InnerText call fails.
            If TableType = TABLE_TYPE_VIRTUAL OrElse TableType = TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                For Each columnNode As XmlNode In columnDefinitionNode.ChildNodes
                    Dim columnFKTableNode As XmlElement = CType(columnNode.Item("columnTableClassName"), Xml.XmlElement)
                    Dim fkTable As String = columnFKTableNode.InnerText
                    fkTable = TableNamingManager.GetTableUniqueNameFromFileName(fkTable)
                    Dim fkval As String = encodeColumnFKValue(fkTable)
                    columnFKTableNode.InnerText = fkval
                Next
            End If

            ' The connection name comes from the root's ConnectionName element and decides how
            ' key-table names are resolved in GetTableDefinitionString.
            Dim connectionName As String = xDoc.Item("ConnectionName").InnerText
            Dim tableDefinitionStringList As ArrayList = GetTableDefinitionString(connectionName, xDoc, 0, CodeLang)

            Dim tableAccessDefTemplateFilePath As String = DataAccessGenerator.GetTempalteDir() + "EmbeddedTableDefinition." + CodeFileExtension + ".txt"
            If Not System.IO.File.Exists(tableAccessDefTemplateFilePath) Then
                ' Unlike the other templates, a missing embedded-definition template is reported
                ' with an ArgumentException naming the path.
                Throw New ArgumentException(String.Format("The template file {0} does not exist", tableAccessDefTemplateFilePath))
            End If
            Dim tableAccessDefTemplateContents As String = CommonUtils.ReadTextFile(tableAccessDefTemplateFilePath)
            ' The builder starts at three times the template's length because the definition
            ' string inserted below is usually far larger than the template.
            Dim templateSize As Integer = tableAccessDefTemplateContents.Length * 3
            Dim tableAccessDefTemplate As New Text.StringBuilder(tableAccessDefTemplateContents, templateSize)

            ReplaceCommonTemplateTags(tableAccessDefTemplate)

            ' The tag receives the number of string fragments, which is also the number of Append
            ' lines generated below.
            tableAccessDefTemplate.Replace(TAG_TABLEDEF_NUMLINES, tableDefinitionStringList.Count.ToString)

            ' build method that will return the table definition string.
            Dim tableDefStringBuffer As New Text.StringBuilder()
            Dim line As String
            ' Each fragment becomes one Append call on a StringBuilder named tbf in the generated
            ' code, with any CRLF removed from the fragment, and the joined result is assigned to
            ' _DefinitionString. For example, the fragment "<Col>" becomes the line
            ' tbf.Append("<Col>").
            Select Case Me.CodeLang
                Case Management.CodeLanguage.VB
                    tableDefStringBuffer.AppendLine("         Dim tbf As System.Text.StringBuilder = New System.Text.StringBuilder()")
                    For i As Integer = 0 To tableDefinitionStringList.Count - 1
                        line = tableDefinitionStringList(i).ToString
                        tableDefStringBuffer.AppendLine("         tbf.Append(" & line.Replace(vbCrLf, "") & ")")
                    Next
                    tableDefStringBuffer.AppendLine("         _DefinitionString = tbf.ToString()")
                Case Management.CodeLanguage.CSharp
                    tableDefStringBuffer.AppendLine("         System.Text.StringBuilder tbf = new System.Text.StringBuilder();")
                    For i As Integer = 0 To tableDefinitionStringList.Count - 1
                        line = tableDefinitionStringList(i).ToString
                        tableDefStringBuffer.AppendLine("         tbf.Append(" & line.Replace(vbCrLf, "") & ");")
                    Next
                    tableDefStringBuffer.AppendLine("         _DefinitionString = tbf.ToString();")
            End Select
            tableAccessDefTemplate.Replace(TAG_TABLE_DEFSTRING, tableDefStringBuffer.ToString())

            Dim fileContent As String = tableAccessDefTemplate.ToString


            ' write TableAccessDefinition section
            Dim filePath As String = DataAccessGenerator.GetDataAccessDir() & NamingPolicy.GetTableAccessDefinitionClassFileName(Table.Name, CodeLang)

            ' Same compare-then-write rule as the gen methods; an unchanged file is reported as
            ' "Processed" without advancing the counter.
            Dim fileExisted As Boolean = System.IO.File.Exists(filePath)
            If (fileExisted) Then
                Dim existingFileContents As String = CommonUtils.ReadTextFile(filePath)
                If (String.CompareOrdinal(existingFileContents, fileContent) <> 0) Then
                    Dim fileName As String = filePath
                    If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(fileName)
                        Exit Sub
                    Else
                        ' Update the generated class if it has changed from what's currently on disk:
                        SharedUtils.WriteTextFile(filePath, fileContent, False, True, "UTF8")
                    End If
                    ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + filePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
                Else
                    ShowMessageAndIncrementCounter("Processed " + filePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, True)
                End If
            Else
                ' If not there, write it out.
                SharedUtils.WriteTextFile(filePath, fileContent, False, True, "UTF8")
                ShowMessageAndIncrementCounter(BaseClasses.Utils.MiscUtils.IIff(fileExisted, "Updated ", "Created ") + filePath, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal, False)
            End If

            ' Reached after writing or when the text is unchanged, but not when the write was
            ' refused.
            DeploymentTools.AddFileToProject(filePath)
        End Sub

        'Constructing table definition string to be used in generating schema safe
        Private Function GetTableDefinitionString(ByVal connectionName As String, ByVal tdfNode As Xml.XmlElement, ByVal indentLevel As Integer, ByVal language As Management.CodeLanguage) As ArrayList
            ' Turns one XML element and its descendants into a list of source-code string
            ' literals, quotes included, in the given language; appended in order at run time,
            ' they rebuild the element's XML. It recurses for each child element.
            Dim tableDefinitionStringList As New ArrayList()

            Dim sb, endBreandStringBuilder As Text.StringBuilder
            sb = New Text.StringBuilder(100)
            endBreandStringBuilder = New Text.StringBuilder(100)

            Dim childTableStringList As New ArrayList()

            ' The literal is indented by indentLevel spaces; each level of nesting adds two, so
            ' the generated Append lines show the XML's structure.
            sb.Append(Chr(32), indentLevel)
            Select Case language
                Case Management.CodeLanguage.CSharp
                    ' C# literals get the verbatim @ prefix so that a doubled quote means one
                    ' quote in both languages, letting the same quoting serve VB and C#.
                    sb.Append("@")
            End Select
            sb.Append("""<")
            sb.Append(tdfNode.Name)

            Dim encFkValue As Boolean = False
            ' Only the text of columnFKTable elements is rewritten into a table access type name;
            ' all other text is copied with HTML encoding.
            If tdfNode.Name.Equals("columnFKTable") Then
                encFkValue = True
            End If

            Dim attColl As Xml.XmlAttributeCollection = tdfNode.Attributes
            For Each attr As Xml.XmlAttribute In attColl
                ' Attribute values are HTML-encoded and wrapped in doubled quotes, so a="1"
                ' becomes a=""1"" inside the literal and reads a="1" at run time.
                sb.Append(" " & attr.Name & "=""""" & HttpUtility.HtmlEncode(attr.Value) & """""")
            Next

            sb.Append(">")

            Dim childNodes As Xml.XmlNodeList = tdfNode.ChildNodes
            Dim childNodeEnumerator As IEnumerator = childNodes.GetEnumerator()
            Dim childElementFound As Boolean = False
            While childNodeEnumerator.MoveNext
                Dim myNode As Xml.XmlNode = CType(childNodeEnumerator.Current, Xml.XmlNode)
                If TypeOf (myNode) Is Xml.XmlText Then
                    Dim myTextNode As Xml.XmlText = CType(myNode, Xml.XmlText)
                    If encFkValue = False Then
                        ' HTML-encoding turns angle brackets, ampersands and quotes into entities,
                        ' so the text can neither end the literal nor open a tag. For example, x&y
                        ' becomes x&amp;y.
                        sb.Append(HttpUtility.HtmlEncode(myTextNode.Value))
                    Else
                        ' The key table's owner is read from the columnFKOwner element that shares
                        ' the same parent column node; an element without that sibling makes this
                        ' line fail.
                        Dim fktable = tdfNode.ParentNode("columnFKOwner").InnerText
                        Dim str As String
                        ' Oracle connections rebuild the unique name from the server's connection
                        ' for that owner; other servers first look for a linked definition of the
                        ' key table on this connection.
                        If BaseClasses.Data.BaseTableNamingManager.GetServerTypeFromConnectionName(connectionName) = BaseClasses.Configuration.DatabaseConnection.ServerType.ORACLE Then
                            Dim servername As String = BaseClasses.Data.BaseTableNamingManager.GetServerNameFromConnectionName(connectionName)

                            Dim connname As String = TableNamingManager.GetConnectionName(servername, fktable, -1)
                            str = TableNamingManager.GetTableUniqueName(connname, fktable, myTextNode.Value)
                        Else
                            ' A linked key table is named as its definition names it (a MySQL key gives its database
                            ' as the owner, which its definition does not hold).
                            Dim fkDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(myTextNode.Value, connectionName, Nothing)
                            ' Without a linked definition the unique name is assembled from the
                            ' connection name, the owner and the table name.
                            str = If(fkDef Is Nothing, TableNamingManager.GetTableUniqueName(connectionName, fktable, myTextNode.Value), TableNamingManager.GetTableUniqueName(fkDef))
                        End If

                        ' The unique name is turned into a table access type name first, and
                        ' only then is that type name HTML-encoded.
                        sb.Append(HttpUtility.HtmlEncode(encodeColumnFKValue(str)))
                    End If
                ElseIf TypeOf (myNode) Is Xml.XmlElement Then
                    Dim childNode As Xml.XmlElement = CType(myNode, Xml.XmlElement)
                    childElementFound = True
                    ' A child's lines are kept aside and added after this element's opening line,
                    ' so the list runs: opening line, every descendant's lines in document order,
                    ' closing line.
                    Dim childTableDefStringList As ArrayList = GetTableDefinitionString(connectionName, childNode, indentLevel + 2, language)
                    Dim ctenum As IEnumerator = childTableDefStringList.GetEnumerator()
                    While ctenum.MoveNext
                        childTableStringList.Add(ctenum.Current)
                    End While
                End If
            End While

            ' An element with child elements closes its opening literal and gets its own closing
            ' line at the same indent. An element without children puts its closing tag in the
            ' same literal, and the closing builder is dropped so no separate line is added. Text
            ' mixed with child elements stays in the opening line.
            If childElementFound = True Then
                sb.Append(""""c)
                endBreandStringBuilder.Append(Chr(32), indentLevel)
                endBreandStringBuilder.Append("""</" & tdfNode.Name & ">""")
            Else
                endBreandStringBuilder.Append("</" & tdfNode.Name & ">""") 'string constant is used to replace a """ by a """"
                sb.Append(endBreandStringBuilder.ToString)
                endBreandStringBuilder = Nothing
            End If

            ' For example, in VB, <Col a="1"><Name>x&y</Name></Col> at indent 0 gives three lines:
            ' "<Col a=""1"">", then   "<Name>x&amp;y</Name>", then "</Col>". Appended together at
            ' run time they give <Col a="1"><Name>x&amp;y</Name></Col>.
            Dim arsbstr As String = sb.ToString
            tableDefinitionStringList.Add(arsbstr)

            Dim ctslEnumerator As IEnumerator = childTableStringList.GetEnumerator()
            While ctslEnumerator.MoveNext
                tableDefinitionStringList.Add(ctslEnumerator.Current)
            End While

            If Not IsNothing(endBreandStringBuilder) Then
                tableDefinitionStringList.Add(endBreandStringBuilder.ToString)
            End If

            Return tableDefinitionStringList
        End Function

        ''' <summary>
        ''' Converts a table's unique name into its table access type name through NamingPolicy, so
        ''' definition strings and FROM-clause tags refer to generated types rather than raw table
        ''' names.
        ''' </summary>
        Private Function encodeColumnFKValue(ByVal tableName As String) As String
            Return NamingPolicy.GetTableAccessTypeName(tableName)
        End Function

#Region "Utility Methods"

        ''' <summary>
        ''' Builds one property block per column: the type-specific property template, two line
        ''' breaks, then the shared RecordProperties template, with the column's code name, unique
        ''' name and system type code filled in. Columns of other types, columns whose template is
        ''' blank and columns without a code name add nothing.
        ''' </summary>
        Private Function constructRecordFieldPropertyAccessMethods(ByVal templateDir As String) As String
            Dim property_binary As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.Binary." & CodeFileExtension & ".txt")
            Dim property_boolean As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.Boolean." & CodeFileExtension & ".txt")
            Dim property_date As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.Date." & CodeFileExtension & ".txt")
            Dim property_guid As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.Guid." & CodeFileExtension & ".txt")
            Dim property_number As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.Number." & CodeFileExtension & ".txt")
            Dim property_string As String = CommonUtils.ReadTextFile(templateDir & "Record.Property.String." & CodeFileExtension & ".txt")
            Dim common_content As String = CommonUtils.ReadTextFile(templateDir & "RecordProperties." & CodeFileExtension & ".txt")

            ' Capacity is a size guess of 4096 characters per column; the builder grows if the
            ' text is longer.
            Dim codeList As New System.Text.StringBuilder(4096 * Table.ColumnList.Count)
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList

                Dim valuesReadOnly As Boolean = False
                Dim baseColTypeStr As String = ""

                If col.IsValuesReadOnly Then
                    valuesReadOnly = True
                Else
                    valuesReadOnly = False
                End If
                ' Binary, Boolean, Date, unique-identifier and Number columns each have their own
                ' template; String and Clob columns share the String one.
                If TypeOf (col) Is BaseClasses.Data.BinaryColumn Then
                    baseColTypeStr = property_binary
                ElseIf TypeOf (col) Is BaseClasses.Data.BooleanColumn Then
                    baseColTypeStr = property_boolean
                ElseIf TypeOf (col) Is BaseClasses.Data.DateColumn Then
                    baseColTypeStr = property_date
                ElseIf TypeOf (col) Is BaseClasses.Data.UniqueIdentifierColumn Then
                    baseColTypeStr = property_guid
                ElseIf TypeOf (col) Is BaseClasses.Data.NumberColumn Then
                    baseColTypeStr = property_number
                ElseIf TypeOf (col) Is BaseClasses.Data.StringColumn OrElse TypeOf (col) Is BaseClasses.Data.ClobColumn Then
                    baseColTypeStr = property_string
                Else
                    baseColTypeStr = Nothing
                End If

                If Not baseColTypeStr Is Nothing AndAlso baseColTypeStr.Trim <> "" Then
                    Dim tmp As New Text.StringBuilder(4 * Len(baseColTypeStr))
                    tmp.Append(baseColTypeStr)
                    tmp.Append(vbCrLf)
                    tmp.Append(vbCrLf)
                    tmp.Append(common_content)

                    ' Code names come from NamingPolicy.GetColumnIdentifiers keyed by the column
                    ' object; a column missing from that table is skipped.
                    Dim vbName As String = CStr(vbNames.Item(col))
                    If IsNothing(vbName) Then
                        Continue For
                    End If
                    tmp.Replace("<!-- COLUMN_VBNAME -->", vbName)
                    tmp.Replace("<!-- COLUMN_UNIQUE_NAME -->", col.UniqueName)
                    ' The data type is the System type code mapped from the column's database type
                    ' for the connection's server type, written by its enum name.
                    tmp.Replace("<!-- COLUMN_DATA_TYPE -->", BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(col.DbDataType, Me.TableDef.Connection.TypeOfServer).ToString())
                    codeList.Append(tmp.ToString)

                End If

            Next

            Return codeList.ToString
        End Function

        ''' <summary>
        ''' Builds get and set methods for each column from per-type templates; a column whose
        ''' values are read-only gets only the get methods.
        ''' </summary>
        Private Function constructRecordFieldAccessMethods(ByVal templateDir As String) As String
            Dim record_getMethods_binary As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.Binary." & CodeFileExtension & ".txt")
            Dim record_getMethods_boolean As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.Boolean." & CodeFileExtension & ".txt")
            Dim record_getMethods_date As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.Date." & CodeFileExtension & ".txt")
            Dim record_getMethods_guid As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.Guid." & CodeFileExtension & ".txt")
            Dim record_getMethods_number As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.Number." & CodeFileExtension & ".txt")
            Dim record_getMethods_string As String = CommonUtils.ReadTextFile(templateDir & "Record.GetMethods.String." & CodeFileExtension & ".txt")
            Dim record_setMethods_binary As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.Binary." & CodeFileExtension & ".txt")
            Dim record_setMethods_boolean As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.Boolean." & CodeFileExtension & ".txt")
            Dim record_setMethods_date As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.Date." & CodeFileExtension & ".txt")
            Dim record_setMethods_guid As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.Guid." & CodeFileExtension & ".txt")
            Dim record_setMethods_number As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.Number." & CodeFileExtension & ".txt")
            Dim record_setMethods_string As String = CommonUtils.ReadTextFile(templateDir & "Record.SetMethods.String." & CodeFileExtension & ".txt")

            Dim codeList As New Text.StringBuilder(4096 * Table.ColumnList.Count)
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)

            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                Dim getMethodsContents As String = Nothing
                Dim setMethodsContents As String = Nothing

                If TypeOf (col) Is BaseClasses.Data.BooleanColumn Then
                    getMethodsContents = record_getMethods_boolean
                    setMethodsContents = record_setMethods_boolean
                ElseIf TypeOf (col) Is BaseClasses.Data.StringColumn OrElse TypeOf (col) Is BaseClasses.Data.ClobColumn Then
                    getMethodsContents = record_getMethods_string
                    setMethodsContents = record_setMethods_string
                ElseIf TypeOf (col) Is BaseClasses.Data.NumberColumn Then
                    getMethodsContents = record_getMethods_number
                    setMethodsContents = record_setMethods_number
                ElseIf TypeOf (col) Is BaseClasses.Data.DateColumn Then
                    getMethodsContents = record_getMethods_date
                    setMethodsContents = record_setMethods_date
                ElseIf TypeOf (col) Is BaseClasses.Data.BinaryColumn Then
                    getMethodsContents = record_getMethods_binary
                    setMethodsContents = record_setMethods_binary
                ElseIf TypeOf (col) Is BaseClasses.Data.UniqueIdentifierColumn Then
                    getMethodsContents = record_getMethods_guid
                    setMethodsContents = record_setMethods_guid
                Else
                    getMethodsContents = Nothing
                    setMethodsContents = Nothing
                End If

                If col.IsValuesReadOnly Then
                    setMethodsContents = Nothing
                End If


                ' Len of Nothing is zero in VB, so this sum is zero only when neither template
                ' applies. For example, a read-only DateColumn keeps its date get methods and
                ' drops the set methods, so only the get text is appended.
                If Len(getMethodsContents) + Len(setMethodsContents) > 0 Then

                    Dim tmp As New Text.StringBuilder(2 * (Len(getMethodsContents) + Len(setMethodsContents)))

                    If Len(getMethodsContents) > 0 Then tmp.Append(getMethodsContents)
                    If Len(setMethodsContents) > 0 Then tmp.Append(setMethodsContents)

                    Dim vbName As String = CStr(vbNames.Item(col))
                    If IsNothing(vbName) Then
                        Continue For
                    End If
                    tmp.Replace("<!-- COLUMN_VBNAME -->", vbName)
                    tmp.Replace("<!-- COLUMN_UNIQUE_NAME -->", col.UniqueName)
                    tmp.Replace("<!-- COLUMN_DATA_TYPE -->", BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(col.DbDataType, Me.TableDef.Connection.TypeOfServer).ToString())
                    codeList.Append(tmp.ToString)

                End If

            Next

            Return codeList.ToString
        End Function


        ''' <summary>
        ''' Builds one property per column from TableAccessProperties, with the column's code name,
        ''' a method name made of the code name plus "Column", its position, its unique name and the
        ''' full name of its column class.
        ''' </summary>
        Private Function constructTableFieldAccessMethods(ByVal templateDir As String) As String
            Dim property_value As String = CommonUtils.ReadTextFile(templateDir & "\TableAccessProperties." & CodeFileExtension & ".txt")

            Dim codeList As New Text.StringBuilder((2 * property_value.Length) * Table.ColumnList.Count)
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)

            ' index counts every column, including the skipped ones, so COLUMN_NUMBER is the
            ' column's position in ColumnList. With columns A, an unnamed column and C, A gets 0
            ' and C gets 2.
            Dim index As Integer = 0
            Dim stb As New System.Text.StringBuilder(2 * property_value.Length)
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList

                Dim vbName As String = CStr(vbNames.Item(col))
                If IsNothing(vbName) Then
                    index = index + 1
                    Continue For
                End If


                ' Setting Length to zero clears the builder so it is reused for each column
                ' without allocating a new one.
                stb.Length = 0
                stb.Append(property_value)
                stb.Replace("<!-- COLUMN_VBNAME -->", vbName)
                stb.Replace("<!-- COLUMN_METHOD_NAME -->", vbName & "Column")
                stb.Replace("<!-- COLUMN_NUMBER -->", CStr(index))
                stb.Replace("<!-- COLUMN_UNIQUE_NAME -->", col.UniqueName)
                stb.Replace("<!-- COLUMN_TYPE -->", col.GetType.FullName)

                codeList.Append(stb.ToString())
                index = index + 1
            Next

            Return codeList.ToString
        End Function

        ''' <summary>
        ''' Builds the parameter list of the generated record-creation method: one String parameter
        ''' named &lt;code name&gt;Value for each column that has a code name and writable values.
        ''' VB needs " _" line continuations between lines; C# needs none.
        ''' </summary>
        Private Function constructTableUtilsRecordParams() As String
            Dim methodParams As New Text.StringBuilder()
            Dim counter As Integer = 0

            Select Case CodeLang
                Case Management.CodeLanguage.VB
                    methodParams.Append(" _")
            End Select

            methodParams.Append(vbCrLf)
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim vbName As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                vbName = CStr(vbNames.Item(col))
                If IsNothing(vbName) Then
                    ' presently happens for strange tables with no name.
                    Continue For
                ElseIf Not col.IsValuesReadOnly Then
                    counter = counter + 1
                    ' A separator comes before each parameter but the first. In VB two columns
                    ' Name and Age give " _", "ByVal NameValue As String, _", "ByVal AgeValue As
                    ' String _" on separate lines; C# gives "string NameValue, " and "string
                    ' AgeValue".
                    If counter > 1 Then
                        Select Case Me.CodeLang
                            Case Management.CodeLanguage.VB
                                methodParams.Append(", _")
                            Case Management.CodeLanguage.CSharp
                                methodParams.Append(", ")
                        End Select
                        methodParams.Append(vbCrLf)
                    End If

                    Select Case Me.CodeLang
                        Case Management.CodeLanguage.VB
                            methodParams.Append("        ByVal ")
                            methodParams.Append(vbName)
                            methodParams.Append("Value As String")
                            Continue For
                        Case Management.CodeLanguage.CSharp
                            methodParams.Append("        string ")
                            methodParams.Append(vbName)
                            methodParams.Append("Value")

                    End Select
                End If
            Next

            ' The closing line break, and in VB the final continuation, are added only when at
            ' least one parameter was written; the list always ends with four spaces of
            ' indentation.
            If counter > 0 Then
                Select Case Me.CodeLang
                    Case Management.CodeLanguage.VB
                        methodParams.Append(" _")
                End Select

                methodParams.Append(vbCrLf)
            End If
            methodParams.Append("    ")
            Return methodParams.ToString()
        End Function

        ''' <summary>
        ''' Emits one line "rec.SetString(&lt;name&gt;Value, &lt;name&gt;Column)" for each column
        ''' the parameter list included, in the same order, with a semicolon added for C#.
        ''' </summary>
        Private Function constructTableUtilsRecordSetColumnValues() As String
            Dim constructCode As New Text.StringBuilder()

            Dim counter As Integer = 0

            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim vbName As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList

                vbName = CStr(vbNames.Item(col))
                If IsNothing(vbName) Then
                    Continue For
                ElseIf Not col.IsValuesReadOnly Then
                    constructCode.Append("        rec.SetString(")
                    constructCode.Append(vbName)
                    constructCode.Append("Value, ")
                    constructCode.Append(vbName)
                    constructCode.Append("Column)")
                    Select Case Me.CodeLang
                        Case Management.CodeLanguage.CSharp
                            constructCode.Append(";")
                    End Select
                    constructCode.Append(vbCrLf)
                End If
            Next

            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' Sets the CodeName of every column that has a code name, and also its DefaultValue and
        ''' Name when those are formulas. For example, a column Price with an applied default "=
        ''' 1+1" gets "PriceColumn.DefaultValue = EvaluateFormula("1+1")"; literal defaults and
        ''' labels are not written here.
        ''' </summary>
        Private Function constructColumnCodeNameInitialization() As String
            Dim constructCode As New Text.StringBuilder()

            Dim counter As Integer = 0

            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                Dim vbName As String = CStr(vbNames.Item(col))
                ' Both formulas are computed before the code-name check, so a column without a
                ' code name still has its formulas evaluated, but nothing is emitted for it.
                Dim defVal As String = DefaultValueFormula(col)
                Dim lbla As String = LabelTextFormula(col)
                If IsNothing(vbName) Then
                    Continue For
                Else
                    constructCode.Append("        ")
                    constructCode.Append(vbName & "Column")
                    constructCode.Append(".CodeName = ")
                    constructCode.Append("""" & vbName & """")
                    Select Case Me.CodeLang
                        Case Management.CodeLanguage.CSharp
                            constructCode.Append(";")
                    End Select
                    constructCode.Append(vbCrLf)

                    If Not defVal Is Nothing AndAlso defVal.Contains("EvaluateFormula") Then
                        constructCode.Append("        ")
                        constructCode.Append(vbName & "Column")
                        constructCode.Append(".DefaultValue = ")
                        constructCode.Append(defVal)
                        Select Case CodeLang
                            Case Management.CodeLanguage.CSharp
                                constructCode.Append(";")
                        End Select
                        constructCode.Append(vbCrLf)
                    End If
                    If Not lbla Is Nothing AndAlso lbla.Contains("EvaluateFormula") Then
                        constructCode.Append("        ")
                        constructCode.Append(vbName & "Column")
                        constructCode.Append(".Name = ")
                        constructCode.Append(lbla)
                        Select Case CodeLang
                            Case Management.CodeLanguage.CSharp
                                constructCode.Append(";")
                        End Select
                        constructCode.Append(vbCrLf)
                    End If
                End If
            Next

            Return constructCode.ToString
        End Function



        ''' <summary>
        ''' Four cases: an applied default starting with "=" becomes
        ''' EvaluateFormula("&lt;text&gt;"); any other applied default is returned as it stands,
        ''' Nothing included; an unapplied formula default becomes EvaluateFormula(""); anything
        ''' else returns Nothing. For example, "= Today()" trims to Today() and gives
        ''' EvaluateFormula("Today()").
        ''' </summary>
        Private Function DefaultValueFormula(ByVal col As BaseClasses.Data.BaseColumn) As String
            If col.IsApplyDefaultValue Then
                If Not col.DefaultValue Is Nothing AndAlso col.DefaultValue.Trim.StartsWith("=") Then
                    ' TrimStart removes every leading "=" and space, then ConcatLinesIntoOne joins
                    ' the text into the single line a string literal needs.
                    Return "EvaluateFormula(""" & ConcatLinesIntoOne(col.DefaultValue.TrimStart(New Char() {"="c, " "c}).Trim) & """)"
                Else
                    Return col.DefaultValue ' return "" write empty string
                End If
            Else
                If Not col.DefaultValue Is Nothing AndAlso col.DefaultValue.Trim.StartsWith("=") Then
                    Return "EvaluateFormula("""")"
                Else
                    Return Nothing ' return Nothing write null here
                End If
            End If
        End Function


        ''' <summary>
        ''' Builds an AddGlobalWhereClause override from the global where clauses in Web.config. It
        ''' returns "" when there are no settings or when no clause matches a column, so the
        ''' template tag then disappears. An error is passed on to the caller.
        ''' </summary>
        Private Function constructDatabaseLayerFilters() As String
            Dim result As String
            Dim initializeFormulaFired As Boolean = False
            Dim buf As New System.Text.StringBuilder
            Dim VBNames As Hashtable
            Try
                VBNames = NamingPolicy.GetColumnIdentifiers(Me.Table)
                ' The global settings section is read from Web.config through WebConfigSettings;
                ' when it is Nothing the builder stays empty and the method returns "".
                Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                Dim operation As String
                If Not dataAccessLayerWhereClauses Is Nothing Then
                    ' The class that holds the column objects is named after the table plus a type
                    ' suffix: views end in "View", virtual tables in "Query", and every other type
                    ' in "Table". A view called Orders therefore gives "OrdersView", so its
                    ' columns are referenced as OrdersView.<column>.
                    Dim tableName As String = NamingPolicy.GetTableName(Me.Table.Name)
                    Select Case Me.Table.TableType
                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                            tableName &= "View"
                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                            tableName &= "View"
                        Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                            tableName &= "Query"

                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                            tableName &= "Table"

                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                            tableName &= "Table"
                        Case Else
                            tableName &= "Table"
                    End Select

                    ' The method header and local declarations are written first; they are
                    ' discarded along with the rest of the buffer if no clause matches a column.
                    If CodeLang = Management.CodeLanguage.VB Then
                        buf.Append("Public Overrides Function AddGlobalWhereClause() As WhereClause")
                        buf.Append(vbCrLf)
                        buf.Append("        Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)")
                        buf.Append(vbCrLf)
                        buf.Append("        Dim wc as WhereClause = new WhereClause()")
                        buf.Append(vbCrLf)
                        buf.Append("        Dim formula as String")
                    Else
                        buf.Append("public override WhereClause AddGlobalWhereClause()")
                        buf.Append(vbCrLf)
                        buf.Append("    {")
                        buf.Append(vbCrLf)
                        buf.Append("        CompoundFilter filter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, null);")
                        buf.Append(vbCrLf)
                        buf.Append("        WhereClause wc = new WhereClause();")
                        buf.Append(vbCrLf)
                        buf.Append("        String formula;")
                        buf.Append(vbCrLf)
                    End If

                    buf.Append(vbCrLf)
                    Dim sType As String
                    ' Every non-null clause sets DesignAndPreviewPage.IsDirty and BuildAll to
                    ' True, whether or not it is applied or matches a column of this table.
                    For Each whereclause As WebConfigDataAccessLayerWhereClauseSection.WhereClause In dataAccessLayerWhereClauses.WhereClauses
                        If (whereclause IsNot Nothing) Then
                            DesignAndPreviewPage.IsDirty = True
                            DesignAndPreviewPage.BuildAll = True
                            If whereclause.Apply Then
                                'Linking column Names
                                Dim lhs As String = whereclause.LHS
                                ' The operand text is mapped to an operator name and then to the
                                ' ComparisonOperator value, whose enum name is written into the
                                ' generated code.
                                operation = ConvertStringToOperator(whereclause.Operand)
                                Dim iOperation As BaseClasses.Data.BaseFilter.ComparisonOperator = BaseClasses.Data.BaseFilter.ToComparisonOperator(operation)
                                Dim sRHS As String = whereclause.RHS
                                Dim columnIdentifiers As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)

                                ' A clause applies to each column whose schema display name equals
                                ' the clause's LHS, compared case-insensitively; every match emits
                                ' its own guarded block.
                                For Each column As BaseClasses.Data.BaseColumn In Table.ColumnList
                                    sType = CStr(columnIdentifiers.Item(column))


                                    Dim col As ColumnDefinition = Me.TableDef.GetColumnByAnyName(column.InternalName)
                                    Dim colName As String = CStr(VBNames.Item(column))

                                    If Not col Is Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantEquals(col.DisplayName, lhs, True) Then
                                        If CodeLang = Management.CodeLanguage.VB Then

                                            buf.Append("        If BaseFormulaEvaluator.ShouldApplyGlobalWhereClause(""" & ConcatLinesIntoOne(sRHS) & """) Then")
                                            buf.Append(vbCrLf)
                                            buf.Append("            formula = EvaluateFormula(""" & ConcatLinesIntoOne(sRHS) & """)")
                                            buf.Append(vbCrLf)

                                            ' With IgnoreIfEvaluatesToBlankString, the AddFilter
                                            ' call runs only when the evaluated formula is
                                            ' non-empty; otherwise the filter is added whatever
                                            ' the formula returns.
                                            If whereclause.IgnoreIfEvaluatesToBlankString Then
                                                ' The last ColumnValueFilter argument is the
                                                ' clause's CompareWithDFKAValue only for expandable,
                                                ' non-composite foreign-key columns whose definition
                                                ' applies DFKA; every other column gets false. VB
                                                ' writes the Boolean as "True" or "False", C#
                                                ' lower-cases it.
                                                If Me.Table.IsExpandableNonCompositeForeignKey(column) Then
                                                    If col.ApplyDFKA Then
                                                        buf.Append("            If formula <> Nothing Then filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & "," & CType(whereclause.CompareWithDFKAValue, String) & "))")
                                                        buf.Append(vbCrLf)
                                                    Else
                                                        buf.Append("            If formula <> Nothing Then filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false))")
                                                        buf.Append(vbCrLf)
                                                    End If
                                                Else
                                                    buf.Append("            If formula <> Nothing Then filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false))")
                                                    buf.Append(vbCrLf)
                                                End If
                                            Else
                                                If Me.Table.IsExpandableNonCompositeForeignKey(column) Then
                                                    If col.ApplyDFKA Then
                                                        buf.Append("            filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & "," & CType(whereclause.CompareWithDFKAValue, String) & "))")
                                                        buf.Append(vbCrLf)
                                                    Else
                                                        buf.Append("            filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false))")
                                                        buf.Append(vbCrLf)
                                                    End If
                                                Else
                                                    buf.Append("            filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false))")
                                                    buf.Append(vbCrLf)
                                                End If

                                            End If
                                            ' Each matching clause also adds the shared filter
                                            ' object to the WhereClause before its block closes.
                                            buf.Append("            wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)")
                                            buf.Append(vbCrLf)
                                            buf.Append("        End If")
                                            buf.Append(vbCrLf)
                                            ' Marks that at least one block was written; only then
                                            ' is the buffer returned.
                                            initializeFormulaFired = True
                                        Else
                                            buf.Append("        if(BaseFormulaEvaluator.ShouldApplyGlobalWhereClause(""" & ConcatLinesIntoOne(sRHS) & """)){")
                                            buf.Append(vbCrLf)
                                            buf.Append("            formula = EvaluateFormula(""" & ConcatLinesIntoOne(sRHS) & """);")
                                            buf.Append(vbCrLf)

                                            If whereclause.IgnoreIfEvaluatesToBlankString Then
                                                If Me.Table.IsExpandableNonCompositeForeignKey(column) Then
                                                    If col.ApplyDFKA Then
                                                        buf.Append("            if (formula != """") filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & "," & whereclause.CompareWithDFKAValue.ToString.ToLower & "));")
                                                        buf.Append(vbCrLf)
                                                    Else
                                                        buf.Append("            if (formula != """") filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false));")
                                                        buf.Append(vbCrLf)
                                                    End If
                                                Else
                                                    buf.Append("            if (formula != """") filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false));")
                                                    buf.Append(vbCrLf)
                                                End If

                                            Else
                                                If Me.Table.IsExpandableNonCompositeForeignKey(column) Then
                                                    If col.ApplyDFKA Then
                                                        buf.Append("            filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & "," & whereclause.CompareWithDFKAValue.ToString.ToLower & "));")
                                                        buf.Append(vbCrLf)
                                                    Else
                                                        buf.Append("            filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false));")
                                                        buf.Append(vbCrLf)
                                                    End If
                                                Else
                                                    buf.Append("            filter.AddFilter(new BaseClasses.Data.ColumnValueFilter(" & tableName & "." & colName & ", formula, BaseClasses.Data.BaseFilter.ComparisonOperator." & iOperation.ToString & ", false));")
                                                    buf.Append(vbCrLf)
                                                End If

                                            End If
                                            buf.Append("            wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator);")
                                            buf.Append(vbCrLf)
                                            buf.Append("        }")
                                            buf.Append(vbCrLf)
                                            initializeFormulaFired = True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    If CodeLang = Management.CodeLanguage.VB Then
                        buf.Append(vbCrLf)
                        buf.Append("        Return wc")
                        buf.Append(vbCrLf)
                        buf.Append("    End Function")
                    Else
                        buf.Append(vbCrLf)
                        buf.Append("        return wc;")
                        buf.Append(vbCrLf)
                        buf.Append("    }")
                    End If
                End If
            Catch
                ' The exception is rethrown unchanged, so a failure in reading the settings ends
                ' createTableGen.
                result = ""
                Throw
            End Try
            ' With no matching clause the method returns "" even when the section exists, so a
            ' header with an empty body never reaches the output.
            If initializeFormulaFired Then
                Return buf.ToString
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Maps a where-clause operator to a ComparisonOperator member name. Null tests map first
        ''' to "=" or "!=", then the text is matched case-insensitively. For example, "is not null"
        ''' gives "!=" and then "Not_Equals", "LIKE" gives "Contains" and a blank operator gives
        ''' "EqualsTo". Unknown operators return an empty string.
        ''' </summary>
        Private Function ConvertStringToOperator(ByVal clauseOperator As String) As String
            Dim operation As String = ""
            Select Case BaseClasses.Utils.StringUtils.InvariantUCase(clauseOperator)
                Case "IS NULL"
                    clauseOperator = "="
                Case "NULL"
                    clauseOperator = "="
                Case "IS NOT NULL"
                    clauseOperator = "!="
                Case "NOT NULL"
                    clauseOperator = "!="
            End Select
            Select Case clauseOperator.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Case "=", ""
                    operation = "EqualsTo"
                Case "!="
                    operation = "Not_Equals"
                Case ">"
                    operation = "Greater_Than"
                Case "<"
                    operation = "Less_Than"
                Case ">="
                    operation = "Greater_Than_Or_Equal"
                Case "<="
                    operation = "Less_Than_Or_Equal"
                Case "contains", "like"
                    operation = "Contains"
                Case "does not contain", "not like"
                    operation = "Not_Contains"
                Case "like start_with"
                    operation = "Starts_With"
                Case "like end_with"
                    operation = "Ends_With"
            End Select
            Return operation
        End Function

        ''' <summary>
        ''' Builds the body of the read-record handler: it casts sender to &lt;T&gt;Record and, for
        ''' a record that is not read-only, parses one formula result into each column that has a
        ''' read formula. A column-level formula wins; Web.config "Initialize when reading" formulas
        ''' are looked at only for columns without one.
        ''' </summary>
        Private Function constructReadingRecordFormulaInitialization() As String
            Dim constructCode As New Text.StringBuilder

            Dim counter As Integer = 0
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)
            Dim sType, formulaExpression As String
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("        ")
                constructCode.Append("Dim " & tableName & "Rec As " & tableName & "Record = CType(sender," & tableName & "Record)")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("If Not " & tableName & "Rec Is Nothing AndAlso Not " & tableName & "Rec.IsReadOnly Then")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            Else
                constructCode.Append("        ")
                constructCode.Append(tableName & "Record " & tableName & "Rec = (" & tableName & "Record)sender;")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("if(" & tableName & "Rec != null && !" & tableName & "Rec.IsReadOnly ){")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            End If

            Dim formulaExprStr As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                formulaExprStr = CStr(vbNames.Item(col))
                formulaExpression = ""

                If IsNothing(formulaExprStr) Then
                    Continue For
                Else
                    ' For table Orders and column Total with the formula "=Qty*Price", VB gets
                    ' OrdersRec.Parse(EvaluateFormula("Qty*Price",Me),OrdersTable.Total); C#
                    ' passes "this,null" and ends with a semicolon. A formula that trims to
                    ' nothing emits no line.
                    If col.IsApplyInitializeWhenReadingRecodFormula Then
                        formulaExpression = ConcatLinesIntoOne(col.InitializeWhenReadingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim)
                        If formulaExpression.Length > 0 Then
                            constructCode.Append("       ")
                            constructCode.Append(tableName & "Rec.Parse")
                            constructCode.Append("(EvaluateFormula(""" & formulaExpression & """,")
                            If CodeLang = Management.CodeLanguage.VB Then
                                constructCode.Append("Me),")
                            Else
                                constructCode.Append("this,null),")
                            End If
                            Select Case Me.Table.TableType
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                    constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case Else
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append(";")
                            End Select
                            constructCode.Append(vbCrLf)
                        End If
                    Else
                        ' The settings section is read again for each column that has no
                        ' column-level formula.
                        Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                        If Not dataAccessLayerWhereClauses Is Nothing Then
                            If Not dataAccessLayerWhereClauses.Formulas Is Nothing Then
                                For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In dataAccessLayerWhereClauses.Formulas
                                    If (formula IsNot Nothing) Then
                                        DesignAndPreviewPage.IsDirty = True
                                        DesignAndPreviewPage.BuildAll = True
                                        If formula.Apply Then
                                            ' A Web.config formula applies when it is marked
                                            ' Apply, its event is "Initialize when reading"
                                            ' (case-insensitive) and its column name equals the
                                            ' column's schema display name.
                                            If BaseClasses.Utils.StringUtils.InvariantEquals(formula.Event, "Initialize when reading", True) Then
                                                Dim sColName As String = formula.ColumnName
                                                Dim t As ColumnDefinition = Me.TableDef.GetColumnByAnyName(col.InternalName)
                                                If Not t Is Nothing Then
                                                    sType = t.DisplayName
                                                    If BaseClasses.Utils.StringUtils.InvariantEquals(sType, sColName, True) Then
                                                        constructCode.Append("       ")
                                                        constructCode.Append(tableName & "Rec.Parse")
                                                        constructCode.Append("(EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,")
                                                        If CodeLang = Management.CodeLanguage.VB Then
                                                            constructCode.Append("Me),")
                                                        Else
                                                            constructCode.Append("this,null),")
                                                        End If
                                                        Select Case Me.Table.TableType
                                                            Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                                constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                            Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                                constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                            Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                                                constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                                            Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                                constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                            Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                                constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                            Case Else
                                                                constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                        End Select
                                                        Select Case CodeLang
                                                            Case Management.CodeLanguage.CSharp
                                                                constructCode.Append(";")
                                                        End Select
                                                        constructCode.Append(vbCrLf)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If
                End If
            Next
            ' Closes the null and read-only check opened before the loop, so the generated block
            ' stays balanced even when no column adds a line.
            constructCode.Append("        ")
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("End If")
            Else
                constructCode.Append("}")
            End If

            Return constructCode.ToString
        End Function


        ''' <summary>
        ''' Builds the inserting-record handler body the same way as the reading one, but calls
        ''' Validate_Inserting() before the read-only check and uses the column's insert formula or
        ''' Web.config "Initialize when inserting" formulas.
        ''' </summary>
        Private Function constructInsertingRecordFormulaInitialization() As String
            Dim constructCode As New Text.StringBuilder

            Dim counter As Integer = 0
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)

            Dim sType, formulaExpression As String
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("        ")
                constructCode.Append("Dim " & tableName & "Rec As " & tableName & "Record = CType(sender," & tableName & "Record)")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("Validate_Inserting()")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("If Not " & tableName & "Rec Is Nothing AndAlso Not " & tableName & "Rec.IsReadOnly Then")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            Else
                constructCode.Append("        ")
                constructCode.Append(tableName & "Record " & tableName & "Rec = (" & tableName & "Record)sender;")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("Validate_Inserting();")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("if(" & tableName & "Rec != null && !" & tableName & "Rec.IsReadOnly ){")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            End If

            Dim formulaExprStr As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                formulaExprStr = CStr(vbNames.Item(col))
                formulaExpression = ""

                If IsNothing(formulaExprStr) Then
                    Continue For
                Else
                    ' Output per column matches the reading case, for example
                    ' OrdersRec.Parse(EvaluateFormula("Now()",Me),OrdersTable.Created) for an
                    ' insert formula "=Now()".
                    If col.IsApplyInitializeWhenInsertingRecordFormula Then
                        formulaExpression = ConcatLinesIntoOne(col.InitializeWhenInsertingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim)
                        If formulaExpression.Length > 0 Then
                            constructCode.Append("       ")
                            constructCode.Append(tableName & "Rec.Parse")
                            constructCode.Append("(EvaluateFormula(""" & formulaExpression & """,")
                            If CodeLang = Management.CodeLanguage.VB Then
                                constructCode.Append("Me),")
                            Else
                                constructCode.Append("this,null),")
                            End If
                            Select Case Me.Table.TableType
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                    constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case Else
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append(";")
                            End Select
                            constructCode.Append(vbCrLf)
                        End If
                    Else
                        ' The Web.config formulas are matched by Apply, the "Initialize when
                        ' inserting" event and the column's display name, as in the reading case.
                        Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                        If Not dataAccessLayerWhereClauses Is Nothing Then
                            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In dataAccessLayerWhereClauses.Formulas
                                If (formula IsNot Nothing) Then
                                    DesignAndPreviewPage.IsDirty = True
                                    DesignAndPreviewPage.BuildAll = True
                                    If formula.Apply Then
                                        If BaseClasses.Utils.StringUtils.InvariantEquals(formula.Event, "Initialize when inserting", True) Then
                                            Dim sColName As String = formula.ColumnName
                                            Dim t As ColumnDefinition = Me.TableDef.GetColumnByAnyName(col.InternalName)
                                            If Not t Is Nothing Then
                                                sType = t.DisplayName
                                                If BaseClasses.Utils.StringUtils.InvariantEquals(sType, sColName, True) Then
                                                    constructCode.Append("       ")
                                                    constructCode.Append(tableName & "Rec.Parse")
                                                    constructCode.Append("(EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,")
                                                    If CodeLang = Management.CodeLanguage.VB Then
                                                        constructCode.Append("Me),")
                                                    Else
                                                        constructCode.Append("this,null),")
                                                    End If
                                                    Select Case Me.Table.TableType
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                            constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                            constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                                            constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                        Case Else
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(";")
                                                    End Select
                                                    constructCode.Append(vbCrLf)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
            Next
            constructCode.Append("        ")
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("End If")
            Else
                constructCode.Append("}")
            End If

            Return constructCode.ToString
        End Function


        ''' <summary>
        ''' Builds the updating-record handler body: Validate_Updating() runs first, then each
        ''' column with an update formula, or a matching "Initialize when updating" Web.config
        ''' formula, gets a Parse line as in the inserting case.
        ''' </summary>
        Private Function constructUpdatingRecordFormulaInitialization() As String
            Dim constructCode As New Text.StringBuilder

            Dim counter As Integer = 0
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)

            Dim sType, formulaExpression As String
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("        ")
                constructCode.Append("Dim " & tableName & "Rec As " & tableName & "Record = CType(sender," & tableName & "Record)")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("Validate_Updating()")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("If Not " & tableName & "Rec Is Nothing AndAlso Not " & tableName & "Rec.IsReadOnly Then")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            Else
                constructCode.Append("        ")
                constructCode.Append(tableName & "Record " & tableName & "Rec = (" & tableName & "Record)sender;")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("Validate_Updating();")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
                constructCode.Append("if(" & tableName & "Rec != null && !" & tableName & "Rec.IsReadOnly ){")
                constructCode.Append(vbCrLf)
                constructCode.Append("        ")
            End If

            Dim formulaExprStr As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                formulaExprStr = CStr(vbNames.Item(col))
                formulaExpression = ""

                If IsNothing(formulaExprStr) Then
                    Continue For
                Else
                    If col.IsApplyInitializeWhenUpdatingRecordFormula Then
                        formulaExpression = ConcatLinesIntoOne(col.InitializeWhenUpdatingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim)
                        If formulaExpression.Length > 0 Then
                            constructCode.Append("       ")
                            constructCode.Append(tableName & "Rec.Parse")
                            constructCode.Append("(EvaluateFormula(""" & formulaExpression & """,")
                            If CodeLang = Management.CodeLanguage.VB Then
                                constructCode.Append("Me),")
                            Else
                                constructCode.Append("this,null),")
                            End If
                            Select Case Me.Table.TableType
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.View
                                    constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                    constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                Case Else
                                    constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append(";")
                            End Select
                            constructCode.Append(vbCrLf)
                        End If
                    Else
                        ' Matches Web.config formulas by Apply, the "Initialize when updating"
                        ' event and the column's display name.
                        Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                        If Not dataAccessLayerWhereClauses Is Nothing Then
                            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In dataAccessLayerWhereClauses.Formulas
                                If (formula IsNot Nothing) Then
                                    DesignAndPreviewPage.IsDirty = True
                                    DesignAndPreviewPage.BuildAll = True
                                    If formula.Apply Then
                                        If BaseClasses.Utils.StringUtils.InvariantEquals(formula.Event, "Initialize when updating", True) Then
                                            Dim sColName As String = formula.ColumnName
                                            Dim t As ColumnDefinition = Me.TableDef.GetColumnByAnyName(col.InternalName)
                                            If Not t Is Nothing Then
                                                sType = t.DisplayName
                                                If BaseClasses.Utils.StringUtils.InvariantEquals(sType, sColName, True) Then
                                                    constructCode.Append("       ")
                                                    constructCode.Append(tableName & "Rec.Parse")
                                                    constructCode.Append("(EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,")
                                                    If CodeLang = Management.CodeLanguage.VB Then
                                                        constructCode.Append("Me),")
                                                    Else
                                                        constructCode.Append("this,null),")
                                                    End If
                                                    Select Case Me.Table.TableType
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                            constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.View
                                                            constructCode.Append(tableName & "View." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Virtual
                                                            constructCode.Append(tableName & "Query." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                        Case BaseClasses.Data.TableDefinition.TableTypes.Generic
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                        Case Else
                                                            constructCode.Append(tableName & "Table." & formulaExprStr & ")")
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(";")
                                                    End Select
                                                    constructCode.Append(vbCrLf)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            Next
                        End If

                    End If
                End If
            Next
            constructCode.Append("        ")
            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("End If")
            Else
                constructCode.Append("}")
            End If

            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' Builds the inserting validation code: it declares formula, then for each column with an
        ''' insert validation formula evaluates it and, when the result is non-empty, appends it
        ''' plus a line break to validationMessage. Web.config "Validate when inserting" formulas
        ''' are used only for columns without their own formula.
        ''' </summary>
        Private Function constructInsertingValidateFormula() As String

            Dim constructCode As New Text.StringBuilder

            Dim counter As Integer = 0
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)

            If CodeLang = Management.CodeLanguage.VB Then
                ' The C# declaration is followed on the same line by a statement that leaves
                ' formula as an empty string; VB needs only the declaration.
                constructCode.Append("dim formula as String = """"")
            Else
                constructCode.Append("string formula = """";")
                constructCode.Append("if (formula == """") formula = """";")
            End If
            constructCode.Append(vbCrLf)


            Dim VBName, formulaExpression As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                VBName = CStr(vbNames.Item(col))
                formulaExpression = ""

                If IsNothing(VBName) Then
                    Continue For
                Else
                    ' For the formula "=IsValid()", VB gets formula=EvaluateFormula("IsValid()",
                    ' Me,nothing), then an If that appends formula & vbCrLf to validationMessage
                    ' when it is not empty.
                    If col.IsApplyValidateWhenInsertingRecordFormula Then
                        formulaExpression = ConcatLinesIntoOne(col.ValidateWhenInsertingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim)
                        If formulaExpression.Length > 0 Then
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("        formula=EvaluateFormula(""" & formulaExpression & """,this,null);")
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        if(!String.IsNullOrEmpty(formula)){")
                                    constructCode.Append(vbCrLf)
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("        formula=EvaluateFormula(""" & formulaExpression & """, Me,nothing)")
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        if not String.IsNullOrEmpty(formula) then")
                                    constructCode.Append(vbCrLf)

                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("            validationMessage = validationMessage + ")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("            validationMessage = validationMessage & ")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("formula + ""\r\n"" ")
                                    constructCode.Append(";")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("formula & vbCrLf")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        }")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        End If")
                            End Select
                            constructCode.Append(vbCrLf)
                        End If
                    Else
                        Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                        If Not dataAccessLayerWhereClauses Is Nothing Then
                            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In dataAccessLayerWhereClauses.Formulas
                                If (formula IsNot Nothing) Then
                                    DesignAndPreviewPage.IsDirty = True
                                    DesignAndPreviewPage.BuildAll = True
                                    If formula.Apply Then
                                        ' Web.config validation formulas match by Apply, the
                                        ' "Validate when inserting" event and the column's display
                                        ' name, and produce the same if-block as a column formula.
                                        If BaseClasses.Utils.StringUtils.InvariantEquals(formula.Event, "Validate when inserting", True) Then
                                            Dim sColName As String = formula.ColumnName
                                            Dim t As ColumnDefinition = Me.TableDef.GetColumnByAnyName(col.InternalName)
                                            If Not t Is Nothing Then
                                                Dim colName As String = t.DisplayName
                                                If BaseClasses.Utils.StringUtils.InvariantEquals(colName, sColName, True) Then
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append("        formula=EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,this,null);")
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        if(!String.IsNullOrEmpty(formula)){")
                                                            constructCode.Append(vbCrLf)
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append("        formula=EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,Me,Nothing)")
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        if not String.IsNullOrEmpty(formula) then")
                                                            constructCode.Append(vbCrLf)
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append("            validationMessage = validationMessage + ")
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append("            validationMessage = validationMessage & ")
                                                    End Select

                                                    If CodeLang = Management.CodeLanguage.VB Then
                                                        constructCode.Append("formula & vbCrLf")
                                                    Else
                                                        constructCode.Append("formula + ""\r\n"" ")
                                                    End If

                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(";")
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        }")
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        End If")
                                                    End Select
                                                    constructCode.Append(vbCrLf)
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' Builds the updating validation code on the same pattern as the inserting one, using each
        ''' column's update validation formula or matching Web.config "Validate when updating"
        ''' formulas.
        ''' </summary>
        Private Function constructUpdatingValidateFormula() As String
            Dim constructCode As New Text.StringBuilder

            Dim counter As Integer = 0
            Dim vbNames As Hashtable = NamingPolicy.GetColumnIdentifiers(Table)
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)

            If CodeLang = Management.CodeLanguage.VB Then
                constructCode.Append("dim formula as String = """"")
            Else
                constructCode.Append("string formula = """";")
                constructCode.Append("if (formula == """") formula = """";")
            End If
            constructCode.Append(vbCrLf)

            Dim VBName, formulaExpression As String
            For Each col As BaseClasses.Data.BaseColumn In Table.ColumnList
                VBName = CStr(vbNames.Item(col))
                formulaExpression = ""

                If IsNothing(VBName) Then
                    Continue For
                Else
                    ' The column-level block matches the inserting one, with the append line
                    ' indented by eight spaces instead of twelve.
                    If col.IsApplyValidateWhenUpdatingRecordFormula Then
                        formulaExpression = ConcatLinesIntoOne(col.ValidateWhenUpdatingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim)
                        If formulaExpression.Length > 0 Then
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("        formula=EvaluateFormula(""" & formulaExpression & """,this,null);")
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        if(!String.IsNullOrEmpty(formula)){")
                                    constructCode.Append(vbCrLf)
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("        formula=EvaluateFormula(""" & formulaExpression & """, Me,nothing)")
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        if not String.IsNullOrEmpty(formula) then")
                                    constructCode.Append(vbCrLf)

                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("        validationMessage = validationMessage + ")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("        validationMessage = validationMessage & ")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append("formula + ""\r\n""")
                                    constructCode.Append(";")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append("formula & vbCrLf")
                            End Select
                            Select Case CodeLang
                                Case Management.CodeLanguage.CSharp
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        }")
                                Case Management.CodeLanguage.VB
                                    constructCode.Append(vbCrLf)
                                    constructCode.Append("        End If")
                            End Select
                            constructCode.Append(vbCrLf)
                        End If
                    Else
                        Dim dataAccessLayerWhereClauses As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
                        If Not dataAccessLayerWhereClauses Is Nothing Then
                            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In dataAccessLayerWhereClauses.Formulas
                                If (formula IsNot Nothing) Then
                                    DesignAndPreviewPage.IsDirty = True
                                    DesignAndPreviewPage.BuildAll = True
                                    If formula.Apply Then
                                        If BaseClasses.Utils.StringUtils.InvariantEquals(formula.Event, "Validate when updating", True) Then
                                            Dim sColName As String = formula.ColumnName
                                            Dim t As ColumnDefinition = Me.TableDef.GetColumnByAnyName(col.InternalName)
                                            If Not t Is Nothing Then
                                                Dim colName As String = t.DisplayName
                                                If BaseClasses.Utils.StringUtils.InvariantEquals(colName, sColName, True) Then
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append("        formula=EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,this,null);")
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        if(!String.IsNullOrEmpty(formula)){")
                                                            constructCode.Append(vbCrLf)
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append("        formula=EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,Me,Nothing)")
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        if not String.IsNullOrEmpty(formula) then")
                                                            constructCode.Append(vbCrLf)
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append("            validationMessage = validationMessage + ")
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append("            validationMessage = validationMessage & ")
                                                    End Select

                                                    ' In the Web.config branch the appended text comes
                                                    ' from a second EvaluateFormula call on the same
                                                    ' formula text rather than from the formula
                                                    ' variable; VB passes only Me here, C# passes this
                                                    ' and null.
                                                    constructCode.Append("EvaluateFormula(""" & ConcatLinesIntoOne(formula.Value) & """,")
                                                    If CodeLang = Management.CodeLanguage.VB Then
                                                        constructCode.Append("Me) & vbCrLf")
                                                    Else
                                                        constructCode.Append("this,null) + ""\r\n""")
                                                    End If

                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(";")
                                                    End Select
                                                    Select Case CodeLang
                                                        Case Management.CodeLanguage.CSharp
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        }")
                                                        Case Management.CodeLanguage.VB
                                                            constructCode.Append(vbCrLf)
                                                            constructCode.Append("        End If")
                                                    End Select
                                                    constructCode.Append(vbCrLf)
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If
            Next

            Return constructCode.ToString
        End Function
        ''' <summary>
        ''' Returns the handler name the record template uses for inserting, for example
        ''' "OrdersRecord_InsertingRecord" for table Orders.
        ''' </summary>
        Private Function constructGenerateInsertingRecordMethodName() As String
            Dim constructCode As New Text.StringBuilder
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)
            constructCode.Append(tableName & "Record_InsertingRecord")

            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' For table Orders this gives "OrdersRecord_ReadRecord".
        ''' </summary>
        Private Function constructGenerateReadingRecordMethodName() As String
            Dim constructCode As New Text.StringBuilder
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)
            constructCode.Append(tableName & "Record_ReadRecord")
            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' For table Orders this gives "OrdersRecord_UpdatingRecord".
        ''' </summary>
        Private Function constructGenerateUpdatingRecordMethodName() As String
            Dim constructCode As New Text.StringBuilder
            Dim tableName As String = NamingPolicy.GetTableName(Table.Name)
            constructCode.Append(tableName & "Record_UpdatingRecord")
            Return constructCode.ToString
        End Function

        ''' <summary>
        ''' Like DefaultValueFormula, but applied to the column's label: an applied label starting
        ''' with "=" becomes EvaluateFormula("&lt;text&gt;"), any other applied label is returned as
        ''' it stands, and an unapplied label returns Nothing.
        ''' </summary>
        Private Function LabelTextFormula(ByVal col As BaseClasses.Data.BaseColumn) As String
            If col.IsApplyLabeltext Then
                If Not col.Name Is Nothing AndAlso col.Name.Trim.StartsWith("=") Then
                    Return "EvaluateFormula(""" & ConcatLinesIntoOne(col.Name.TrimStart(New Char() {"="c, " "c}).Trim) & """)"
                Else
                    Return col.Name
                End If
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Picks the base class for the generated SqlAccess class by server type. An unsupported
        ''' server throws InvalidOperationException and stops the build. Stored-procedure adapters
        ''' are used only for physical tables on SQL Server, SQL Server CE, SQL Azure and Oracle 9i;
        ''' MySQL takes the MySQL adapter.
        ''' </summary>
        Private Function GetAdapterBaseClassName() As String
            Dim template As String = ""
            Select Case TableDef.Connection.TypeOfServer
                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
                    template = ("DynamicAccessAdapter")
                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE, BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                    ' This is the same condition that adds applicationName to the SqlAccess
                    ' constructor and writes the ApplicationName statement in the table access
                    ' class, so the adapter and those two parts stay in step.
                    If (Me.TableDef.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures)) Then
                        If TableType <> TABLE_TYPE_VIRTUAL AndAlso TableType <> TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                            template = "StoredProceduresSQLServerAdapter"
                        Else
                            template = "DynamicSQLServerAdapter"
                        End If
                    Else
                        template = ("DynamicSQLServerAdapter")
                    End If
                Case BaseClasses.Configuration.DatabaseConnection.ServerType.ORACLE
                    If (Me.TableDef.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures)) Then
                        If TableType <> TABLE_TYPE_VIRTUAL AndAlso TableType <> TABLE_TYPE_VIRTUAL_WITHOUT_KEY Then
                            template = "StoredProceduresOracleAdapter"
                        Else
                            template = "Oracle9DynamicSQLAdapter"
                        End If
                    Else
                        template = ("Oracle9DynamicSQLAdapter")
                    End If
                Case BaseClasses.Configuration.DatabaseConnection.ServerType.MYSQL
                    template = "DynamicMySqlAdapter"
                Case Else
                    Throw New InvalidOperationException("Database is not supported.")
            End Select
            Return template
        End Function

        ''' <summary>
        ''' Returns the type name itself for the four known table types and an empty string for
        ''' anything else; since the constructor always sets one of the four, the prefix is in
        ''' practice the TableType string.
        ''' </summary>
        Private Function GetTemplateExtension(ByVal tableTypeName As String) As String
            Dim template As String = ""
            Select Case tableTypeName
                Case TABLE_TYPE_PHYSICAL, TABLE_TYPE_PHYSICAL_WITHOUT_KEY, TABLE_TYPE_VIRTUAL, TABLE_TYPE_VIRTUAL_WITHOUT_KEY
                    template = tableTypeName
            End Select

            Return template
        End Function


#End Region

#Region "Properties"

        ''' <summary>
        ''' Read from ApplicationFunctions on each access, not cached, so every method uses the
        ''' application's current code language; CodeFileExtension depends on it.
        ''' </summary>
        Private ReadOnly Property CodeLang() As System.Management.CodeLanguage
            Get
                Return ApplicationFunctions.GetApplicationCodeLanguage()
            End Get
        End Property
        ''' <summary>
        ''' The extension of the code language, used in every template name and passed to
        ''' NamingPolicy for output file names.
        ''' </summary>
        Private ReadOnly Property CodeFileExtension() As String
            Get
                Return CommonUtils.GetCodeFileExtension(CodeLang)
            End Get
        End Property
        ''' <summary>
        ''' Part of the optional framework-specific template names that the create methods try
        ''' before the plain names.
        ''' </summary>
        Private ReadOnly Property FrameworkFileExtension() As String
            Get
                Return NamingPolicy.GetFrameworkFileExtension
            End Get
        End Property
#End Region


        ''' <summary>
        ''' Sends the message to the status handler with no sender, then advances the dialog's
        ''' code-file counter unless showMessageOnly is True. The "Processed" calls pass True, so
        ''' unchanged files are reported but not counted.
        ''' </summary>
        Private Sub ShowMessageAndIncrementCounter(ByVal message As String, ByVal level As StatusMessage.MessageLevel, ByVal priority As StatusMessage.MessagePriority, Optional ByVal showMessageOnly As Boolean = False)
            If (Me.messageDelegate IsNot Nothing) Then
                Me.messageDelegate(Nothing, New StatusMessageEventArgs(message, level, priority))
            End If
            If (Not showMessageOnly AndAlso Me.incrementDelegate IsNot Nothing) Then
                Me.incrementDelegate(BuildStatusDialog.Increment.CodeFile)
            End If
        End Sub

    End Class


End Namespace
