' Turns table, column, page and component names into the identifiers and file names that the
' designer's code generator emits, so every generator that calls in here gets the same spelling
' for the same object. Most class-name methods follow one path. They map a table unique name to
' its code name through TableNamingManager, look up the table definition to pick a postfix, and
' then pass the parts to GetClassName(String()), which capitalizes and sanitizes them. File-name
' methods add "." and the result of GetFileExtension to a class name, and type-name methods wrap a
' class name with a namespace and an assembly through GetTypeName. Column identifiers are made
' unique per table by rebuilding a lookup of every column's identifier in ColumnList order.
Imports System.Text.RegularExpressions
Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports System.Collections.Generic
Imports BaseClasses.Configuration

Namespace Designer

    Class NamingPolicy

#Region "Constants"
        ''' <summary>
        ''' Prefix that GetBaseControlClassName puts before a component name, so component
        ''' "OrdersTableControl" gets the base control class "BaseOrdersTableControl".
        ''' </summary>
        Friend Const BaseConstant As String = "Base"
        ''' <summary>
        ''' Assembly name used in assembly-qualified type names for website projects (see
        ''' GetTableAccessTypeName), where the business classes are compiled into App_Code rather
        ''' than a named assembly.
        ''' </summary>
        Friend Const App_CodeName As String = "App_Code"

#End Region ' Constants


#Region "Constants for derived types"
        'classname postfixes


        Friend Const InterfacePrefix As String = "I"

        ''' <summary>
        ''' Postfixes are lower-case here, but GetClassName capitalizes the first letter of every
        ''' component, so "table" appears as "Table" in a name such as "OrdersTable".
        ''' </summary>
        Friend Const tablePostFix As String = "table"
        Friend Const recordPostFix As String = "record"
        Friend Const accessPostFix As String = "access"

        Friend Const viewPostFix As String = "view"
        Friend Const queryPostFix As String = "query"

        ''' <summary>
        ''' Serves two purposes: as a class-name component it becomes "Sql" (e.g. "OrdersSqlTable"),
        ''' and GetFileExtension returns it unchanged as the extension for StoredProcedure files.
        ''' </summary>
        Friend Const sql As String = "sql"

        Friend Const controllerPostFix As String = "controller"
#End Region

#Region "Declarations"

        ''' <summary>
        ''' Kinds of output file that GetFileExtension maps to an extension. In this class, each
        ''' non-base table, record and controller file uses SafeCode, and each of their "base"
        ''' counterparts uses GeneratedCode. Both map to the same code extension, so the two files
        ''' differ only by the "Base" part of the class name.
        ''' </summary>
        <System.Reflection.Obfuscation([Exclude]:=True, ApplyToMembers:=True)> _
        Friend Enum GeneratedFileType
            Page
            PageGeneratedClass
            PageSafeClass
            PageGenericCodebehind
            PageDesignerCodeBehind
            ControlsClass
            Component
            ComponentGeneratedClass
            ComponentSafeClass
            ComponentDesignerCodeBehind
            ComponentGenericCodebehind
            StoredProcedure
            GeneratedCode
            SafeCode
            Code
            Project
            Solution
            Master
            MasterGeneratedClass
            MasterSafeClass
            MasterGenericCodebehind
        End Enum

#End Region

#Region "Public Members"

#Region "Controls"

        ''' <summary>
        ''' Maps a designer component name to the expression used to reach that control from
        ''' generated code. "Self" becomes "Me", "Page" becomes "Me.Page", and any other name is
        ''' used unchanged as the control ID. A null, empty or all-blank name throws
        ''' ArgumentException. GetComponentNameFromControlId is the exact inverse.
        ''' </summary>
        Friend Shared Function GetControlIdFromComponentName(ByVal compName As String) As String
            If compName Is Nothing OrElse compName.Trim = "" Then
                Throw New ArgumentException("Invalid component name.", "compName")
            End If

            Dim id As String
            Select Case compName
                Case "Self"
                    id = "Me"
                Case "Page"
                    id = "Me.Page"
                Case Else
                    id = compName
            End Select

            Return id
        End Function
        ''' <summary>
        ''' Reverses GetControlIdFromComponentName, so "Me" becomes "Self", "Me.Page" becomes "Page"
        ''' and anything else passes through unchanged. A null or blank ID throws ArgumentException.
        ''' </summary>
        Friend Shared Function GetComponentNameFromControlId(ByVal controlId As String) As String
            If controlId Is Nothing OrElse controlId.Trim = "" Then
                Throw New ArgumentException("Invalid control ID.", "controlId")
            End If

            Dim compName As String
            Select Case controlId
                Case "Me"
                    compName = "Self"
                Case "Me.Page"
                    compName = "Page"
                Case Else
                    compName = controlId
            End Select

            Return compName
        End Function

        'Used in ListviewTemplate class
        Friend Shared Function GetItemTemplateRecordControlId(ByVal tableComponentName As String) As String
            ' No sanitizing is applied; e.g. "OrdersTableControl" gives the row control ID
            ' "OrdersTableControlRow".
            Return tableComponentName + "Row"
        End Function

        'Used in ListviewTemplate class
        Friend Shared Function GetControlClassName(ByVal componentName As String) As String
            Return componentName
        End Function

        'Used in ListviewTemplate class
        Friend Shared Function GetBaseControlClassName(ByVal componentName As String) As String
            ' The base class name is just "Base" concatenated with the component name, with no
            ' capitalization or sanitizing.
            Return BaseConstant & componentName
        End Function

#End Region

#Region "Code"

#Region "Pages"

        '<summary>
        'Return the class name for the code-behind class for this page, or component.
        '</summary>
        '<param name="componentName">The name of the page, or component</param>
        '<returns></returns>
        Friend Shared Function GetSafeCodeBehindClassName(ByVal componentName As String) As String
            ' Runs the component name through GetClassName's normalization, so a name with spaces
            ' or punctuation such as "show orders" becomes "Show_Orders".
            Return GetClassName(New String() {componentName})
        End Function

        '<summary>
        'Return the class name for the base code-behind class for this page, or component.
        '</summary>
        '<param name="componentName">The name of the page, or component</param>
        '<returns></returns>
        Friend Shared Function GetGenCodeBehindClassName(ByVal componentName As String) As String
            ' The "base" component is capitalized by GetClassName, so "ShowOrders" gives
            ' "BaseShowOrders". This is the generated base class that the class from
            ' GetSafeCodeBehindClassName sits alongside.
            Return GetClassName(New String() {"base", componentName})
        End Function

#End Region

#Region "Table Access"

        ''' <summary>
        ''' Picks the postfix from the table type in the definition obtained through the given
        ''' connection. VIRTUAL gives "query", VIEW or USERVIEW gives "view", any other defined type
        ''' gives "table", and no definition gives "access". When excludePostFix is True, every
        ''' branch returns the bare code name. For example, a table with code name "Orders" gives
        ''' "OrdersTable", or just "Orders" when the postfix is excluded.
        ''' </summary>
        Friend Shared Function GetTableAccessClassName(ByVal tableName As String,
                                                       ByVal connection As DatabaseConnection, _
                                                       Optional ByVal excludePostFix As Boolean = False) As String
            Dim tbfDef = ApplicationFunctions.GetTableDefinition(tableName, connection, False)
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            If (tbfDef IsNot Nothing) Then
                If (tbfDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    ' Passing "" as the second component adds nothing, because GetClassName skips
                    ' empty components; the result is the normalized code name alone.
                    If excludePostFix Then
                        Return NamingPolicy.GetClassName(New String() {tableNameToUse, ""})
                    End If
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, queryPostFix})
                ElseIf tbfDef.Type = Definition.TABLETYPES.VIEW OrElse tbfDef.Type = Definition.TABLETYPES.USERVIEW Then
                    If excludePostFix Then
                        Return NamingPolicy.GetClassName(New String() {tableNameToUse, ""})
                    End If
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, viewPostFix})
                Else
                    If excludePostFix Then
                        Return NamingPolicy.GetClassName(New String() {tableNameToUse, ""})
                    End If
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, tablePostFix})
                End If
            Else
                ' A table whose definition cannot be found still gets a class name, with the
                ' "access" postfix, e.g. "OrdersAccess".
                If excludePostFix Then
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, ""})
                End If
                Return NamingPolicy.GetClassName(New String() {tableNameToUse, accessPostFix})
            End If

        End Function

        Friend Shared Function GetTableName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            ' The "Table" prefix applies only when the normalized name starts with a digit or
            ' underscore; e.g. "2019 Sales" gives "2019_Sales" and then "Table2019_Sales".
            Return NamingPolicy.GetClassName(New String() {tableNameToUse, ""}, "Table")
        End Function
        Friend Shared Function GetColumnName(ByVal columnName As String) As String
            ' Column names have no TableNamingManager lookup, and leading digits or underscores
            ' get "C" instead of "Table"; e.g. "1st name" gives "C1st_Name".
            Return NamingPolicy.GetClassName(New String() {columnName, ""}, "C")
        End Function
        ''' <summary>
        ''' Same postfix rules as the connection overload, without the excludePostFix option. The
        ''' definition comes from the schema manager's currently linked definition first, and
        ''' GetTableData is used only when that returns Nothing.
        ''' </summary>
        Friend Shared Function GetTableAccessClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Dim tbfDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tbfDef Is Nothing Then
                tbfDef = ApplicationFunctions.GetTableData(tableName, False)
            End If

            If (tbfDef IsNot Nothing) Then
                If (tbfDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, queryPostFix})
                ElseIf tbfDef.Type = Definition.TABLETYPES.VIEW OrElse tbfDef.Type = Definition.TABLETYPES.USERVIEW Then
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, viewPostFix})
                Else
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, tablePostFix})
                End If
            Else
                Return NamingPolicy.GetClassName(New String() {tableNameToUse, accessPostFix})
            End If

        End Function

        Friend Shared Function GetTableAccessClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            ' Only the class name and its extension are returned, with no directory; e.g.
            ' "OrdersTable." followed by the code extension for codeLang.
            Return GetTableAccessClassName(tableName) + "." + GetFileExtension(GeneratedFileType.SafeCode, codeLang)
        End Function

        ''' <summary>
        ''' Same type-to-postfix rules as GetTableAccessClassName with "base" prepended, so the two
        ''' names always pair up, e.g. "OrdersTable" and "BaseOrdersTable".
        ''' </summary>
        Friend Shared Function GetTableAccessBaseClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Dim tbfDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tbfDef Is Nothing Then
                tbfDef = ApplicationFunctions.GetTableData(tableName, False)
            End If

            If (tbfDef IsNot Nothing) Then
                If (tbfDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, queryPostFix})
                ElseIf tbfDef.Type = Definition.TABLETYPES.VIEW OrElse tbfDef.Type = Definition.TABLETYPES.USERVIEW Then
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, viewPostFix})
                Else
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, tablePostFix})
                End If
            Else
                Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, accessPostFix})
            End If

        End Function

        Friend Shared Function GetTableAccessBaseClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            ' The base class file uses GeneratedCode, while GetTableAccessClassFileName uses
            ' SafeCode for the derived class.
            Return GetTableAccessBaseClassName(tableName) + "." + GetFileExtension(GeneratedFileType.GeneratedCode, codeLang)
        End Function

#Region "SQL"
        '<summary>
        'Return the class name for the sql data access class
        '</summary>
        '<param name="tableName">The unique name of the table for which the table access class is being generated</param>
        '<returns>The name of the table access class</returns>
        Friend Shared Function GetTableSqlAccessClassName(ByVal tableName As String, Optional ByVal connection As DatabaseConnection = Nothing, Optional ByVal useConnection As Boolean = False) As String
            Dim tbfDef As SchemaManagement.XmlTableDefinition = Nothing
            ' The table definition comes from one of three sources. When useConnection is True and
            ' a connection is supplied, it comes through that connection. With no SCHEMA_MANAGER
            ' in session state, it is read from the table's definition file under the data access
            ' path. Otherwise it is the schema manager's currently linked definition. Only the
            ' last two fall back to GetTableData when they yield Nothing.
            If useConnection AndAlso Not IsNothing(connection) Then
                tbfDef = ApplicationFunctions.GetTableDefinition(tableName, connection)
            Else
                If IsNothing(DirectCast(SessionState.Item("SCHEMA_MANAGER"), SchemaManagement.SchemaManager)) Then
                    ' Builds a FileInfo for the table's definition file in the data access path
                    ' and constructs the definition from it directly, without a schema manager.
                    Dim fi = New FileInfo(CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName)))
                    tbfDef = New SchemaManagement.XmlTableDefinition(fi, Nothing)
                Else
                    tbfDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                End If

                If tbfDef Is Nothing Then
                    tbfDef = ApplicationFunctions.GetTableData(tableName, False)
                End If
            End If

            ' The name has three components: code name, "sql" and the type postfix. For example, a
            ' VIEW with code name "Orders" gives "OrdersSqlView", and a table with no definition
            ' gives "OrdersSqlAccess".
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            If (tbfDef IsNot Nothing) Then
                If (tbfDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, sql, queryPostFix})
                ElseIf tbfDef.Type = Definition.TABLETYPES.VIEW OrElse tbfDef.Type = Definition.TABLETYPES.USERVIEW Then
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, sql, viewPostFix})
                Else
                    Return NamingPolicy.GetClassName(New String() {tableNameToUse, sql, tablePostFix})
                End If
            Else
                Return NamingPolicy.GetClassName(New String() {tableNameToUse, sql, accessPostFix})
            End If

        End Function

        Friend Shared Function GetTableSqlAccessClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            ' Calls GetTableSqlAccessClassName with only the table name, so the connection-based
            ' lookup is never used for file names.
            Return GetTableSqlAccessClassName(tableName) + "." + GetFileExtension(GeneratedFileType.SafeCode, codeLang)
        End Function

        ''' <summary>
        ''' Unlike GetTableSqlAccessClassName, this looks only at the linked definition and then
        ''' GetTableData, with no session or file fallback; e.g. "BaseOrdersSqlTable".
        ''' </summary>
        Friend Shared Function GetTableSqlAccessBaseClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Dim tbfDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tbfDef Is Nothing Then
                tbfDef = ApplicationFunctions.GetTableData(tableName, False)
            End If

            If (tbfDef IsNot Nothing) Then
                If (tbfDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, sql, queryPostFix})
                ElseIf tbfDef.Type = Definition.TABLETYPES.VIEW OrElse tbfDef.Type = Definition.TABLETYPES.USERVIEW Then
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, sql, viewPostFix})

                Else
                    Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, sql, tablePostFix})
                End If
            Else
                Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, sql, accessPostFix})
            End If

        End Function

        Friend Shared Function GetTableSqlAccessBaseClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            Return GetTableSqlAccessBaseClassName(tableName) + "." + GetFileExtension(GeneratedFileType.GeneratedCode, codeLang)
        End Function

#End Region '#Region "SQL"

#End Region '#Region "Table Access"

#Region "Table Access Definition"

        Friend Shared Function GetTableAccessDefinitionClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            ' No table-type lookup is made here; every table gets the "definition" postfix, e.g.
            ' "OrdersDefinition".
            Return NamingPolicy.GetClassName(New String() {tableNameToUse, "definition"})
        End Function

        Friend Shared Function GetTableAccessDefinitionClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            ' Uses the plain Code file type, which maps to the same extension as SafeCode and
            ' GeneratedCode.
            Return GetTableAccessDefinitionClassName(tableName) + "." + GetFileExtension(GeneratedFileType.Code, codeLang)
        End Function

#End Region

#Region "Record Access"

        '<summary>
        'Return the class name for the data record for this table
        '</summary>
        '<param name="tableName">The name of the table for which the record class is being requested</param>
        '<returns>The class name for the record class</returns>
        Friend Shared Function GetRecordClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            ' The record class name ignores the table type; e.g. code name "Orders" always gives
            ' "OrdersRecord".
            Return NamingPolicy.GetClassName(New String() {tableNameToUse, recordPostFix})
        End Function

        Friend Shared Function GetRecordClassFileName(ByVal tableName As String, _
                                            ByVal codeLang As Management.CodeLanguage) As String
            ' Pairs with GetRecordBaseClassFileName: "OrdersRecord" uses SafeCode and
            ' "BaseOrdersRecord" uses GeneratedCode.
            Return GetRecordClassName(tableName) + "." + GetFileExtension(GeneratedFileType.SafeCode, codeLang)
        End Function

        '<summary>
        'Return the class name for the data record class for this table
        '</summary>
        '<param name="tableName">The name of the table for which the record base class is being requested</param>
        '<returns>The class name for the record base class</returns>
        Friend Shared Function GetRecordBaseClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Return NamingPolicy.GetClassName(New String() {"base", tableNameToUse, recordPostFix})
        End Function

        Friend Shared Function GetRecordBaseClassFileName(ByVal tableName As String, _
                                            ByVal codeLang As Management.CodeLanguage) As String
            Return GetRecordBaseClassName(tableName) + "." + GetFileExtension(GeneratedFileType.GeneratedCode, codeLang)
        End Function

#End Region

#End Region '#Region "Code"


#Region "Controllers"
        Friend Shared Function GetControllerBaseClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            ' Produces the generated base controller name, e.g. "BaseOrdersController";
            ' GetControllerClassName gives the matching "OrdersController".
            Return GetClassName(New String() {"base", tableNameToUse, controllerPostFix})
        End Function
        Friend Shared Function GetControllerBaseClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            Return GetControllerBaseClassName(tableName) + "." + GetFileExtension(GeneratedFileType.GeneratedCode, codeLang)
        End Function

        Friend Shared Function GetControllerClassName(ByVal tableName As String) As String
            Dim tableNameToUse = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Return GetClassName(New String() {tableNameToUse, controllerPostFix})
        End Function
        Friend Shared Function GetControllerClassFileName(ByVal tableName As String, _
                                                  ByVal codeLang As Management.CodeLanguage) As String
            Return GetControllerClassName(tableName) + "." + GetFileExtension(GeneratedFileType.SafeCode, codeLang)
        End Function
#End Region

        ''' <summary>
        ''' Looks up a code snippet for a control function in an XML mapping file and returns it
        ''' with the control's name put in. The search goes to the element for controlType, scans
        ''' its functions for an identifier matching targetFunctionIdentifier without regard to
        ''' case, and reads that function's snippet for the application's language. It returns ""
        ''' when the file is missing, the control type or function is not found, or no matching
        ''' entry has a non-empty snippet. The file is loaded again on every call.
        ''' </summary>
        Friend Shared Function GetCodeGenFunctionName(ByVal controlName As String, ByVal controlType As String, ByVal targetFunctionIdentifier As String) As String
            'Look in the xml for the function call.  The xml has a list of all functions for all controls.
            'Return code string with controlName substituted.
            Dim xmlDoc As New System.Xml.XmlDocument
            ' The mapping file sits at a fixed relative location under the designer's install
            ' path.
            Dim xmlFilePath = SharedUtils.GetDesignerPath("", "") & "\DesignerUI\CodeTelescope\XML\DynamicFunctionsMapping.xml"

            If System.IO.File.Exists(xmlFilePath) Then
                xmlDoc.Load(xmlFilePath)
                If Not IsNothing(xmlDoc) Then
                    Dim control_functions_root_node As System.Xml.XmlNode
                    ' controlType is placed into the XPath unescaped, so it must be a valid
                    ' element name; e.g. "TextBox" selects /codeTelescope/TextBox/functions.
                    Dim query = "/codeTelescope/" & controlType & "/functions"
                    control_functions_root_node = xmlDoc.SelectSingleNode(query)
                    If Not IsNothing(control_functions_root_node) Then
                        Dim function_node As System.Xml.XmlNode
                        For Each function_node In control_functions_root_node.ChildNodes

                            Dim identifier_node As System.Xml.XmlNode
                            Dim identifier_query = "identifier"
                            ' A function node without an identifier child compares as "" and so
                            ' only matches an empty targetFunctionIdentifier.
                            identifier_node = function_node.SelectSingleNode(identifier_query)
                            Dim identifier As String = ""
                            If Not IsNothing(identifier_node) Then
                                'Found it, compare with targetFunctionIdentifier to see if this xml node represents requested function
                                identifier = identifier_node.InnerText
                            End If

                            ' Both sides are upper-cased with the invariant culture, so "getText"
                            ' matches "GETTEXT".
                            If StringUtils.InvariantUCase(targetFunctionIdentifier).Equals(StringUtils.InvariantUCase(identifier)) Then
                                Dim generated_function_call As String = ""
                                Dim xml_node_for_generated_calls As System.Xml.XmlNode = Nothing

                                ' The snippet child element is named after the language in lower
                                ' case, "vb" for VB; every other application language reads the
                                ' "csharp" element.
                                If ApplicationFunctions.GetApplicationCodeLanguage() = Management.CodeLanguage.VB Then
                                    xml_node_for_generated_calls = function_node.SelectSingleNode(StringUtils.InvariantLCase(Management.CodeLanguage.VB.ToString))
                                Else
                                    xml_node_for_generated_calls = function_node.SelectSingleNode(StringUtils.InvariantLCase(Management.CodeLanguage.CSharp.ToString))
                                End If

                                If Not IsNothing(xml_node_for_generated_calls) Then
                                    generated_function_call = xml_node_for_generated_calls.InnerText

                                End If

                                ' An entry that matches but has an empty snippet does not end the
                                ' search; the loop moves on to later function nodes.
                                If generated_function_call <> "" Then
                                    'substitute string
                                    Dim subst_boundary As Integer = StringUtils.InvariantUCase(generated_function_call).IndexOf(StringUtils.InvariantUCase("${ControlName}"))
                                    ' Only the first "${ControlName}" is replaced, and it is found
                                    ' regardless of case. For example, with controlName
                                    ' "OrderName", the snippet "${controlname}.Text =
                                    ' ${ControlName}.Text" becomes "OrderName.Text =
                                    ' ${ControlName}.Text".
                                    If subst_boundary >= 0 Then
                                        ' The position found in the upper-cased copy is valid in
                                        ' the original because upper-casing keeps the token's 14
                                        ' characters in place.
                                        generated_function_call = generated_function_call.Remove(subst_boundary, StringUtils.InvariantUCase("${ControlName}").Length)
                                        generated_function_call = generated_function_call.Insert(subst_boundary, controlName)
                                    End If

                                    Return generated_function_call
                                End If

                            End If

                        Next
                    End If

                End If

            End If

            ' "" signals that no snippet was found, so callers must test for it rather than for
            ' Nothing.
            Return ""

        End Function

        Private Shared Function CreateTypeName(ByVal nameSpaceName As String, ByVal className As String) As String
            ' Len returns 0 for Nothing, so a null className and an empty one both throw
            ' ArgumentNullException.
            If Len(className) < 1 Then Throw New ArgumentNullException("className")

            Dim typeName As New System.Text.StringBuilder(128)

            If Len(nameSpaceName) > 0 Then
                ' A namespace starting with a digit gets a leading "_"; e.g. ("3Corp.Business",
                ' "OrdersTable") gives "_3Corp.Business.OrdersTable". An empty namespace yields
                ' just the class name with no dot.
                If Char.IsDigit(nameSpaceName.Chars(0)) Then
                    typeName.Append("_"c)
                End If
                typeName.Append(nameSpaceName)
                typeName.Append("."c)
            End If
            typeName.Append(className)

            Return typeName.ToString()
        End Function

        Private Shared Function GetTypeName(ByVal appNameSpace As String, ByVal assemblyName As String, ByVal className As String) As String
            Dim fullTypeName = CreateTypeName(appNameSpace, className)
            ' Assembly.CreateQualifiedName joins the two as "TypeName, AssemblyName", e.g.
            ' "MyApp.Business.OrdersTable, MyApp.Business".
            Return Reflection.Assembly.CreateQualifiedName(assemblyName, fullTypeName)
        End Function

        Friend Shared Function GetTableAccessTypeName(ByVal tableName As String) As String
            Dim appType As SharedUtils.ApplicationProjectType
            ' The project type is read from the application settings as a string and converted to
            ' the ApplicationProjectType enum before the check below.
            Dim projtype = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, String.Empty, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            appType = SharedUtils.GetAppTypeNum(projtype)
            ' The App_Code assembly is chosen only for website projects on framework 2.0, 3.5, 4.0
            ' or 4.5; any other framework or project type uses "<ApplicationName>.Business".
            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse _
                AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
                AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v3_5 OrElse AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                ' E.g. namespace "MyApp" and class "OrdersTable" give "MyApp.Business.OrdersTable,
                ' App_Code".
                If (appType = SharedUtils.ApplicationProjectType.WebSite) Then
                    Return GetTypeName(ApplicationFunctions.GetApplicationNamespace & ".Business", App_CodeName, GetTableAccessClassName(tableName))
                End If
            End If
            Return GetTypeName(ApplicationFunctions.GetApplicationNamespace & ".Business", ApplicationFunctions.GetApplicationName & ".Business", GetTableAccessClassName(tableName))

        End Function

        Friend Shared Function GetTableAccessBaseTypeName(ByVal appNameSpace As String, ByVal tableName As String) As String
            ' These overloads use the given namespace as the assembly name too, e.g. ("MyApp",
            ' "Orders") gives "MyApp.BaseOrdersTable, MyApp".
            Return GetTypeName(appNameSpace, appNameSpace, GetTableAccessBaseClassName(tableName))
        End Function

        Friend Shared Function GetSqlTableAccessTypeName(ByVal appNameSpace As String, ByVal tableName As String) As String
            Return GetTypeName(appNameSpace, appNameSpace, GetTableSqlAccessClassName(tableName))
        End Function

        Friend Shared Function GetRecordTypeName(ByVal appNameSpace As String, ByVal tableName As String) As String
            Return GetTypeName(appNameSpace, appNameSpace, GetRecordClassName(tableName))
        End Function

        Friend Shared Function GetRecordBaseTypeName(ByVal appNameSpace As String, ByVal tableName As String) As String
            Return GetTypeName(appNameSpace, appNameSpace, GetRecordBaseClassName(tableName))
        End Function

        '<summary>
        'Combines name components per naming rules to generate code names 
        '</summary>
        '<param name="name">The ODBC name of the physical table for which the table access class name is being generated</param>
        '<returns>The code name for the specified name (either an ODBC table name or column name)</returns>
        '<seealso cref="GetClassName(ByVal nameComponents() As String) "</seealso>
        <System.Reflection.Obfuscation([Exclude]:=True, ApplyToMembers:=True)> _
        Public Shared Function GetClassName(ByVal name As String) As String
            'First check if we can safely regard the provided name as a memberName or typeName. Supports Phase 2 and later.
            If TableNamingManager.IsTableUniqueName(name) Then
                ' A recognized table unique name returns its stored code name directly, without
                ' the capitalizing and sanitizing done by the array overload.
                Return TableNamingManager.GetTableCodeNameFromTableUniqueName(name)
            End If

            'Not a table name so just fall back to the global name creation code 
            Return NamingPolicy.GetClassName(New String() {name})
        End Function

        '<summary>
        'Combines name components per naming rules to generate a code name
        '</summary>
        '<param name="nameComponents">The components that are contained in the name</param>
        '<returns>The code name for the specified name (either an ODBC table name or column name)</returns>
        '<remarks>The components passed in represent a unique table or column name</remarks>
        <System.Reflection.Obfuscation([Exclude]:=True, ApplyToMembers:=True)> _
        Public Shared Function GetClassName(ByVal nameComponents() As String, _
                                            Optional ByVal prefix As String = "") As String


            ' Each component is split on single whitespace characters. Every non-empty part is
            ' sanitized and capitalized, parts are joined with "_", and components are
            ' concatenated with no separator. For example, {"base", "order details", "record"}
            ' gives "Base" + "Order_Details" + "Record" = "BaseOrder_DetailsRecord".
            Dim className As String = ""
            Dim component As String = ""
            Dim regex As New Regex("\s")

            'now parse the name and create a capitalized image of the name
            'without spaces (if any)
            For Each component In nameComponents
                ' Null or empty components contribute nothing, which is why callers can pass "" as
                ' a placeholder postfix.
                If Not component Is Nothing AndAlso Not component = "" Then
                    Dim parts() As String = regex.Split(component)
                    Dim part As String = ""
                    Dim tmpName As String = ""
                    For Each part In parts
                        ' The separator is added before checking whether the part is empty.
                        ' Consecutive spaces therefore give doubled underscores ("a  b" gives
                        ' "A__B"), and a trailing space leaves a trailing "_" ("x " gives "X_"). A
                        ' leading space adds nothing, because tmpName is still empty at that
                        ' point.
                        If (tmpName.Length > 0) Then
                            tmpName &= "_"
                        End If
                        ' Only the first character is upper-cased; the rest keeps its case, so
                        ' "orderID" becomes "OrderID" and "ORDER" stays "ORDER".
                        If part.Length <> 0 Then
                            part = SubstituteNonAlphaNumeric(part, "_"c)
                            tmpName &= Capitalize(part)
                        End If
                    Next part
                    className &= tmpName
                End If
            Next component
            'Check if the name starts with a number or an underscore, and if so add a prefix

            If className <> "" Then
                ' A name that would start with a digit or underscore is not a valid identifier
                ' start, so a prefix is added: the caller's prefix, or "Table" by default. E.g.
                ' "2019 sales" gives "2019_Sales" and then "Table2019_Sales".
                If (Char.IsDigit(className.Chars(0))) OrElse className(0) = "_" Then
                    If prefix <> "" Then
                        className = prefix + className
                    Else
                        className = "Table" + className
                    End If
                End If
            End If

            Return className

        End Function

        <System.Reflection.Obfuscation([Exclude]:=True, ApplyToMembers:=True)> _
        Public Shared Function GetPageName(ByVal tablename As String, _
                                           ByVal templateName As String) As String

            ' A table unique name is reduced to its bare table name, so the page name carries no
            ' connection or schema parts.
            If TableNamingManager.IsTableUniqueName(tablename) Then
                tablename = TableNamingManager.GetTableNameFromTableUniqueName(tablename)
            End If
            ' The table name is cut to 50 characters before sanitizing, which limits the part of
            ' the page name that comes from the table.
            If tablename <> "" AndAlso tablename.Length > 50 Then
                tablename = tablename.Substring(0, 50)
            End If
            Dim pageName As String = ""
            Dim regex As New Regex("\s")
            Dim substituteChar As Char
            ' Settings whose recorded original version is below 10.0.0 join words with "_"; later
            ' ones use "-". For example, "order details" gives "Order_Details" or "Order-Details".
            If (AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0)) Then
                substituteChar = "_"c
            Else
                substituteChar = "-"c
            End If

            'now parse the name and create a capitalized image of the name
            'without spaces (if any)
            If tablename IsNot Nothing AndAlso tablename <> "" Then
                Dim parts() As String = regex.Split(tablename)
                Dim part As String = ""
                Dim tmpName As String = ""
                For Each part In parts
                    If (tmpName.Length > 0) Then
                        tmpName &= substituteChar.ToString()
                    End If
                    If part.Length <> 0 Then
                        part = SubstituteNonAlphaNumeric(part, substituteChar)
                        tmpName &= Capitalize(part)
                    End If
                Next part
                pageName &= tmpName
            End If
            ' The processed table name replaces every "{TABLE_NAME}" in the template; a template
            ' without the token is returned unchanged apart from the digit trim.
            pageName = templateName.Replace("{TABLE_NAME}", pageName)
            ' Leading digits are trimmed from the whole result, including any separator left
            ' behind. E.g. with version 10 or later, "2019 Sales" and template "{TABLE_NAME}Table"
            ' give "2019-SalesTable" and then "-SalesTable".
            pageName = pageName.TrimStart(New Char() {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c})
            Return pageName
        End Function


        '<summary>
        'Creates a unique alias name for the specified ODBC table name.
        '</summary>
        '<param name="name">The ODBC name of the physical table for which an alias is needed</param>
        '<returns>A unique alias name for the specified name</returns>
        Friend Shared Function GetTableAliasName(ByVal name As String) As String
            Dim tableName As String
            Dim schemaName As String
            Dim dbConnection As String
            Dim tableAlias As String

            ' The unique name is split into table, schema and connection parts so that only the
            ' table part is shortened; the other two are put back unchanged at the end.
            tableName = TableNamingManager.GetTableNameFromTableUniqueName(name)
            schemaName = TableNamingManager.GetSchemaNameFromTableUniqueName(name)
            dbConnection = TableNamingManager.GetConnectionNameFromTableUniqueName(name)

            tableAlias = ""
            'since alias is used at runtime, it needs be 30 characters or fewer
            If tableName.Length >= 30 Then
                Dim className As String = NamingPolicy.GetClassName(tableName)
                Dim classHash As String = className.GetHashCode().ToString().Replace("-", "_")
                ' For a name of 30 characters or more, the alias is truncated class name plus hash
                ' plus "_", and comes to 30 characters. For example, hash -12345 becomes "_12345"
                ' (6 chars), which keeps 30-6-1 = 23 characters of the class name. String.GetHashCode
                ' can differ between runtime versions and between 32- and 64-bit processes, so the
                ' alias is only reproducible under the same runtime.
                tableAlias = className.Substring(0, 30 - classHash.Length - 1) + classHash + "_"
            Else
                ' Shorter names keep the whole name, with non-alphanumerics turned to underscores
                ' and a trailing "_" added; e.g. "Order Details" gives "Order_Details_".
                tableAlias = SubstituteNonAlphaNumeric(tableName, "_"c) + "_"
            End If

            'Now make sure that the first character is not a digit
            If Char.IsDigit(tableAlias.Chars(0)) Then
                ' A digit check is still needed because the short branch does not add a prefix the
                ' way GetClassName does; e.g. "2019Sales" gives "2019Sales_" and then
                ' "Alias_2019Sales_".
                tableAlias = "Alias_" + tableAlias
            End If

            ' The alias is returned as a full unique name with the original connection and schema,
            ' so it can be handled like any other table unique name.
            Return TableNamingManager.GetTableUniqueName(dbConnection, schemaName, tableAlias)
        End Function

        Friend Shared Function GetColumnCodeName(ByVal tableName As String, ByVal columnName As String) As String

            Try
                Dim column As BaseClasses.Data.BaseColumn
                ' The table definition comes from the cached "primary" loader, not from the schema
                ' manager used by the class-name methods.
                Dim load As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim table As BaseClasses.Data.TableDefinition = load.GetTableDefinition(tableName)
                column = table.ColumnList.GetByAnyName(columnName)
                Return GetColumnIdentifier(column)
            Catch ex As Exception
                ' Any failure, such as the table not loading or no identifier being derivable,
                ' gives "" rather than an exception, so callers must treat "" as "no code name".
                Return ""
            End Try
        End Function

        Friend Shared Function GetColumnCodeName(ByVal table As BaseClasses.Data.TableDefinition, ByVal columnName As String) As String
            Try
                Dim column As BaseClasses.Data.BaseColumn
                ' GetByAnyName lets callers pass any of the column's names rather than one
                ' specific form.
                column = table.ColumnList.GetByAnyName(columnName)
                Return GetColumnIdentifier(column)
            Catch ex As Exception
                Return ""
            End Try
        End Function


        Friend Shared Function GetColumnIdentifier(ByVal col As BaseClasses.Data.BaseColumn) As String
            ' Gets a column identifier that is one-to-one with the Column and has been
            ' cached against the table definition.
            Dim identifiers As Hashtable = GetColumnIdentifiers(col.TableDefinition)
            ' GetColumnIdentifiers is rebuilt for the whole table on every call, so a column's
            ' identifier depends on all the columns in front of it in ColumnList.
            Dim ident As String = CStr(identifiers(col))
            Return ident
        End Function

        Friend Shared Function GetColumnIdentifiers(ByVal td As BaseClasses.Data.TableDefinition) As Hashtable
            ' Both tables are pre-sized to 1.5 times the column count; e.g. 20 columns give an
            ' initial capacity of 30.
            Dim byCol As New Hashtable(CInt(1.5 * CDbl(td.ColumnList.Count)))
            'one hashtable for fast Column->ID lookup
            Dim byID As New Hashtable(CInt(1.5 * CDbl(td.ColumnList.Count)))
            'and another for fast ID->Column lookup (for detecting duplicates)
            For Each col As BaseClasses.Data.BaseColumn In td.ColumnList
                ' Columns are processed in ColumnList order, and each identifier is checked only
                ' against earlier ones. The first column keeps its suggested name, and a later one
                ' that collides gets a number; e.g. a second "Name" becomes the GetVbName form of
                ' "Name0".
                Dim ident As String = DeriveSuggestedColumnIdentifier(col)
                ident = DeriveColumnIdentifier(ident, byID, 999)
                If IsNothing(ident) Then
                    ' Thrown when all 1000 numbered candidates (0 to 999) collide, so one column
                    ' that cannot be named fails the whole table.
                    Throw New Exception(String.Format("Unable to derive a non-reserved identifier for the column ""{0}"".", col.UniqueName))
                End If
                byCol.Add(col, ident)
                ' Keys are lower-cased so that collisions are found regardless of case; the stored
                ' value keeps the original spelling.
                byID.Add(StringUtils.InvariantLCase(ident), ident)
            Next col
            Return byCol
        End Function

        Private Shared Function DeriveSuggestedColumnIdentifier(ByVal col As BaseClasses.Data.BaseColumn) As String
            If IsNothing(col) Then
                Throw New ArgumentNullException("col")
            End If

            ' Columns of a virtual table are qualified with the table part of their physical table
            ' alias. The same internal name coming from two joined tables then suggests two
            ' different identifiers.
            Dim isVirtColumn As Boolean = (col.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual)
            Dim suggestedIdentifier As String
            If (isVirtColumn) Then
                suggestedIdentifier = GetSuggestedColumnIdentifierForVirtualTable(col.InternalName, TableNamingManager.GetTableNameFromTableUniqueName(col.PhysicalTableAlias))
            Else
                suggestedIdentifier = GetSuggestedColumnIdentifierForPhysicalTable(col.InternalName)
            End If
            Return suggestedIdentifier
        End Function

        ''' <summary>
        ''' Joins internal name and alias with an underscore; e.g. ("OrderID", "Orders") gives
        ''' "OrderID_Orders".
        ''' </summary>
        Friend Shared Function GetSuggestedColumnIdentifierForVirtualTable(ByVal internalName As String, ByVal tableAlias As String) As String
            Return String.Format("{0}_{1}", internalName, tableAlias) 'don't use our ID since we already know it's virtual
        End Function

        Friend Shared Function GetSuggestedColumnIdentifierForPhysicalTable(ByVal internalName As String) As String
            Return internalName
        End Function

        Private Shared Function DeriveColumnIdentifier(ByVal col As BaseClasses.Data.BaseColumn) As String
            If IsNothing(col) Then
                Throw New ArgumentNullException("col")
            End If
            ' This overload only converts the suggestion with GetVbName and checks no collisions;
            ' the three-argument overload is the one that guarantees uniqueness.
            Dim suggestedIdentifier As String = DeriveSuggestedColumnIdentifier(col)
            Dim defaultIdentifier As String = DeriveColumnIdentifier(suggestedIdentifier)
            Return defaultIdentifier
        End Function

        Private Shared Function DeriveColumnIdentifier(ByVal suggestedIdentifier As String) As String
            ' Every candidate identifier, including each numbered retry, goes through
            ' BaseColumn.GetVbName, so it has whatever form that method enforces.
            Return BaseClasses.Data.BaseColumn.GetVbName(suggestedIdentifier)
        End Function

        Private Shared Function DeriveColumnIdentifier(ByVal suggestedIdentifier As String, ByVal reservedIdentifiers As Hashtable, ByVal maxAttempts As Integer) As String
            ' A zero or negative maxAttempts is replaced by 999. The loop below runs from 0 to
            ' maxAttempts inclusive, so 999 means 1000 candidates.
            If maxAttempts < 1 Then maxAttempts = 999
            Dim defaultIdentifier As String = suggestedIdentifier
            defaultIdentifier = DeriveColumnIdentifier(defaultIdentifier)
            ' The candidate is checked together with each suffix in turn ("", "value",
            ' "fieldvalue", "field"). The "" entry always comes first, so a plain duplicate or
            ' reserved word is handled before any suffix is considered.
            Dim applyTo() As String = {"", "value", "fieldvalue", "field"}
            'now let's determine if compat directives exist
            'in code, we will use these in appropriate combinations until we find 
            'one that does not collide with a known compat directive
            For Each curDirective As String In applyTo
                ' When the identifier already ends with the current suffix, the suffix is stripped
                ' and the remainder is also checked. E.g. "OrderValue" with suffix "value" checks
                ' "Order" as well as "OrderValueValue".
                Dim potentialDirective As String = defaultIdentifier
                'strip off the compat string, if possible
                If defaultIdentifier.ToLowerInvariant.EndsWith(curDirective) Then
                    potentialDirective = defaultIdentifier.Substring(0, (defaultIdentifier.Length - curDirective.Length))
                End If
                'first check for collisions with the no number rule
                If reservedIdentifiers.ContainsKey(StringUtils.InvariantLCase(defaultIdentifier & curDirective)) OrElse ReservedWords.Instance.IsReserved((defaultIdentifier & curDirective)) OrElse reservedIdentifiers.ContainsKey(StringUtils.InvariantLCase(potentialDirective)) OrElse ReservedWords.Instance.IsReserved(defaultIdentifier) Then
                    Dim idRoot As String = defaultIdentifier
                    'now find a alternate name by appending an incrementing number to the
                    'suggested identifier
                    Dim i As Integer
                    'make the number of attempts configurable, in case performance is hurt in very wide tables
                    For i = 0 To maxAttempts
                        ' Numbers are appended to the converted identifier before the collision,
                        ' not to the raw suggestion. Each retry is checked only with the suffix
                        ' that caused the collision; e.g. "OrderValue0" is checked as
                        ' "ordervalue0value".
                        defaultIdentifier = DeriveColumnIdentifier(idRoot & CStr(i))
                        If Not reservedIdentifiers.ContainsKey(StringUtils.InvariantLCase(defaultIdentifier & curDirective)) AndAlso Not ReservedWords.Instance.IsReserved((defaultIdentifier & curDirective)) Then
                            Return defaultIdentifier
                        End If
                    Next i
                    ' Nothing tells GetColumnIdentifiers that no free name was found, and it then
                    ' throws.
                    Return Nothing
                End If
            Next curDirective
            ' Reached only when no suffix round found a collision, so the converted identifier is
            ' returned without a number.
            Return defaultIdentifier
        End Function

        ''' <summary>
        '''  generates type names for components
        ''' </summary>
        ''' <param name="nameComponents"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function GetMethodName(ByVal nameComponents() As String) As String
            ' Method names follow exactly the same capitalization and prefix rules as class names,
            ' including the "Table" prefix for a leading digit or underscore.
            Return NamingPolicy.GetClassName(nameComponents)
        End Function

        '<summary>
        'Capitalizes an entire (single) name component
        '</summary>
        '<param name="name">The name component to capitalize</param>
        '<returns>The capitalized string</returns>
        '<remarks>This should usually be invariant culture, s we are looking
        'for the canonical upper case letter and it should not be localized
        '</remarks>
        Friend Shared Function Capitalize(ByVal name As String) As String
            ' Expects a non-empty string; Substring(0, 1) throws on "", and the callers in this
            ' class skip empty parts before calling it. E.g. "order" gives "Order".
            Return name.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) & name.Substring(1, name.Length - 1)
        End Function

        '<summary>
        'Substitutes a non-alphabetic characters in a given name with a specified character
        '</summary>
        '<param name=="name">The name to sanitize</param>
        '<param name=="substituteChar">The character to use for substitution</param>
        '<returns>A santized version of the specifed name</returns>
        Friend Shared Function SubstituteNonAlphaNumeric(ByVal name As String, _
                                            ByVal substituteChar As Char) As String

            ' The name is trimmed first, so the result can be shorter than the input. Underscores
            ' are also replaced, since they are not letters or digits. E.g. " Order-Date# " gives
            ' "Order_Date_" with "_".
            Dim nameChars() As Char = name.Trim().ToCharArray()
            Dim nameCharCtr As Integer

            For nameCharCtr = 0 To nameChars.Length - 1
                If (Not Char.IsLetterOrDigit(nameChars(nameCharCtr))) Then
                    nameChars(nameCharCtr) = substituteChar
                End If
            Next nameCharCtr

            Return New String(nameChars)

        End Function

        Friend Shared Function SubstituteNonAlphaNumericSpace(ByVal name As String, _
                                                              ByVal substituteChar As Char) As String

            Dim nameChars() As Char = name.Trim().ToCharArray()
            Dim nameCharCtr As Integer

            For nameCharCtr = 0 To nameChars.Length - 1
                ' Unlike SubstituteNonAlphaNumeric, spaces and underscores are kept, so
                ' "Order-Date #1" with "_" gives "Order_Date _1".
                If (Not Char.IsLetterOrDigit(nameChars(nameCharCtr))) AndAlso nameChars(nameCharCtr) <> " "c AndAlso nameChars(nameCharCtr) <> "_"c Then
                    ' Replace all new invalid characters with substituteChar
                    nameChars(nameCharCtr) = substituteChar
                End If
            Next nameCharCtr

            Return New String(nameChars)

        End Function

        Friend Shared Function GetCustomDefaultName(ByVal myname As String) As String
            Dim f As FileInfo = New FileInfo(myname)
            ' The path does not need to exist; FileInfo is used only to split off the name and
            ' extension.
            Return GetCustomDefaultName(f)
        End Function

        Friend Shared Function GetCustomDefaultName(ByVal fi As FileInfo) As String
            Dim tableName As String
            ' Removes the extension from the file name, so "order details.xml" becomes "order
            ' details", which then gives "Order_Details" unless it is a table unique name.
            tableName = fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length)
            Return GetClassName(tableName)

        End Function

        ''' <summary>
        '''  returns files extension for different language
        ''' </summary>
        ''' <param name="fileType">type of file i.e. HTML CSharp</param>
        ''' <param name="codeLang">CodeLanguage used for designer  i.e. careating code using CodeDom VB 1</param>
        ''' <returns>file extention for CodeGen</returns>
        Friend Shared Function GetFileExtension(ByVal fileType As GeneratedFileType, _
                                                ByVal codeLang As Management.CodeLanguage) As String
            Dim name As String
            ' Extensions are returned without a leading dot, and callers add it. Multi-part
            ' results such as "aspx.designer." plus the code extension sit directly after the
            ' class name. Every named GeneratedFileType value has a case here.
            Select Case fileType
                Case GeneratedFileType.Code
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.Project
                    name = CommonUtils.GetProjectFileExtension(codeLang)
                Case GeneratedFileType.Solution
                    name = "sln"
                Case GeneratedFileType.GeneratedCode
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.SafeCode
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.Master
                    name = "master"
                Case GeneratedFileType.Page
                    name = "aspx"
                Case GeneratedFileType.ControlsClass
                    name = "Controls." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.PageGeneratedClass
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.PageSafeClass
                    name = "aspx." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.PageGenericCodebehind
                    name = "aspx." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.PageDesignerCodeBehind
                    name = "aspx.designer." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.ComponentDesignerCodeBehind
                    name = "ascx.designer." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.Component
                    name = "ascx"
                Case GeneratedFileType.ComponentGeneratedClass
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.ComponentSafeClass
                    name = "ascx." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.ComponentGenericCodebehind
                    name = "ascx." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.StoredProcedure
                    name = NamingPolicy.sql
                Case GeneratedFileType.MasterGeneratedClass
                    name = CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.MasterGenericCodebehind
                    name = "master." + CommonUtils.GetCodeFileExtension(codeLang)
                Case GeneratedFileType.MasterSafeClass
                    name = "master." + CommonUtils.GetCodeFileExtension(codeLang)
                Case Else
                    ' Only a value outside the named enum members, such as an integer cast to
                    ' GeneratedFileType, reaches this throw.
                    Throw New ArgumentException("fileType")
            End Select
            Return name
        End Function

        ''' <summary>
        '''  Get the base filename for a stored procedure.  May add other decorations to specify type of stored procedure
        ''' </summary>
        ''' <param name="tableName">name of the table</param>
        ''' <param name="connection">connection name for the table</param>
        ''' <returns>base filename</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetStoredProcedureBasename(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String
            Dim SpName As String = ""
            Dim tableNameToUse As String = TableNamingManager.GetTableCodeNameFromTableUniqueName(tableName)
            Dim AppName As String = ApplicationFunctions.GetApplicationName()
            Dim prefix As String
            ' Only SQL Server and Oracle connections get a name; any other server type returns
            ' Nothing, so callers must handle a null base name.
            Select Case connection.TypeOfServer
                Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_SERVER
                    prefix = DesignerSettings.Current.StoredProcedurePrefix
                    ' For SQL Server the name is the configured prefix, then the application name,
                    ' then the class name, with a null prefix or application name left out.
                    ' Nothing is truncated here.
                    If prefix IsNot Nothing Then SpName += prefix
                    If AppName IsNot Nothing Then SpName += AppName
                    SpName += GetClassName(tableNameToUse)
                Case DatabaseConnection.ServerType.Oracle
                    'Construct Oracle sp names carefully, Max length is 30 characters - no decorations!!
                    'appname + classname
                    If AppName IsNot Nothing Then SpName += AppName
                    SpName += GetClassName(tableNameToUse)
                    'truncate to MAX_CHARS_ALLOWED chars
                    If SpName.Length > 30 Then
                        ' Oracle names are limited to 30 characters, so a longer name is cut to 30
                        ' and then shortened further to make room for a hash of the class name
                        ' alone.
                        SpName = SpName.Substring(0, 30)
                        Dim hash As String = GetClassName(tableNameToUse).GetHashCode.ToString.Replace("-", "_")
                        ' The hash's "-" becomes "_", so hash -12345 gives "_12345" (6
                        ' characters): the first 24 characters are kept and the total is exactly
                        ' 30. String.GetHashCode can vary between runtimes, so the same table can
                        ' get a different Oracle name under another runtime.
                        SpName = SpName.Substring(0, (30 - hash.Length)) + hash
                    End If
                    Exit Select
                ' Exit Select in the Oracle branch only leaves the Select; SpName is still
                ' returned below.
                Case Else
                    'this shouldn't happen
                    Return Nothing
            End Select
            Return SpName
        End Function

        Friend Shared Function GetStoredProcedureBasename(ByVal tbfDef As SchemaManagement.XmlTableDefinition) As String
            'if stored proc name prefix is defined for the table, return that
            'otherwise, derive it from the table name
            If IsNothing(tbfDef) Then
                Return Nothing
            End If
            ' A non-empty per-table stored procedure prefix overrides the derived name entirely,
            ' including the application name and any Oracle truncation.
            If (Not IsNothing(tbfDef.TableStoredProcPrefix) AndAlso tbfDef.TableStoredProcPrefix.Length > 0) Then
                Return tbfDef.TableStoredProcPrefix
            End If
            ' With no per-table prefix, the table's unique name and connection are passed to the
            ' other overload, which can return Nothing for unsupported server types.
            Dim result = GetStoredProcedureBasename(TableNamingManager.GetTableUniqueName(tbfDef), tbfDef.Connection)
            Return result
        End Function

        Friend Shared Function GetFrameworkFileExtension() As String
            ' Maps the framework version to a two-digit suffix, e.g. v3_5 gives "35". Any version
            ' not listed, and the v1_1 case, give "11".
            Dim fmversion = AppInfoSettings.Current.GetFrameworkFromString
            Select Case fmversion
                Case DesignerSettings.WhichFrameworkVersion.v1_1
                    Return "11"
                Case DesignerSettings.WhichFrameworkVersion.v2_0
                    Return "20"
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                    Return "35"
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    Return "40"
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    Return "45"
            End Select
            Return "11"
        End Function

        Private Shared Sub AddToMap(ByVal map As Hashtable, ByVal value As String)
            ' Keys are lower-cased with the invariant culture and stored with an empty value, so
            ' the map acts as a case-insensitive set and duplicates are ignored.
            If Not map.Contains(StringUtils.InvariantLCase(value)) Then
                map.Add(StringUtils.InvariantLCase(value), "")
            End If

        End Sub

        Friend Shared Function GetAscxControlNamePrefix() As String
            ' Always "_"; no input changes the prefix.
            Return "_"
        End Function

        ' app model entities class gen
        Public Shared Function GetEntityFrameworkModelName(ByVal databaseName As String) As String
            ' databaseName is unique qualified table name like database.owner.table
            ' we use the database name for the context class
            Return GetClassName(databaseName) + "Model"
        End Function

        ''' <summary>
        ''' The name goes through the single-string GetClassName, so a table unique name gives its
        ''' code name; e.g. code name "Northwind" gives "NorthwindEntities".
        ''' </summary>
        Public Shared Function GetEntityFrameworkEntitiesName(ByVal databaseName As String) As String
            ' databaseName is unique qualified table name like database.owner.table
            ' we use the database name for the context class
            Return GetClassName(databaseName) + "Entities"
        End Function


#End Region

    End Class
End Namespace
