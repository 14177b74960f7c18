' Supplies functions that return generated code text, or yes/no answers used while generating
' pages. The largest turns a layout's saved query definition into Entity Framework filter
' statements in VB or C#. It fills three buffers, for declarations, Where calls and Join calls,
' and joins them at the end. Other functions read component definition files on disk to find file
' upload controls, or to tell whether a URL resolves to a page that has a matching .xml
' definition. Further ones decide which standard header, footer and pagination controls get
' generated properties, and cut out of a tagged roles string the role list that matches the
' web.config authentication and role settings. The rest read page header toolbar options from the
' application settings, mostly as overload pairs: one uses the fixed web page option path, the
' other takes the option root from the caller.
#Region "Imports statements"

Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.Resources
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Management

Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Processor
Imports GalvaVik.Util
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.Cdf.SearchResultsManager
Imports GalvaVik.Designer.CodeGenerator.PageCodeGen
Imports GalvaVik.MessageManager
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.LayoutDefinitionTypes
Imports GalvaVik.DesignerUI.PageBuilder

Imports SystemUtils_extension = GalvaVik.SystemUtils_Extensions
Imports System.Globalization.CultureInfo
Imports BaseClasses.Configuration
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Imports Khendys.Controls

#End Region

#Region "XSLTCodeGenFunctions"

Namespace Designer.CodeGenerator

    Partial Public Class XSLTCodeGenFunctions

#Region "vb code generation routine for database filtered controls"

        ''' <summary>
        ''' Produces the body text of a generated query-building method. The layout path, with
        ''' ".html" changed to ".xml", names a component definition. The compositor called
        ''' controlName is taken from it, and each where clause of its query definition becomes
        ''' code. Value comparisons add a filterValN declaration to sbTop and a Where call to sb.
        ''' Equality between fields of different tables adds a Join call to sbJoin. The text ends
        ''' with a "return true" statement. When there is nothing to filter, the text is a single
        ''' null-return statement instead. Any failure surfaces as one generic exception.
        ''' </summary>
        Public Function GetEFQueryDefinitionCode(ByVal layoutFilePath As String, ByVal controlName As String) As String
            ' With Entity Framework generation turned off the result is an empty string, so the
            ' caller inserts no statement at all, unlike the null-return cases below.
            If AppInfoSettings.Current.GetOptionBoolean("GenerateEntityFramework", Nothing, True) = False Then
                Return ""
            End If

            ' Only VB and CSharp produce text in the Select Case blocks that follow.
            Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()

            Dim cbfFilePath As String
            If layoutFilePath Is Nothing OrElse layoutFilePath = "" Then
                Select Case codeLang
                    Case CodeLanguage.VB
                        Return "Return Nothing"
                    Case CodeLanguage.CSharp
                        Return "return null;"
                End Select
            End If

            ' Each emitted statement is followed by a line break and three of these four-space
            ' tabs, so every generated line after the first is indented by twelve spaces.
            Dim sTab As String = "    "
            cbfFilePath = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory, layoutFilePath)
            ' String.Replace changes every ".html" in the path, not just the extension; for
            ' example "Pages/Orders/List.html" resolves to "...\Pages\Orders\List.xml".
            cbfFilePath = cbfFilePath.Replace(".html", ".xml")
            Try
                Dim compDef As ComponentDefinition = GetCBF(cbfFilePath)
                Dim querydef As QueryDefinition = compDef.GetCompositor(controlName, False).GetQueryDefinition()
                ' Clauses are read by a 1-based position from 1 to Count through GetWhereClause
                ' rather than by enumerating the sorted list.
                Dim whereClauses As SortedList = querydef.whereClauses
                If whereClauses.Count = 0 Then
                    Select Case codeLang
                        Case CodeLanguage.VB
                            Return "Return Nothing"
                        Case CodeLanguage.CSharp
                            Return "return null;"
                    End Select
                End If
                Dim sbTop As New StringBuilder(200)
                Dim sb As New StringBuilder(200)
                Dim sbJoin As New StringBuilder(200)
                Dim result As New StringBuilder(200)

                Dim leftOp, leftOpTable As String
                Dim rightOp, rightOpTable As String
                Dim whereClause As System.Collections.IDictionary


                Dim operatorValue, filterValueTable As String


                ' varIdx numbers the generated filterVal variables. Only value clauses increase
                ' it, so the names stay contiguous: a Constant clause, then a field join, then a
                ' QueryString clause give filterVal1 and filterVal2.
                Dim varIdx As Integer = 1
                For iclause As Integer = 1 To whereClauses.Count
                    ' A clause that throws ends the generation, and the outer handler reports the
                    ' failure.
                    Try
                        whereClause = querydef.GetWhereClause(iclause)
                        ' The left operand is an alias-qualified field. Its alias is mapped to the
                        ' schema table through the query definition, and the table and field are
                        ' then mapped to the Entity Framework column name and type that the
                        ' generated lambda uses.
                        leftOp = whereClause("Field")
                        Dim leftOpAlias As String = SchemaManager.ExtractTableAliasFromLeftOperand(leftOp)
                        leftOpTable = FilterClauseEditor.GetTableNameFromAlias(querydef, leftOpAlias)
                        Dim leftOpColumnName As String = GetEFColumnName(leftOpTable, SchemaManager.ExtractFieldFromLeftOperand(leftOp))
                        Dim leftOpColumnType As String = GetEFColumnType(leftOpTable, SchemaManager.ExtractFieldFromLeftOperand(leftOp))
                        Dim modelType As String = GetEFModelName(leftOpTable)

                        operatorValue = whereClause("Operator")
                        ' The generated condition is built as prefix + "r." + column + operator
                        ' text + filterValN + suffix, so all three parts come from the same clause
                        ' operator.
                        Dim lambda As String = EFFilterOperator4Lambda(operatorValue, "False")
                        Dim lambdaPrefix As String = EFFilterPrefix4Lambda(operatorValue, "False")
                        Dim lambdaPostfix As String = EFFilterSuffix4Lambda(operatorValue, "False")
                        rightOp = ""
                        rightOpTable = ""
                        Dim rightOpColumnName As String = ""
                        Dim rightOpModelType As String = ""
                        Dim filterType As String = whereClause("Operand.Type")
                        Dim filterValue As String = whereClause("Operand.Value")
                        Dim compareFK As String = whereClause("CompareDFKA")
                        ' A left operand on the compositor's own table is filtered through the
                        ' generated variable "query". Other tables are filtered through a variable
                        ' named after their alias.
                        Dim isLeftTable As Boolean = leftOpTable = compDef.GetCompositor(controlName, False).TableName
                        Dim isLeftFK As Boolean = IsForeignKeyColumn(leftOpTable, leftOpColumnName)
                        Dim foreignKeyTable As String = ""
                        Dim foreignKeyColumn As String = ""
                        ' For a foreign key column, the comparison goes through the Entity
                        ' Framework reference to the parent table. With CompareDFKA "Yes" it
                        ' compares the parent's display column, otherwise the parent's key column,
                        ' and the column type is switched to match. For example, a key column
                        ' pointing at a parent table whose display column is Name becomes
                        ' "<reference>.Name" with Name's type.
                        If (isLeftFK) Then
                            foreignKeyTable = GetForeignKeyTable(leftOpTable, leftOpColumnName)
                            foreignKeyColumn = GetForeignKeyColumn(leftOpTable, leftOpColumnName)
                            Dim foreignKeyColumnDisplay As String = GetForeignKeyColumnDisplay(leftOpTable, leftOpColumnName)
                            Dim foreignKeyTableEF As String = GetEFForeignKeyTable(leftOpTable, leftOpColumnName)
                            Dim foreignKeyTableRef As String = GetEFForeignKeyTableReference(leftOpTable, leftOpColumnName)
                            Dim foreignKeyColumnNameEF As String = GetEFColumnName(foreignKeyTable, foreignKeyColumn)
                            Dim foreignKeyColumnDisplayNameEF As String = GetEFColumnName(foreignKeyTable, foreignKeyColumnDisplay)
                            If compareFK = "Yes" Then
                                leftOpColumnName = foreignKeyTableRef + "." + foreignKeyColumnDisplayNameEF
                                leftOpColumnType = GetEFColumnType(foreignKeyTable, foreignKeyColumnDisplay)
                            Else
                                leftOpColumnName = foreignKeyTableRef + "." + foreignKeyColumnNameEF
                                leftOpColumnType = GetEFColumnType(foreignKeyTable, foreignKeyColumn)
                            End If
                        End If

                        Dim filterValueAsVar As Boolean = False
                        Dim joinClause As Boolean = False
                        Select Case filterType
                            ' A field reference produces a Join only for "=". It is skipped when
                            ' the right side is exactly the parent table and column that the left
                            ' foreign key already reaches through its reference. With any other
                            ' operator, neither flag is set and the clause emits no statement.
                            Case "FieldReference"
                                rightOp = SchemaManager.ExtractTableAliasFromLeftOperand(filterValue)
                                rightOpTable = FilterClauseEditor.GetTableNameFromAlias(querydef, rightOp)
                                rightOpColumnName = SchemaManager.ExtractFieldValueFromOperandValue(filterValue)
                                rightOpModelType = GetEFModelName(rightOpTable)
                                If operatorValue = "=" Then
                                    If isLeftFK AndAlso rightOpTable = foreignKeyTable AndAlso rightOpColumnName = foreignKeyColumn Then
                                        joinClause = False
                                    Else
                                        joinClause = True
                                        ' The column name is mapped while rightOpTable still holds
                                        ' the schema table name; overwriting the table with its
                                        ' Entity Framework name first would change the lookup.
                                        rightOpColumnName = GetEFColumnName(rightOpTable, rightOpColumnName)
                                        rightOpTable = GetEFTableName(rightOpTable)
                                    End If
                                End If
                            Case "Formula"
                                ' The formula is collapsed to one line and placed inside a quoted
                                ' EvaluateFormula call, so it is evaluated when the generated code
                                ' runs.
                                filterValue = "EvaluateFormula(""" & ConcatLinesIntoOne(filterValue) & """)"
                                filterValueAsVar = True
                            Case "Constant"
                                ' Unquoted constants are wrapped in quotes; for example 5 becomes
                                ' "5", which a non-string column then parses with Type.Parse("5").
                                If Not filterValue.StartsWith("""") Then filterValue = """" + filterValue + """"
                                filterValueAsVar = True
                            Case "QueryString"
                                ' The key is quoted and placed inside the request indexer; for
                                ' example id becomes Me.Page.Request.QueryString("id") in VB or
                                ' this.Page.Request.QueryString["id"] in C#.
                                If Not filterValue.StartsWith("""") Then filterValue = """" + filterValue + """"
                                Select Case codeLang
                                    Case CodeLanguage.VB
                                        filterValue = "Me.Page.Request.QueryString(" & filterValue & ")"
                                    Case CodeLanguage.CSharp
                                        filterValue = "this.Page.Request.QueryString[" & filterValue & "]"
                                End Select
                                filterValueAsVar = True
                            Case "BuiltInFunction"
                                ' Only LoggedInUserID is rewritten into a login-id call. Any other
                                ' built-in function name is emitted as written.
                                If filterValue = "LoggedInUserID" Then
                                    Select Case codeLang
                                        Case CodeLanguage.VB
                                            filterValue = "Me.Page.SystemUtils.GetLoginId() "
                                        Case CodeLanguage.CSharp
                                            filterValue = "this.Page.SystemUtils.GetLoginId()"
                                    End Select

                                End If
                                filterValueAsVar = True
                            Case "CustomFunction"
                                filterValueAsVar = True
                            ' An operand type not listed above abandons the whole method body,
                            ' including clauses already processed, and returns only the
                            ' null-return statement.
                            Case Else
                                Select Case codeLang
                                    Case CodeLanguage.VB
                                        Return "Return Nothing"
                                    Case CodeLanguage.CSharp
                                        Return "return null;"
                                End Select
                        End Select
                        If filterValueAsVar Then
                            ' In C#, a filter on a joined table needs a declared IQueryable
                            ' variable for its alias. The Contains check on sbTop keeps repeated
                            ' clauses on the same alias from declaring it twice. VB emits no such
                            ' declaration.
                            If isLeftTable Then
                                filterValueTable = "query"
                            Else
                                filterValueTable = leftOpAlias
                                Select Case codeLang
                                    Case CodeLanguage.VB
                                    Case CodeLanguage.CSharp
                                        Dim filterValueTableDef As String = String.Format("IQueryable<{0}.{1}> {2} = this.DataSourceContext.{3};", modelType, leftOpTable, leftOpAlias, leftOpTable)
                                        If Not sbTop.ToString.Contains(filterValueTableDef) Then
                                            sbTop.Append(filterValueTableDef)
                                            sbTop.Append(vbCrLf + sTab + sTab + sTab)
                                        End If
                                End Select
                            End If
                            Select Case codeLang
                                Case CodeLanguage.VB
                                    ' String columns take the value as is, and other types wrap it
                                    ' in Type.Parse. For an Int32 column compared with constant 5,
                                    ' VB gives "Dim filterVal1 As Int32 = Int32.Parse("5")" and
                                    ' then "query = query.Where(Function(r)
                                    ' <prefix>r.<Column><op>filterVal1<suffix>)".
                                    If leftOpColumnType = "String" Then
                                        sbTop.Append(String.Format("Dim filterVal{0} As String = {1}", varIdx.ToString(), filterValue))
                                    Else
                                        sbTop.Append(String.Format("Dim filterVal{0} As {1} = {1}.Parse({2})", varIdx.ToString(), leftOpColumnType, filterValue))
                                    End If
                                    sbTop.Append(vbCrLf + sTab + sTab + sTab)
                                    sb.Append(String.Format("{0} = {1}.Where(Function(r) {2}r.{3}{4}filterVal{5}{6})", filterValueTable, filterValueTable, lambdaPrefix, leftOpColumnName, lambda, varIdx.ToString(), lambdaPostfix))
                                    sb.Append(vbCrLf + sTab + sTab + sTab)
                                Case CodeLanguage.CSharp
                                    If leftOpColumnType = "String" Then
                                        sbTop.Append(String.Format("String filterVal{0} = {1};", varIdx.ToString(), filterValue))
                                    Else
                                        sbTop.Append(String.Format("{0} filterVal{1} = {2}.Parse({3});", leftOpColumnType, varIdx.ToString(), leftOpColumnType, filterValue))
                                    End If
                                    sbTop.Append(vbCrLf + sTab + sTab + sTab)
                                    sb.Append(String.Format("{0} = {1}.Where(r => {2}r.{3}{4}filterVal{5}{6});", filterValueTable, filterValueTable, lambdaPrefix, leftOpColumnName, lambda, varIdx.ToString(), lambdaPostfix))
                                    sb.Append(vbCrLf + sTab + sTab + sTab)
                            End Select
                            varIdx += 1
                        ElseIf joinClause Then
                            ' Only the C# branch emits anything for a join. It declares the right
                            ' table's IQueryable under its alias once, then joins on the left and
                            ' right columns.
                            Select Case codeLang
                                Case CodeLanguage.VB
                                Case CodeLanguage.CSharp
                                    Dim filterValueTableDef As String = String.Format("IQueryable<{0}.{1}> {2} = this.DataSourceContext.{3};", rightOpModelType, rightOpTable, rightOp, rightOpTable)
                                    If Not sbTop.ToString.Contains(filterValueTableDef) Then
                                        sbTop.Append(filterValueTableDef)
                                        sbTop.Append(vbCrLf + sTab + sTab + sTab)
                                    End If
                                    ' The result selector (r, r2) => r keeps the left row, so
                                    ' query's element type is unchanged after the join.
                                    sbJoin.Append(String.Format("query = query.Join({0}, r => r.{1}, r2 => r2.{2}, (r, r2) => r);", rightOp, leftOpColumnName, rightOpColumnName))
                                    sbJoin.Append(vbCrLf + sTab + sTab + sTab)
                            End Select
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                Next
                ' Declarations come first, then every Where call, then every Join call, then the
                ' return statement. Joins are therefore appended after all filters, whatever order
                ' the clauses had.
                result.Append(vbCrLf + sTab + sTab + sTab)
                result.Append(sbTop)
                result.Append(vbCrLf + sTab + sTab + sTab)
                result.Append(sb)
                result.Append(sbJoin)
                result.Append(vbCrLf + sTab + sTab + sTab)
                Select Case codeLang
                    Case CodeLanguage.VB
                        result.Append("Return true")
                        result.Append(vbCrLf)
                    Case CodeLanguage.CSharp
                        result.Append("return true;")
                        result.Append(vbCrLf)
                End Select
                Return result.ToString
            Catch ex As Exception
                ' The original exception, including one rethrown from a clause, is not attached,
                ' so only this message reaches the caller.
                Throw New Exception("Failed to generate the query definition code.")
            End Try
        End Function
#End Region

#Region "Code to identify if file upload control is present in a cbf or not"
        ''' <summary>
        ''' Reports whether the component definition file, given relative to the application
        ''' directory, contains a compositor marked InsideItemTemplate true whose FieldDisplayStyle
        ''' is FileUpload. A Nothing ControlName and an empty ControlName both accept the first such
        ''' compositor. A non-empty ControlName also requires InsideControl to equal it, ignoring
        ''' case and surrounding spaces. A blank file name, a missing application directory or a
        ''' missing file all give False.
        ''' </summary>
        Public Function IsFileUploadControlPresent(ByVal cbfFile As String, ByVal ControlName As String) As Boolean
            If cbfFile Is Nothing OrElse cbfFile.Trim() = "" Then
                Return False
            End If
            Dim appDir As String = SharedUtils.GetApplicationDirectory()
            If appDir Is Nothing OrElse appDir.Trim() = "" Then
                Return False
            End If
            ' Both parts are normalised to backslashes; for example an application directory
            ' "C:/App" and file "Pages/Edit.xml" give "C:\App\Pages\Edit.xml".
            appDir = appDir.Replace("/", "\")
            If (appDir.EndsWith("\") = False) Then
                appDir = appDir + "\"
            End If
            cbfFile = appDir + cbfFile.Replace("/", "\")
            If File.Exists(cbfFile) = False Then
                Return False
            End If

            ' GetCBF is called outside the Try block, so an exception it raises reaches the
            ' caller, while one raised during the compositor scan makes the function return False.
            Dim cdf As ComponentDefinition = GetCBF(cbfFile)
            Try
                Dim isPresent As Boolean = False
                If IsNothing(cdf) = False Then
                    Dim compositor As ComponentAttributeGroup
                    For Each compositor In cdf.GetCompositors("")
                        If compositor.IsAttributePresent("InsideItemTemplate") = True Then
                            ' The attribute text is lowercased and trimmed before the comparison
                            ' with "true", so "True" and " TRUE " both count.
                            Dim insideItemTemplate As String = compositor.GetAttribute("InsideItemTemplate", Nothing).ToLowerInvariant().Trim()
                            If insideItemTemplate = Boolean.TrueString.ToLowerInvariant() Then
                                If compositor.IsAttributePresent("FieldDisplayStyle") = True Then
                                    Dim Attr As String = CStr(compositor.GetAttribute("FieldDisplayStyle", Nothing)).Trim().ToLowerInvariant()
                                    If Attr = "FileUpload".Trim().ToLowerInvariant() Then
                                        If (ControlName IsNot Nothing) Then

                                            'Following code block makes sure
                                            '1. when defining the file upload control for data-entry page, no inside container is specified,
                                            '2. when defining the file upload control for detail master-detail slave page, the container name with is the same as id of the master detail repeating container is specified,
                                            '3. and thus when the code comes from repeater list page, checking for the files is done based on the name of the master detail repeating container
                                            'and when the code comes from data entry page, checking for detail master-detail slave page is done by blank container name, 
                                            'thus not violating any existing implementationand backward compatibility of existing applications
                                            If ControlName = "" Then
                                                'going ahead for data entry and detail master-detail slave pages
                                            ElseIf compositor.IsAttributePresent("InsideControl") = True AndAlso
                                                compositor.GetAttribute("InsideControl", Nothing).ToString().Trim().ToLowerInvariant() = ControlName.Trim().ToLowerInvariant() Then
                                                'going ahead for repeating list page
                                            Else
                                                Continue For
                                            End If

                                            'If ControlName is specified make sure this compositor combination from special group matches.
                                            'This scenario is coming from upload file code block. 
                                            'This space can be used for versioning as well moving forward.
                                            isPresent = True
                                            Return isPresent
                                        Else
                                            'The scenario is coming from style.master. This space can be used for versioning as well moving forward.
                                            isPresent = True
                                            Return isPresent
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' Reached when no compositor qualified, which leaves isPresent False.
                Return isPresent
            Catch ex As Exception
            End Try
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Tells whether a URL used on a page resolves to another page that has its own .xml
        ''' definition. The URL, without its query string, is resolved against the folder of the
        ''' given definition file. It must land inside the application directory and contain a dot.
        ''' For example, definition "Pages\Orders\List.xml" with url "Edit.aspx?id=3" checks for
        ''' "...\Pages\Orders\Edit.xml". Any exception gives False.
        ''' </summary>
        Public Function IsLANRODEXGeneratedPage(ByVal cbfFile As String, ByVal url As String) As Boolean
            Try
                Dim cbfFullFilePath = FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), cbfFile)
                ' If the resolved path has no backslash, LastIndexOf returns -1 and Substring
                ' throws, which the Catch turns into False.
                Dim cbfFullFPath = cbfFullFilePath.Substring(0, cbfFullFilePath.LastIndexOf("\"c))
                Dim _url As String = url
                If _url.Contains("?") Then
                    _url = _url.Substring(0, _url.IndexOf("?"))
                End If
                Dim htmlfilefullpath = FileUtils.GetFullPathFromRelativePath(cbfFullFPath, _url)
                ' The application-directory prefix check makes a URL that climbs out of the
                ' application, such as "../../Other.aspx", give False even when a matching .xml
                ' exists there.
                If htmlfilefullpath.StartsWith(SharedUtils.GetApplicationDirectory() + "\") AndAlso htmlfilefullpath.Contains(".") Then
                    ' The file extension of the full path is replaced by ".xml", e.g.
                    ' "...\Pages\Edit.aspx" becomes "...\Pages\Edit.xml".
                    htmlfilefullpath = Path.ChangeExtension(htmlfilefullpath, ".xml")
                    If File.Exists(htmlfilefullpath) Then
                        Return True
                    End If
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Nothing as input gives an empty string instead of an exception. String.Replace still
        ''' throws when oldVal is Nothing or empty.
        ''' </summary>
        Public Function Replace(ByVal input As String, ByVal oldVal As String, ByVal newVal As String) As String
            If (input Is Nothing) Then
                Return ""
            End If
            Return input.Replace(oldVal, newVal)
        End Function

        ''' <summary>
        ''' Nothing gives an empty string. Lowercasing uses the current culture, unlike the
        ''' invariant comparisons used elsewhere in this class.
        ''' </summary>
        Public Function [ToLower](ByVal input As String) As String
            If (input Is Nothing) Then
                Return ""
            End If
            Return input.ToLower
        End Function

        ''' <summary>
        ''' Decides whether a control gets a generated property. Any non-empty insideCtrl gives
        ''' True, and Nothing compares equal to "" in VB, so it counts as empty. Otherwise every
        ''' control on pageType "Page" gives False, because both paths of that case return False.
        ''' The listed standard Header, Footer, Pagination and Button controls give False, and
        ''' everything else gives True. For example ("Header", "Logo", "") gives False, ("Header",
        ''' "Logo", "Panel1") gives True, and ("Footer", "Logo", "") gives True.
        ''' </summary>
        Public Function ShouldGenerateProperty(ByVal isWebApp As Boolean, ByVal pageType As String, ByVal ctrlName As String, ByVal insideCtrl As String) As Boolean
            If Not insideCtrl = "" Then
                Return True
            End If
            Select Case pageType
                Case "Page"
                    Select Case ctrlName
                        Case "PageTitle"
                            Return False
                    End Select
                    Return False
                Case "Header"
                    Select Case ctrlName
                        Case "SignIn", "Divider0", "Divider1", "Divider2", "Divider3", "LeftImage", "SIOImage", "HeaderSettings", "Logo", "SignInBarPrintButton", "LanguageSelector", "ThemeSelector", "UserStatusLbl"
                            Return False
                    End Select
                Case "Footer"
                    Select Case ctrlName
                        Case "Copyright"
                            Return False
                    End Select
                Case "Pagination"
                    Select Case ctrlName
                        Case "CurrentPage", "TotalPages", "PreviousPage", "PageSizeButton", "NextPage", "LastPage", "FirstPage", "TotalItems"
                            Return False
                    End Select
                Case "Button"
                    Select Case ctrlName
                        Case "Button"
                            Return False
                    End Select
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Exposes the hashtable held in _TabContainerList; getting and setting pass the same
        ''' instance through.
        ''' </summary>
        Private Property TabContainerList() As Hashtable
            Get
                Return _TabContainerList
            End Get
            Set(ByVal value As Hashtable)
                _TabContainerList = value
            End Set
        End Property

        ''' <summary>
        ''' Picks, from a requiredRoles string that may hold tagged sections such as &lt;WUG&gt;,
        ''' &lt;AM&gt;, &lt;PRoles&gt; or &lt;SP&gt;, the text inside the tag that fits the
        ''' configured authentication and role management types. The first occurrence of each tag is
        ''' used, and case matters. When Web.Config cannot be found, the result is an empty string.
        ''' Combinations not handled below fall through and return requiredRoles unchanged.
        ''' </summary>
        Public Shared Function GetMatchingRoles(ByVal requiredRoles As String) As String
            If SharedUtils.GetApplicationPath("", "Web.Config", "") = "" Then
                Return ""
            End If
            Dim configSettings As New WebConfigSettings(False)
            Dim appSetting As AppSettingsItem
            Dim securityType As String = ""
            Dim rolesType As String = ""
            appSetting = configSettings.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
            ' A missing setting is treated as ProprietorySecurity and written back to the config
            ' file. A failure to save is ignored, and the default is still used for this call.
            If appSetting Is Nothing Then
                securityType = "ProprietorySecurity"
                Try
                    configSettings.SetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
                    configSettings.Save(False)
                Catch ex As Exception
                End Try
            Else
                securityType = appSetting.Value
            End If
            appSetting = configSettings.GetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement)
            ' The same defaulting and best-effort write-back applies to the role management
            ' setting, with ProprietoryRoles.
            If appSetting Is Nothing Then
                rolesType = "ProprietoryRoles"
                Try
                    configSettings.SetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement, "ProprietoryRoles")
                    configSettings.Save(False)
                Catch ex As Exception
                End Try
            Else
                rolesType = appSetting.Value
            End If
            Select Case securityType
                Case "ActiveDirectory"
                    Select Case rolesType
                        Case "WindowsUsersGroups"
                            ' Returns the text between the first "<WUG>" and "</WUG>"; for example
                            ' "<WUG>Domain Users</WUG>" gives "Domain Users". A missing opening or
                            ' closing tag gives an empty string.
                            Dim index As Integer = requiredRoles.IndexOf("<WUG>")
                            If index = -1 Then Return ""
                            index = index + "<WUG>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</WUG>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                        Case "AzMan"
                            Dim index As Integer = requiredRoles.IndexOf("<AM>")
                            If index = -1 Then Return ""
                            index = index + "<AM>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</AM>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                        Case "ProprietoryRoles"
                            ' Without a <PRoles> tag, a string with no closing tag at all is taken
                            ' as a plain role list and returned whole. A tagged string returns its
                            ' trimmed text before the first "<", but only when that "<" is at
                            ' index 2 or later. For example "Admin<WUG>X</WUG>" gives "Admin",
                            ' while "A<WUG>X</WUG>" gives "".
                            Dim index As Integer = requiredRoles.IndexOf("<PRoles>")
                            If index = -1 Then
                                If requiredRoles.IndexOf("</") = -1 Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim().IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim().Substring(0, requiredRoles.Trim().IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            index = index + "<PRoles>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</PRoles>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                        Case "None"
                            ' With role management "None" under ActiveDirectory, the Windows group
                            ' section is used, exactly as for WindowsUsersGroups.
                            Dim index As Integer = requiredRoles.IndexOf("<WUG>")
                            If index = -1 Then Return ""
                            index = index + "<WUG>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</WUG>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                    End Select

                ' SharePoint ignores the role management type and always reads the <SP> section.
                Case "SharePoint"
                    Dim index As Integer = requiredRoles.IndexOf("<SP>")
                    If index = -1 Then Return ""
                    index = index + "<SP>".Length
                    Dim index2 As Integer = requiredRoles.IndexOf("</SP>")
                    If index2 = -1 Then Return ""
                    Return requiredRoles.Substring(index, index2 - index)

                Case "ProprietorySecurity", "WindowsSecurity"
                    Select Case rolesType
                        Case "ProprietoryRoles"
                            Dim index As Integer = requiredRoles.IndexOf("<PRoles>")
                            If index = -1 Then
                                If requiredRoles.IndexOf("</") = -1 Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim().IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim().Substring(0, requiredRoles.Trim().IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            index = index + "<PRoles>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</PRoles>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                        Case "None"
                            ' For proprietary or Windows security, "None" role management reads
                            ' the <PRoles> section with the same untagged fallback as
                            ' ProprietoryRoles.
                            Dim index As Integer = requiredRoles.IndexOf("<PRoles>")
                            If index = -1 Then
                                If requiredRoles.IndexOf("</") = -1 Then
                                    Return requiredRoles
                                Else
                                    If requiredRoles.Trim().IndexOf("<") > 1 Then
                                        Return requiredRoles.Trim().Substring(0, requiredRoles.Trim().IndexOf("<"))
                                    Else
                                        Return ""
                                    End If
                                End If
                            End If
                            index = index + "<PRoles>".Length
                            Dim index2 As Integer = requiredRoles.IndexOf("</PRoles>")
                            If index2 = -1 Then Return ""
                            Return requiredRoles.Substring(index, index2 - index)
                    End Select

                ' With authentication "None", no roles are required and the result is empty.
                Case "None"
                    Return ""
            End Select
            Return requiredRoles
        End Function

        ''' <summary>
        ''' Reads the print button option under the fixed web page header toolbar path.
        ''' </summary>
        Public Function ShowPrintButton() As Boolean
            Return AppInfoSettings.Current.GetOptionBoolean("PrintPageButton", "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar", True)
        End Function
        ''' <summary>
        ''' The caller supplies the option root without a trailing slash, and
        ''' "/PageHeader/UpperToolBar" is appended; for example
        ''' "GeneralAppOptions/MobilePageOptions" reads under
        ''' "GeneralAppOptions/MobilePageOptions/PageHeader/UpperToolBar".
        ''' </summary>
        Public Function ShowPrintButton(ByVal gGenAppOptionPath As String) As Boolean
            Return AppInfoSettings.Current.GetOptionBoolean("PrintPageButton", gGenAppOptionPath + "/PageHeader/UpperToolBar", True)
        End Function

        Public Function ShowThemeSelector() As Boolean
            Return AppInfoSettings.Current.GetOptionBoolean("SelectTheme", "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar", True)
        End Function
        Public Function ShowThemeSelector(ByVal gGenAppOptionPath As String) As Boolean
            Return AppInfoSettings.Current.GetOptionBoolean("SelectTheme", gGenAppOptionPath + "/PageHeader/UpperToolBar", True)
        End Function

        ''' <summary>
        ''' Returns the negation of the SetLanguageButton option, so an enabled option means the
        ''' button is not hidden.
        ''' </summary>
        Public Function HideSetLanguageButton() As Boolean
            Return Not AppInfoSettings.Current.GetOptionBoolean("SetLanguageButton", "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar", True)
        End Function
        Public Function HideSetLanguageButton(ByVal gGenAppOptionPath As String) As Boolean
            Return Not AppInfoSettings.Current.GetOptionBoolean("SetLanguageButton", gGenAppOptionPath + "/PageHeader/UpperToolBar", True)
        End Function

        ''' <summary>
        ''' The skip link shows only when the option is on and the Section508 license feature is
        ''' enabled. The non-short-circuit And evaluates the license check even when the option is
        ''' off. This option sits under PageHeader itself, not under UpperToolBar.
        ''' </summary>
        Public Function HideSkipNavigLink() As Boolean
            Dim isSkipNavigEnabled As Boolean = AppInfoSettings.Current.GetOptionBoolean("SkipNavigationLink", "GeneralAppOptions/WebPageOptions/PageHeader", True)
            Return Not (isSkipNavigEnabled And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508))
        End Function
        ''' <summary>
        ''' Same test as above, with the option read under the caller's root followed by
        ''' "/PageHeader".
        ''' </summary>
        Public Function HideSkipNavigLink(ByVal gGenAppOptionPath As String) As Boolean
            Dim isSkipNavigEnabled As Boolean = AppInfoSettings.Current.GetOptionBoolean("SkipNavigationLink", gGenAppOptionPath + "/PageHeader", True)
            Return Not (isSkipNavigEnabled And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508))
        End Function
        Private Function GetDeviceSize(ByVal masterLayout As String) As DeviceSizeEnum
            Return PageUtils.GetMasterPageDeviceSize(masterLayout, False)
        End Function

        ''' <summary>
        ''' A master layout counts as mobile only when its device size is Small; the lookup is the
        ''' same call that GetDeviceSize wraps.
        ''' </summary>
        Public Function IsMobile(ByVal masterLayout As String) As Boolean
            Dim deviceSite As DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(masterLayout, False)
            Return deviceSite = DeviceSizeEnum.Small

        End Function

        Public Function IsModernFamily() As Boolean
            Return SharedUtils.IsModernFamily
        End Function


        Public Function DoFieldLabelsGoInRepeater() As Boolean
            Return SharedUtils.DoFieldLabelsGoInRepeater()
        End Function

        ''' <summary>
        ''' A device size of "Small", in any letter case, reads the mobile page options path, and
        ''' any other value reads the web page options path. A Nothing deviceSize throws on Equals.
        ''' </summary>
        Public Function ShowSignInStatus(ByVal deviceSize As String) As Boolean
            If (deviceSize.Equals("Small", System.StringComparison.InvariantCultureIgnoreCase)) Then
                Return AppInfoSettings.Current.GetOptionBoolean("ShowSignInStatus", "GeneralAppOptions/MobilePageOptions/PageHeader/UpperToolBar", True)
            Else
                Return AppInfoSettings.Current.GetOptionBoolean("ShowSignInStatus", "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar", True)
            End If
        End Function
        ''' <summary>
        ''' This overload ignores deviceSize and reads only under the caller's option root.
        ''' </summary>
        Public Function ShowSignInStatus(ByVal deviceSize As String, ByVal gGenAppOptionPath As String) As Boolean
            Return AppInfoSettings.Current.GetOptionBoolean("ShowSignInStatus", gGenAppOptionPath + "/PageHeader/UpperToolBar", True)
        End Function

        ''' <summary>
        ''' Returns the SignInButton option value read under the fixed web page header toolbar path.
        ''' </summary>
        Public Function ShowSignInButton() As Boolean
            If AppInfoSettings.Current.GetOptionBoolean("SignInButton", "GeneralAppOptions/WebPageOptions/PageHeader/UpperToolBar", True) Then
                Return True
            End If
            Return False
        End Function
        Public Function ShowSignInButton(ByVal gGenAppOptionPath As String) As Boolean
            If AppInfoSettings.Current.GetOptionBoolean("SignInButton", gGenAppOptionPath + "/PageHeader/UpperToolBar", True) Then
                Return True
            End If
            Return False
        End Function

    End Class
End Namespace
#End Region
