' Supplies the lookups that code-generation templates call by table and column name. Most methods
' fetch the currently linked XmlTableDefinition from SchemaMgr, find the column with
' GetColumnByAnyName and return one flag, name or setting. Several return ready-to-paste C# text
' instead, such as ReportEnum.Align members or a BaseColumn array expression, and one returns an
' XPath node iterator for a template to loop over. Failure handling differs by method: the
' query-string path, not-null, label-text, primary-key and property-name lookups swallow errors
' and return an empty or False result. The type checks and the width, justification and UI-name
' methods throw a new Exception naming the table and column, and the two methods with no Try let
' errors through unchanged.
Imports System.Reflection
Imports GalvaVik.Data
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer.CodeGenerator
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Partial Public Class XSLTCodeGenFunctions

        Dim canGenerateStoredProcedureList As New Hashtable(5)
        Dim cannotGenerateStoredProcedureList As New Hashtable(5)
        Private _TabContainerList As Hashtable = Nothing
        Private hasBeenUsedHT As New Hashtable
        Private _ProcessedControlsCache As Hashtable
        Private _CollectedControlsCache As Hashtable

        ''' <summary>
        ''' Gives each instance its own empty caches: hashtables with initial capacities 100, 10 and
        ''' 100 and a load factor of 0.75.
        ''' </summary>
        Public Sub New()
            ProcessedControlsCache = New Hashtable(100, 0.75F)
            CollectedControlsCache = New Hashtable(10, 0.75F)
            TabContainerList = New Hashtable(100, 0.75F)
        End Sub

        ''' <summary>
        ''' Picks the table a query-string path is built from. A non-empty populateFrom wins;
        ''' otherwise the column's own table is used, or the table that the column's explicit in-use
        ''' foreign key points to. For example, an Orders column with such a key takes its path from
        ''' the referenced table, while one with no key takes it from Orders itself.
        ''' </summary>
        Public Function GetQSPath(ByVal tableName As String, ByVal columnName As String, ByVal populateFrom As String) As String
            ' An empty table name returns an empty path before any schema lookup is made.
            If tableName = "" Then
                Return ""
            End If
            Try
                Dim pupulatedTable As String = populateFrom
                If pupulatedTable = "" Then
                    Dim tdef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    ' If the table or the column cannot be found, pupulatedTable stays empty, and
                    ' that empty name is still passed to GetQSPathFromTableUniqueName.
                    If Not tdef Is Nothing Then
                        Dim cdef As ColumnDefinition = tdef.GetColumnByAnyName(columnName)
                        If Not cdef Is Nothing Then
                            ' Only explicit foreign keys count here. When at least one is in use,
                            ' the column's ForeignKeyTable replaces the table whose name is
                            ' returned.
                            If cdef.GetInUsedFKs(GalvaVik.Designer.SchemaManagement.Common.SchemaMgr, False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                                tdef = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(cdef.ForeignKeyTable)
                            End If
                            ' After the branch above, tdef is the referenced table when a foreign
                            ' key applied, and otherwise still the column's own table.
                            pupulatedTable = tdef.TableName
                        End If
                    End If
                End If

                ' Return the QSTable
                Return TableNamingManager.GetQSPathFromTableUniqueName(pupulatedTable)
            Catch ex As Exception
                ' Any failure yields an empty path rather than an error. This includes a foreign
                ' key table that cannot be found, whose TableName is then read on Nothing.
                Return ""
            End Try
        End Function

        Public Function GetColumnNotNull(ByVal tableName As String, ByVal columnName As String) As Boolean
            ' Missing names, an unknown table and an unknown column all report False, since the
            ' Nothing dereference below is caught. A caller therefore cannot tell a nullable
            ' column from one that was not found.
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return False
            End If
            Try
                Dim tdef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim cdef As ColumnDefinition = tdef.GetColumnByAnyName(columnName)
                Return cdef.NotNull
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetColumnWidth(ByVal TableName As String, ByVal FieldName As String) As Integer

            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Dim columnWidth As Single = AppWizardUtils.GetColumnWidth(tableDef, FieldName, GalvaVik.Designer.SchemaManagement.Common.SchemaMgr)
                ' Limit max column size for printing
                If columnWidth <= 15 Then
                    columnWidth = 15
                ElseIf columnWidth <= 20 Then
                    columnWidth *= 1
                ElseIf columnWidth <= 30 Then
                    columnWidth *= 0.8F
                ElseIf columnWidth <= 40 Then
                    columnWidth *= 0.7F
                ElseIf columnWidth <= 50 Then
                    columnWidth *= 0.6F
                Else
                    columnWidth = 30
                End If

                ' CInt rounds to the nearest whole number, so a tier result with a fraction, such
                ' as 33 * 0.7 = 23.1, is returned as 23.
                Return CInt(columnWidth)
            Catch ex As Exception
                ' Any lookup or width failure is replaced by a new Exception that carries only the
                ' table and field names.
                Throw New Exception("Failed to get the Justification for " & TableName & "." & FieldName & ".")
            End Try
        End Function

        ''' <summary>
        ''' The columns of the table that have a visible width (ColumnDefinition.GetDefaultVisibleWidth: the Text box
        ''' columns set on the Databases view, or the width its length gives), as Column nodes with the column's Name and
        ''' Width, for a template to walk.
        ''' </summary>
        Public Function GetColumnVisibleWidths(ByVal tableName As String) As System.Xml.XPath.XPathNodeIterator
            ' The result is held in an in-memory document with a single Columns root, because the
            ' XPathNodeIterator is produced by a navigator over that XML.
            Dim widths As New System.Xml.XmlDocument()
            widths.AppendChild(widths.CreateElement("Columns"))
            ' This method has no Try, so a failed table lookup reaches the caller unchanged.
            For Each col As ColumnDefinition In GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName).GetColumns()
                Dim width As String = ColumnDefinition.GetDefaultVisibleWidth(tableName, col.DisplayName)
                ' Columns with no visible width are left out, so a table with none of them yields
                ' an empty iterator.
                If width Is Nothing Then Continue For
                Dim column As System.Xml.XmlElement = widths.CreateElement("Column")
                column.SetAttribute("Name", col.DisplayName)
                column.SetAttribute("Width", width)
                widths.DocumentElement.AppendChild(column)
            Next
            Return widths.CreateNavigator().Select("/Columns/Column")
        End Function

        ''' <summary>
        ''' The columns of the table the built pages show (those AppWizardUtils.ShouldExcludeFromUI keeps, Exclude from page),
        ''' in its order: C# for an array of them, each found in the table access class given.
        ''' </summary>
        Public Function GetColumnsShown(ByVal tableName As String, ByVal tableClass As String) As String
            ' For example, tableClass OrdersTable with shown columns A and B gives new
            ' BaseClasses.Data.BaseColumn[] {
            ' OrdersTable.Instance.TableDefinition.ColumnList.GetByAnyName(@"A"),
            ' OrdersTable.Instance.TableDefinition.ColumnList.GetByAnyName(@"B") }. With no shown
            ' columns it gives an empty array initializer.
            Dim shown As New List(Of String)
            For Each col As ColumnDefinition In GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName).GetColumns()
                ' Each UniqueName is placed inside a C# verbatim string literal, which is why the
                ' emitted text puts @ before the opening quote.
                If Not AppWizardUtils.ShouldExcludeFromUI(col) Then shown.Add(tableClass & ".Instance.TableDefinition.ColumnList.GetByAnyName(@""" & col.UniqueName & """)")
            Next
            Return "new BaseClasses.Data.BaseColumn[] { " & String.Join(", ", shown) & " }"
        End Function

        ''' <summary>
        ''' Returns C# source text rather than a value: the column's justification mapped onto a
        ''' ReportEnum.Align member.
        ''' </summary>
        Public Function GetJustification(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Select Case AppWizardUtils.GetJustification(tableDef, columnName, GalvaVik.Designer.SchemaManagement.Common.SchemaMgr)
                    Case TableProperties.JustificationChoices.Left
                        Return "ReportEnum.Align.Left"
                    Case TableProperties.JustificationChoices.Center
                        Return "ReportEnum.Align.Center"
                    Case TableProperties.JustificationChoices.Right
                        Return "ReportEnum.Align.Right"
                End Select
            Catch ex As Exception
                ' A lookup failure becomes a new Exception naming the table and column; it never
                ' reaches the Left default below.
                Throw New Exception("Failed to get the Justification for " & tableName & "." & columnName & ".")
            End Try
            ' A justification value outside the three handled cases falls out of the Select and
            ' gets Left.
            Return "ReportEnum.Align.Left"
        End Function
        ''' <summary>
        ''' Uses the same mapping as GetJustification but emits Alignment member names; an unmatched
        ''' value also defaults to Left.
        ''' </summary>
        Public Function GetJustificationForWord(ByVal tableName As String, ByVal columnName As String) As String
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Select Case AppWizardUtils.GetJustification(tableDef, columnName, GalvaVik.Designer.SchemaManagement.Common.SchemaMgr)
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
        ''' With RemoveEqual set, the label becomes C# text. A value starting with = is treated as
        ''' an expression and returned without the =, and anything else is wrapped in double quotes
        ''' as a string literal. For example, "= GetTitle()" gives GetTitle(), and "Name" gives
        ''' "Name" including the quotes. With RemoveEqual False, the raw DefaultUiName is returned.
        ''' </summary>
        Public Function GetDefaultUiName(ByVal TableName As String, ByVal FieldName As String, Optional ByVal RemoveEqual As Boolean = True) As String
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(FieldName)
                If RemoveEqual Then
                    If columnDef.DefaultUiName.Trim.StartsWith("=") Then
                        ' TrimStart removes every leading = and space, so leading spaces and a run
                        ' such as "== x" also reduce to x.
                        Return columnDef.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim
                    Else
                        Return """" & columnDef.DefaultUiName & """"
                    End If
                Else
                    Return columnDef.DefaultUiName
                End If
            Catch ex As Exception
                Throw New Exception("Failed to get the column name for " & TableName & "." & FieldName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Returns the column's ApplyLabelText flag; a missing table or column becomes a new
        ''' Exception naming both.
        ''' </summary>
        Public Function IsApplyLabelText(ByVal TableName As String, ByVal FieldName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(FieldName)
                If columnDef.ApplyLabelText Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Throw New Exception("Failed to get the column name for " & TableName & "." & FieldName & ".")
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when both names are given, the column has ApplyLabelText set, and its
        ''' raw DefaultUiName, fetched with RemoveEqual False, starts with = after trimming, meaning
        ''' the label is an expression.
        ''' </summary>
        Public Function IsLabelTextDefined(ByVal TableName As String, ByVal FieldName As String) As Boolean
            Try
                If Not String.IsNullOrEmpty(TableName) And Not String.IsNullOrEmpty(FieldName) Then
                    If (IsApplyLabelText(TableName, FieldName)) Then
                        Dim defaultLabelValue = GetDefaultUiName(TableName, FieldName, False)
                        If defaultLabelValue.Trim.StartsWith("=") Then
                            If BaseClasses.Utils.StringUtils.InvariantEquals(defaultLabelValue, "", False) Then
                                Return False
                            End If
                            Return True
                        End If
                        Return False
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Exceptions thrown by IsApplyLabelText or GetDefaultUiName are swallowed here and
                ' reported as False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' text must not be Nothing, because .Length is read first. Empty text and text starting
        ''' with the %LANRODEX_DEFAULT% marker both count as not specified.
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
        ''' Finds the column by internal name and uses that BaseColumn object as the key into the
        ''' identifier table built by NamingPolicy.GetColumnIdentifiers. A column with no entry
        ''' gives Nothing, and any exception gives an empty string.
        ''' </summary>
        Public Function GetColumnPropName(ByVal tableDefinition As BaseClasses.Data.TableDefinition, ByVal fieldName As String) As String
            Try
                Dim tabDl As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim m_columns As Hashtable = NamingPolicy.GetColumnIdentifiers(tableDefinition)
                Dim currentColDef As BaseClasses.Data.BaseColumn = tableDefinition.ColumnList.GetByInternalName(fieldName)
                Return CType(m_columns(currentColDef), String)

            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads the GenerateOrderSort option under NewPageOptions/PageCommonOptions, treats a
        ''' missing setting as True, and returns the value unchanged.
        ''' </summary>
        Public Function GenOrderSort() As Boolean
            Dim generateSort As Boolean = AppInfoSettings.Current.GetOptionBoolean("GenerateOrderSort", "NewPageOptions/PageCommonOptions", True)
            If generateSort = False Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Qualifies the column with its alias when one is given: ("o", "Id") gives o.Id, while a
        ''' Nothing or empty alias returns Id unchanged.
        ''' </summary>
        Public Function GetColumnUniqueName(ByVal columnTableAliasName As String, ByVal columnName As String) As String
            If IsNothing(columnTableAliasName) = False AndAlso columnTableAliasName.Length > 0 Then
                Return columnTableAliasName & "." & columnName
            End If
            Return columnName
        End Function
        ''' <summary>
        ''' An empty name, or any failure during the lookup such as an unknown table, reports False.
        ''' </summary>
        Public Function HasPrimaryKey(ByVal TableName As String) As Boolean
            If String.IsNullOrEmpty(TableName) Then
                Return False
            End If
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
                Return tableDef.HasPrimayKey
            Catch ex As Exception
                Return False
            End Try
        End Function
        Private Shared cachedColCodeName As New Hashtable

        ''' <summary>
        ''' Both name helpers pass straight through to NamingPolicy, so templates can reach them
        ''' through this object.
        ''' </summary>
        Public Function GetTableAccessClassName(ByVal TableName As String) As String
            Return NamingPolicy.GetTableAccessClassName(TableName)
        End Function
        Public Function GetClassName(ByVal TableName As String) As String
            Return NamingPolicy.GetClassName(TableName)
        End Function


        ''' <summary>
        ''' Like the Is...Column checks that follow, this looks up the column and reports one of its
        ''' settings, wrapping any failure in a new Exception that names the table and column.
        ''' </summary>
        Public Function IsComputedInDataBase(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.ComputedInDataBase
            Catch ex As Exception
                Throw New Exception("Failed to get the ComputedInDataBase flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsBinaryColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                ' The semantic type checks compare the column's Type text against one type name,
                ' so a column of a different type returns False rather than failing.
                Return columnDef.Type = "Binary"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsBinaryColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsCountriesColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Country"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCountriesColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsStateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "USA State"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsStateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsPercentageColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Percentage"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsPercentageColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsCurrencyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Currency"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCurrencyColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsCreditCardColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Credit Card Number"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsCreditCardColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsNumberColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                ' Latitude and Longitude columns also count as numbers.
                Return columnDef.Type = "Number" OrElse columnDef.Type = "Latitude" OrElse columnDef.Type = "Longitude"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsNumberColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        ''' <summary>
        ''' Returns True only when the column's Type is Password and the caller passes textmode
        ''' "Password". With the default "Multiline", this always returns False.
        ''' </summary>
        Public Function IsPasswordColumn(ByVal tableName As String, ByVal columnName As String, Optional ByVal textmode As String = "Multiline") As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                If columnDef.Type = "Password" AndAlso textmode = "Password" Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Throw New Exception("Failed to get the IsPasswordColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsUrlColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Web Url"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsUrlColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsDateColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return columnDef.Type = "Date"
            Catch ex As Exception
                Throw New Exception("Failed to get the IsDateColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function

        Public Function IsByteColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                ' Unlike the checks above, this tests the underlying DatabaseType. The value is
                ' upper-cased, so BYTE and TINYINT match in any letter case.
                Return (BaseClasses.Utils.StringUtils.InvariantUCase(columnDef.DatabaseType) = "BYTE") Or (BaseClasses.Utils.StringUtils.InvariantUCase(columnDef.DatabaseType) = "TINYINT")
            Catch ex As Exception
                Throw New Exception("Failed to get the IsByteColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsStringColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim result As Boolean = False
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                ' Ten semantic types count as strings; any other Type leaves result False.
                If columnDef.Type = "Country" Or _
                        columnDef.Type = "Credit Card Number" Or _
                        columnDef.Type = "Email" Or _
                        columnDef.Type = "Password" Or _
                        columnDef.Type = "String" Or _
                        columnDef.Type = "Very Large String" Or _
                        columnDef.Type = "USA Phone Number" Or _
                        columnDef.Type = "USA State" Or _
                        columnDef.Type = "USA Zip Code" Or _
                        columnDef.Type = "Web Url" Then
                    result = True
                End If


            Catch ex As Exception
                Throw New Exception("Failed to get the IsStringColumn flag for " & tableName & "." & columnName & ".")
            End Try
            Return result
        End Function
        Public Function IsEmailColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim result As Boolean = False
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return (columnDef.Type = "Email")
            Catch ex As Exception
                Throw New Exception("Failed to get the IsEmailColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsUsaZipCodeColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim result As Boolean = False
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return (columnDef.Type = "USA Zip Code")
            Catch ex As Exception
                Throw New Exception("Failed to get the IsUrlColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsCountryColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim result As Boolean = False
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return (columnDef.Type = "Country")
            Catch ex As Exception
                Throw New Exception("Failed to get the IsUrlColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        Public Function IsUsaPhoneNumberColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim result As Boolean = False
            Try
                Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                Return (columnDef.Type = "USA Phone Number")
            Catch ex As Exception
                Throw New Exception("Failed to get the IsUrlColumn flag for " & tableName & "." & columnName & ".")
            End Try
        End Function
        ''' <summary>
        ''' Accepts a date format made only of d, m, y and / in any letter case, provided it
        ''' contains at least one /. A missing or empty format is accepted. For example, MM/dd/yyyy
        ''' passes, MMddyyyy fails for lack of a separator, and dd-MM-yyyy fails at the first -.
        ''' </summary>
        Public Function IsValidDateFormat(ByVal fx As String) As Boolean
            If IsNothing(fx) OrElse fx = "" Then
                Return True
            End If
            Dim hasSeparator As Boolean = False
            ' Date formatting strings
            ' d (day), m (month), y (year), /.
            Dim dateFmtChars As Char() = fx.ToCharArray()
            Dim dateParts As String = "/mdy"
            Dim index As Integer

            For i As Integer = 0 To fx.Length - 1
                ' index is the position in "/mdy", so 0 means the separator and -1 means any other
                ' character. The order and number of parts are not checked, so a lone / also
                ' passes.
                index = dateParts.IndexOf(Char.ToLower(dateFmtChars(i)))

                ' Invalid character
                If index < 0 Then
                    Return False
                End If

                ' A separator is required
                If index = 0 Then
                    hasSeparator = True
                End If
            Next

            Return hasSeparator
        End Function


    End Class
End Namespace
