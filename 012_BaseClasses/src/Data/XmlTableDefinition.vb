' Wraps an XML table definition document. The constructor parses the document, or creates one, and
' guarantees a root and a set of core child elements. Table-level settings are read from the
' root's children and attributes. Column settings live in numbered Column elements under
' ColumnDefinition. Form posts enter through UpdateXML: ExtractName splits keys such as
' columnFormat12 into an element name and a column number, and CreateOrUpdateColumn writes the
' value. InitializeTableDefinition turns the document into a TableDefinition, and it looks in a
' Hashtable shared by all instances before it creates any foreign table instance.
Imports System
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Diagnostics
Imports System.Reflection
Imports System.Xml
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Web.UI.WebControls

Namespace Data
<CLSCompliant(False)> _
Public Class XmlTableDefinition
    ''' <summary>
    ''' The document that every getter and setter reads and writes. The fields root,
    ''' columnDefinition and queryDefinition point to elements inside it, not copies, so changes
    ''' made through them appear in GetXML and SaveToFile.
    ''' </summary>
    Private doc As XmlDocument = New XmlDocument
    Private root As XmlElement
    Private columnDefinition As XmlElement
    ''' <summary>
    ''' Nothing when the loaded definition has no QueryDefinition element, because the constructor
    ''' never creates one.
    ''' </summary>
    Private queryDefinition As XmlElement

    ''' <summary>
    ''' Names of root child elements for the permission flags and the user and role field settings.
    ''' The flag getters treat only the exact text Y as true.
    ''' </summary>
    Public Const _CAN_CREATE_RECORDS As String = "canCreateRecords"
    Public Const _CAN_EDIT_RECORDS As String = "canEditRecords"
    Public Const _CAN_DELETE_RECORDS As String = "canDeleteRecords"
    Public Const _CAN_VIEW_RECORDS As String = "canViewRecords"
    Public Const _IS_USER_TABLE As String = "IsUserTable"
    Public Const _USER_ID_FIELD As String = "UserUserIDField"
    Public Const _USER_EMAIL_FIELD As String = "UserEmailField"
    Public Const _USER_NAME_FIELD As String = "UserUserNameField"
    Public Const _USER_PASSWORD_FIELD As String = "UserPassword"
    Public Const _IS_ROLE_TABLE As String = "IsRoleTable"
    Public Const _ROLE_USER_ID_FIELD As String = "RoleUserID"
    Public Const _ROLE_ROLE_ID As String = "RoleRoleID"
    ''' <summary>
    ''' Used as a root attribute name by GetXMLVersion and as a child element name by
    ''' CreateDefinitionHiddenForm. That child element is the same one _VERSION names.
    ''' </summary>
    Public Const _XMLVersion As String = "Version"

    ''' <summary>
    ''' Shared by every instance in the process and keyed by table class name or foreign table name.
    ''' InitializeTableDefinition adds entries, and GetForeignTableDefinition reads them before
    ''' creating a new table instance.
    ''' </summary>
    Shared _ForeignTableDefinitionCache As Hashtable = New Hashtable(10)

    ''' <summary>
    ''' A Nothing or empty string leaves the document empty, so a fresh TableDefinition root is
    ''' built. Malformed XML makes LoadXml throw out of the constructor.
    ''' </summary>
    Public Sub New(ByVal definitionStr As String)
        ' With no resolver, LoadXml does not fetch external DTDs or external entities referenced
        ' by the input.
        doc.XmlResolver = Nothing
        If Not IsNothing(definitionStr) AndAlso definitionStr <> "" Then
            doc.LoadXml(definitionStr)
        End If

        ' Two root names are accepted, XMLDefinition first and TableDefinition second. A new
        ' document always gets a TableDefinition root.
        root = CType(doc.SelectSingleNode("./XMLDefinition"), XmlElement)
        If IsNothing(root) Then
            root = CType(doc.SelectSingleNode("./" & _TABLE_DEFINITION), XmlElement)
        End If

        If IsNothing(root) Then
            root = doc.CreateElement(_TABLE_DEFINITION)
            doc.AppendChild(root)
        End If

        ' root(name) returns the first child element with that name, or Nothing if there is none;
        ' each IsNothing check below relies on this.
        columnDefinition = root(_COLUMN_DEFINITION)

        If IsNothing(columnDefinition) Then
            columnDefinition = doc.CreateElement(_COLUMN_DEFINITION)
            root.AppendChild(columnDefinition)
        End If

        queryDefinition = root(_QUERY_DEFINITION)

        ' These elements are guaranteed so that GetApplicationId, GetOwner, GetTableName,
        ' GetTableCodeName, GetTableAliasName, GetVersion and the matching setters can dereference
        ' them safely. Other root children, such as ConnectionName, AppShortName or the permission
        ' flags, are not created here.
        If IsNothing(root(_APPLICATION_ID)) Then
            root.AppendChild(doc.CreateElement(_APPLICATION_ID))
        End If

        If IsNothing(root(_OWNER)) Then
            root.AppendChild(doc.CreateElement(_OWNER))
        End If

        If IsNothing(root(_TABLE_NAME)) Then
            root.AppendChild(doc.CreateElement(_TABLE_NAME))
        End If

        If IsNothing(root(_TABLE_CODE_NAME)) Then
            root.AppendChild(doc.CreateElement(_TABLE_CODE_NAME))
        End If

        If IsNothing(root(_TABLE_ALIAS_NAME)) Then
            root.AppendChild(doc.CreateElement(_TABLE_ALIAS_NAME))
        End If

        If IsNothing(root(_VERSION)) Then
            root.AppendChild(doc.CreateElement(_VERSION))
        End If

    End Sub

    ''' <summary>
    ''' Populate/Update the XML definition with the form map.
    ''' </summary>
    Public Sub UpdateXML(ByVal form As NameValueCollection, ByVal applicationId As String)

        ' Table-level values come from the fixed form keys tableName and version. A missing or
        ' empty form value leaves the existing element text unchanged, because CreateOrUpdateNode
        ' writes only non-empty text.
        Dim name As String = ""
        Dim key As String = ""
        Dim count As Integer

        ' Application ID
        CreateOrUpdateNode(root, _APPLICATION_ID, applicationId)

        ' Table Name
        CreateOrUpdateNode(root, _TABLE_NAME, form("tableName"))

        ' Version
        CreateOrUpdateNode(root, _VERSION, form("version"))

        ' Column Definitions
        CreateOrUpdateNode(root, _COLUMN_DEFINITION, Nothing)

        ' Every form key is passed to CreateOrUpdateColumn, and keys that ExtractName cannot split
        ' get count -1, which that method ignores. For example, key columnFormat12 with value abc
        ' writes a columnFormat element holding abc into the Column whose ColumnNum is 12,
        ' creating that Column if needed.
        For Each key In form.Keys
            CreateOrUpdateColumn(key, form(key))
            ExtractName(key, name, count)
        Next
    End Sub

    ''' <summary>
    ''' returns the XML definition in string
    ''' </summary>
    ''' <returns>XML definition</returns>
    Public Function GetXML() As String

        ' Returns the whole document serialized as text. CreateNewXML returns the same form.
        Return doc.InnerXml()
    End Function

    ''' <summary>
    ''' Returns the live ColumnDefinition element, so callers that add or remove its children change
    ''' this definition directly.
    ''' </summary>
    Public Function GetXMLColumnDefinition() As XmlElement

        Return columnDefinition

    End Function

    ''' <summary>
    ''' May return Nothing, since the constructor does not create a QueryDefinition element.
    ''' </summary>
    Public Function GetXMLQueryDefinition() As XmlElement

        Return queryDefinition

    End Function

    Public Sub SaveToFile(ByVal filename As String)

        ' XmlDocument.Save replaces any existing file at that path.
        doc.Save(filename)
    End Sub

    Public Function GetApplicationId() As String

        Return root(_APPLICATION_ID).InnerText
    End Function

    Public Function GetAppShortName() As String

        ' AppShortName is not created by the constructor. If the loaded XML lacks it, this
        ' dereference throws, and so does GetTableStoredProcPrefix when it builds a default
        ' prefix.
        Return root(_APP_SHORT_NAME).InnerText
    End Function

    Public Function GetConCurrencyMethod() As String

        ' An explicit ConcurrencyMethod element wins, even when empty. Otherwise, editable tables
        ' default to BinaryChecksum except on Oracle, while read-only or Oracle tables get
        ' Nothing, which InitializeTableDefinition treats as no checksum. GetCanEditRecords throws
        ' if canEditRecords is absent.
        If Not IsNothing(root(_CONCURRENCY_METHOD)) Then
            Return root(_CONCURRENCY_METHOD).InnerText()
        Else
            If Me.GetCanEditRecords Then
                If Me.GetServerType = DatabaseConnection.ServerType.ORACLE Then
                    Return Nothing
                Else
                    Return "BinaryChecksum"
                End If
            Else
                Return Nothing
            End If
        End If
    End Function

    Public Function GetPagingMethod() As String

        ' Falls back to Somersault only when the element is absent. An empty element returns an
        ' empty string instead.
        If Not IsNothing(root(_PAGE_METHOD)) Then
            Return root(_PAGE_METHOD).InnerText()
        Else
            Return "Somersault"
        End If
    End Function

    Public Function GetInUse() As Boolean

        ' Only the exact text N marks the table as not in use. A missing element or any other text
        ' counts as in use.
        If IsNothing(root(_INUSED)) OrElse root(_INUSED).InnerText <> "N" Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function GetOwner() As String

        Return root(_OWNER).InnerText
    End Function

    ''' <summary>
    ''' Overridable, so a subclass can change how the table name is produced. GetTableCodeName and
    ''' GetTableAliasName call this method to build their fallbacks.
    ''' </summary>
    Public Overridable Function GetTableName() As String

        Return root(_TABLE_NAME).InnerText
    End Function


    ''' <summary>
    ''' Hook used by InitializeTableDefinition to map each foreign table name and alias. The base
    ''' version returns tableName unchanged and ignores the connection and schema.
    ''' </summary>
    Public Overridable Function GetTableName(connectionName As String, schemaName As String, tableName As String) As String
        Return tableName
    End Function

    Public Function GetTableCodeName() As String

        ' InnerText of an existing element is never Nothing, so the fallback runs when the element
        ' is empty. Example: table name Order Details with no code name gives Order_Details.
        Dim retval As String = root(_TABLE_CODE_NAME).InnerText

        If IsNothing(retval) OrElse retval.Length = 0 Then
            retval = GetTableName.Replace(" ", "_")
        End If

        Return retval
    End Function


    Public Function GetTableAliasName() As String

        ' Same fallback as the code name, plus a trailing underscore: Order Details becomes
        ' Order_Details_.
        Dim retval As String = root(_TABLE_ALIAS_NAME).InnerText

        If IsNothing(retval) OrElse retval.Length = 0 Then
            retval = GetTableName.Replace(" ", "_") + "_"
        End If

        Return retval

    End Function

    Public Function GetTableStoredProcPrefix() As String

        Dim storedProcPrefix As String = Nothing
        ' TableStoredProcPrefix is optional. When it is absent or empty, the prefix is built from
        ' the server type of the configured connection.
        If Not IsNothing(root(_TABLE_STORED_PROC_PREFIX)) Then
            storedProcPrefix = root(_TABLE_STORED_PROC_PREFIX).InnerText()
        End If

        If IsNothing(storedProcPrefix) OrElse storedProcPrefix.Length = 0 Then
            Dim connectionName As String = GetConnectionName()
            ' Without a ConnectionName element the result stays Nothing. Example: AppShortName App
            ' and code name Orders give pAppOrders on SQL Server, on Azure and on any other
            ' non-Oracle server, and AppOrders on Oracle.
            If Not IsNothing(connectionName) Then
                Dim serverType As DatabaseConnection.ServerType = ApplicationSettings.Current.GetServerType(connectionName)

                Select Case serverType
                    Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE

                        storedProcPrefix = "p" + GetAppShortName() + GetTableCodeName()

                    Case DatabaseConnection.ServerType.ORACLE

                        storedProcPrefix = GetAppShortName() + GetTableCodeName()

                    Case Else

                        storedProcPrefix = "p" + GetAppShortName() + GetTableCodeName()

                End Select
            End If
        End If

        Return storedProcPrefix
    End Function

    Public Function GetServerType() As DatabaseConnection.ServerType

        ' Returns UNKNOWN only when no ConnectionName element exists. An existing but empty name
        ' is still passed to ApplicationSettings.
        Dim connectionName As String = GetConnectionName()
        If Not IsNothing(connectionName) Then
            Return ApplicationSettings.Current.GetServerType(connectionName)
        Else
            Return DatabaseConnection.ServerType.UNKNOWN
        End If

    End Function

    Public Function GetColumnNum() As String

        ' Counts every child node of ColumnDefinition, so comment nodes kept from the loaded XML
        ' are counted along with Column elements.
        Return CStr(columnDefinition.ChildNodes.Count)
    End Function

    Public Function GetVersion() As String

        Return root(_VERSION).InnerText
    End Function


    Public Function GetConnectionName() As String
        ' ConnectionName is optional. Returning Nothing here lets GetServerType and
        ' GetTableStoredProcPrefix choose their fallbacks.
        If IsNothing(root(_CONNECTION_NAME)) Then
            Return Nothing
        End If
        Return root(_CONNECTION_NAME).InnerText
    End Function

    ''' <summary>
    ''' The User and UserView table types count as user tables; every other type does not.
    ''' </summary>
    Public Shared Function IsUserType(ByVal type As TableDefinition.TableTypes) As Boolean
        Select Case type
            Case TableDefinition.TableTypes.User, TableDefinition.TableTypes.UserView
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsUserType(ByVal type As String) As Boolean
        ' Any failure converting the text to a table type is caught and reported as False.
        Try
            Return IsUserType(TableDefinition.ToTableType(type))
        Catch
        End Try
        Return False
    End Function

    Public Function GetCanCreateRecords() As Boolean

        ' The four permission getters need their element to be present, because the constructor
        ' does not create these elements. Only the exact text Y counts as true.
        Return root(_CAN_CREATE_RECORDS).InnerText = "Y"
    End Function

    Public Function GetCanDeleteRecords() As Boolean

        Return root(_CAN_DELETE_RECORDS).InnerText = "Y"
    End Function

    Public Function GetCanEditRecords() As Boolean

        Return root(_CAN_EDIT_RECORDS).InnerText = "Y"
    End Function

    Public Function GetCanViewRecords() As Boolean

        Return root(_CAN_VIEW_RECORDS).InnerText = "Y"
    End Function

    Public Function GetIsUserTable() As Boolean

        ' The user and role getters from here on tolerate a missing element, returning False or an
        ' empty string, and they trim field names read from the XML.
        If root(_IS_USER_TABLE) Is Nothing Then
            Return False
        Else
            Return root(_IS_USER_TABLE).InnerText = "Y"
        End If
    End Function

    Public Function GetUserUserIDField() As String

        If root(_USER_ID_FIELD) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_USER_ID_FIELD).InnerText)
        End If
    End Function

    Public Function GetUserEmailField() As String

        If root(_USER_EMAIL_FIELD) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_USER_EMAIL_FIELD).InnerText)
        End If
    End Function

    Public Function GetUserUserNameField() As String

        If root(_USER_NAME_FIELD) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_USER_NAME_FIELD).InnerText)
        End If
    End Function

    Public Function GetUserPasswordField() As String

        If root(_USER_PASSWORD_FIELD) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_USER_PASSWORD_FIELD).InnerText)
        End If
    End Function

    Public Function GetIsRoleTable() As Boolean

        If root(_IS_ROLE_TABLE) Is Nothing Then
            Return False
        Else
            Return root(_IS_ROLE_TABLE).InnerText = "Y"
        End If
    End Function

    Public Function GetRoleUserIDField() As String

        If root(_ROLE_USER_ID_FIELD) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_ROLE_USER_ID_FIELD).InnerText)
        End If
    End Function

    Public Function GetRoleRoleIDField() As String

        If root(_ROLE_ROLE_ID) Is Nothing Then
            Return ""
        Else
            Return Trim(root(_ROLE_ROLE_ID).InnerText)
        End If
    End Function

    Public Sub SetApplicationId(ByVal text As String)

        ' The setters assume their element exists. The constructor guarantees this for
        ' ApplicationId, Owner, TableName, TableCodeName, TableAliasName and Version, which are
        ' the only elements these setters touch.
        root(_APPLICATION_ID).InnerText = text
    End Sub


    Public Sub SetOwner(ByVal text As String)

        root(_OWNER).InnerText = text
    End Sub

    Public Sub SetTableName(ByVal text As String)

        root(_TABLE_NAME).InnerText = text
    End Sub

    Public Sub SetTableCodeName(ByVal text As String)

        root(_TABLE_CODE_NAME).InnerText = text
    End Sub

    Public Sub SetTableALiasName(ByVal text As String)

        root(_TABLE_ALIAS_NAME).InnerText = text
    End Sub

    Public Sub SetVersion(ByVal text As String)

        root(_VERSION).InnerText = text
    End Sub

    Public Function GetDocType() As String

        ' GetAttribute returns an empty string for an absent attribute, so these three attribute
        ' getters never return Nothing.
        Return root.GetAttribute("DocType")
    End Function

    Public Function GetTableType() As String

        ' InitializeTableDefinition converts this Type attribute text with
        ' TableDefinition.ToTableType.
        Return root.GetAttribute("Type")
    End Function

    Public Function GetXMLVersion() As String

        Return root.GetAttribute(_XMLVersion)

    End Function

    ''' <summary>
    ''' Returns the last colum number in the column definition section.
    ''' </summary>
    Public Function GetLastColumnNum() As String

        ' Takes the highest ColumnNum rather than the count, so gaps are allowed: numbers 5, 7 and
        ' 6 give 7, and an empty section gives 0. A child without a numeric ColumnNum attribute
        ' makes the lookup or CInt throw.
        Dim num As Integer = 0
        Dim currentNum As Integer = 0

        Dim column As XmlNode

        For Each column In columnDefinition.ChildNodes
            currentNum = CInt(column.Attributes(_COLUMN_NUM).Value)
            If currentNum > num Then
                num = currentNum
            End If
        Next

        Return CStr(num)
    End Function

    ''' <summary>
    ''' Returns the value needed for an element in collections like DisplayTabs.
    ''' </summary>
    Public Function GetValue(ByVal column As XmlElement, ByVal col As String) As String

        Dim value As String
        Dim valueNode As XmlNode = Nothing

        ' get xml node if it exists
        If Not IsNothing(column) Then
            ' SelectSingleNode with a plain name finds a direct child element with that name.
            valueNode = column.SelectSingleNode(col)
        End If

        ' ParentTableAlias and ParentTableName are stored as attributes on the Column element.
        ' Every other setting is a child element: its text is returned, or an empty string when
        ' the element is missing.
        Select Case col

            Case _Parent_Table_Alias
                ' get coulm value
                value = column.GetAttribute(col)

            Case _Parent_Table_Name
                ' get coulm value
                value = column.GetAttribute(col)

            Case Else
                ' could not find the coulm
                If IsNothing(valueNode) Then
                    value = ""

                Else
                    ' get the value of this column.
                    value = valueNode.InnerText
                End If

        End Select

        Return value

    End Function

    ''' <summary>
    ''' Returns the value needed for an element in collections like DisplayTabs.
    ''' </summary>
    Public Function GetValue(ByVal internalName As String, ByVal col As String) As String

        Dim value As String

        ' The column is looked up by its columnName attribute first, then by the older
        ' columnInternalName attribute, and the first match wins. The name is placed inside a
        ' single-quoted XPath literal.
        Dim column As XmlElement = CType(columnDefinition.SelectSingleNode(_COLUMN & "[@" & _INTERNAL_NAME & "='" & internalName & "']"), XmlElement)
        If IsNothing(column) Then
            column = CType(columnDefinition.SelectSingleNode(_COLUMN & "[@" & _INTERNAL_NAME_LEGACY & "='" & internalName & "']"), XmlElement)
        End If

        Dim valueNode As XmlNode = Nothing

        ' get xml node if it exists
        If Not IsNothing(column) Then
            valueNode = column.SelectSingleNode(col)
        End If

        ' Unlike the element overload, this one reads ColumnNum and columnRequired as attributes.
        ' For columnName it returns the name passed in, falling back to the legacy attribute only
        ' when that name is empty.
        Select Case col

            Case _INTERNAL_NAME
                value = internalName
                If value = "" Then
                    value = column.GetAttribute(_INTERNAL_NAME_LEGACY)
                End If

            Case _COLUMN_NUM
                ' get coulm value
                value = column.GetAttribute(col)

            Case _COLUMN_REQUIRED
                value = column.GetAttribute(col)

            Case Else
                ' could not find the coulm
                If IsNothing(valueNode) Then
                    value = ""

                Else
                    ' get the value of this column.
                    value = valueNode.InnerText
                End If

        End Select

        Return value

    End Function

    Public Function CreateDefinitionHiddenForm(ByVal newVersion As String) As String
        ' Writes into the Version child element, the same one _VERSION addresses, and returns the
        ' whole document. The constructor ensures that this element exists.
        root.SelectSingleNode(_XMLVersion).InnerText = newVersion
        Return doc.OuterXml
    End Function

    Public Shared Function CreateNewXML(ByVal form As NameValueCollection, ByVal applicationId As String) As String
        ' Starts from an empty string so the constructor builds a new TableDefinition skeleton,
        ' then fills it from the form.
        Dim xmlTD As XmlTableDefinition = New XmlTableDefinition("")
        xmlTD.UpdateXML(form, applicationId)
        Return xmlTD.doc.InnerXml
    End Function

    Public Sub CreateOrUpdateNode(ByRef rootNode As XmlNode, ByVal name As String, ByVal value As String)
        ' Looks only at direct children of rootNode. A Nothing or empty value leaves the text
        ' unchanged, so an omitted form field never erases a stored value; passing Nothing just
        ' ensures the element exists.
        Dim node As XmlNode = rootNode(name)
        If IsNothing(node) Then
            node = doc.CreateElement(name)
            rootNode.AppendChild(node)
        End If
        ' set the value of the node
        If Not IsNothing(value) And value <> "" Then
            node.InnerText = value
        End If
    End Sub

    ''' <summary>
    ''' Splits a form key such as columnFormat12 into element name columnFormat and column 12, then
    ''' delegates.
    ''' </summary>
    Public Sub CreateOrUpdateColumn(ByVal name As String, ByVal value As String)
        Dim count As Integer
        Dim key As String = ""
        ExtractName(name, key, count)
        CreateOrUpdateColumn(key, count, value, "")
    End Sub

    Public Sub CreateOrUpdateColumn(ByVal name As String, ByVal value As String, ByVal defaultValue As String)
        Dim count As Integer
        Dim key As String = ""
        ExtractName(name, key, count)
        CreateOrUpdateColumn(key, count, value, defaultValue)
    End Sub

    Public Sub CreateOrUpdateColumn(ByVal key As String, ByVal count As Integer, ByVal value As String, ByVal defaultValue As String)

        ' A negative count, which ExtractName produces for keys it cannot split, makes this call
        ' do nothing.
        If count >= 0 Then
            Dim countStr As String = CStr(count)

            Dim colAttr As XmlElement

            ' If the element doesn't exist, just create it.
            Dim column As XmlElement = CType(columnDefinition.SelectSingleNode("descendant::" & _COLUMN & "[@" & _COLUMN_NUM & "='" & CStr(count) & "']", Nothing), XmlElement)
            ' The descendant axis matches a Column with that ColumnNum at any depth under
            ' ColumnDefinition. A new Column gets both columnName and ColumnNum set to the number,
            ' so GetValue(internalName, col) can also find it by that number.
            If IsNothing(column) Then

                column = doc.CreateElement(_COLUMN)
                column.SetAttribute(_INTERNAL_NAME, countStr)
                column.SetAttribute(_COLUMN_NUM, CStr(count))

                columnDefinition.AppendChild(column)
            End If

            ' There is one child element per setting, and its text is replaced on every call. A
            ' blank or whitespace-only value stores defaultValue instead, which is empty when
            ' called from the two-argument overload.
            colAttr = column(key)
            If IsNothing(colAttr) Then
                colAttr = doc.CreateElement(key)
                column.AppendChild(colAttr)
            End If

            If Trim(value) <> "" Then
                colAttr.InnerText = value
            Else
                colAttr.InnerText = defaultValue
            End If
        End If
    End Sub

    Public Sub RemoveColumn(ByVal count As Integer)
        Dim column As XmlNode = columnDefinition.SelectSingleNode("descendant::" & _COLUMN & "[@" & _COLUMN_NUM & "='" & CStr(count) & "']", Nothing)

        ' Columns numbered below 5 are never removed. A number with no matching Column is ignored.
        If Not IsNothing(column) And count >= 5 Then
            columnDefinition.RemoveChild(column)
        End If
    End Sub

    ''' <summary>
    ''' Extract the column type and column postfix number from key (ie 'columnNameX').
    ''' key (ie 'columnNameX') - where X is a number of any length.
    ''' </summary>
    Public Shared Sub ExtractName(ByVal key As String, ByRef name As String, ByRef count As Integer)

        ' Examines at most the last four characters, shrinking the suffix until it is numeric.
        ' Example: columnFormat12 tests at12, then t12, then 12, giving name columnFormat and
        ' count 12. A key that does not start with column, or has no numeric tail, leaves name
        ' empty and count -1.
        name = ""
        count = -1

        If key.StartsWith("column", StringComparison.InvariantCulture) Then
            Dim i As Integer = 4
            While (Not IsNumeric(Right(key, i))) And (i > 0)
                i -= 1
            End While
            If i > 0 Then
                name = Left(key, key.Length - i)
                count = CInt(Right(key, i))
            End If
        End If
    End Sub

    Public Sub InitializeTableDefinition(ByVal tabelDef As TableDefinition)
        ' Foreign keys are initialized by default.
        InitializeTableDefinition(tabelDef, True)
    End Sub

    ''' <summary>
    ''' Fills tableDef from this document in order. Table properties come first, then one BaseColumn
    ''' per Column element in document order. When initializeForeignKeys is True, it adds inner
    ''' columns for virtual tables, primary key membership and foreign keys. Finally it sets the
    ''' Columns array and the concurrency checksum. Passing False also skips the primary key step.
    ''' </summary>
    Public Overridable Sub InitializeTableDefinition(ByVal tableDef As TableDefinition, ByVal initializeForeignKeys As Boolean)

        Try
            ' tableDef is registered in the shared cache before columns are read. Any lookup of
            ' its class name during this pass, such as a self-referencing foreign key, then reuses
            ' it instead of creating another table instance.
            If Not IsNothing(tableDef.TableClassName) Then
                SetCachedForeignTableDefinition(tableDef.TableClassName, tableDef)
            End If

            ' First retrieve the column definition entries

            Dim columnType As BaseColumn.ColumnTypes
            Dim dbTypeStr As String
            Dim internalName As String
            Dim displayName As String
            Dim constraintStr As String
            Dim defaultValueStr As String
            Dim dbDefaultValueStr As String
            Dim formatStr As String
            Dim dbFormatStr As String
            Dim functionStr As String
            Dim lengthSet As String
            Dim physicalTableAlias As String
            Dim relatedTableName As String
            Dim relatedTableAlias As String
            Dim foreignKeyDisplayAs As String
            Dim foreignKeyName As String
            Dim columnDef As XmlElement
            Dim currentNum As Integer
            Dim isRequired As Boolean
            Dim isIdentityColumn As Boolean
            Dim isIndexColumn As Boolean
            Dim isUniqueIndexColumn As Boolean
            Dim isReadOnly As Boolean
            Dim isCaseSensitive As Boolean
            Dim collation As String
            Dim isFullTextIndexed As Boolean
            Dim isComputed As Boolean
            Dim isPrimaryKey As String
            Dim foreignOwner As String
            Dim foreignTable As String
            Dim foreignTableAlias As String
            Dim foreignColumn As String
            Dim colIsDefaultValueFormula As Boolean


            Dim applyDefaultValue As Boolean
            Dim applyDisplayAs As Boolean
            Dim applyLabelText As Boolean
            Dim applyInitializeInsertingRecordEvent As Boolean
            Dim applyInitializeUpdatingRecordEvent As Boolean
            Dim applyInitializeReadingRecordEvent As Boolean
            Dim applyValidateInsertingRecordEvent As Boolean
            Dim applyValidateUpdatingRecordEvent As Boolean

            Dim initializeInsertingRecordEventCode As String
            Dim initializeUpdatingRecordEventCode As String
            Dim initializeReadingRecordEventCode As String

            Dim defaultValue As String
            Dim dbDefaultValue As String
            Dim visibleWidth As String


            Dim foreignKeyDefRows As XmlNodeList
            Dim foreignKeyDefElem As XmlElement
            Dim foreignKeyDefAttrs As IEnumerator
            Dim foreignKeyDefAttr As XmlElement

            Dim dbType As DatabaseConnection.ServerType

            ' get table
            Dim foreignTableDef As TableDefinition
            Dim foreignTableDef_UniqueName As String

            currentNum = 0

            ' Table properties
            tableDef.TableType = TableDefinition.ToTableType(GetTableType)
            ' Table-level getters run first. Any of them that needs a missing element throws here,
            ' and the Catch below logs and wraps the error.
            tableDef.Owner = GetOwner()
            tableDef.Name = GetTableName()
            tableDef.ConnectionName = GetConnectionName()
            tableDef.TableCodeName = GetTableCodeName()
            tableDef.TableAliasName = GetTableAliasName()
            tableDef.TableStoredProcPrefix = GetTableStoredProcPrefix()
            tableDef.IsAllowsRecordCreation = GetCanCreateRecords()
            tableDef.IsAllowsRecordDeletion = GetCanDeleteRecords()
            tableDef.IsAllowsRecordModification = GetCanEditRecords()
            tableDef.IsAllowsRecordViewing = GetCanViewRecords()
            tableDef.PagingMethod = GetPagingMethod()
            tableDef.InUse = GetInUse()

            ' create an array of columns.

            Dim tColumnArray As BaseColumn

            Dim columnHash As Hashtable

            columnHash = New Hashtable(100, 0.75)
            ' go through each element in the column collection node in the xml definition.
            Dim columnList As ArrayList = New ArrayList
            ' Every child node is cast to XmlElement, so ColumnDefinition is expected to hold only
            ' Column elements.
            For Each columnDef In GetXMLColumnDefinition.ChildNodes

                ' find the column by column name in the XML defintion
                currentNum = CInt(columnDef.GetAttribute(_COLUMN_NUM))
                ' The Column is fetched again by its number. If two Columns share a number, both
                ' iterations read the first one.
                Dim colElement As XmlElement = CType(columnDefinition.SelectSingleNode(_COLUMN & "[@" & _COLUMN_NUM & "='" & CStr(currentNum) & "']"), XmlElement)

                columnType = BaseColumn.ToColumnType(GetValue(colElement, _TYPE))
                dbTypeStr = GetValue(colElement, _DB_TYPE)
                ' HtmlDecode turns entity text such as &amp; back into & before the names reach
                ' BaseColumn.
                internalName = HttpUtility.HtmlDecode(GetValue(colElement, _INTERNAL_NAME))
                displayName = HttpUtility.HtmlDecode(GetValue(colElement, _DISPLAY_NAME))
                relatedTableName = HttpUtility.HtmlDecode(GetValue(colElement, _DISPLAY_NAME))
                relatedTableAlias = HttpUtility.HtmlDecode(tableDef.Name)
                ' Boolean settings are true only for the exact text Y. A missing element reads as
                ' an empty string and therefore as False.
                isRequired = GetValue(colElement, _COLUMN_REQUIRED) = "Y"

                isIdentityColumn = (GetValue(colElement, _IDENTITY) = "Y")
                isIndexColumn = (GetValue(colElement, _INDEX) = "Y")
                isUniqueIndexColumn = (GetValue(colElement, _UNIQUE) = "Y")
                isReadOnly = (GetValue(colElement, _READ_ONLY) = "Y")

                isComputed = (GetValue(colElement, _COMPUTED) = "Y")

                ' Case sensitivity defaults to True and full-text indexing to False. The overrides
                ' below change them only when the XML holds a non-empty value.
                isCaseSensitive = True
                collation = GetValue(colElement, _COLLATION)
                isFullTextIndexed = False
                lengthSet = GetValue(colElement, _LENGTH_SET)
                constraintStr = GetValue(colElement, _CONSTRAINT)
                defaultValueStr = GetValue(colElement, _DEFAULT)
                dbDefaultValueStr = GetValue(colElement, _DB_DEFAULT)
                formatStr = GetValue(colElement, _FORMAT)
                dbFormatStr = GetValue(colElement, _DB_FORMAT)
                functionStr = GetValue(colElement, _FUNCTION)
                isPrimaryKey = GetValue(colElement, _PK)
                visibleWidth = GetValue(colElement, _VISIBLE_WIDTH)

                colIsDefaultValueFormula = GetValue(colElement, _IS_DEFAULT_VALUE_FORMULA) = "Y"


                physicalTableAlias = HttpUtility.HtmlDecode(GetValue(colElement, _COLUMN_TABLE_ALIAS_NAME))
                foreignTableDef_UniqueName = HttpUtility.HtmlDecode(GetValue(colElement, _COLUMN_TABLE_CLASS_NAME))

                applyDefaultValue = GetValue(colElement, _APPLY_DEFAULT_VALUE) = "Y"

                applyLabelText = GetValue(colElement, _APPLY_LABEL_TEXT) = "Y"
                applyDisplayAs = GetValue(colElement, _APPLY_DISPLAY_AS) = "Y"

                applyInitializeInsertingRecordEvent = GetValue(colElement, _APPLY_INITIALIZE_INSERTING_RECORD) = "Y"
                applyInitializeUpdatingRecordEvent = GetValue(colElement, _APPLY_INITIALIZE_UPDATING_RECORD) = "Y"
                applyValidateInsertingRecordEvent = GetValue(colElement, _APPLY_VALIDATE_INSERTING_RECORD) = "Y"
                applyValidateUpdatingRecordEvent = GetValue(colElement, _APPLY_VALIDATE_UPDATING_RECORD) = "Y"
                applyInitializeReadingRecordEvent = GetValue(colElement, _APPLY_INITIALIZE_READING_RECORD) = "Y"

                initializeInsertingRecordEventCode = GetValue(colElement, _INSERTING_RECORD_FORMULA)
                initializeUpdatingRecordEventCode = GetValue(colElement, _UPDATING_RECORD_FORMULA)
                defaultValue = GetValue(colElement, _INSERTING_FORMULA)
                dbDefaultValue = GetValue(colElement, _UPDATING_FORMULA)
                initializeReadingRecordEventCode = GetValue(colElement, _READING_RECORD_FORMULA)


                ' override with the values from the xml file.
                If GetValue(colElement, _CASE_SENSITIVE) <> "" Then
                    isCaseSensitive = GetValue(colElement, _CASE_SENSITIVE) = "Y"
                End If

                If GetValue(colElement, _COLLATION) <> "" Then
                    collation = GetValue(colElement, _COLLATION)
                End If
                If GetValue(colElement, _FULL_TEXT) <> "" Then
                    isFullTextIndexed = GetValue(colElement, _FULL_TEXT) = "Y"
                End If

                ' clean up the header values

                If Not IsNothing(defaultValueStr) AndAlso defaultValueStr.Length = 0 Then
                    defaultValueStr = Nothing
                End If

                If Not IsNothing(dbDefaultValueStr) AndAlso dbDefaultValueStr.Length = 0 Then
                    dbDefaultValueStr = Nothing
                End If

                ' ColumnNum is narrowed to Short here. A value above 32767 overflows, and the
                ' exception reaches the Catch below.
                tColumnArray = BaseColumn.CreateInstance(columnType, CType(currentNum, Short), dbTypeStr, internalName, relatedTableName, tableDef, isRequired, isIdentityColumn, isIndexColumn, isUniqueIndexColumn, isReadOnly, isComputed, isCaseSensitive, collation, isFullTextIndexed, lengthSet, constraintStr, defaultValueStr, dbDefaultValueStr, formatStr, dbFormatStr, functionStr, tableDef.IsReadOnly, applyDefaultValue, applyLabelText, applyDisplayAs, applyInitializeInsertingRecordEvent, applyInitializeUpdatingRecordEvent, applyValidateInsertingRecordEvent, applyValidateUpdatingRecordEvent, applyInitializeReadingRecordEvent, initializeInsertingRecordEventCode, initializeUpdatingRecordEventCode, defaultValue, dbDefaultValue, initializeReadingRecordEventCode, displayName)

                columnList.Add(tColumnArray)

                ' Primary key membership and all foreign-table work depend on this flag, so a
                ' False value leaves tableDef without a primary key or foreign keys.
                If initializeForeignKeys Then
                    foreignOwner = GetValue(colElement, _FKOWNER)
                    foreignTable = GetValue(colElement, _FKTABLE)

                    Dim connectionName As String = GetConnectionName()

                    dbType = ApplicationSettings.Current.GetServerType(connectionName)
                    ' The alias follows the same rule as GetTableAliasName: spaces become
                    ' underscores and an underscore is appended.
                    foreignTableAlias = foreignTable.Replace(" "c, "_"c) & "_"

                    foreignColumn = GetValue(colElement, _FKCOLUMN)
                    foreignKeyName = GetValue(colElement, _FKNAME)
                    foreignKeyDisplayAs = GetValue(colElement, _FK_SHOW_AS)

                    ' Both names pass through the overridable hook, so a subclass can qualify them
                    ' with the connection or schema.
                    foreignTable = GetTableName(connectionName, foreignOwner, foreignTable)
                    foreignTableAlias = GetTableName(connectionName, foreignOwner, foreignTableAlias)

                    ' A virtual column points at a column of another table.
                    ' foreignTableDef_UniqueName comes from columnTableClassName, and the inner
                    ' column is matched by this column's internal name.
                    If tableDef.TableType = TableDefinition.TableTypes.Virtual Then

                        tColumnArray.PhysicalTableAlias = physicalTableAlias

                        ' add inner column.

                        If System.Reflection.Assembly.GetEntryAssembly() Is Nothing Then
                            ' a website
                            foreignTableDef = GetForeignTableDefinition(tableDef, foreignTableDef_UniqueName)
                        Else
                            ' When there is an entry assembly, the stored class name is first
                            ' treated as a table code name and then as a file name to find the
                            ' unique table name used for the lookup.
                            Dim uName As String = BaseTableNamingManager.GetTableUniqueNameFromTableCodeName(foreignTableDef_UniqueName)

                            If uName = "" Then
                                uName = BaseTableNamingManager.GetTableUniqueNameFromFileName(foreignTableDef_UniqueName)
                            End If

                            foreignTableDef = GetForeignTableDefinition(tableDef, uName)
                        End If

                        tColumnArray.InnerColumn = foreignTableDef.ColumnList.GetByAnyName(internalName)

                    End If

                    ' Add column to Primary key if needed
                    If isPrimaryKey = "Y" Then
                        ' The primary key object is created for the first column marked Y and
                        ' shared by later ones, so key columns are added in document order.
                        If IsNothing(tableDef.PrimaryKey) Then
                            tableDef.PrimaryKey = New PrimaryKey("", tableDef)
                        End If

                        tableDef.PrimaryKey.AddColumn(tColumnArray)

                    End If

                    ' update any foreign keys
                    If Len((foreignKeyName)) > 0 Then
                        ' A column can declare one foreign key through its own columnFK elements
                        ' and more through nested foreignKey elements. Both paths go through
                        ' UpdateForeignKey, which merges columns that share a key name.
                        UpdateForeignKey(tableDef, foreignKeyName, foreignTable, foreignColumn, foreignKeyDisplayAs, tColumnArray)
                    End If

                    ' clear values, so that can be changed in the for loop below.
                    foreignOwner = ""
                    foreignTable = ""
                    foreignTableAlias = ""
                    foreignColumn = ""
                    foreignKeyName = ""
                    foreignKeyDisplayAs = ""

                    ' Each foreignKey child lists its settings as child elements. Names not
                    ' handled in the Select Case are ignored.
                    foreignKeyDefRows = columnDef.SelectNodes("./" & _FK_DEFINITION)
                    For Each foreignKeyDefElem In foreignKeyDefRows
                        foreignKeyDefAttrs = foreignKeyDefElem.GetEnumerator
                        While foreignKeyDefAttrs.MoveNext()
                            foreignKeyDefAttr = CType(foreignKeyDefAttrs.Current, XmlElement)
                            Select Case foreignKeyDefAttr.Name
                                Case _FKNAME
                                    foreignKeyName = foreignKeyDefAttr.InnerText
                                Case _FKOWNER
                                    foreignOwner = foreignKeyDefAttr.InnerText

                                Case _FKTABLE
                                    foreignTable = foreignKeyDefAttr.InnerText
                                    foreignTableAlias = foreignTable.Replace(" "c, "_"c) & "_"
                                Case _FKCOLUMN
                                    foreignColumn = foreignKeyDefAttr.InnerText
                                Case _FK_SHOW_AS
                                    foreignKeyDisplayAs = foreignKeyDefAttr.InnerText

                            End Select
                        End While

                        ' append table name prefix, if indicated.


                        foreignTable = GetTableName(connectionName, foreignOwner, foreignTable)
                        foreignTableAlias = GetTableName(connectionName, foreignOwner, foreignTableAlias)

                        ' A nested entry without a columnFKName produces no foreign key.
                        If Len((foreignKeyName)) > 0 Then

                            UpdateForeignKey(tableDef, foreignKeyName, foreignTable, foreignColumn, foreignKeyDisplayAs, tColumnArray)

                        End If

                        ' clear values, so that can be changed in the for loop above.
                        foreignTable = ""
                        foreignTableAlias = ""
                        foreignColumn = ""
                        foreignKeyName = ""
                        foreignKeyDisplayAs = ""
                    Next

                End If

            Next

            ' ToArray with the element type gives a BaseColumn array in the same order as the
            ' Column elements.
            tableDef.Columns = CType(columnList.ToArray(GetType(BaseColumn)), BaseColumn())
            'Setup concurrency 
            Dim concurrencyMethod As String = GetConCurrencyMethod()
            ' Len treats Nothing as 0, so a missing method and an empty ConcurrencyMethod element
            ' both leave tableDef.CheckSum unset.
            If Len(concurrencyMethod) > 0 Then
                Dim cs As CheckSum = New CheckSum(tableDef, CheckSum.ToCheckSumMethod(concurrencyMethod), (tableDef.IsReadOnly))
                tableDef.CheckSum = cs
            End If

        Catch ex As Exception

            ' The message embeds the first 100 characters of the document with quotes doubled. The
            ' full exception is logged as a warning and rethrown wrapped, so callers still see the
            ' failure.
            Dim msg As String = "Error in {0}.InitializeTableDefinition(<object>).  InnerXml = {1}."
            Dim xml As String
            If IsNothing(GetXML()) Then

                xml = "Nothing"
            Else
                xml = """" & Left(GetXML().Replace("""", """"""), 100) & """..."
            End If
            msg = String.Format(msg, [GetType]().ToString, xml)

            Utils.MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString, EventLogEntryType.Warning, False)

            Throw New Exception(msg, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Finds or creates the foreign key named colFKName on tableDef and adds col to it. Keys are
    ''' matched by name, so several columns naming the same key form one multi-column key. When
    ''' colFKTable equals this table's name or class name, the key points back at tableDef. Any
    ''' exception is caught and discarded, leaving that column without the relationship.
    ''' </summary>
    Private Sub UpdateForeignKey(ByVal tableDef As TableDefinition, ByVal colFKName As String, ByVal colFKTable As String, ByVal colFKColumn As String, ByVal colFKDisplay As String, ByVal col As BaseColumn)

        ' sometimes the foreign table definition is not found, this creates an infinite loop if not inside a try catch block.

        Try

            Dim fk As ForeignKey
            fk = tableDef.GetForeignKeyByKeyName(colFKName, False)

            If IsNothing(fk) Then
                Dim foreignTableDef As TableDefinition

                ' load foreign table defintion and cache it for future use
                ' for performance
                If colFKTable = tableDef.Name Or colFKTable = tableDef.TableClassName Then
                    foreignTableDef = tableDef
                Else
                    foreignTableDef = GetForeignTableDefinition(tableDef, colFKTable)
                End If

                ' create foreign key
                fk = New ForeignKey(colFKName, tableDef, foreignTableDef)
                tableDef.ForeignKeys.Add(fk)
            End If

            ' add column
            fk.AddRelationship(col, colFKColumn, colFKDisplay)

        Catch ex As Exception
            ' if table can't be found, then a virtual foreign key:
            Dim x As Exception = ex
        End Try

    End Sub

    ''' <summary>
    ''' Checks the shared cache first; otherwise it creates a table instance by name and takes its
    ''' definition. This method does not add the result to the cache. It is overridable so
    ''' subclasses can resolve names differently.
    ''' </summary>
    Protected Overridable Function GetForeignTableDefinition(ByVal tableDef As TableDefinition, ByVal foreignTableName As String) As TableDefinition
        Dim td As TableDefinition = GetCachedForeignTableDefinition(foreignTableName)
        If IsNothing(td) Then
            td = BaseTable.CreateInstance(foreignTableName).TableDefinition
        End If
        Return td
    End Function

    Protected Shared Function GetCachedForeignTableDefinition(ByVal foreignTableName As String) As TableDefinition
        ' Returns Nothing for an unknown name, because the Hashtable indexer yields Nothing for a
        ' missing key.
        Return CType(_ForeignTableDefinitionCache(foreignTableName), TableDefinition)
    End Function

    Protected Shared Sub SetCachedForeignTableDefinition(ByVal foreignTableName As String, ByVal td As TableDefinition)
        ' Assigning through the indexer adds or replaces, so registering the same name twice keeps
        ' the latest definition.
        _ForeignTableDefinitionCache(foreignTableName) = td
    End Sub

    Protected Shared Sub ClearCachedForeignTableDefinitions()
        ' Empties the cache for every instance. Later lookups create new table instances until
        ' entries are registered again.
        _ForeignTableDefinitionCache.Clear()
    End Sub

    Public Enum DOCTYPES
        UI
        TABLE
    End Enum


#Region "Constants"

    Public Shared startingColumn As Integer = 5

    '' XML names of attributes in the column definition collection.
    ' Legacy
    Public Shared _INTERNAL_NAME_LEGACY As String = "columnInternalName"

    Public Shared _INTERNAL_NAME As String = "columnName"
    Public Shared _Parent_Table_Name As String = "ParentTableName"
    Public Shared _Parent_Table_Alias As String = "ParentTableAlias"


    ''' <summary>
    ''' Same text as _INTERNAL_NAME, so both refer to the columnName attribute.
    ''' </summary>
    Public Shared _COLUMN_NAME As String = "columnName"
    Public Shared _DISPLAY_NAME As String = "columnUIName"
    Public Shared _TYPE As String = "columnType"
    Public Shared _DB_TYPE As String = "columnDBType"
    Public Shared _LENGTH_SET As String = "columnLengthSet"
    Public Shared _DEFAULT As String = "columnDefault"
    Public Shared _DB_DEFAULT As String = "columnDBDefault"
    Public Shared _CONSTRAINT As String = "columnConstraint"
    Public Shared _INDEX As String = "columnIndex"
    Public Shared _UNIQUE As String = "columnUnique"
    Public Shared _FUNCTION As String = "columnFunction"
    Public Shared _FORMAT As String = "columnFormat"
    Public Shared _DB_FORMAT As String = "columnDBFormat"
    Public Shared _PK As String = "columnPK"
    Public Shared _COMPUTED As String = "columnComputed"
    Public Shared _IDENTITY As String = "columnIdentity"
    Public Shared _READ_ONLY As String = "columnReadOnly"
    Public Shared _COLUMN_REQUIRED As String = "columnRequired"
    Public Shared _CASE_SENSITIVE As String = "columnCaseSensitive"
    Public Shared _COLLATION As String = "columnCollation"
    Public Shared _FULL_TEXT As String = "columnFullText"
    Public Shared _VISIBLE_WIDTH As String = "columnVisibleWidth"
    Public Shared _COLUMN_TABLE_ALIAS_NAME As String = "columnTableAliasName"
    Public Shared _COLUMN_TABLE_CLASS_NAME As String = "columnTableClassName"
    Public Shared _IS_DEFAULT_VALUE_FORMULA As String = "columnTableClassName"
    Public Shared _FK_DEFINITION As String = "foreignKey"
    Public Shared _FKOWNER As String = "columnFKOwner"
    Public Shared _FKTABLE As String = "columnFKTable"
    Public Shared _FKCOLUMN As String = "columnFKColumn"
    Public Shared _FKNAME As String = "columnFKName"
    Public Shared _FK_SHOW_AS As String = "columnFKColumnDisplay"

    '' XML names of sections
    Public Shared _TABLE_DEFINITION As String = "TableDefinition"
    Public Shared _COLUMN_DEFINITION As String = "ColumnDefinition"
    Public Shared _QUERY_DEFINITION As String = "QueryDefinition"

    '' XML names of nodes in Table Definition section
    Public Shared _APPLICATION_ID As String = "ApplicationId"
    Public Shared _APP_SHORT_NAME As String = "AppShortName"
    Public Shared _CONCURRENCY_METHOD As String = "ConcurrencyMethod"
    Public Shared _PAGE_METHOD As String = "PagingMethod"
    Public Shared _INUSED As String = "InUse"
    Public Shared _OWNER As String = "Owner"
    Public Shared _COMPARE_DFKA As String = "CompareDFKA"
    Public Shared _TABLE_NAME As String = "TableName"
    Public Shared _TABLE_CODE_NAME As String = "TableCodeName"
    Public Shared _TABLE_ALIAS_NAME As String = "TableAliasName"
    Public Shared _TABLE_STORED_PROC_PREFIX As String = "TableStoredProcPrefix"
    Public Shared _CONNECTION_NAME As String = "ConnectionName"
    Public Shared _VERSION As String = "Version"

    '' XML names of nodes in Column Definition section
    Public Shared _COLUMN As String = "Column"
    Public Shared _COLUMN_NUM As String = "ColumnNum"


    ''' <summary>
    ''' Per-column flags that InitializeTableDefinition reads as true only for the text Y.
    ''' </summary>
    Public Shared _APPLY_DEFAULT_VALUE As String = "applyDefaultValue"
    Public Shared _APPLY_LABEL_TEXT As String = "applyLabelText"
    Public Shared _APPLY_DISPLAY_AS As String = "applyDFKA"
    Public Shared _APPLY_INITIALIZE_INSERTING_RECORD As String = "applyInitializeInsertingRecord"
    Public Shared _APPLY_INITIALIZE_UPDATING_RECORD As String = "applyInitializeUpdatingRecord"
    Public Shared _APPLY_VALIDATE_INSERTING_RECORD As String = "applyValidateInsertingRecord"
    Public Shared _APPLY_VALIDATE_UPDATING_RECORD As String = "applyValidateUpdatingRecord"
    Public Shared _APPLY_INITIALIZE_READING_RECORD As String = "applyInitializeReadingRecord"


    ''' <summary>
    ''' Per-column formula text passed unchanged to BaseColumn.CreateInstance.
    ''' </summary>
    Public Shared _INSERTING_RECORD_FORMULA As String = "insertingRecordFormula"
    Public Shared _UPDATING_RECORD_FORMULA As String = "updatingRecordFormula"
    Public Shared _READING_RECORD_FORMULA As String = "readingRecordFormula"
    Public Shared _INSERTING_FORMULA As String = "insertingFormula"
    Public Shared _UPDATING_FORMULA As String = "updatingFormula"

    Public Shared _EXCLUDE_FROM_PAGE As String = "excludeFromPage"

#End Region


End Class
End Namespace
