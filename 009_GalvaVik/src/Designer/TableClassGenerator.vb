' Marker strings and per-table inputs for generating table, record and data-access classes from a
' template. Most markers use XML-comment text "<!-- NAME -->", but the implements and IUser
' markers use "${NAME}". TableItem bundles one table's name, definition, database info and
' settings. The outer fields repeat those and add the namespace, assembly name, project and code
' language.
Namespace Designer

    Class TableClassGenerator
        'Template file
        Friend Const AppNamespaceTag As String = "<!-- APP_NAMESPACE -->"
        Friend Const AppNameTag As String = "<!-- APP_NAME -->"
        Friend Const AssemblyNameTag As String = "<!-- ASSEMBLY_NAME -->"
        Friend Const EmbeddedTdfClassTag As String = "<!-- EMBEDDED_TDF_CLASS -->"
        Friend Const TableDefinitionStringTag As String = "<!-- TABLE_DEFINITION_STRING -->"
        Friend Const TableDefNumLinesTag As String = "<!-- TABLEDEF_NUMLINES -->"
        Friend Const RecordSafeClassTag As String = "<!-- RECORD_SAFE_CLASS -->"
        Friend Const RecordGenClassTag As String = "<!-- RECORD_GEN_CLASS -->"
        Friend Const RecordBaseClassNameTag As String = "<!-- RECORD_BASE_CLASS_NAME -->"
        Friend Const TableAccessSafeClassTag As String = "<!-- TABLE_ACCESS_SAFE_CLASS -->"
        Friend Const TableAccessGenClassTag As String = "<!-- TABLE_ACCESS_GEN_CLASS -->"
        Friend Const SharedTableAccessHelperMethodsTag As String = "<!-- SHARED_TABLE_ACCESS_HELPER_METHODS -->"
        Friend Const TableAccessBaseClassNameTag As String = "<!-- TABLE_ACCESS_BASE_CLASS_NAME -->"
        Friend Const TableSqlGenClassTag As String = "<!-- TABLE_SQL_GEN_CLASS -->"
        Friend Const TableSqlSafeClassTag As String = "<!-- TABLE_SQL_SAFE_CLASS -->"
        Friend Const TableSqlConstructorParameterDeclarationsTag As String = "<!-- TABLE_SQL_CONSTRUCTOR_PARAMETER_DECLERATIONS -->"
        Friend Const TableSqlConstructorParametersTag As String = "<!-- TABLE_SQL_CONSTRUCTOR_PARAMETERS -->"
        Friend Const TableSqlApplicationNameTag As String = "<!-- TABLE_SQL_APPLICATION_NAME -->"
        Friend Const ApplicationIdTag As String = "<!-- APPLICATION_ID -->"
        Friend Const TableVbNameTag As String = "<!-- TABLE_VBNAME -->"
        Friend Const TableNameTag As String = "<!-- TABLE_NAME -->"
        ''' <summary>
        ''' Each full marker includes its closing " --&gt;", so the text of TABLE_DEFINITION_STR
        ''' does not occur inside TABLE_DEFINITION_STRING, and replacing one cannot touch the other.
        ''' </summary>
        Friend Const TableDefinitionStrTag As String = "<!-- TABLE_DEFINITION_STR -->"
        Friend Const SolutionDirTag As String = "<!-- SOLUTION_DIR -->"
        Friend Const FieldAccessMethodsTag As String = "<!-- FIELD_ACCESS_METHODS -->"
        Friend Const ColumnCodeNameInitializationTag As String = "<!-- COLUMN_CODE_NAME_INITIALIZATION -->"
        Friend Const FieldNameAccessMethodsTag As String = "<!-- FIELD_NAME_ACCESS_METHODS -->"
        Friend Const CreateRecordParamsTag As String = "<!-- CREATE_RECORD_PARAMS -->"
        Friend Const CreateRecordColumnValuesTag As String = "<!-- CREATE_RECORD_COLUMN_VALUES -->"
        ''' <summary>
        ''' These four use "${...}", so a search for "&lt;!--" does not find them.
        ''' </summary>
        Friend Const ImplementsStatementTag As String = "${IMPLEMENTS_STATEMENT}"
        Friend Const IUserMembersTag As String = "${IUSER_MEMBERS}"
        Friend Const IUserIdentityMembersTag As String = "${IUSERIDENTITY_MEMBERS}"
        Friend Const IUserRoleMembersTag As String = "${IUSERROLE_MEMBERS}"
        ''' <summary>
        ''' Virtual and Physical each have a Keyless variant, and each base name is a prefix of its
        ''' variant, so a StartsWith or Contains test on "Virtual" matches both Virtual types.
        ''' </summary>
        Friend Const VirtualTableType As String = "Virtual"
        Friend Const VirtualKeylessTableType As String = "VirtualKeyless"
        Friend Const PhysicalTableType As String = "Physical"
        Friend Const PhysicalKeylessTableType As String = "PhysicalKeyless"

        Friend Const VirtualFromClauseTableTag As String = "<!-- VIRTUAL_FROM_CLAUSE_TABLE -->"
        Friend Const VirtualFromClauseTableAliasTag As String = "<!-- VIRTUAL_FROM_CLAUSE_TABLE_ALIAS -->"

        Friend Const DefaultFilterInitializationTag As String = "<!-- DEFAULT_FILTER_INITIALIZATION -->"

        Friend Const InsertingFormulaInitializationTag As String = "<!-- INSERTING_FORMULA_INITIALIZATION -->"
        Friend Const GenerateInsertingRecordMethodNameTag As String = "<!-- GENERATE_INSERTING_RECORD_METHOD_NAME -->"
        Friend Const UpdatingFormulaInitializationTag As String = "<!-- UPDATING_FORMULA_INITIALIZATION -->"
        Friend Const GenerateUpdatingRecordMethodNameTag As String = "<!-- GENERATE_UPDATING_RECORD_METHOD_NAME -->"
        Friend Const InsertingValidationFormulaTag As String = "<!-- INSERTING_VALIDATION_FORMULA -->"
        Friend Const UpdatingValidationFormulaTag As String = "<!-- UPDATING_VALIDATION_FORMULA -->"

        Friend Const GenerateReadRecordMethodNameTag As String = "<!-- GENERATE_READ_RECORD_METHOD_NAME -->"
        Friend Const ReadingFormulaInitializationTag As String = "<!-- READING_FORMULA_INITIALIZATION -->"

        Friend Const LinesPerStatement As Short = 5

        ''' <summary>
        ''' On a string, "+=" concatenates in both VB and C#, so this statement text is valid in
        ''' output for either language.
        ''' </summary>
        Friend Const DefinitionStringAppend As String = "_DefinitionString +="

        ''' <summary>
        ''' Carries one table's inputs. Its four fields match the generator's own tableName,
        ''' tableDefinition, databaseInfo and appSettings, without the namespace, assembly, project
        ''' or language.
        ''' </summary>
        Friend Class TableItem
            Friend tableName As String
            Friend tableDefinition As BaseClasses.Data.TableDefinition
            Friend databaseInfo As GalvaVik.Designer.W.x
            Friend appSettings As AV
        End Class

        ''' <summary>
        ''' Per-run inputs of the generator; project and codeLanguage have the same types, AAE and
        ''' AAu.az, as in EntityModelGenerator.
        ''' </summary>
        Friend tableName As String
        Friend tableDefinition As BaseClasses.Data.TableDefinition
        Friend databaseInfo As GalvaVik.Designer.W.x
        Friend namespaceName As String
        Friend assemblyName As String
        Friend appSettings As AV
        Friend project As AAE
        Friend codeLanguage As AAu.az

    End Class
End Namespace
